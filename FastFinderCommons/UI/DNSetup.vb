Imports FastFinderCommons.Configuration

''' <summary>
''' Set-up of the running numbers of the file-name assistant: one counter over all document types
''' or one per type (ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln) and the counters,
''' which hold the last number given. OK writes them into the default ("") record of cfg.
''' </summary>
Public Class DNbyLfdeNrSetup
    Inherits Form

    Private ReadOnly _cfg As ConfigClass
    Private ReadOnly cbAlle As New CheckBox With {.Location = New Point(12, 12), .Size = New Size(396, 20)}
    Private ReadOnly Zaehler As New Dictionary(Of ConfigItem, NumericUpDown)

    Public Property DateinamenAssiConfig As DateinamenAssiConfigClass

    ''' <summary>The third argument is not used (callers pass Nothing).</summary>
    Public Sub New(ByVal cfg As ConfigClass, ByVal dlm As DLM, ByVal x As Object)
        _cfg = cfg
        Dim tr As TranslationClass = cfg.trans
        Dialograhmen(Me, tr.late(819, "über laufende Nummer"), 420, 235, tr, True)
        cbAlle.Text = tr.late(1142, "Eine laufende Nummer über alle Dokumenttypen")
        cbAlle.Checked = cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln)
        Controls.Add(cbAlle)
        Dim texte As String() = {"Laufende Nummer", "Laufende Nummer Baugruppen", "Laufende Nummer Zeichnungen", "Laufende Nummer Bauteile", "Laufende Nummer Bleche", "Laufende Nummer Schweißteile"}
        For i As Integer = 0 To 5
            Dim item As ConfigItem = CType(ConfigItem.LfdNr + i, ConfigItem)
            Dim nud As New NumericUpDown With {.Maximum = Long.MaxValue, .Location = New Point(250, 40 + 25 * i), .Width = 158,
                .Value = CLng(cfg.AsObject(item))}
            Controls.Add(New Label With {.Text = tr.late(1084 + i, texte(i)), .Location = New Point(12, 42 + 25 * i), .AutoSize = True})
            Controls.Add(nud)
            Zaehler(item) = nud
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            _cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln, "") = cbAlle.Checked
            For Each kv As KeyValuePair(Of ConfigItem, NumericUpDown) In Zaehler
                _cfg.AsObject(kv.Key, "") = Convert.ToInt64(kv.Value.Value)
            Next
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class

''' <summary>
''' Set-up of the file name by properties: the columns (field, or "(Text)" for a fixed text; shown
''' in the name or not; value used when the document has none, or the fixed text) in their order,
''' and the separator. OK writes them into DateinamenAssiConfig.TheColumns and the default ("")
''' record of cfg (ConfigItem.DateinamenSpalten, ConfigItem.Trennzeichen).
''' </summary>
Public Class DNbyPropertiesSetup
    Inherits Form

    Private ReadOnly _cfg As ConfigClass
    Private ReadOnly Felder As New List(Of DLM.FieldIDs) From {DLM.FieldIDs.None}
    Private ReadOnly Namen As New List(Of String)
    Private ReadOnly dgv As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(496, 250), .AllowUserToAddRows = True}
    Private ReadOnly tbTrenn As New TextBox With {.Location = New Point(150, 272), .Width = 40}

    Public Property DateinamenAssiConfig As DateinamenAssiConfigClass

    ''' <summary>The third argument is not used (callers pass Nothing).</summary>
    Public Sub New(ByVal cfg As ConfigClass, ByVal dlm As DLM, ByVal x As Object)
        _cfg = cfg
        Dim tr As TranslationClass = cfg.trans
        Dialograhmen(Me, tr.late(1060, "Über Eigenschaften"), 520, 345, tr, True)
        Namen.Add(tr.late(1143, "(Text)"))
        For Each fs As DLM.FieldSpec In DLM.Tables(0).Fields
            If fs.FieldID = DLM.FieldIDs.None OrElse Felder.Contains(fs.FieldID) Then Continue For
            Felder.Add(fs.FieldID)
            Namen.Add(cfg.UserFriendlyName(fs.FieldID))
        Next
        Dim feld As New DataGridViewComboBoxColumn With {.HeaderText = tr.late(1144, "Feld"), .Width = 200}
        feld.Items.AddRange(Namen.ToArray)
        dgv.Columns.Add(feld)
        dgv.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = tr.late(1145, "Sichtbar"), .Width = 60})
        dgv.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = tr.late(893, "Wert"), .Width = 180})
        tbTrenn.Text = cfg.AsString(ConfigItem.Trennzeichen)
        Controls.AddRange({dgv, New Label With {.Text = tr.late(348, "Trennzeichen") & ":", .Location = New Point(12, 275), .AutoSize = True}, tbTrenn})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If DateinamenAssiConfig Is Nothing Then
            DateinamenAssiConfig = New DateinamenAssiConfigClass
            DateinamenAssiConfig.GetFromConfig(_cfg)
        End If
        For Each c As DNColumnConfig In DateinamenAssiConfig.TheColumns
            If c IsNot Nothing AndAlso Felder.Contains(c.DBFieldID) Then dgv.Rows.Add(Namen(Felder.IndexOf(c.DBFieldID)), c.Visible, c.Value)
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            Dim cols As New List(Of DNColumnConfig)
            For Each r As DataGridViewRow In dgv.Rows
                If r.IsNewRow OrElse Namen.IndexOf(CStr(r.Cells(0).Value)) < 0 Then Continue For
                cols.Add(New DNColumnConfig With {.DBFieldID = Felder(Namen.IndexOf(CStr(r.Cells(0).Value))),
                    .Visible = CBool(If(r.Cells(1).Value, False)), .Value = CStr(If(r.Cells(2).Value, ""))})
            Next
            DateinamenAssiConfig.TheColumns = cols
            _cfg.AsObject(ConfigItem.DateinamenSpalten, "") = cols.ToArray
            _cfg.AsString(ConfigItem.Trennzeichen, "") = tbTrenn.Text
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
