Option Compare Text
Imports FastFinderCommons

Partial Friend Class FFDocument

    ''' <summary>Status, wie ihn Status liefert: Solid Edge-Status bzw. DLM-Statusnummer.</summary>
    Public Enum ePkzStatus
        noManaged = 0
        inProgress = 1
        released = 3
    End Enum

    Partial Public Class SEPropType
        ''' <summary>Ein leeres, nicht gesetztes Feld.</summary>
        Public Sub New(ByVal fid As DLM.FieldIDs)
            _s = ""
            _fid = fid
        End Sub
    End Class

    ''' <summary>Dasselbe wie die Standardeigenschaft Me(fid).</summary>
    Public Property Item(ByVal fid As DLM.FieldIDs) As SEPropType
        Get
            Return Me(fid)
        End Get
        Set(ByVal value As SEPropType)
            Me(fid) = value
        End Set
    End Property

    ''' <summary>Das Feld zu einer FieldID, unter welchem ihrer gleichwertigen Namen auch immer.</summary>
    Public Function FieldBySynID(ByVal fid As DLM.FieldIDs) As SEPropType
        Return Me(fid)
    End Function

    ''' <summary>
    ''' Schreibt eine Eigenschaft des Satzes SetName, nach Name (eine fehlende wird angelegt) oder
    ''' nach ID.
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
