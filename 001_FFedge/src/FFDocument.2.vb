Option Compare Text
Imports FastFinderCommons

Partial Friend Class FFDocument

    ''' <summary>The status as Status gives it: the CAD status or the DLM status number.</summary>
    Public Enum ePkzStatus
        noManaged = 0
        inProgress = 1
        released = 3
    End Enum

    Partial Public Class SEPropType
        ''' <summary>An empty field that is not set.</summary>
        Public Sub New(ByVal fid As DLM.FieldIDs)
            _s = ""
            _fid = fid
        End Sub
    End Class

    ''' <summary>The same as the default property Me(fid).</summary>
    Public Property Item(ByVal fid As DLM.FieldIDs) As SEPropType
        Get
            Return Me(fid)
        End Get
        Set(ByVal value As SEPropType)
            Me(fid) = value
        End Set
    End Property

    ''' <summary>The field of a FieldID, under whichever of its equal names.</summary>
    Public Function FieldBySynID(ByVal fid As DLM.FieldIDs) As SEPropType
        Return Me(fid)
    End Function

    ''' <summary>
    ''' Writes a property of the set SetName, by name (a missing one is created) or by ID.
    ''' </summary>
    Private Sub setProperty(ByVal SetName As String, ByVal IDName As Object, ByVal Value As Object, ByVal ByName As Boolean)
        Dim SEProperties As SolidEdgeFramework.Properties = _SEDocument.Properties.Item(SetName)
        If Not ByName Then
            SEProperties.PropertyByID(IDName).Value = Value
        ElseIf hasPropertyByName(SEProperties, IDName) Then
            SEProperties.Item(IDName).Value = Value
        Else
            SEProperties.Add(IDName, Value)
        End If
    End Sub
End Class
