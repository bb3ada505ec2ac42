Imports FastFinderCommons
Imports FastFinderCommons.Configuration

''' <summary>
''' Mail about a document handed to review or back to its editor, sent through SMTP with the
''' settings of FFprep's configuration: sender (EmailAbsender), server (smtpServer, "host" or
''' "host:port", port 25 by default), login (smtpUser, smtpPasswort; none when the user is empty) and
''' UseSSL. The address is the configured e-mail of the reviewer while the document is in review,
''' else of its editor; it stays editable, as do subject and text.
''' </summary>
Friend Class E_Mail
    Inherits System.Windows.Forms.Form

    Friend ReadOnly tbAn As New TextBox With {.Location = New Point(80, 8), .Size = New Size(392, 20)}
    Friend ReadOnly tbBetreff As New TextBox With {.Location = New Point(80, 36), .Size = New Size(392, 20)}
    Friend ReadOnly tbText As New TextBox With {.Location = New Point(8, 64), .Size = New Size(464, 160), .Multiline = True,
        .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True}
    Private WithEvents ButtonSenden As New Button With {.Text = "Senden", .Location = New Point(272, 232), .Size = New Size(96, 23)}
    Private ReadOnly ButtonCancel As New Button With {.Text = DB.trans.late(192, "Abbrechen"), .DialogResult = DialogResult.Cancel,
        .Location = New Point(376, 232), .Size = New Size(96, 23)}

    ''' <param name="Nachricht">Text put before the document's path in the mail.</param>
    Friend Sub New(ByVal Doc As FFDocument, ByVal Nachricht As String)
        Dim inPruefung As Boolean = Doc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusInReview
        Text = "E-Mail"
        ClientSize = New Size(480, 264)
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {New Label With {.Text = "An:", .Location = New Point(8, 11), .Size = New Size(70, 20)}, tbAn,
                                         New Label With {.Text = "Betreff:", .Location = New Point(8, 39), .Size = New Size(70, 20)}, tbBetreff,
                                         tbText, ButtonSenden, ButtonCancel})
        CancelButton = ButtonCancel
        tbAn.Text = Adresse(Doc(If(inPruefung, DLM.FieldIDs.Prüfer, DLM.FieldIDs.Bearbeiter)).asString)
        tbBetreff.Text = If(inPruefung, "Zur Prüfung: ", "Zurück an Bearbeiter: ") & Doc.GetFileNameReal
        tbText.Text = If(String.IsNullOrEmpty(Nachricht), "", Nachricht & neueZeile) & Doc.getPathAndNameReal
    End Sub

    ''' <summary>The configured e-mail of a user, whose name may lack the domain ("DOM\name"); "" if none.</summary>
    Private Shared Function Adresse(ByVal name As String) As String
        If name.Length = 0 Then Return ""
        For Each user As String In DB.Config.LoadedUsers()
            If (String.Equals(user, name, StringComparison.OrdinalIgnoreCase) OrElse user.EndsWith("\" & name, StringComparison.OrdinalIgnoreCase)) _
                AndAlso DB.Config.IsSet(ConfigItem.EMail, user) Then Return DB.Config.AsString(ConfigItem.EMail, user)
        Next
        Return ""
    End Function

    ''' <summary>Sends the mail; an error is thrown to the caller.</summary>
    Friend Sub Senden()
        Dim server As String() = DB.Config.AsString(ConfigItem.smtpServer).Split(":"c)
        Using client As New Net.Mail.SmtpClient(server(0), If(server.Length > 1, CInt(server(1)), 25))
            client.EnableSsl = DB.Config.AsBoolean(ConfigItem.UseSSL)
            Dim user As String = DB.Config.AsString(ConfigItem.smtpUser)
            If user.Length > 0 Then client.Credentials = New Net.NetworkCredential(user, DB.Config.AsString(ConfigItem.smtpPasswort))
            Using mail As New Net.Mail.MailMessage(DB.Config.AsString(ConfigItem.EmailAbsender), tbAn.Text, tbBetreff.Text, tbText.Text)
                client.Send(mail)
            End Using
        End Using
    End Sub

    ''' <summary>A failed send is shown and the dialog stays open.</summary>
    Private Sub ButtonSenden_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSenden.Click
        Try
            Senden()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Utils.ExceptionBox("Die E-Mail konnte nicht gesendet werden.", ex)
        End Try
    End Sub
End Class
