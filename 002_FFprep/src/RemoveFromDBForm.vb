' Runs a wizard that deletes document rows from the database table Tables(0). The user builds a
' list of file paths by picking files or folders, or by collecting database paths that no longer
' exist on disk. After confirming, each path is deleted by checksum prefix, with failures
' collected for review and retry. A separate option deletes every row of the table at once. The
' path list, error list and success count are fields shared between the selection, progress and
' success pages, and the list is emptied when the wizard ends.
Imports FastFinderCommons
Imports FastFinderCommons.DLM
Imports FastFinderCommons.Utils
Imports System.IO
Imports System.Data.SqlClient
Imports FastFinderCommons.Configuration

Public Class RemoveFromDBForm
    Inherits WizardForm

    'config parameters
    Private Config As ConfigClass
    ''' <summary>
    ''' Must be set before RemoveFromDBForm_Load runs, because every caption is looked up through
    ''' it.
    ''' </summary>
    Private trans As TranslationClass
    Private _dlm As FastFinderCommons.DLM

    ''' <summary>
    ''' Path strings to remove, filled by the menu items or the purify option and emptied after a
    ''' removal pass and when Execute returns.
    ''' </summary>
    Private SelectedFiles As New ArrayList
    ''' <summary>
    ''' Time of the last count-label repaint, used by SelectedFilesChanged to repaint at most about
    ''' once per second.
    ''' </summary>
    Private LastSelectedFilesUpdate As DateTime
    ''' <summary>
    ''' FileError entries from the last removal pass; SuccessCount holds the matching number of
    ''' deletes that raised no exception.
    ''' </summary>
    Private ErrorsList As New ArrayList
    Private SuccessCount As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Forms Designer.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Captions and click handlers are set up on every call, and the wizard runs with the shared
    ''' translator.
    ''' </summary>
    Public Overloads Sub Execute( _
                         ByVal pdlm As FastFinderCommons.DLM, _
                         ByVal Config As ConfigClass)

        trans = FFPrepMain.trans
        RemoveFromDBForm_Load()

        Me.Config = Config
        _dlm = pdlm

        Try
            MyBase.Execute(trans)

        Finally
            ' Runs even if the wizard throws, so the next run starts with an empty selection.
            SelectedFiles.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Each caption comes from trans.late with a numeric key plus German text; the three radio
    ''' buttons are wired by AddHandler on Click rather than by Handles.
    ''' </summary>
    Private Sub RemoveFromDBForm_Load()
        PageSelectFiles.ToolTipText = trans.late(642, "Welche Dokumente sollen entfernt werden?")
        PageSelectFiles.Text = trans.late(641, "Dokumente auswählen")
        Label4.Text = trans.late(643, "Hier können Sie auch einzelne Dateien aus der Auswahl entfernen.")
        btnShowSelectedFiles.Text = trans.late(644, "Anzeigen...")
        lblXDateien.Text = trans.late(567, "Dateien ausgewählt")
        rbSelectedFiles.Text = trans.late(648, "Zu entfernende Dokumente auswählen")
        rbPurifyDB.Text = trans.late(649, "Im Verzeichnis gelöschte Dokumente aus der Datenbank entfernen (Datenbank bereinigen).")

        MI_SelectFiles.Text = trans.late(650, "Einzelne Dateien...")
        MI_SelectFolder.Text = trans.late(651, "Alle Dateien in Ordner...")
        MI_SelectSubfolders.Text = trans.late(652, "Alle Dateien in Ordner und Unterordner...")

        PageProgress.Text = trans.late(653, "Dokumente entfernen")
        PageProgress.ToolTipText = trans.late(654, "Dokumente werden entfernt...")

        PageSuccess.Text = trans.late(581, "Fertig")
        PageSuccess.ToolTipText = trans.late(656, "Der Vorgang ist abgeschlossen.")
        ButtonRetryErrors.Text = trans.late(657, "Fehlgeschlagene Dateien erneut versuchen")
        Label16.Text = trans.late(658, "Unter 'Fehlergründe ansehen' können Sie auch einzelne fehlgeschlagene Dateien verwerfen. ") + _
            trans.late(659, "Wenn Sie die Fehlerursachen beheben konnten, können Sie erneut versuchen diese Dateien aus der Datenbank zu entfernen.")
        ButtonSeeErrors.Text = trans.late(660, "Fehlergründe ansehen")
        Label11.Text = trans.late(661, "Dateien konnten nicht entfernt werden")
        Label14.Text = trans.late(662, "Dateien erfolgreich entfernt")

        rbCleanDB.Text = trans.late(663, "Alle Dokumente aus der Datenbank entfernen")

        Me.Text = trans.late(664, "Dokumente aus der Datenbank entfernen")

        AddHandler rbSelectedFiles.Click, AddressOf rbSelectedFiles_CheckedChanged
        AddHandler rbPurifyDB.Click, AddressOf rbPurifyDB_CheckedChanged
        AddHandler rbCleanDB.Click, AddressOf doCleanDB
    End Sub

    Private Sub AddToSelection(ByVal Filename As String)
        SelectedFiles.Add(Filename)
    End Sub

    ''' <summary>
    ''' Enables Next only while the list is non-empty. A hidden panel or ForceUpdate repaints the
    ''' whole panel; otherwise only the count label repaints, and only if the last repaint is over a
    ''' second old (last at 10:00:00.5, now 10:00:01.7: repaint; now 10:00:01.2: skip).
    ''' </summary>
    Private Sub SelectedFilesChanged(Optional ByVal ForceUpdate As Boolean = False)
        LabelSelectedFilesCount.Text = "" & SelectedFiles.Count

        If SelectedFiles.Count > 0 Then
            CanGoNext = True

            If (Not PanelSelectedFiles.Visible) Or ForceUpdate Then
                PanelSelectedFiles.Visible = True
                PanelSelectedFiles.Refresh()
            ElseIf LastSelectedFilesUpdate < Now.AddSeconds(-1) Then
                LabelSelectedFilesCount.Refresh()
                LastSelectedFilesUpdate = Now
            End If
        Else
            CanGoNext = False
            PanelSelectedFiles.Visible = False
        End If
    End Sub

    Private Sub ButtonAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub rbSelectedFiles_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Opens the selection menu just below the radio button's bottom-left corner.
        ContextMenu1.Show(rbSelectedFiles, New Point(0, rbSelectedFiles.Height))
    End Sub

    Private Sub MI_SelectFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SelectFiles.Click
        With FFPrepMain.OpenSolidEdgeFiles
            ' The shared dialog starts in the first watch folder only when no start folder is set
            ' yet.
            If .InitialDirectory.Length = 0 Then .InitialDirectory = Config.firstWatchFolder

            If .ShowDialog(Me) = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor

                Try
                    LastSelectedFilesUpdate = Now

                    Dim FileName As String
                    For Each FileName In .FileNames
                        AddToSelection(FileName)
                    Next

                Catch ex As Exception
                    ExceptionBox(trans.late(665, "Unerwarteter Ausnahmefehler beim Hinzufügen der Dateien."), ex)
                Finally
                    ' Runs after an error too, so files added before the failure still show in the
                    ' count.
                    SelectedFilesChanged(True)
                    Me.Cursor = Cursors.Default
                End Try

            End If
        End With
    End Sub

    Private Sub MI_SelectFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SelectFolder.Click
        DoSelectFolders(False)
    End Sub

    Private Sub MI_SelectSubfolders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SelectSubfolders.Click
        DoSelectFolders(True)
    End Sub

    ''' <summary>
    ''' Both folder menu items end here, differing only in the dialog text and whether subfolders
    ''' are walked.
    ''' </summary>
    Private Sub DoSelectFolders(ByVal IncludeSubFolders As Boolean)
        FFPrepMain.FolderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop
        If FFPrepMain.FolderBrowserDialog.SelectedPath.Length = 0 Then FFPrepMain.FolderBrowserDialog.SelectedPath = Config.firstWatchFolder

        If IncludeSubFolders Then
            FFPrepMain.FolderBrowserDialog.Description = trans.late(666, "Alle Solid Edge-Dateien im Ordner und seinen Unterordnern werden ausgewählt.")
        Else
            FFPrepMain.FolderBrowserDialog.Description = trans.late(667, "Alle Solid Edge-Dateien im Ordner werden ausgewählt.")
        End If

        If FFPrepMain.FolderBrowserDialog.ShowDialog = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor

            Try
                LastSelectedFilesUpdate = Now
                AddFolderToSelection(FFPrepMain.FolderBrowserDialog.SelectedPath, IncludeSubFolders)

            Catch ex As Exception
                ExceptionBox(trans.late(668, "Unerwarteter Ausnahmefehler beim Hinzufügen der Dateien."), ex)
            Finally
                SelectedFilesChanged(True)
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds every file found, with no type filter and no duplicate check, so picking the same
    ''' folder twice lists its files twice; subfolders are walked depth-first by recursion.
    ''' </summary>
    Private Sub AddFolderToSelection(ByVal Path As String, ByVal IncludeSubFolders As Boolean)
        Dim d As New DirectoryInfo(Path)
        Dim f As FileInfo

        For Each f In d.GetFiles
            AddToSelection(IO.Path.Combine(Path, f.Name))
        Next

        If IncludeSubFolders Then
            Dim s As String
            For Each s In Directory.GetDirectories(Path)
                AddFolderToSelection(s, IncludeSubFolders)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the selection from column DFN(9) of Tables(0), keeping values that are non-null,
    ''' contain no "!" and name no existing file; for example a missing "C:\a.par" is kept, while
    ''' any value containing "!" is skipped without a disk check.
    ''' </summary>
    Private Sub rbPurifyDB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        Try
            SelectedFiles.Clear()
            Dim dr As SqlDataReader = _dlm.SQLExecute("SELECT " & DFN(9) & " FROM " & Tables(0).Name, 3, "DLM_SE", Nothing)

            Try
                Do While dr.Read
                    If dr(0) IsNot DBNull.Value AndAlso Not CStr(dr(0)).Contains("!") AndAlso Not File.Exists(CStr(dr(0))) Then
                        AddToSelection(dr(0))
                    End If
                Loop
            Finally
                dr.Close()
                ' Issued after the reader is closed, whether or not reading failed.
                _dlm.SQLExecute("", 6, "DLM_SE", Nothing)
            End Try
        Catch ex As Exception
            ExceptionBox(trans.late(669, "Fehler beim Bestimmen der zu entfernenden Dateien."), ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ' Runs even when the query failed, so the panel reflects whatever was collected.
        SelectedFilesChanged(True)

        If SelectedFiles.Count = 0 Then
            MsgBox(trans.late(670, "Alle Dokumente in der Datenbank sind im Verzeichnis vorhanden."), MsgBoxStyle.Information, trans.late(671, "Alle Dokumente vorhanden"))
        End If
    End Sub

    ''' <summary>
    ''' Confirms, then deletes every row of Tables(0) in one statement without touching the
    ''' selection list; the returned row count is shown only when above zero.
    ''' </summary>
    Private Sub doCleanDB(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim deleted As Integer = 0
        Me.Cursor = Cursors.WaitCursor

        Try
            If MsgBox(String.Format(trans.late(675, "Die ausgewählten {0} Dokumente wirklich aus der Datenbank entfernen?"), ""), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, trans.late(676, "Wirklich löschen?")) = MsgBoxResult.Yes Then
                Dim q As String
                Try
                    q = "DELETE FROM " & Tables(0).Name
                    deleted = _dlm.SQLExecute(q, 1, "DLM_SE", Nothing)
                Finally
                    ' Restores the cursor before the result box appears, including when the delete
                    ' throws.
                    Me.Cursor = Cursors.Default

                    If deleted > 0 Then
                        MsgBox(deleted & " " & trans.late(662, "Dateien erfolgreich entfernt"), MsgBoxStyle.Information, trans.late(663, "Alle Dokumente aus der Datenbank entfernen"))
                    End If
                End Try
            End If
        Finally
        End Try
        SelectedFilesChanged(True)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnShowSelectedFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowSelectedFiles.Click
        Dim f As New SelectedFilesForm()
        ' The form receives the list object itself, so any entries it removes are gone here; the
        ' refresh afterwards updates the count and Next.
        f.Execute(SelectedFiles, Config)
        SelectedFilesChanged()
    End Sub

    ''' <summary>
    ''' Entering the progress page asks for confirmation with the current count; Yes runs the
    ''' removal and moves on to the success page, No returns to file selection.
    ''' </summary>
    Private Sub RemoveFromDBForm_PageActive(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage) Handles MyBase.PageActive
        If Page Is PageProgress Then
            If MsgBox(String.Format(trans.late(675, "Die ausgewählten {0} Dokumente wirklich aus der Datenbank entfernen?"), SelectedFiles.Count), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, trans.late(676, "Wirklich löschen?")) = MsgBoxResult.Yes Then
                DoRemoveFiles()
                Me(True) = PageSuccess
            Else
                Me(False) = PageSelectFiles
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the progress display before a pass and fills the success page from SuccessCount and
    ''' ErrorsList, enabling the error buttons only when something failed.
    ''' </summary>
    Private Sub RemoveFromDBForm_PreparePage(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage, ByVal IsForward As Boolean) Handles MyBase.PreparePage
        If Page Is PageSelectFiles Then
            SelectedFilesChanged()

        ElseIf Page Is PageProgress Then
            LabelFilename.Text = ""
            ProgressBar1.Value = 0

        ElseIf Page Is PageSuccess Then
            LabelSuccessFiles.Text = "" & SuccessCount
            LabelFailedFiles.Text = "" & ErrorsList.Count
            ButtonSeeErrors.Enabled = ErrorsList.Count > 0
            ButtonRetryErrors.Enabled = ErrorsList.Count > 0
        End If
    End Sub

    Protected Overrides Function GetPreviousPage() As System.Windows.Forms.Control
        ' From the success page, Back leads to file selection instead of the progress page, so the
        ' removal is not re-entered by going back.
        If Me(True) Is PageSuccess Then
            Return PageSelectFiles
        Else
            Return MyBase.GetPreviousPage()
        End If
    End Function

    ''' <summary>
    ''' Deletes each selected path in turn, counting a success when RemoveFile returns Nothing and
    ''' otherwise recording the path with its message.
    ''' </summary>
    Private Sub DoRemoveFiles()
        ProgressBar1.Maximum = SelectedFiles.Count
        Me.Cursor = Cursors.WaitCursor
        SuccessCount = 0
        ErrorsList.Clear()

        Try
            Dim FileName As String
            For Each FileName In SelectedFiles
                LabelFilename.Text = FileName
                LabelFilename.Refresh()
                ProgressBar1.Refresh()

                Dim msg As String = RemoveFile(FileName)
                If msg IsNot Nothing Then
                    ErrorsList.Add(New AddToDBForm.FileError(FileName, msg))
                Else
                    SuccessCount += 1
                End If
                ProgressBar1.Value += 1
                ' Lets the form process the cancel button between files; a cancel stops after the
                ' current file.
                Application.DoEvents()
                If CancelPressed Then Exit For
            Next
            ' Clears the list after a cancel too, so unprocessed paths are dropped rather than
            ' kept for the next pass.
            SelectedFiles.Clear()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing on success or the exception message on failure. Rows match when DFN(10)
    ''' starts with the checksum of RemoveMemberName's result: a checksum of ABC gives LIKE 'ABC%'.
    ''' A delete matching no rows still counts as success, because the affected count is not
    ''' checked.
    ''' </summary>
    Private Function RemoveFile(ByVal PathAndName As String) As String
        Dim q As String = "DELETE FROM " & Tables(0).Name & " WHERE " & DFN(10) & " LIKE '" & Checksum(RemoveMemberName(PathAndName)) & "%'"

        Try
            _dlm.SQLExecute(q, 1, "DLM_SE", Nothing)
        Catch e As Exception
            Return e.Message
        End Try
        Return Nothing
    End Function

    Private Sub ButtonSeeErrors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSeeErrors.Click
        ' The error form is opened without its retry button, because retrying is handled by
        ' ButtonRetryErrors on this page.
        Dim f As New SelectedFilesErrorsForm()
        f.ShowRetryButton = False
        f.Execute(ErrorsList, Config.firstWatchFolder, trans)
    End Sub


    ''' <summary>
    ''' Replaces the selection with the failed paths and returns to the progress page, where the
    ''' confirmation and removal pass run again for them.
    ''' </summary>
    Private Sub ButtonRetryErrors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRetryErrors.Click
        With SelectedFiles
            .Clear()

            Dim f As AddToDBForm.FileError
            For Each f In ErrorsList
                .Add(f.Filename)
            Next
        End With
        Me(True) = PageProgress
    End Sub
End Class
