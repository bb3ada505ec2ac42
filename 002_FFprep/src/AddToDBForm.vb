' Runs a wizard that collects files, checks them against the configured watched folders and
' inserts a database record for each one. Execute loads the configuration, sets the texts and
' builds the paired watchedFolders/replaceFolders arrays, then hands control to the base wizard.
' The select page fills SelectedFilesList and SelectedFilesErrorList through AddToSelection, which
' can first copy or move outside files into a target folder. Activating the progress page runs
' StartAddFiles, which sends each path through TryAddFileToDB to AddSldEdgeDoks (Solid Edge types)
' or AddDok (other types) and sorts the outcomes into AddedFiles and AddErrorFiles for the success
' page. AddSldEdgeDoks and GetProp share oPropSets and CustomProperties as per-document state, so
' both must be reset before each document is read.
Option Strict On
Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports Scripting

''' <summary>
''' Keeps the selection lists, the last chosen import target and method, and the results of the last
''' run as form fields, so they carry over between wizard pages and between retries.
''' </summary>
Public Class AddToDBForm
    Inherits WizardForm

    ''' <summary>
    ''' Filled by Execute through Load(""); every watched-folder and extension check reads its
    ''' values from here.
    ''' </summary>
    Private Config As New ConfigClass
    Private trans As TranslationClass
    ''' <summary>
    ''' watchedFolders and replaceFolders always have the same length: entry i of replaceFolders is
    ''' the other spelling (UNC or mapped drive) of watched folder i, and InsertLinksInDB uses the
    ''' pair to rewrite link paths into the configured form.
    ''' </summary>
    Private watchedFolders() As String
    Private replaceFolders() As String
    ''' <summary>
    ''' Set by Execute; all SQL runs through it, and parameters pile up on it through SQLParam until
    ''' the next CreateInsertCommandText/SQLExecute pair uses them.
    ''' </summary>
    Private _dlm As DLM

    ''' <summary>
    ''' Has no Handles clause; Execute calls it after trans is set and the configuration is loaded.
    ''' Each late call takes a numeric text id and a German fallback text, and the watch-folder hint
    ''' shows the raw semicolon-separated folder list.
    ''' </summary>
    Private Sub AddToDBForm_Load()
        Label5.Text = trans.late(564, "Hier können Sie die Fehlergründe sehen, und erneut versuchen die Dateien hinzuzufügen")
        ButtonShowSelectionErrors.Text = trans.late(75, "Anzeigen") & "..."
        Label4.Text = trans.late(565, "Hier können Sie auch einzelne Dateien aus der Auswahl entfernen.")
        btnShowSelectedFiles.Text = trans.late(75, "Anzeigen") & "..."
        Label3.Text = trans.late(566, "Dateien können nicht hinzugefügt werden")
        Label2.Text = trans.late(567, "Dateien ausgewählt")
        ButtonAddFiles.Text = trans.late(568, "Dateien auswählen...")
        Label1.Text = trans.late(569, "Sie können entweder einzelne Dateien auswählen, oder einen Ordner angeben, " & _
            "aus welchem dann alle Dateien ausgewählt werden.")
        Label12.Text = trans.late(570, "Auf der nächsten Seite erhalten Sie abschließend eine Übersicht über die " & _
            "Fehlerursachen.")
        Label8.Text = trans.late(571, "Dateien konnten nicht hinzugefügt werden.")
        Label10.Text = trans.late(572, "Dateien hinzugefügt")
        Label9.Text = trans.late(573, "Verbleibende Zeit:")
        Label7.Text = trans.late(26, "Datei") & ":"
        ButtonRetryErrors.Text = trans.late(574, "Fehlgeschlagene Dateien erneut versuchen")
        ButtonSeeErrors.Text = trans.late(575, "Fehlergründe ansehen")
        Label11.Text = trans.late(576, "Dateien konnten nicht hinzugefügt werden.")
        Label14.Text = trans.late(577, "Dateien erfolgreich hinzugefügt")
        PageSelectFiles.Text = trans.late(568, "Dateien auswählen...")
        PageProgress.Text = trans.late(579, "Fortschritt")
        PageSuccess.Text = trans.late(581, "Fertig")
        MI_SelectFiles.Text = trans.late(583, "Einzelne Dateien...")
        MI_SelectFolder.Text = trans.late(584, "Alle Dateien in Ordner...")
        MI_SelectSubfolders.Text = trans.late(585, "Alle Dateien in Ordner und Unterordner...")
        Me.Text = trans.late(586, "Dateien zur Datenbank hinzufügen")
        LabelWatchFolder.Text = String.Format(trans.late(563, "Hinweis: Alle Dateien müssen unterhalb des " & _
                "überwachten Verzeichnisses {0} liegen."), Config.AsString(ConfigItem.WatchedFolderList, Nothing))
        PageSelectFiles.ToolTipText = trans.late(578, "Welche Dateien sollen hinzugefügt werden?")
        PageProgress.ToolTipText = trans.late(580, "Die ausgewählten Dateien werden nun zur Datenbank hinzugefügt.")
        PageSuccess.ToolTipText = trans.late(582, "Der Vorgang ist abgeschlossen.")
        Label16.Text = trans.late(658, "Unter 'Fehlergründe ansehen' können Sie auch einzelne fehlgeschlagene Dateien verwerfen. ") & _
            trans.late(659, "Wenn Sie die Fehlerursachen beheben konnten, können Sie diese Dateien erneut versuchen.")
    End Sub

    ''' <summary>
    ''' SelectedFilesList holds plain path strings waiting to be added; SelectedFilesErrorList holds
    ''' FileError entries for selections that were refused.
    ''' </summary>
    Dim SelectedFilesList As New ArrayList
    Dim SelectedFilesErrorList As New ArrayList
    ''' <summary>
    ''' The last import target and method are kept so that retrying selection errors reuses them; a
    ''' Nothing target means files outside the watched folders are refused instead of imported.
    ''' </summary>
    Dim TargetPathForImport As String
    Dim ImportMethod As IMethod
    ''' <summary>
    ''' Time of the last label refresh, used by SelectedFilesChanged to throttle updates during long
    ''' selections.
    ''' </summary>
    Dim SelectionLastRefresh As DateTime
    Private Sub ButtonAddFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddFiles.Click
        ' Opens the menu directly below the button (y offset equals the button height), offering
        ' single files, one folder, or a folder with its subfolders.
        ContextMenu1.Show(ButtonAddFiles, New Point(0, ButtonAddFiles.Height))
    End Sub

    ''' <summary>
    ''' With ForceRefresh False the update is skipped when the last one was less than a second ago,
    ''' so a folder of 1000 files refreshes the labels about once per second rather than 1000 times.
    ''' Batch callers set SelectionLastRefresh before starting and end with a forced call so the
    ''' final counts always appear.
    ''' </summary>
    Private Sub SelectedFilesChanged(Optional ByVal ForceRefresh As Boolean = True)
        'Nur 1-mal pro Sekunde refreshen
        If Not ForceRefresh AndAlso SelectionLastRefresh >= Now.AddSeconds(-1) Then Return
        SelectionLastRefresh = Now
        'Die Auswahl wurde verändert, daher update der Oberfläche
        CanGoNext = (SelectedFilesList.Count > 0)
        btnShowSelectedFiles.Enabled = (SelectedFilesList.Count > 0)
        ButtonShowSelectionErrors.Enabled = (SelectedFilesErrorList.Count > 0)
        LabelSelectedFiles.Text = SelectedFilesList.Count.ToString()
        LabelNotSelectedFiles.Text = SelectedFilesErrorList.Count.ToString()
        LabelSelectedFiles.Refresh()
        LabelNotSelectedFiles.Refresh()
    End Sub

    ''' <summary>
    ''' Pairs a path with a translated or exception message; used both for refused selections and
    ''' for files that failed on insert.
    ''' </summary>
    Friend Structure FileError
        Public ReadOnly Filename As String
        Public ReadOnly Message As String
        Public Sub New(ByVal Filename As String, ByVal Message As String)
            Me.Filename = Filename
            Me.Message = Message
        End Sub
    End Structure

    ''' <summary>
    ''' StartAddFiles always stores Guid.Empty here, so DokId carries no record id.
    ''' </summary>
    Friend Structure FileSuccess
        Public ReadOnly Filename As String
        Public ReadOnly DokId As Guid
        Public Sub New(ByVal Filename As String, ByVal DokID As Guid)
            Me.Filename = Filename
            Me.DokId = DokID
        End Sub
    End Structure
    ''' <summary>
    ''' Results of the last progress run; StartAddFiles clears both only after the revision manager
    ''' object exists.
    ''' </summary>
    Dim AddErrorFiles As New ArrayList
    Dim AddedFiles As New ArrayList
    ''' <summary>
    ''' Built lazily by GetProp from the property set SEPropertySetNames(0); entries that a field
    ''' consumes are removed, and the rest become one row each in Tables(1). Nothing means it has
    ''' not been built for the current document yet.
    ''' </summary>
    Dim CustomProperties As Dictionary(Of String, SEFileProperty) = Nothing
    ''' <summary>
    ''' Opened lazily by GetProp on the first property read; setting it to Nothing forces the next
    ''' read to open the current document.
    ''' </summary>
    Dim oPropSets As SolidEdgeFileProperties.PropertySets = Nothing

    ''' <summary>
    ''' ID holds the cBenType code whose cBenTypes entry matched the .NET type of Value.
    ''' </summary>
    Public Structure SEFileProperty
        Public Name As String
        Public Value As Object
        Public ID As Integer
    End Structure

    ''' <summary>
    ''' The order of steps matters: trans must be set before AddToDBForm_Load runs, and the
    ''' watched-folder list is read only after Config.Load.
    ''' </summary>
    Public Overloads Function Execute(ByVal pdlm As DLM) As Boolean
        Me._dlm = pdlm
        Me.trans = FFprep.FFPrepMain.trans

        ' The configuration is loaded first, because the load step shows the watched folder.
        Config.Load("")
        AddToDBForm_Load()
        Dim ConfId1 As String = Config.AsString(ConfigItem.WatchedFolderList, Nothing)
        ' Splitting twice yields two separate arrays of equal length; replaceFolders is then
        ' overwritten entry by entry. For "\\srv\share\cad;Z:\data", entry 0 becomes the mapped
        ' drive path for the share (if a drive maps it) and entry 1 the share path of Z: (if Z: is
        ' a mapped network drive); otherwise an entry stays unchanged.
        watchedFolders = ConfId1.Split(";"c)
        replaceFolders = ConfId1.Split(";"c)
        For i = 0 To watchedFolders.Length - 1
            If unc.isUNC(watchedFolders(i)) Then
                replaceFolders(i) = unc.toLocal(watchedFolders(i))
            Else
                replaceFolders(i) = unc.toUNC(watchedFolders(i))
            End If
        Next
        ' The result of the base wizard run becomes the result of this call.
        Return MyBase.Execute(trans)
    End Function

    ''' <summary>
    ''' Back always returns to the file selection page, whichever page is current.
    ''' </summary>
    Protected Overrides Function GetPreviousPage() As System.Windows.Forms.Control
        Return PageSelectFiles
    End Function

    Private Sub btnShowSelectedFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowSelectedFiles.Click
        ' The list object itself is handed to the form, and afterwards a forced refresh shows the
        ' current counts.
        Dim frm As New SelectedFilesForm
        frm.Execute(SelectedFilesList, Config)
        SelectedFilesChanged()
    End Sub

    Private Sub ButtonShowSelectionErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonShowSelectionErrors.Click
        Dim frm As New SelectedFilesErrorsForm
        ' The form returns Nothing when nothing is to be retried; otherwise each returned path
        ' goes through AddToSelection again with the last target path and method.
        Dim Selection As ArrayList = frm.Execute(SelectedFilesErrorList, _
                Config.firstWatchFolder(), trans)
        If Not Selection Is Nothing Then
            Cursor = Cursors.WaitCursor
            Try
                ' Setting the refresh time first makes the throttled refreshes inside the loop
                ' skip their first second; the forced call at the end shows the final counts.
                SelectionLastRefresh = Now
                For Each f As String In Selection
                    AddToSelection(f, TargetPathForImport, ImportMethod)
                Next
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(587, "Unerwarteter Ausnahmefehler beim Hinzufügen der Dateien."), ex)
            Finally
                Cursor = Cursors.Default
            End Try
        End If
        SelectedFilesChanged()
    End Sub

    ''' <summary>
    ''' The whole insert runs synchronously inside this handler on the UI thread; StartAddFiles
    ''' pumps messages with DoEvents so the cancel state can change. Afterwards PreviewsCreatedCount
    ''' is reset to -1 and PageSuccess is handed to IsFinished.
    ''' </summary>
    Private Sub AddToDBForm_PageActive(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage) Handles MyBase.PageActive
        'Die ausgewählten Dateien in die Datenbank einfügen
        If Not Page Is PageProgress Then Return
        PageProgress.Refresh()
        StartAddFiles()
        PreviewsCreatedCount = -1
        IsFinished = PageSuccess
    End Sub

    ''' <summary>
    ''' The progress page starts with empty labels and both navigation buttons disabled, so the user
    ''' cannot leave the page while StartAddFiles runs.
    ''' </summary>
    Private Sub AddToDBForm_PreparePage(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage, ByVal IsForward As Boolean) Handles MyBase.PreparePage
        If Page Is PageSelectFiles Then
            SelectedFilesChanged()
        ElseIf Page Is PageProgress Then
            LabelFileName.Text = ""
            LabelTimeRemaining.Text = ""
            LabelAddedFiles.Text = ""
            LabelNotAddedFiles.Text = ""
            CanGoNext = False
            CanGoPrevious = False
        ElseIf Page Is PageSuccess Then
            AddedFilesChanged()
        End If
    End Sub

    ''' <summary>
    ''' Copy leaves the source file in place; Move removes it after it is placed in the target
    ''' folder (see ImportFile).
    ''' </summary>
    Private Enum IMethod As Integer
        Copy = 0
        Move = 1
    End Enum

    Private Sub MI_SelectFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SelectFiles.Click
        ' The open dialog is shared through FFPrepMain and keeps its InitialDirectory between
        ' uses, so the first watched folder is set only the first time.
        With FFPrepMain.OpenSolidEdgeFiles
            .Title = trans.late(568, "Dateien auswählen...")
            If .InitialDirectory.Length = 0 Then .InitialDirectory = Config.firstWatchFolder()
            If .ShowDialog(Me) = DialogResult.OK Then
                Cursor = Cursors.WaitCursor
                Try
                    SelectionLastRefresh = Now
                    ' Target and method are reset for each batch, so the user is asked at most
                    ' once per batch, at the first file outside the watched folders. Choosing
                    ' Cancel stops the loop, and files handled before that stay selected.
                    TargetPathForImport = Nothing
                    ImportMethod = IMethod.Copy
                    For Each s As String In .FileNames
                        If Not isWatched(s, Config.AsString(ConfigItem.WatchedFolderList, Nothing)) Then
                            If TargetPathForImport Is Nothing Then
                                ' If Copy or Move is chosen but the folder dialog is cancelled,
                                ' the call still returns True with the target still Nothing: that
                                ' file is refused as outside, and the next outside file asks
                                ' again.
                                If Not AskForImportPathAndMethod(TargetPathForImport, ImportMethod) Then Exit For
                            End If
                        End If
                        AddToSelection(s, TargetPathForImport, ImportMethod)
                    Next
                Catch ex As Exception
                    Utils.ExceptionBox(trans.late(587, "Unerwarteter Ausnahmefehler beim Hinzufügen der Dateien."), ex)
                Finally
                    SelectedFilesChanged()
                    Cursor = Cursors.Default
                End Try
            End If
        End With
    End Sub

    Private Sub MI_SelectFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SelectFolder.Click
        DoSelectFolders(False)
    End Sub

    Private Sub MI_SelectSubfolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SelectSubfolders.Click
        DoSelectFolders(True)
    End Sub
    ''' <summary>
    ''' The watched check looks only at the chosen folder, so one answer applies to every file found
    ''' below it.
    ''' </summary>
    Private Sub DoSelectFolders(ByVal IncludeSubFolders As Boolean)
        FFPrepMain.FolderBrowserDialog.RootFolder = System.Environment.SpecialFolder.Desktop
        ' SelectedPath is kept by the shared dialog, so the first watched folder is preselected
        ' only when nothing was chosen before.
        If FFPrepMain.FolderBrowserDialog.SelectedPath.Length = 0 Then FFPrepMain.FolderBrowserDialog.SelectedPath = Config.firstWatchFolder()
        If IncludeSubFolders Then
            FFPrepMain.FolderBrowserDialog.Description = trans.late(588, "Alle Solid Edge-Dateien im Ordner und seinen Unterordnern werden ausgewählt.")
        Else
            FFPrepMain.FolderBrowserDialog.Description = trans.late(589, "Alle Solid Edge-Dateien im Ordner werden ausgewählt.")
        End If
        If FFPrepMain.FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            Try
                TargetPathForImport = Nothing
                ImportMethod = IMethod.Copy
                SelectionLastRefresh = Now
                Dim FoldersSelected As String
                FoldersSelected = FFPrepMain.FolderBrowserDialog.SelectedPath
                If Not isWatched(FoldersSelected, Config.AsString(ConfigItem.WatchedFolderList, Nothing)) Then
                    ' Returning here still runs the Finally block, so the counts are refreshed and
                    ' the cursor restored.
                    If Not AskForImportPathAndMethod(TargetPathForImport, ImportMethod) Then Return
                End If
                AddFolderToSelection(FoldersSelected, IncludeSubFolders, TargetPathForImport, ImportMethod)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(587, "Unerwarteter Ausnahmefehler beim Hinzufügen der Dateien."), ex)
            Finally
                SelectedFilesChanged()
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Yes maps to Copy and No to Move; Cancel or closing the box returns False and leaves both
    ''' ByRef values untouched. The parameters share their names with the form fields, and callers
    ''' pass those fields, so the fields are the ones written.
    ''' </summary>
    Private Function AskForImportPathAndMethod(ByRef TargetPathForImport As String, ByRef ImportMethod As IMethod) As Boolean
        Dim SelectAction As DialogResult = MessageBox.Show(trans.late(590, "Kopieren = Ja, Verschieben = Nein, sonst Abbruch"), trans.late(591, "Auswahl Aktion für Dateien"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        If SelectAction = DialogResult.Yes Then
            ImportMethod = IMethod.Copy
        ElseIf SelectAction = DialogResult.No Then
            ImportMethod = IMethod.Move
        Else
            Return False
        End If

        Dim dlgTargetPath As New FolderBrowserDialog
        dlgTargetPath.Description = trans.late(592, "Bitte jetzt den Zielordner auswählen!")
        dlgTargetPath.RootFolder = System.Environment.SpecialFolder.Desktop
        dlgTargetPath.SelectedPath = Config.firstWatchFolder()
        ' The target changes only on OK; on a cancelled dialog it keeps its old value (Nothing at
        ' the start of a batch) while the method still changes.
        If dlgTargetPath.ShowDialog() = DialogResult.OK Then TargetPathForImport = dlgTargetPath.SelectedPath
        dlgTargetPath.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' The extension check ignores case, and names whose file part starts with "~" are refused:
    ''' "C:\x\~tmp.par" gives False while "C:\x\A.PAR" gives True.
    ''' </summary>
    Public Shared Function IsSolidEdgeFile(ByVal Filename As String) As Boolean
        Select Case IO.Path.GetExtension(Filename).ToLower()
            Case ".par", ".psm", ".pwd", ".asm", ".dft"
                If IO.Path.GetFileName(Filename).StartsWith("~") Then Return False Else Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Expects a bare file name, because the "~" check looks at the start of the whole string. The
    ''' five Solid Edge extensions always pass; other extensions pass when the matching search
    ''' switch is on and the extension text occurs anywhere in that list string. Example:
    ''' DoSearchDocs on with OfficeExtensions "doc;xls" lets "a.XLS" through as "xls".
    ''' </summary>
    Public Shared Function IsFileToAdd(ByVal FileName As String, ByVal config As ConfigClass) As Boolean
        If FileName.StartsWith("~") Then Return False
        Dim ext As String = IO.Path.GetExtension(FileName).ToLower()
        ' A name without an extension gives an empty string here and is refused before
        ' Substring(1) could fail.
        If ext.Length = 0 Then Return False
        ext = ext.Substring(1)
        Select Case ext
            Case "par", "psm", "pwd", "asm", "dft"
                Return True
            Case Else
                If (config.AsBoolean(ConfigItem.DoSearchDocs, Nothing) And config.AsString(ConfigItem.OfficeExtensions, Nothing).ToLower.Contains(ext)) _
                      Or (config.AsBoolean(ConfigItem.DoSearchImages, Nothing) And config.AsString(ConfigItem.GraphExtensions, Nothing).ToLower.Contains(ext)) _
                      Or (config.AsBoolean(ConfigItem.DoSearchOthers, Nothing) And config.AsString(ConfigItem.PDFExtensions, Nothing).ToLower.Contains(ext)) _
                Then Return True
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Adds the matching files of this folder first, then pumps messages and stops on cancel before
    ''' descending, so cancel takes effect only between folders. For subfolders the target tree is
    ''' built in parallel: with Path "D:\in", target "W:\cad" and subfolder "D:\in\sub",
    ''' "W:\cad\sub" is created and used as the target for that recursion.
    ''' </summary>
    Private Sub AddFolderToSelection(ByVal Path As String, ByVal IncludeSubFolders As Boolean, ByVal TargetPathForImport As String, ByVal ImportMethod As IMethod)
        Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(Path)
        For Each f As IO.FileInfo In dirInfo.GetFiles()
            If IsFileToAdd(f.Name, Config) Then AddToSelection(IO.Path.Combine(Path, f.Name), TargetPathForImport, ImportMethod)
        Next
        Application.DoEvents()
        If CancelPressed Then
            Exit Sub
        End If
        If IncludeSubFolders Then
            For Each subdir As String In IO.Directory.GetDirectories(Path)
                Dim AccordingTargetFolder As String = Nothing
                ' With no target the recursion passes Nothing down, so files outside the watched
                ' folders in subfolders are refused instead of imported.
                If Not TargetPathForImport Is Nothing Then
                    AccordingTargetFolder = IO.Path.Combine(TargetPathForImport, IO.Path.GetFileName(subdir))
                    IO.Directory.CreateDirectory(AccordingTargetFolder)
                End If
                AddFolderToSelection(subdir, IncludeSubFolders, AccordingTargetFolder, ImportMethod)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Places the file directly in the target folder under its own name and returns the new path.
    ''' Any existing file and its .cfg sibling at the target are deleted first so File.Copy and
    ''' File.Move do not fail on an existing file, and an .asm carries its .cfg along:
    ''' "D:\a\top.asm" into "W:\cad" gives "W:\cad\top.asm" plus "W:\cad\top.cfg".
    ''' </summary>
    Private Function ImportFile(ByVal Filename As String, ByVal TargetPathForImport As String, ByVal ImportMethod As IMethod) As String
        Dim NewFileName As String = IO.Path.Combine(TargetPathForImport, IO.Path.GetFileName(Filename))
        Select Case ImportMethod
            Case IMethod.Copy
                IO.File.Delete(NewFileName)
                IO.File.Delete(IO.Path.ChangeExtension(NewFileName, ".cfg"))
                IO.File.Copy(Filename, NewFileName)
                If Filename.ToLower().EndsWith(".asm") Then IO.File.Copy(IO.Path.ChangeExtension(Filename, ".cfg"), IO.Path.ChangeExtension(NewFileName, ".cfg"))
            Case IMethod.Move
                IO.File.Delete(NewFileName)
                IO.File.Delete(IO.Path.ChangeExtension(NewFileName, ".cfg"))
                IO.File.Move(Filename, NewFileName)
                If Filename.ToLower().EndsWith(".asm") Then IO.File.Move(IO.Path.ChangeExtension(Filename, ".cfg"), IO.Path.ChangeExtension(NewFileName, ".cfg"))
        End Select
        Return NewFileName
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: existence, then watched folder, then file type. Every outcome
    ''' ends as either a selected path or a FileError, and any exception, including one from the
    ''' import, is stored with its message instead of being thrown.
    ''' </summary>
    Private Sub AddToSelection(ByVal PathAndName As String, ByVal TargetPathForImport As String, ByVal ImportMethod As IMethod)
        Try
            If Not IO.File.Exists(PathAndName) Then
                ' A missing path longer than 260 characters gets its own message, since such a
                ' path is reported as not existing.
                If PathAndName.Length > 260 Then
                    SelectedFilesErrorList.Add(New FileError(PathAndName, trans.late(1050, "Maximal 260 Zeichen für Pfad und Name")))
                Else
                    SelectedFilesErrorList.Add(New FileError(PathAndName, trans.late(593, "Datei existiert nicht")))
                End If
            ElseIf Not isWatched(PathAndName, Config.AsString(ConfigItem.WatchedFolderList, Nothing)) Then
                If TargetPathForImport Is Nothing Then
                    SelectedFilesErrorList.Add(New FileError(PathAndName, trans.late(594, "Datei ist außerhalb des überwachten Verzeichnis")))
                Else
                    ' After the import the new path is checked again with no target, so a target
                    ' that is itself outside the watched folders ends as a refused file rather
                    ' than being imported again.
                    Dim s As String = ImportFile(PathAndName, TargetPathForImport, ImportMethod)
                    AddToSelection(s, Nothing, ImportMethod)
                End If
            ElseIf Not IsSolidEdgeFile(PathAndName) Then
                SelectedFilesList.Add(PathAndName)
            ElseIf IsFileToAdd(IO.Path.GetFileName(PathAndName), Config) Then
                SelectedFilesList.Add(PathAndName)
            End If
        Catch ex As Exception
            SelectedFilesErrorList.Add(New FileError(PathAndName, ex.Message))
        End Try
        ' Each call asks for a throttled refresh; the batch caller forces the final one.
        SelectedFilesChanged(False)
    End Sub

    ''' <summary>
    ''' Inserts every selected path and fills AddedFiles and AddErrorFiles for the success page. The
    ''' progress maximum is the file count plus one, which leaves a step for the PerformStep after
    ''' the loop.
    ''' </summary>
    Private Sub StartAddFiles()
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = SelectedFilesList.Count + 1
        Dim oRevManager As RevisionManager.Application
        Dim cStart As Date = Now
        LabelAddedFiles.Text = "0"
        LabelNotAddedFiles.Text = "0"
        LabelFileName.Text = trans.late(596, "Erstelle SolidEdge.FileProperties-Objekt...")
        LabelFileName.Refresh()
        Cursor = Cursors.AppStarting
        LabelFileName.Text = trans.late(597, "Erstelle RevisionManager.Application-Objekt...")
        LabelFileName.Refresh()
        Try
            ' If creating the revision manager fails, the method returns before the result lists
            ' are cleared.
            oRevManager = New RevisionManager.Application
        Catch ex As Exception
            MsgBox(String.Format(trans.late(598, "Das COM-Objekt 'RevisionManager.Application' konnte nicht erstellt werden. {1}Meldung:{1} {0}{1}{1} " & _
                    trans.late(599, "Möglicherweise ist Solid Edge nicht richtig installiert, oder der Revisionmanager nicht geladen. ") & _
                    trans.late(600, "Es können keine Dokumente zur Datenbank hinzugefügt werden.")), ex.Message, FastFinderCommons.Configuration.neueZeile), MsgBoxStyle.Critical, "Fataler Fehler")
            Exit Sub
        End Try
        ' From here on the run owns the revision manager object until it is quit after the loop.
        Cursor = Cursors.WaitCursor
        AddErrorFiles.Clear()
        AddedFiles.Clear()
        Try
            ' TryAddFileToDB returns Nothing on success and a message otherwise; the label and the
            ' time estimate are updated before each file, so the estimate counts only files
            ' already done.
            For Each d As String In SelectedFilesList
                LabelFileName.Text = d
                LabelTimeRemaining.Text = TimeRemainingString(cStart, ProgressBar1)
                Dim ErrString As String = TryAddFileToDB(d, oRevManager)
                If Not ErrString Is Nothing Then
                    AddErrorFiles.Add(New FileError(d, ErrString))
                    LabelNotAddedFiles.Text = AddErrorFiles.Count.ToString()
                Else
                    AddedFiles.Add(New FileSuccess(d, Guid.Empty))
                    LabelAddedFiles.Text = AddedFiles.Count.ToString()
                End If
                ProgressBar1.PerformStep()
                Refresh()
                Application.DoEvents()
                ' Cancel is checked once after each file; on cancel the remaining files are not
                ' tried.
                If CancelPressed Then
                    Exit For
                End If
            Next
            ' The whole selection is cleared after the loop, including files not tried because of
            ' a cancel.
            SelectedFilesList.Clear()
            ' Quit, dropping the reference and forcing a collection with pending finalizers lets
            ' the COM object be released before the wizard moves on.
            oRevManager.Quit()
            oRevManager = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Finally
            ' The change time is set whenever at least one file was added, even if the loop ended
            ' with an exception; failures while setting it are swallowed.
            Try
                If AddedFiles.Count > 0 Then
                    Me._dlm.LastDBChange = Now
                End If
            Catch ex As Exception
            End Try
            Cursor = Cursors.Default
        End Try
        ' If an exception leaves the loop it propagates after the Finally block, and these final
        ' updates are skipped.
        ProgressBar1.PerformStep()
        LabelTimeRemaining.Text = ""
        LabelTimeRemaining.Invalidate()
    End Sub
    ''' <summary>
    ''' Extrapolates from elapsed time and progress: remaining = elapsed × (Maximum / Value − 1).
    ''' With Maximum 101, Value 25 and 50 s elapsed this gives 50 × 3.04 = 152 s, shown as 2 minutes
    ''' 32 seconds. A Value of 0 returns an empty string, which also avoids dividing by zero.
    ''' </summary>
    Public Function TimeRemainingString(ByVal StartTime As Date, ByVal ProgressBar As ProgressBar) As String
        If ProgressBar.Value = 0 Then Return ""
        Dim ts As New TimeSpan(CLng(Now.Subtract(StartTime).Ticks * (CDbl(ProgressBar.Maximum) / CDbl(ProgressBar.Value) - 1)))
        Return TimeSpanToString(ts)
    End Function
    ''' <summary>
    ''' Shows only the two largest units: 1 day 3 hours 5 minutes shows days and hours, and anything
    ''' under a minute shows only seconds.
    ''' </summary>
    Public Function TimeSpanToString(ByVal T As TimeSpan) As String
        If T.Days > 0 Then
            Return String.Format(trans.late(601, "{0} Tage {1} Stunden"), T.Days, T.Hours)
        ElseIf T.Hours > 0 Then
            Return String.Format(trans.late(602, "{0} Stunden {1} Minuten"), T.Hours, T.Minutes)
        ElseIf T.Minutes > 0 Then
            Return String.Format(trans.late(603, "{0} Minuten {1} Sekunden"), T.Minutes, T.Seconds)
        Else
            Return String.Format(trans.late(604, "{0} Sekunden"), T.Seconds)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing on success, otherwise a reason text. A record that is at least as new as the
    ''' file counts as a failure with its own message; an older record is deleted first and then the
    ''' file is added again. Any exception becomes a formatted message.
    ''' </summary>
    Private Function TryAddFileToDB(ByVal PathAndName As String, ByVal oRevManager As RevisionManager.Application) As String
        Try
            Dim UpToDate As Boolean
            If exitstsInDB(PathAndName, UpToDate) Then
                If UpToDate Then
                    Return trans.late(606, "Dokument existiert bereits in der Datenbank und ist auf neuestem Stand")
                Else
                    DeleteDokFromDB(PathAndName)
                End If
            End If
            If IsSolidEdgeFile(PathAndName) Then
                Return AddSldEdgeDoks(PathAndName, oRevManager)
            ElseIf IsFileToAdd(IO.Path.GetFileName(PathAndName), Config) Then
                Return AddDok(PathAndName)
            Else
                ' Reached only for files that are neither Solid Edge files nor allowed extensions;
                ' this text is not translated.
                Return "nicht hinzugefügt"
            End If
        Catch ex As Exception
            Return String.Format(trans.late(607, "Unerwarteter Ausnahmefehler: {0}"), ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row in Tables(0) for the file and, for an assembly, one more for each family
    ''' member named "base!member". For each row it fills fixed fields, property fields through
    ''' GetProp, leftover custom properties into Tables(1), and for the main document only its
    ''' links. Returns Nothing or the first exception message; rows inserted before the failure
    ''' remain.
    ''' </summary>
    Private Function AddSldEdgeDoks(ByVal BaseFileName As String, ByVal oRevManager As RevisionManager.Application) As String
        Try
            oPropSets = Nothing
            Dim oCompDoc As RevisionManager.Document
            Dim liste As New List(Of String)
            liste.Add(BaseFileName)
            If BaseFileName.ToLower.EndsWith(".asm") Then
                oPropSets = New SolidEdgeFileProperties.PropertySets
                Dim cIT As Integer
                Dim sNames As Array = Nothing
                ' If the member names cannot be read the error is swallowed and only the base
                ' assembly is added.
                Try
                    oPropSets.GetFamilyOfAssemblyMemberNames(BaseFileName, cIT, sNames)
                    If cIT > 0 Then
                        For Each filename As String In sNames
                            liste.Add(BaseFileName & "!" & filename)
                        Next
                    End If
                Catch ex As Exception
                End Try
            End If

            For Each filename As String In liste
                ' Cleared so that GetProp opens the property sets of this entry and rebuilds its
                ' custom property list, and not those of the previous one.
                oPropSets = Nothing
                CustomProperties = Nothing
                Dim dfGuid As Guid = Guid.NewGuid
                ' Clearing first keeps parameter values of the previous entry out of this insert.
                _dlm.clearSQLParams()
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(1), dfGuid)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(24), Now)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(25), _dlm.UserName)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(7), IO.Path.GetFileName(filename))
                ' The extension is taken from the base name because a member entry such as
                ' "top.asm!m1" would give ".asm!m1".
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(8), IO.Path.GetExtension(BaseFileName).ToLower())
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(9), filename)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(10), dlm.Checksum(filename))
                ' Five folder levels below the watched folder, each an empty string when absent
                ' (see getEbenenUnderWatchFolder).
                Dim ebenen() As String = getEbenenUnderWatchFolder(filename, Config.AsString(ConfigItem.WatchedFolderList, Nothing))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(57), ebenen(0))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(58), ebenen(1))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(59), ebenen(2))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(60), ebenen(3))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(61), ebenen(4))
                Dim MyFileVersion As Integer
                ' The same variable receives the created version and then the saved version; each
                ' is written to its parameter before it is overwritten.
                oRevManager.GetCreatedSEFileVersion(filename, MyFileVersion)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(29), MyFileVersion)
                oRevManager.GetSavedSEFileVersion(filename, MyFileVersion)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(30), MyFileVersion)
                Dim eAuszeichnungsStatus As RevisionManager.DocFOPStatus = RevisionManager.DocFOPStatus.FopStatusUnknown
                Dim docIsMainDoc As Boolean

                ' An entry is the main document when removing the member name leaves it unchanged;
                ' only then is it opened through the revision manager, and member entries keep
                ' FopStatusUnknown.
                docIsMainDoc = DLM.RemoveMemberName(filename).Equals(filename)
                If docIsMainDoc Then
                    oCompDoc = DirectCast(oRevManager.Open(filename), RevisionManager.Document)
                    Dim iFopStatus As Integer = oCompDoc.IsDocumentFOP(MyFileVersion)
                    eAuszeichnungsStatus = CType(MyFileVersion, RevisionManager.DocFOPStatus)
                End If
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(31), eAuszeichnungsStatus)

                Try
                    ' The first GetProp call opens the property sets for this entry; the Finally
                    ' block closes them even when a read throws.
                    For Each df As DLM.FieldSpec In dlm.Tables(0).Fields
                        If TypeOf df Is DLM.SEPropertyField Then
                            'Die Eigenschaft in die DB eintragen
                            Dim dbf As DLM.SEPropertyField = DirectCast(df, DLM.SEPropertyField)
                            Dim Value As Object = GetProp(filename, dbf)
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, Value)
                        End If
                    Next
                Finally
                    If Not oPropSets Is Nothing Then oPropSets.Close()
                End Try
                Dim Sql As String = _dlm.CreateInsertCommandText(dlm.Tables(0))
                _dlm.SQLExecute(Sql, 1, "DLM_SE", Nothing)
                ' Only properties that no field consumed are still here; each becomes one row
                ' linked by the same Guid.
                If Not CustomProperties Is Nothing AndAlso CustomProperties.Count > 0 Then
                    'Es gibt Custom-Properties, die in die DB eingetragen werden müssen
                    'Zu jeder Property gibt es einen Datensatz in Tabelle 1
                    For Each CP As KeyValuePair(Of String, SEFileProperty) In CustomProperties
                        _dlm.SQLParam(dlm.Tables(1), dlm.dfn(1), dfGuid)
                        _dlm.SQLParam(dlm.Tables(1), "Name", CP.Key)
                        'Wenn die Eigenschaft einem Typ entspricht
                        '  Value in die entsprechende Spalte, Rest null

                        For e As Integer = 0 To dlm.cBenType.Length - 1
                            If dlm.cBenType(e) = CP.Value.ID Then
                                _dlm.SQLParam(dlm.Tables(1), dlm.cBenWert(e), CP.Value.Value)
                            Else
                                _dlm.SQLParam(dlm.Tables(1), dlm.cBenWert(e), DBNull.Value)
                            End If
                        Next
                        _dlm.SQLParam(dlm.Tables(1), "Type", CP.Value.ID)
                        _dlm.SQLParam(dlm.Tables(1), dlm.dfn(24), Now)
                        Sql = _dlm.CreateInsertCommandText(dlm.Tables(1))
                        _dlm.SQLExecute(Sql, 1, "DLM_SE", Nothing)
                    Next
                End If
                If docIsMainDoc Then
                    'Assembly-, Modell- und Zeichnungsverknüpfungen hinzufügen
                    Select Case IO.Path.GetExtension(BaseFileName).ToLower()
                        Case ".asm", ".pwd" 'asm, wenn bei psm die Teile ausgelinkt sind
                            InsertLinksInDB(dlm.Tables(2), filename, dfGuid, oRevManager)
                        Case ".dft"
                            InsertLinksInDB(dlm.Tables(3), filename, dfGuid, oRevManager)
                        Case ".par", ".psm"
                            InsertLinksInDB(dlm.Tables(4), filename, dfGuid, oRevManager)
                        Case Else
                    End Select
                End If
            Next

            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reads one property value for a database field and converts it to the field's SQL type,
    ''' returning DBNull where there is no value. The custom property set is handled apart: it
    ''' builds CustomProperties once per document, and matched entries are removed so they are not
    ''' stored again as Tables(1) rows.
    ''' </summary>
    Private Function GetProp(ByVal FileName As String, ByVal df As DLM.SEPropertyField) As Object
        Dim oPs As SolidEdgeFileProperties.Properties
        If oPropSets Is Nothing Then
            oPropSets = New SolidEdgeFileProperties.PropertySets
            Debug.WriteLine(CStr(Now) & ": [AddSldEdgeDoks]" & FileName)
            oPropSets.Open(FileName, True)
        End If
        Dim sName As String = DLM.SEPropertySetNames(df.SEProperty.SetNameId)
        Dim Value As Object = Nothing
        Dim found As Boolean = False
        ' For .asm files the set SEPropertySetNames(3) is never looked up, so such fields end up
        ' with the type default or DBNull.
        If Not (sName.Equals(DLM.SEPropertySetNames(3)) And FileName.ToLower().EndsWith(".asm")) Then
            For Each oPS In oPropSets
                Dim psName As String
                ' A set whose name cannot be read is treated as unnamed and simply does not match.
                Try
                    psName = oPS.Name
                Catch ex As Exception
                    psName = ""
                End Try
                If psName.Equals(sName) Then
                    found = True
                    Exit For
                End If
            Next
        End If
        Dim PropertyID As Object = df.SEProperty.ID
        If found Then
            If sName.Equals(DLM.SEPropertySetNames(0)) Then
                If CustomProperties Is Nothing Then
                    CustomProperties = New Dictionary(Of String, SEFileProperty)
                    Dim ocps As SolidEdgeFileProperties.Properties = Nothing
                    ocps = CType(oPropSets(sName), SolidEdgeFileProperties.Properties)
                    ' Properties whose value type matches none of cBenTypes are left out; a
                    ' Nothing value makes GetType throw and that property is skipped. A repeated
                    ' name makes Add throw, which is swallowed, so the first property with that
                    ' name wins.
                    For i As Integer = 0 To ocps.Count - 1
                        Dim Eigenschaft As SolidEdgeFileProperties.Property = CType(ocps.Item(i), SolidEdgeFileProperties.Property)
                        Try
                            Dim csf As SEFileProperty
                            csf.Value = Eigenschaft.Value
                            If Not Eigenschaft.Name Is Nothing Then
                                csf.Name = Eigenschaft.Name
                                csf.Value = Eigenschaft.Value
                                For e As Integer = 0 To dlm.cBenType.Length - 1
                                    If Eigenschaft.Value.GetType() Is dlm.cBenTypes(e) Then
                                        csf.ID = dlm.cBenType(e)
                                        CustomProperties.Add(csf.Name, csf)
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' Some fields take their custom property name from the configuration rather than
                ' from the field's ID, so the property each of those fields reads can be changed
                ' without code changes.
                Dim propertyName As String = CStr(PropertyID)
                If df.FieldID = dlm.FieldIDs.BriefDokArt Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLBriefDokArt, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Ersteller Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLErsteller, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.GeaendertVon Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLAenderer, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Freigabestatus Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLFreigabestatus, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Themengebiet Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLThemengebiet, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Projektnummer Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLProjektnummer, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Projektname Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLProjektname, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Gruppe Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLGruppe, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Kunde Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLKunde, Nothing)
                ElseIf df.FieldID = dlm.FieldIDs.Kategorie Then
                    propertyName = Me.Config.AsString(ConfigItem.SQLKategorie, Nothing)
                End If

                ' A missing key leaves Value as Nothing; a found key is removed so this property
                ' is not inserted again as a Tables(1) row.
                If CustomProperties.ContainsKey(propertyName) Then
                    Dim cpfs As SEFileProperty = CustomProperties(propertyName)
                    Value = cpfs.Value
                    CustomProperties.Remove(propertyName)
                End If
            Else
                Dim os As SolidEdgeFileProperties.Property = Nothing
                oPs = CType(oPropSets(sName), SolidEdgeFileProperties.Properties)
                Try
                    ' A string ID is looked up by name and any other ID by number; a failed lookup
                    ' leaves the value empty instead of throwing.
                    If TypeOf PropertyID Is String Then
                        os = CType(oPs.Item(PropertyID), SolidEdgeFileProperties.Property)
                    Else
                        os = CType(oPs.PropertyByID(CInt(PropertyID)), SolidEdgeFileProperties.Property)
                    End If
                Catch ex As Exception
                    os = Nothing
                End Try
                If Not (IsNothing(os) OrElse IsNothing(os.Value)) Then
                    Value = os.Value
                Else
                    Value = Nothing
                End If
            End If
        End If
        ' Only a few SQL types are converted; the others pass the value through unchanged.
        Select Case df.SqlDBType
            Case SqlDbType.BigInt
            Case SqlDbType.Binary
            Case SqlDbType.Bit
                ' A missing value becomes False and any other non-Boolean goes through CBool.
                If Not TypeOf Value Is Boolean Then
                    If Value Is Nothing Then Value = False Else Value = CBool(Value)
                End If
            Case SqlDbType.Char
                'automatic
            Case SqlDbType.DateTime
                ' Non-dates and dates before 1753 become NULL, since 1753 is the lowest year SQL
                ' Server's datetime type accepts.
                If IsDate(Value) AndAlso CDate(Value).Year >= 1753 Then
                    'Datum okay
                Else
                    Value = Nothing
                End If
            Case SqlDbType.Decimal
                'automatic	
            Case SqlDbType.Float
                ' A value that cannot be converted becomes 0.0 instead of failing the file.
                If Not Value Is Nothing Then
                    Try
                        Value = CDbl(Value)
                    Catch ex As Exception
                        Value = 0.0#
                    End Try
                End If
            Case SqlDbType.Image
            Case SqlDbType.Int
                ' CInt failures are not caught here; they reach AddSldEdgeDoks and make the whole
                ' file fail with that message.
                If Not Value Is Nothing Then Value = CInt(Value)
            Case SqlDbType.Money
            Case SqlDbType.NChar 'automatic
            Case SqlDbType.NText
            Case SqlDbType.NVarChar
                'automatic
                If Not TypeOf Value Is String Then
                    If Value Is Nothing Then Value = ""
                    Value = Value.ToString
                End If
            Case SqlDbType.Real
            Case SqlDbType.SmallDateTime
            Case SqlDbType.SmallInt
            Case SqlDbType.SmallMoney
            Case SqlDbType.Text
            Case SqlDbType.Timestamp
            Case SqlDbType.TinyInt
            Case SqlDbType.Udt
            Case SqlDbType.UniqueIdentifier
            Case SqlDbType.VarBinary
            Case SqlDbType.VarChar
            Case SqlDbType.Variant
            Case SqlDbType.Xml
            Case Else
        End Select
        ' Nothing is turned into DBNull so the parameter is sent as SQL NULL.
        If Value Is Nothing Then Value = DBNull.Value
        Return Value
    End Function
    ''' <summary>
    ''' Writes one row per distinct linked document of the parent into the given table. Each link
    ''' path is first rewritten from its other spelling to the configured watched folder; then, if a
    ''' file of the same name exists in the parent's own folder, the link is pointed there. Example:
    ''' with replaceFolders(0) "\\srv\share\cad" and watchedFolders(0) "W:\cad", the link
    ''' "\\srv\share\cad\old\p.par" of "W:\cad\top.asm" becomes "W:\cad\old\p.par", and then
    ''' "W:\cad\p.par" if that file exists.
    ''' </summary>
    Private Sub InsertLinksInDB(ByVal Table As DLM.TableSpec, ByVal ParentFileName As String, ByVal docId As Guid, ByVal oRevManager As RevisionManager.Application)
        Dim oCompDoc As RevisionManager.Document
        oCompDoc = DirectCast(oRevManager.Open(ParentFileName), RevisionManager.Document)

        Dim LDocs As RevisionManager.LinkedDocuments
        Dim ToReplaceAgain As Boolean
        LDocs = DirectCast(oCompDoc.Dependencies, RevisionManager.LinkedDocuments)


        Dim liste As New Dictionary(Of String, Integer())
        Dim OriginalPath As String = IO.Path.GetDirectoryName(ParentFileName)

        For Each doc As RevisionManager.Document In LDocs
            Dim FileName As String = doc.FullName
            Dim FNToCheck As String = FileName
            ToReplaceAgain = False
            ' Only the first matching prefix is replaced; ToReplaceAgain records that the path was
            ' rewritten.
            For i As Integer = 0 To replaceFolders.Length - 1
                If FNToCheck.StartsWith(replaceFolders(i)) Then
                    FNToCheck = FNToCheck.Replace(replaceFolders(i), watchedFolders(i))
                    ToReplaceAgain = True
                    Exit For
                End If
            Next

            Dim Fop As Integer
            Dim AF = doc.IsDocumentFOP(Fop)
            Dim Filename_NoMem As String = DLM.RemoveMemberName(FNToCheck)
            Dim Name_No_Path As String = IO.Path.GetFileName(Filename_NoMem)
            Dim Name_Same_Path As String = IO.Path.Combine(OriginalPath, Name_No_Path)
            If Not Name_Same_Path.Equals(Filename_NoMem) Then
                If IO.File.Exists(Name_Same_Path) Then
                    FNToCheck = IO.Path.Combine(OriginalPath, IO.Path.GetFileName(FNToCheck))
                    ToReplaceAgain = True
                End If
            End If
            ' An .xls link whose path was rewritten gets its own record through AddDok; the result
            ' of that call is not checked.
            If FileName.ToLower().EndsWith(".xls") Then
                If ToReplaceAgain Then
                    AddDok(FNToCheck)
                End If
            End If
            ' The key is the final path and the value holds {total occurrences, FOP value}:
            ' repeated links add up their occurrences, and a differing FOP value is only logged
            ' while the first one is kept.
            Dim infos() As Integer = {0, 0}
            If liste.ContainsKey(FNToCheck) Then
                infos = liste(FNToCheck)
                liste.Remove(FNToCheck)
                infos(0) += doc.Occurrences
                If Not infos(1) = Fop Then
                    Debug.WriteLine(CStr(Now) & ": " & FNToCheck & " different FOP - Information")
                End If
                liste.Add(FNToCheck, infos)
            Else
                infos(0) = doc.Occurrences
                infos(1) = Fop
                liste.Add(FNToCheck, infos)
            End If
        Next
        For Each inf As KeyValuePair(Of String, Integer()) In liste
            Dim Sql As String = _dlm.CreateInsertCommandText(Table)
            _dlm.SQLParam(Table, dlm.dfn(1), docId)
            _dlm.SQLParam(Table, "LinkDateiname", IO.Path.GetFileName(inf.Key))
            _dlm.SQLParam(Table, "LinkPathAndName", inf.Key)
            _dlm.SQLParam(Table, dlm.dfn(10), dlm.Checksum(inf.Key))
            _dlm.SQLParam(Table, "Anzahl", inf.Value(0))
            _dlm.SQLParam(Table, "LinkTyp", inf.Value(1))
            _dlm.SQLParam(Table, dlm.dfn(24), Now)
            ' SQL errors other than 2627 propagate to AddSldEdgeDoks, which reports the whole file
            ' as failed.
            Try
                _dlm.SQLExecute(Sql, 1, "DLM_SE", Nothing)
            Catch ex As Data.SqlClient.SqlException
                If ex.Number <> 2627 Then 'Duplicate Key: Doppelte Verweise
                    Throw ex
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Finds records by the checksum of the full path. With several rows the last one read wins;
    ''' the file counts as up to date when that stored date is not earlier than the file's last
    ''' write time.
    ''' </summary>
    Private Function exitstsInDB(ByVal strFilename As String, ByRef IsUpToDate As Boolean) As Boolean
        Dim aktualisierung As DateTime
        Dim sID As Guid
        Dim sql As String = "SELECT " & dlm.dfn(24) & ", " & dlm.dfn(1) & " FROM " & dlm.Tables(0).Name & " WHERE " & dlm.dfn(10) & " = '" & dlm.Checksum(strFilename) & "'"

        Dim dr As Data.SqlClient.SqlDataReader = DirectCast(_dlm.SQLExecute(sql, 3, "DLM_SE", Nothing), Data.SqlClient.SqlDataReader)
        Try
            If dr.HasRows Then
                Do While dr.Read()
                    Dim myDate As Date = CDate(dr.Item(dlm.dfn(24)))
                    aktualisierung = myDate
                    sID = CType(dr.Item(dlm.dfn(1)), Guid)
                Loop
                Dim lwt As DateTime = System.IO.File.GetLastWriteTime(strFilename)
                IsUpToDate = aktualisierung >= lwt

                Return True
            Else
                Return False
            End If
        Finally
            dr.Close()
            _dlm.SQLExecute("", 6, "DLM_SE", Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Deletes every row whose checksum column starts with the checksum of the path with any member
    ''' name removed, with the checksum used as a LIKE prefix.
    ''' </summary>
    Private Sub DeleteDokFromDB(ByVal PathAndName As String)
        Dim sql As String = "DELETE FROM " & dlm.Tables(0).Name & " WHERE " & dlm.dfn(10) & " LIKE '" & dlm.Checksum(dlm.RemoveMemberName(PathAndName)) & "%'"

        _dlm.SQLExecute(sql, 1, "DLM_SE", Nothing)
    End Sub

    ''' <summary>
    ''' Inserts one row for a file that is not a Solid Edge file, using fixed values where Solid
    ''' Edge data would be: -1 for the version and status fields, and for property fields a default
    ''' per SQL type (empty text, 0, 0.0 or True). Date fields use the current time except the
    ''' creation and last save fields, which come from the file. Returns Nothing or the exception
    ''' message.
    ''' </summary>
    Private Function AddDok(ByVal pFileName As String) As String
        Try
            CustomProperties = Nothing
            oPropSets = Nothing
            Dim liste As New List(Of String)
            liste.Add(pFileName)
            For Each filename As String In liste
                oPropSets = Nothing
                Dim dfGuid As Guid = Guid.NewGuid
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(1), dfGuid)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(24), Now)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(25), _dlm.UserName)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(7), IO.Path.GetFileName(filename))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(8), IO.Path.GetExtension(pFileName).ToLower)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(2), IO.Path.GetFileNameWithoutExtension(filename))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(9), filename)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(10), dlm.Checksum(filename))
                Dim ebenen() As String = getEbenenUnderWatchFolder(filename, Config.AsString(ConfigItem.WatchedFolderList, Nothing))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(57), ebenen(0))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(58), ebenen(1))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(59), ebenen(2))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(60), ebenen(3))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(61), ebenen(4))
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(29), -1)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(30), -1)
                _dlm.SQLParam(dlm.Tables(0), dlm.dfn(31), -1)
                Dim fi As New System.IO.FileInfo(filename)
                For Each df As DLM.FieldSpec In DLM.Tables(0).Fields
                    ' The SEDateiart field gets no parameter here.
                    If df.FieldID = dlm.FieldIDs.SEDateiart Then
                        'Die  Dateiart nicht einfügen
                    ElseIf TypeOf df Is DLM.SEPropertyField Then
                        'Die Eigenschaft in die DB eintragen
                        Dim dbf As DLM.SEPropertyField = DirectCast(df, DLM.SEPropertyField)
                        If dbf.SqlDBType = SqlDbType.NVarChar Then
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, "")
                        ElseIf dbf.SqlDBType = SqlDbType.DateTime Then
                            Dim dt As DateTime = Now
                            If dbf.FieldID = DLM.FieldIDs.CreationDate Then dt = fi.CreationTime
                            If dbf.FieldID = DLM.FieldIDs.LastSaveDate Then dt = fi.LastWriteTime
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, dt)
                        ElseIf dbf.SqlDBType = SqlDbType.Int Then
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, 0)
                        ElseIf dbf.SqlDBType = SqlDbType.Bit Then
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, True)
                        ElseIf dbf.SqlDBType = SqlDbType.Float Then
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, 0.0)
                        Else
                            _dlm.SQLParam(dlm.Tables(0), dbf.Name, "")
                        End If
                    End If
                Next
                Dim Sql As String = _dlm.CreateInsertCommandText(dlm.Tables(0))
                _dlm.SQLExecute(Sql, 1, "DLM_SE", Nothing)
            Next

            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Set to -1 after each progress run.
    ''' </summary>
    Private PreviewsCreatedCount As Integer
    Private PreviewsErrors As ArrayList

    ''' <summary>
    ''' AddErrorFiles itself stays unchanged; the labels and buttons are refreshed after the form
    ''' closes.
    ''' </summary>
    Private Sub ButtonSeeErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSeeErrors.Click
        Dim frm As New AddedFilesErrorsForm
        Dim Selection As ArrayList = frm.Execute(AddErrorFiles, _
                Config.firstWatchFolder(), trans)
        ' The files the form hands back for another try go back to the selection page.
        If Selection IsNot Nothing Then
            SelectedFilesList.Clear()
            SelectedFilesList.AddRange(Selection)
            IsFinished = PageSelectFiles
        End If
        AddedFilesChanged()
    End Sub

    ''' <summary>
    ''' Both error buttons are enabled only when at least one file failed.
    ''' </summary>
    Private Sub AddedFilesChanged()
        LabelSuccessFiles.Text = AddedFiles.Count.ToString()
        LabelFailedFiles.Text = AddErrorFiles.Count.ToString()
        ButtonSeeErrors.Enabled = (AddErrorFiles.Count > 0)
        ButtonRetryErrors.Enabled = (AddErrorFiles.Count > 0)
    End Sub

    ''' <summary>
    ''' Replaces the selection with every failed path, without asking, and sends the wizard back to
    ''' the selection page.
    ''' </summary>
    Private Sub ButtonRetryErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRetryErrors.Click
        SelectedFilesList.Clear()
        For Each ob As AddToDBForm.FileError In AddErrorFiles
            SelectedFilesList.Add(ob.Filename)
        Next
        IsFinished = PageSelectFiles
    End Sub

    ''' <summary>
    ''' Each watched entry is trimmed and compared case-insensitively as a prefix, after converting
    ''' the path to the same form (UNC or drive) as that entry; each conversion is done at most
    ''' once. Example: with "W:\cad" configured and W: mapped to "\\srv\share",
    ''' "\\srv\share\cad\x.par" becomes "W:\cad\x.par" and matches.
    ''' </summary>
    Public Function isWatched(ByVal PathToCheck As String, ByVal configWatchFolder As String) As Boolean
        Dim WFolders() As String = configWatchFolder.Split(";"c)
        Dim watchedFolderCheckedUNC As String = Nothing
        Dim watchedFolderChecked As String = Nothing
        For Each wf As String In WFolders
            If unc.isUNC(wf) Then
                If watchedFolderCheckedUNC Is Nothing Then watchedFolderCheckedUNC = unc.toUNC(PathToCheck)
                If watchedFolderCheckedUNC.ToLower.StartsWith(wf.ToLower().Trim) Then
                    Return True
                End If
            Else
                If watchedFolderChecked Is Nothing Then watchedFolderChecked = unc.toLocal(PathToCheck)
                If watchedFolderChecked.ToLower.StartsWith(wf.ToLower().Trim) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same matching as isWatched but returns the trimmed entry that matched first, or an
    ''' empty string.
    ''' </summary>
    Public Function getWatchFolderOf(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String
        Dim WFolders() As String = configWatchFolder.Split(";"c)
        Dim watchedFolderCheckedUNC As String = Nothing
        Dim watchedFolderChecked As String = Nothing
        For Each wf As String In WFolders
            If unc.isUNC(wf) Then
                If watchedFolderCheckedUNC Is Nothing Then watchedFolderCheckedUNC = unc.toUNC(PathToCheck)
                If watchedFolderCheckedUNC.ToLower.StartsWith(wf.ToLower().Trim) Then
                    Return wf.Trim()
                End If
            Else
                If watchedFolderChecked Is Nothing Then watchedFolderChecked = unc.toLocal(PathToCheck)
                If watchedFolderChecked.ToLower.StartsWith(wf.ToLower().Trim) Then
                    Return wf.Trim()
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Returns exactly five folder names below the matching watched folder, with the file name
    ''' removed and empty strings for missing levels. Example: watched "W:\cad" and
    ''' "W:\cad\A\B\p.par" give rest "A\B\p.par", directory "A\B", result {"A","B","","",""}. A file
    ''' directly in the watched folder gives five empty strings, and levels deeper than five are
    ''' dropped.
    ''' </summary>
    Public Function getEbenenUnderWatchFolder(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String()
        Dim WFolders() As String = configWatchFolder.Split(";"c)
        Dim wfchckLCL As String = Nothing
        Dim wfchckUNC As String = Nothing
        Dim sInRest As String = ""
        For Each wf As String In WFolders
            If unc.isUNC(wf) Then
                If wfchckUNC Is Nothing Then wfchckUNC = unc.toUNC(PathToCheck)
                If wfchckUNC.ToLower.StartsWith(wf.ToLower().Trim) Then
                    sInRest = wfchckUNC.Substring(wf.Trim.Length)
                    Exit For
                End If
            Else
                If wfchckLCL Is Nothing Then wfchckLCL = unc.toLocal(PathToCheck)
                If wfchckLCL.ToLower.StartsWith(wf.ToLower().Trim) Then
                    sInRest = wfchckLCL.Substring(wf.Trim.Length)
                    Exit For
                End If
            End If
        Next
        If sInRest.StartsWith(IO.Path.DirectorySeparatorChar) Then sInRest = sInRest.Substring(1)
        sInRest = IO.Path.GetDirectoryName(sInRest)
        Dim returnString(4) As String
        returnString(0) = ""
        returnString(1) = ""
        returnString(2) = ""
        returnString(3) = ""
        returnString(4) = ""
        Dim s() As String = sInRest.Split(IO.Path.DirectorySeparatorChar)
        Dim ende As Integer = s.Length - 1
        If ende > 4 Then ende = 4
        For index As Integer = 0 To ende
            returnString(index) = s(index)
        Next
        Return returnString
    End Function
    ''' <summary>
    ''' Maps between mapped drive letters and share paths using the drive list of
    ''' Scripting.FileSystemObject.
    ''' </summary>
    Public Class unc
        Public Shared Function isUNC(ByVal Filename As String) As Boolean
            ' Any path starting with two backslashes counts as UNC.
            Return Filename.StartsWith("\\")
        End Function
        ''' <summary>
        ''' A local path on a mapped drive gets the drive prefix replaced by its share name: with Z:
        ''' mapped to "\\srv\share", "Z:\cad\p.par" becomes "\\srv\share\cad\p.par". UNC paths and
        ''' paths on no matching drive come back unchanged.
        ''' </summary>
        Public Shared Function toUNC(ByVal Filename As String) As String
            If isUNC(Filename) Then Return Filename
            Dim objFSO As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
            Dim objOutFolder As Scripting.Drive
            For Each objOutFolder In objFSO.Drives
                If (Not objOutFolder.ShareName Is Nothing) AndAlso Filename.ToLower().StartsWith(objOutFolder.Path.ToLower) Then
                    Dim restpfad As String = Filename.Substring(objOutFolder.Path.Length)
                    If restpfad.StartsWith("\") Then
                        Return objOutFolder.ShareName & restpfad
                    Else
                        Return objOutFolder.ShareName & "\" & restpfad
                    End If
                End If
            Next
            Return Filename
        End Function
        ''' <summary>
        ''' The reverse of toUNC: with Z: mapped to "\\srv\share", "\\srv\share\cad\p.par" becomes
        ''' "Z:\cad\p.par". Drives with an empty share name are skipped, and non-UNC or unmatched
        ''' paths come back unchanged.
        ''' </summary>
        Public Shared Function toLocal(ByVal Filename As String) As String
            If isUNC(Filename) Then
                Dim objFSO As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
                Dim objOutFolder As Scripting.Drive
                For Each objOutFolder In objFSO.Drives
                    If Not String.IsNullOrEmpty(objOutFolder.ShareName) AndAlso Filename.ToLower().StartsWith(objOutFolder.ShareName.ToLower()) Then
                        Dim restpfad As String = Filename.Substring(objOutFolder.ShareName.Length)
                        If restpfad.StartsWith("\") Then
                            Return objOutFolder.Path & restpfad
                        Else
                            Return objOutFolder.Path & "\" & restpfad
                        End If
                    End If
                Next
                Return Filename
            Else
                Return Filename
            End If
        End Function
    End Class
End Class
