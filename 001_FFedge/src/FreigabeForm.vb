''' <summary>
''' Asks for the document's new status: back to verfügbar (0) or one of the release states
''' freigegeben (3), festgeschrieben (4) and ungültig (5). Status holds the current status before the
''' dialog and the chosen one after OK; a status that is not offered preselects freigegeben.
''' </summary>
Friend Class FreigabeForm
    Inherits System.Windows.Forms.Form

    Private Shared ReadOnly Stati As Integer() = {0, 3, 4, 5}
    Private Shared ReadOnly StatusNamen As String() = {"verfügbar", "freigegeben", "festgeschrieben", "ungültig"}

    Private ReadOnly ListeStatus As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList,
        .Location = New Point(120, 12), .Size = New Size(176, 21)}
    Private ReadOnly ButtonOK As New Button With {.Text = DB.trans.late(193, "OK"), .DialogResult = DialogResult.OK,
        .Location = New Point(96, 48), .Size = New Size(96, 23)}
    Private ReadOnly ButtonCancel As New Button With {.Text = DB.trans.late(192, "Abbrechen"), .DialogResult = DialogResult.Cancel,
        .Location = New Point(200, 48), .Size = New Size(96, 23)}

    Friend Sub New()
        Text = DB.trans.late(32, "Freigabe")
        ClientSize = New Size(304, 80)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ListeStatus.Items.AddRange(StatusNamen)
        ListeStatus.SelectedIndex = 1
        Controls.AddRange(New Control() {New Label With {.Text = "Neuer Status:", .Location = New Point(8, 16), .Size = New Size(108, 20)},
                                         ListeStatus, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
    End Sub

    Friend Property Status As Integer
        Get
            Return Stati(ListeStatus.SelectedIndex)
        End Get
        Set(ByVal value As Integer)
            Dim i As Integer = Array.IndexOf(Stati, value)
            ListeStatus.SelectedIndex = If(i < 0, 1, i)
        End Set
    End Property
End Class
