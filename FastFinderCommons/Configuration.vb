Imports Microsoft.Win32

''' <summary>Settings of the programs: machine settings in the registry, the rest in DLM_SE.</summary>
Partial Public Module Configuration

    Private Const RegistryKeyName As String = "Software\FastFinderCommons"

    Public Const neueZeile As String = vbCrLf
    ''' <summary>Windows authentication cannot work here, so logins are SQL logins with a password.</summary>
    Public Const SQLAuthenticate As Boolean = True
    Public FFEdgeLogFile As IO.Stream

    Public Function FFCVersion() As String
        Return "6.503.4.60"
    End Function

    Friend Function GetRegistryValue(ByVal name As String) As String
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(RegistryKeyName)
            If k Is Nothing Then Return Nothing
            Return CStr(k.GetValue(name, Nothing))
        End Using
    End Function

    Friend Sub SetRegistryValue(ByVal name As String, ByVal value As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(RegistryKeyName)
            k.SetValue(name, If(value, ""))
        End Using
    End Sub

    ''' <summary>The SQL Server of the last session; this machine's name when none was stored.</summary>
    Public Property SQLServerNameOfRegistry As String
        Get
            Dim s As String = GetRegistryValue("SQLServer")
            Return If(String.IsNullOrEmpty(s), Environment.MachineName, s)
        End Get
        Set(ByVal value As String)
            SetRegistryValue("SQLServer", value)
        End Set
    End Property

    ''' <summary>How a document column is shown and where its value is kept in the file.</summary>
    Public Class ColumnConfig
        Public DBFieldID As DLM.FieldIDs
        Public Type As SqlDbType = SqlDbType.NVarChar
        Public CellStyleFormat As String = ""
        Public UserFriendlyName As String
        ''' <summary>Nothing = the value is computed from the path or the document.</summary>
        Public SEProperty As DLM.SEProperty
    End Class

    Public Class DNColumnConfig
        Public DBFieldID As DLM.FieldIDs
        Public Visible As Boolean
        Public Value As String = ""
    End Class

    ''' <summary>Settings of the file-name assistant (TypeValue = ConfigItem.KI_DruckMitKriterium).</summary>
    Public Class DateinamenAssiConfigClass
        Public TypeValue As Integer
        Public TheColumns As New List(Of DNColumnConfig)
        Public Sub GetFromConfig(ByVal cfg As ConfigClass)
            TypeValue = cfg.AsInteger(ConfigItem.KI_DruckMitKriterium)
            TheColumns = New List(Of DNColumnConfig)(CType(cfg.AsObject(ConfigItem.DateinamenSpalten), DNColumnConfig()))
        End Sub
    End Class

    ''' <summary>The delete right for each document status 0 to 5.</summary>
    Public MustInherit Class DeletePermissions
        Private ReadOnly _Delete(5) As DeletePermission
        Public Property MayDeleteStatus(ByVal status As Integer) As DeletePermission
            Get
                Return _Delete(status)
            End Get
            Set(ByVal value As DeletePermission)
                _Delete(status) = value
            End Set
        End Property
    End Class

    Public Class AnwenderPermissions
        Inherits DeletePermissions
        Public MayKat, MayKatAll, UndoFreigabe, UndoFreigabeAll As Boolean
    End Class

    Public Class PrueferPermissions
        Inherits DeletePermissions
        Public MayKat, MayUndoFreigabe As Boolean
    End Class

    Public Class ViewerPermissions
        Private ReadOnly _View As Boolean() = {True, True, True, True, True, True}
        Public Property MayViewStatus(ByVal status As Integer) As Boolean
            Get
                Return _View(status)
            End Get
            Set(ByVal value As Boolean)
                _View(status) = value
            End Set
        End Property
    End Class
End Module
