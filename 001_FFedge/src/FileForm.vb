''' <summary>
''' Base dialog of CopyFilenameForm and NewRevisionForm: a folder (tbOrdner) and a file name
''' (tbFilename), joined in myPathAndName, which the callers read after OK.
''' </summary>
Friend Class FileForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelSearch As New Label With {.Location = New Point(8, 8), .Size = New Size(614, 20)}
    Friend WithEvents Label1 As New Label With {.Location = New Point(8, 36), .Size = New Size(608, 20), .Text = "Ordner:"}
    Friend WithEvents tbOrdner As New TextBox With {.Location = New Point(8, 58), .Size = New Size(614, 20)}
    ''' <summary>
    ''' The four folder buttons sit inside this panel at panel-relative positions, so moving the
    ''' panel moves them together.
    ''' </summary>
    Friend WithEvents PanelSpecials As New Panel With {.Location = New Point(8, 84), .Size = New Size(614, 124)}
    ''' <summary>
    ''' Starts disabled and is enabled only by setting OriginalFolder to a non-empty value.
    ''' </summary>
    Friend WithEvents ButtonOriginalFolder As New Button With {.Location = New Point(0, 0), .Size = New Size(88, 59), .Text = "Original Ordner", .Enabled = False}
    Friend WithEvents ButtonWorkingDir As New Button With {.Location = New Point(88, 0), .Size = New Size(88, 59), .Text = "Standard Ordner"}
    Friend WithEvents ButtonOrdnerwahl As New Button With {.Location = New Point(176, 0), .Size = New Size(88, 59), .Text = "Ordner wählen..."}
    Friend WithEvents ButtonWatchFolder As New Button With {.Location = New Point(264, 0), .Size = New Size(88, 59), .Text = "FastFinder Ordner"}
    Friend WithEvents LabelFilename As New Label With {.Location = New Point(8, 180), .Size = New Size(488, 20), .Text = "Dateiname:"}
    Friend WithEvents tbFilename As New TextBox With {.Location = New Point(8, 200), .Size = New Size(488, 20)}
    Friend WithEvents CheckBoxDefault As New CheckBox With {.Location = New Point(8, 226), .Size = New Size(400, 20), .Text = "Ordner als Standard merken"}
    ''' <summary>
    ''' Read through MarkAsInWork; MarkAsInWorkIsVisible = False both hides and unchecks it.
    ''' </summary>
    Friend WithEvents SetInWork As New CheckBox With {.Location = New Point(8, 420), .Size = New Size(360, 20), .Text = "Als 'in Bearbeitung' markieren"}
    ''' <summary>
    ''' Cancel closes on its own through its DialogResult, while OK has none and closes only when
    ''' ButtonOK_Click sets the result after its checks.
    ''' </summary>
    Friend WithEvents ButtonCancel As New Button With {.Location = New Point(376, 417), .Size = New Size(120, 23), .Text = "Abbrechen", .DialogResult = DialogResult.Cancel}
    Friend WithEvents ButtonOK As New Button With {.Location = New Point(502, 417), .Size = New Size(120, 23), .Text = "OK"}

    ''' <summary>Extension with dot (".par"); chooses the configured standard folder.</summary>
    Protected myExtension As String = ""
    ''' <summary>
    ''' Written only through OriginalFolder, so the button's enabled state always follows it.
    ''' </summary>
    Private _OriginalFolder As String
    ''' <summary>With False, OK closes even when the file exists (a name is only reserved).</summary>
    Friend Property AskForOverwrite As Boolean = True

    ''' <summary>
    ''' Layout is suspended while the controls are added, so it is not recalculated once per
    ''' control.
    ''' </summary>
    Friend Sub New()
        PanelSpecials.SuspendLayout()
        SuspendLayout()
        PanelSpecials.Controls.AddRange(New Control() {ButtonOriginalFolder, ButtonWorkingDir, ButtonOrdnerwahl, ButtonWatchFolder})
        Controls.AddRange(New Control() {LabelSearch, Label1, tbOrdner, PanelSpecials, LabelFilename, tbFilename, CheckBoxDefault, SetInWork, ButtonCancel, ButtonOK})
        ClientSize = New Size(634, 452)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' Enter runs ButtonOK_Click with its overwrite check, and Esc runs Cancel.
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
        PanelSpecials.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    ''' <summary>Folder and file name joined with the system's separator; setting splits at the last "\" or "/".</summary>
    Friend Property myPathAndName As String
        Get
            ' With an empty folder the bare file name is returned, so File.Exists in
            ' ButtonOK_Click then checks it against the current directory.
            If tbOrdner.Text.Length = 0 Then Return tbFilename.Text
            ' A trailing separator of the folder is trimmed first: "C:\cad\" and "a.par" give
            ' "C:\cad\a.par".
            Return IO.Path.Combine(tbOrdner.Text.TrimEnd("\"c, "/"c), tbFilename.Text)
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            ' Example: "C:\cad\a.par" gives i = 6, folder "C:\cad" and name "a.par"; without a
            ' separator i = -1, the folder is "" and the whole value is the name.
            Dim i As Integer = value.LastIndexOfAny({"\"c, "/"c})
            tbOrdner.Text = If(i < 0, "", value.Substring(0, i))
            tbFilename.Text = value.Substring(i + 1)
        End Set
    End Property

    ''' <summary>Folder the document came from; Nothing disables its button.</summary>
    Friend Property OriginalFolder As String
        Get
            Return _OriginalFolder
        End Get
        Set(ByVal value As String)
            _OriginalFolder = value
            ' Nothing and "" both disable the button.
            ButtonOriginalFolder.Enabled = Not String.IsNullOrEmpty(value)
        End Set
    End Property

    Friend ReadOnly Property MarkAsInWork As Boolean
        Get
            Return SetInWork.Checked
        End Get
    End Property

    Friend WriteOnly Property MarkAsInWorkIsVisible As Boolean
        Set(ByVal value As Boolean)
            SetInWork.Visible = value
            ' Unchecking when hidden keeps MarkAsInWork False for dialogs that do not offer it.
            If Not value Then SetInWork.Checked = False
        End Set
    End Property

    ''' <summary>The configured folder for the file type: drafts, assemblies/welds, else parts.</summary>
    Private Function StandardOrdner() As FastFinderCommons.Configuration.ConfigItem
        ' A typed extension wins over myExtension: "x.PWD" gives OrdnerBaugruppen even when
        ' myExtension is ".par"; with neither extension the default is OrdnerTeile.
        Dim ext As String = IO.Path.GetExtension(tbFilename.Text)
        If ext.Length = 0 Then ext = myExtension
        Select Case ext.ToLower
            Case ".dft" : Return FastFinderCommons.Configuration.ConfigItem.OrdnerZeichnungen
            Case ".asm", ".pwd" : Return FastFinderCommons.Configuration.ConfigItem.OrdnerBaugruppen
            Case Else : Return FastFinderCommons.Configuration.ConfigItem.OrdnerTeile
        End Select
    End Function

    Private Sub ButtonOriginalFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOriginalFolder.Click
        tbOrdner.Text = OriginalFolder
    End Sub

    Private Sub ButtonWorkingDir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonWorkingDir.Click
        ' Uses the extension at click time, so changing the file name's extension changes which
        ' standard folder this button fills in.
        tbOrdner.Text = DB.Config.AsString(StandardOrdner())
    End Sub

    Private Sub ButtonWatchFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonWatchFolder.Click
        ' Puts in the watch folder that Config.firstWatchFolder returns.
        tbOrdner.Text = DB.Config.firstWatchFolder
    End Sub

    Private Sub ButtonOrdnerwahl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOrdnerwahl.Click
        ' The browser opens at the folder currently typed.
        Using dlg As New FolderBrowserDialog With {.SelectedPath = tbOrdner.Text}
            If dlg.ShowDialog(Me) = DialogResult.OK Then tbOrdner.Text = dlg.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' An existing file is only overwritten after a Yes. A checked CheckBoxDefault stores the folder
    ''' as the user's standard folder for the file type.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' Answering No leaves the dialog open and stores no standard folder; with AskForOverwrite
        ' False an existing file passes unasked.
        If AskForOverwrite AndAlso IO.File.Exists(myPathAndName) AndAlso
            MsgBox(String.Format("Die Datei {0} existiert bereits. Soll sie überschrieben werden?", myPathAndName),
                   MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) <> MsgBoxResult.Yes Then Exit Sub
        If CheckBoxDefault.Checked Then
            ' The key again comes from StandardOrdner, so the folder is stored for the file type
            ' of the name as it stands on OK.
            DB.Config.AsString(StandardOrdner()) = tbOrdner.Text
            ' Saved at once, so the new standard folder persists even if the caller then fails.
            DB.Config.Save(DB.GlobalDLM)
        End If
        ' Setting DialogResult closes the modal dialog, after which callers read myPathAndName.
        DialogResult = DialogResult.OK
    End Sub
End Class
