Imports FastFinderCommons.Configuration

''' <summary>
''' File-name assistant: proposes a name made by GenerateFileName from the configuration and the
''' document's fields (extension from the field Filetype); the user may change it or make a new
''' one. FileName is the name shown when the dialog closes.
''' </summary>
Public Class DateinamenAssistent
    Inherits Form

    Private ReadOnly _gf As GenerateFileName
    Private ReadOnly _cfg As ConfigClass
    Private ReadOnly tbName As New TextBox With {.Location = New Point(12, 12), .Width = 296}

    Public Sub New(ByVal doksRow As Dictionary(Of DLM.FieldIDs, String), ByVal cfg As ConfigClass, ByVal dlm As DLM)
        _cfg = cfg
        _gf = New GenerateFileName(cfg, dlm) With {.DoksRow = doksRow, .Erweiterung = ""}
        If doksRow IsNot Nothing AndAlso doksRow.ContainsKey(DLM.FieldIDs.Filetype) Then _gf.Erweiterung = doksRow(DLM.FieldIDs.Filetype)
        AddHandler _gf.GenerationError, AddressOf FeldFehlt
        Dialograhmen(Me, cfg.trans.late(507, "Dateinamen Assistent"), 410, 80, cfg.trans, True)
        Dim bt As New Button With {.Text = cfg.trans.late(936, "Erzeugen"), .Location = New Point(318, 10)}
        AddHandler bt.Click, Sub() Erzeugen()
        Controls.AddRange({tbName, bt})
    End Sub

    Public Property FileName As String
        Get
            Return tbName.Text
        End Get
        Set(ByVal value As String)
            tbName.Text = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Erzeugen()
    End Sub

    Private Sub Erzeugen()
        _gf.DateinamenAssiConfig = Nothing
        FileName = _gf.Filename
    End Sub

    Private Sub FeldFehlt(ByVal item As DLM.FieldIDs)
        MsgBox(String.Format(_cfg.trans.late(1141, "Die Eigenschaft ""{0}"" des Dokuments hat keinen Wert."), _cfg.UserFriendlyName(item)), MsgBoxStyle.Exclamation, Text)
    End Sub
End Class
