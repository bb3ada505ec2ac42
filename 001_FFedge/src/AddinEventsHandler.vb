' Handles the add-in's menu commands inside Solid Edge. The constructor subscribes this object to
' the add-in's event connection point, and Dispose unsubscribes it. Solid Edge then calls
' OnCommandUpdateUI to enable, disable and relabel each command, and calls OnCommand to run one.
' OnCommand routes to a handler that works without an open document or to one that wraps the
' active document in an FFDocument. Most handlers show a form, change Solid Edge status or
' FFDocument fields, save, and then write the document to the database through SaveDocToDB. With
' Option Compare Text, the = and <> string comparisons in this class ignore case.
Option Compare Text

Imports FastFinderCommons

Public Class AddinEventsHandler
    Implements IDisposable, SolidEdgeFramework.ISEAddInEvents
    ''' <summary>
    ''' The connection point and the cookie returned by Advise are kept together, because Dispose
    ''' needs both to unsubscribe the same sink.
    ''' </summary>
    Dim connectionPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint
    Dim Intcookie As Integer
    ''' <summary>
    ''' OnDebug flips the debug-mode flag and sets the changed flag. OnCommandUpdateUI clears the
    ''' changed flag after it rewrites the menu text for command 15, so the label is rebuilt once
    ''' per toggle.
    ''' </summary>
    Private FehlersuchModusEingeschaltet As Boolean = False
    Private FehlersuchModusChanged As Boolean = False
    ''' <summary>
    ''' Holds the extension chosen the last time a file name was reserved, and is offered as the
    ''' preselected choice the next time. It starts as ".par".
    ''' </summary>
    Private LastExtension As String = ".par"

    ''' <summary>
    ''' Used by OnFFViewer to bring the newly started viewer process to the front.
    ''' </summary>
    Friend Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' Casts the add-in to a connection point container, looks up the event interface and registers
    ''' this object as the sink. Because of On Error Resume Next, any failure leaves connectionPoint
    ''' as Nothing and no events arrive, without an error being raised.
    ''' </summary>
    Friend Sub New(ByVal AddInInstance As SolidEdgeFramework.AddIn)
        On Error Resume Next
        Dim connectionPointContainer As System.Runtime.InteropServices.ComTypes.IConnectionPointContainer = AddInInstance
        Dim eventInterface As New System.Guid("0F539244-4816-11D2-B5AC-080036E8B802")
        connectionPointContainer.FindConnectionPoint(eventInterface, connectionPoint)
        If connectionPoint IsNot Nothing Then
            connectionPoint.Advise(Me, Intcookie)
        End If
    End Sub
    ''' <summary>
    ''' Unadvise is called with the cookie stored by the constructor. If subscription never
    ''' happened, nothing is done, and errors are swallowed.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        On Error Resume Next
        If connectionPoint IsNot Nothing Then
            connectionPoint.Unadvise(Intcookie)
        End If
    End Sub
    ''' <summary>
    ''' When the active environment is "Application", the command runs on the no-document path;
    ''' otherwise it runs on the active-document path. Any exception from either path ends here and
    ''' is shown in a critical message box, including the NotImplementedException thrown by
    ''' OnReplaceLink for unsupported document types.
    ''' </summary>
    Public Sub OnCommand(CommandID As Integer) Implements SolidEdgeFramework.ISEAddInEvents.OnCommand
        Try
            If seApp.ActiveEnvironment.Equals("Application") Then
                OnCommandWithoutDocument(CommandID)
            Else
                OnCommandWithDocument(CommandID)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, trans.late(759, "Menü FFedge"))
        Finally
            ' After every command except 6, a full collection and a wait for pending finalizers
            ' are forced, so finalizers of objects released by the handler run before control
            ' returns to Solid Edge.
            If CommandID <> 6 Then
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try
    End Sub

    Public Sub OnCommandHelp(hFrameWnd As Integer, HelpCommandID As Integer, CommandID As Integer) Implements SolidEdgeFramework.ISEAddInEvents.OnCommandHelp

    End Sub

    ''' <summary>
    ''' Called by Solid Edge for each command to decide its state. The base value is
    ''' isDataAvailable(False). Each case can only narrow it further with AndAlso, except where it
    ''' is set to False outright. The last step maps the result onto bit 1 of CommandFlags, and some
    ''' cases also change MenuItemText.
    ''' </summary>
    Public Sub OnCommandUpdateUI(CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer) Implements SolidEdgeFramework.ISEAddInEvents.OnCommandUpdateUI
        Dim enabled As Boolean = isDataAvailable(False)
        ' The configured user group is compared numerically below: 1 or more is needed for editing
        ' commands and 2 or more for review and release. A group-1 user therefore never gets
        ' command 11 enabled.
        Dim anwenderGroup As FastFinderCommons.Configuration.UserGroup = Config.AsInteger(FastFinderCommons.Configuration.ConfigItem.UserGroup, Nothing)
        Dim ffDokument As FFDocument
        Dim se As SolidEdgeFramework.SolidEdgeDocument
        Dim seStatus As SolidEdgeFramework.DocumentStatus

        ' The debug-mode label is rewritten only on the first update after a toggle. The changed
        ' flag is cleared straight away, so later updates leave the text as it is.
        If CommandID = 15 Then
            If FehlersuchModusChanged Then
                FehlersuchModusChanged = False
                If FehlersuchModusEingeschaltet Then
                    Debug.WriteLine(Now & ": ist ein")
                    MenuItemText = String.Format("{0} {1}", trans.late(1016, "Fehlersuchmodus"), trans.late(1018, "ausschalten"))
                Else
                    Debug.WriteLine(Now & ": ist aus")
                    MenuItemText = String.Format("{0} {1}", trans.late(1016, "Fehlersuchmodus"), trans.late(1017, "einschalten"))
                End If
                CommandFlags = CommandFlags Or 4
            End If
        End If
        ' The label for command 18 always shows the opposite of the current auto-scale setting,
        ' which is the action the command would perform.
        If CommandID = 18 Then
            If Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FfEdgeSchriftfeldAutoScale, Nothing) Then
                MenuItemText = trans.late(1111, "Ansicht nicht einpassen")
            Else
                MenuItemText = trans.late(1110, "Ansicht einpassen")
            End If

            CommandFlags = CommandFlags Or 4
        End If

        ' Without an open document, only command 9 (which also needs group 1 or more) and commands
        ' 14 to 18 can stay enabled. Every other command is switched off.
        If seApp.ActiveEnvironment.Equals("Application") Then
            Select Case CommandID
                Case 9 'reserveFileName 
                    enabled = enabled AndAlso anwenderGroup >= 1
                Case 14, 15, 16, 17, 18 ' OnFfViewer, OnDebug, OnAbout, OnOnline, OnToogleSchriftfeldScaling
                    ' Anmeldeinfo gilt!
                Case Else
                    enabled = False
            End Select
        Else
            ' Solid Edge calls this for every command, so the active document and its FFDocument
            ' wrapper are rebuilt on each update call.
            se = seApp.ActiveDocument
            ffDokument = New FFDocument(se)
            Try
                ' If the document status cannot be read, the document is reported as broken and
                ' Solid Edge is shut down.
                seStatus = se.Status
            Catch ex As Exception
                seStatus = Nothing
                MsgBox(trans.late(1014, "Dieses Dokument hat einen nicht behebbaren Fehler und sollte gelöscht werden!"),
                       MsgBoxStyle.Information)
                seApp.Quit()
            End Try

            Select Case CommandID
                Case 0 'Metadaten bearbeiten
                    enabled = enabled AndAlso anwenderGroup >= 1
                Case 3, 4 'Schriftkopf, Kopie --> Im Clipboard
                    Try
                        ' Commands 3 and 4 apply only to drafts. If reading the document type
                        ' throws, the command is disabled instead of the error propagating.
                        enabled = enabled AndAlso (se.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument)
                    Catch
                        enabled = False
                    End Try
                    enabled = enabled AndAlso anwenderGroup >= 1
                Case 7 'Draft aus DB Laden
                    Try
                        enabled = enabled AndAlso (se.Type <> SolidEdgeFramework.DocumentTypeConstants.igDraftDocument)
                    Catch
                        enabled = False
                    End Try
                    enabled = enabled AndAlso anwenderGroup >= 1
                ' Who may categorise: Administrator always; Prüfer as configured; Anwender if
                ' MayKatAll is set or if the document's constructor is the current user. Other
                ' groups leave mayKat untouched. The same rules appear in the About case of
                ' OnCommandWithDocument, so keep both in step.
                Case 2 'Kategorisierung
                    If anwenderGroup = FastFinderCommons.Configuration.UserGroup.Administrator Then
                        ffDokument.mayKat = True 'Sonderfall: Kann durch Kopieren Kat- Daten bereitstellen
                    ElseIf anwenderGroup = FastFinderCommons.Configuration.UserGroup.Prueferberechtigte Then
                        Dim prueferPermissions As FastFinderCommons.Configuration.PrueferPermissions =
                            Config.AsObject(FastFinderCommons.Configuration.ConfigItem.PrueferPermissions, Nothing)
                        ffDokument.mayKat = prueferPermissions.MayKat
                    ElseIf anwenderGroup = FastFinderCommons.Configuration.UserGroup.Anwender Then
                        Dim anwender As FastFinderCommons.Configuration.AnwenderPermissions =
                            Config.AsObject(FastFinderCommons.Configuration.ConfigItem.AnwenderPermissions, Nothing)
                        If anwender.MayKat Then
                            If anwender.MayKatAll Then
                                ffDokument.mayKat = True
                            Else
                                If anwender.MayKat Then
                                    ' Under Option Compare Text, this match between the document's
                                    ' constructor field and the logged-in user name ignores case.
                                    If ffDokument(FastFinderCommons.DLM.FieldIDs.Constructor).asString = GlobalDLM.UserName Then
                                        ffDokument.mayKat = True
                                    End If
                                End If
                            End If
                        End If

                    End If
                    ' Besides the permission rules above, categorising needs a known document
                    ' type. If reading the type throws, the permission result stands unchanged.
                    enabled = enabled AndAlso ffDokument.mayKat
                    Try
                        enabled = enabled AndAlso (se.Type <> SolidEdgeFramework.DocumentTypeConstants.igUnknownDocument)
                    Catch
                    End Try
                Case 5, 8, 9  'Save As, Save Copy As, reserveFileName
                    enabled = enabled AndAlso anwenderGroup >= 1
                Case 12 'Revisionieren
                    ' Revision needs group 1 or more and a non-empty FileName field. When
                    ' FreigabeVorRevision is set, it also needs an FFDocument status of at least
                    ' 3. For example, a status-2 document stays disabled even for an
                    ' administrator.
                    enabled = enabled AndAlso anwenderGroup >= 1 AndAlso ffDokument(FastFinderCommons.DLM.FieldIDs.FileName).asString.Length > 0
                    If enabled Then
                        If Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FreigabeVorRevision, Nothing) Then
                            If ffDokument.Status < 3 Then enabled = False
                        End If
                    End If
                Case 10 ' Zur Prüfung geben
                    ' The menu text depends on the document state. A document already in review
                    ' needs group 2 or more and offers further review or ending the review. A
                    ' changed or newly created document needs group 1 or more. Any other state
                    ' shows the plain text and is disabled.
                    Select Case ffDokument.Status
                        Case FastFinderCommons.DLM.DocumentState.inPrüfung
                            MenuItemText = trans.late(762, "Zur weiteren Prüfung geben oder Prüfung beenden")
                            enabled = enabled AndAlso anwenderGroup >= 2
                        Case FastFinderCommons.DLM.DocumentState.geändert, FastFinderCommons.DLM.DocumentState.angelegt
                            MenuItemText = trans.late(763, "Zur Prüfung geben an...")
                            enabled = enabled AndAlso anwenderGroup >= 1
                        Case Else
                            MenuItemText = trans.late(763, "Zur Prüfung geben an...")
                            enabled = False
                    End Select
                    CommandFlags = CommandFlags Or 4  'Fstate should be initialized with the command’s state.
                Case 11 ' Freigabe
                    ' Release needs a Solid Edge status of 2 or lower and group 2 or more.
                    enabled = enabled AndAlso seStatus <= 2
                    enabled = enabled AndAlso anwenderGroup >= 2
                Case 6  'Verwendete Teile (Modelle) austauschen
                    enabled = enabled AndAlso anwenderGroup >= 1
                    ' Replacing parts needs a Solid Edge status below 2. The label is then chosen
                    ' by document type, and only assemblies and drafts can remain enabled.
                    enabled = enabled AndAlso seStatus < 2
                    Try
                        Select Case se.Type
                            Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument
                                MenuItemText = trans.late(764, "Verwendete Teile austauschen...")
                                CommandFlags = CommandFlags Or 4
                            Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                                MenuItemText = trans.late(765, "Verwendete Modelle austauschen...")
                                CommandFlags = CommandFlags Or 4
                            Case Else
                                MenuItemText = trans.late(766, "Verwendete Teile/Modelle austauschen...")
                                CommandFlags = CommandFlags Or 4
                                enabled = False 'Command disabled
                        End Select
                    Catch ex As Exception
                    End Try
                Case Else
                    ' Anmeldeinfo gilt!
            End Select
        End If

        ' Only bit 1 of CommandFlags is set or cleared here, so any bits set earlier in this
        ' method are kept.
        If enabled Then
            CommandFlags = CommandFlags Or 1 ' Make the command enabled.
        Else
            CommandFlags = CommandFlags And Not 1 ' Make the command disabled.
        End If
    End Sub

    ''' <summary>
    ''' Runs a command when no document is open. Command 9 reserves a file name without a source
    ''' document, and IDs not listed here do nothing.
    ''' </summary>
    Private Sub OnCommandWithoutDocument(ByVal CommandID As Integer)
        Select Case CommandID
            Case 9 'reserveFileName 
                OnReserveFileName(Nothing) 'reserveFileName W/O Document
            Case 14 'OnFfViewer
                OnFFViewer()
            Case 15 'OnDebug
                OnDebug()
            Case 18 'OnToogleSchriftfeldScaling
                ' Toggles the auto-scale setting by writing back its negated value. The next
                ' update call then shows the matching label for command 18.
                Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FfEdgeSchriftfeldAutoScale, Nothing) =
                    Not Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FfEdgeSchriftfeldAutoScale, Nothing)
            Case 16 'OnAbout
                ' Shows only the general version and user-group text, because there is no document
                ' to report on.
                MsgBox(OnUeber(), MsgBoxStyle.Information, trans.late(758, "Über FFedge"))
            Case 17 'OnOnline Tutorial
                Try
                    ' Opens the online tutorial with the current translation language as a query
                    ' parameter. A failure to start is ignored.
                    System.Diagnostics.Process.Start(String.Format("http://bralevo.example/index.php/FFEdge?userlang={0}",
                                                                   trans.Language))
                Catch

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Runs a command against the active document. Most cases pass the raw Solid Edge document on
    ''' to a handler, which builds its own FFDocument wrapper.
    ''' </summary>
    Private Sub OnCommandWithDocument(ByVal CommandID As Integer)
        Dim thisSEDocument As SolidEdgeFramework.SolidEdgeDocument = seApp.ActiveDocument
        Dim seState As Integer = thisSEDocument.Status
        Select Case CommandID
            Case 0 ' Metadaten bearbeiten
                ' The metadata form is shared. Its document and caption are set anew on every call
                ' before it is shown modally.
                If isDataAvailable(False) Then
                    MetaDaten.Document = New FFDocument(thisSEDocument)
                    MetaDaten.Text = trans.late(684, "Metadaten bearbeiten")
                    MetaDaten.ShowDialog()
                End If
            Case 7 'Draft aus DB Laden
                OnOpenDraft(thisSEDocument)
            Case 1 'Assembly  konfigurieren
                If isDataAvailable(False) Then
                    Dim assemblyForm As New ImportExportForm(thisSEDocument)
                    assemblyForm.ShowDialog()
                End If
            Case 3 'Schriftkopf
                If isDataAvailable(False) Then
                    Dim schriftkopf As New SchriftkopfForm(thisSEDocument)
                    schriftkopf.ShowDialog()
                End If
            Case 2 'Kategorisierung
                If isDataAvailable(False) Then
                    onKategorisierung(thisSEDocument)
                End If
            Case 11 'Freigabe oder Statusänderung
                onFreigabe(thisSEDocument)
            Case 5  'Save As
                onSaveAs(thisSEDocument)
            Case 12  'Revisionieren
                onRevision(thisSEDocument)
            Case 6 'Verwendete Teile (Modelle) austauschen
                ' Replacing links is skipped silently for documents opened read-only, even though
                ' the menu entry may be enabled.
                If Not thisSEDocument.ReadOnly Then OnReplaceLink(thisSEDocument)
            Case 8 'Save Copy As
                onSaveCopyAs(thisSEDocument)
            Case 9 'reserveFileName 
                OnReserveFileName(Nothing) 'reserveFileName W/O Document
            Case 13 'Add existing file
                OnInDB(thisSEDocument)
            Case 4 'Kopie --> Im Clipboard
                System.Windows.Forms.Clipboard.Clear()
                ' The clipboard is cleared first, then replaced with the value getMassstab returns
                ' for the active document.
                System.Windows.Forms.Clipboard.SetDataObject(New FFDocument(thisSEDocument).getMassstab)
            Case 10 ' Zur Prüfung geben
                OnPruefung(thisSEDocument)
            Case 14 'OnFfViewer
                OnFFViewer()
            Case 15 'OnDebug
                OnDebug()
            Case 18 'OnToogleSchriftfeldScaling
                Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FfEdgeSchriftfeldAutoScale, Nothing) =
                    Not Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.FfEdgeSchriftfeldAutoScale, Nothing)
            Case 16 'OnAbout
                ' The categorisation rules from the update handler are repeated here to report the
                ' permission as text. The result also requires a known document type.
                Dim newFFdoc As FFDocument = New FFDocument(thisSEDocument)
                Dim anwenderGroup As FastFinderCommons.Configuration.UserGroup =
                        Config.AsInteger(FastFinderCommons.Configuration.ConfigItem.UserGroup, Nothing)

                Dim mayKat As Boolean = True
                If anwenderGroup = FastFinderCommons.Configuration.UserGroup.Administrator Then
                    newFFdoc.mayKat = True 'Sonderfall: Kann durch Kopieren Kat- Daten bereitstellen
                ElseIf anwenderGroup = FastFinderCommons.Configuration.UserGroup.Prueferberechtigte Then
                    Dim prueferPermissions As FastFinderCommons.Configuration.PrueferPermissions =
                        Config.AsObject(FastFinderCommons.Configuration.ConfigItem.PrueferPermissions, Nothing)
                    newFFdoc.mayKat = prueferPermissions.MayKat
                ElseIf anwenderGroup = FastFinderCommons.Configuration.UserGroup.Anwender Then
                    Dim anwender As FastFinderCommons.Configuration.AnwenderPermissions =
                        Config.AsObject(FastFinderCommons.Configuration.ConfigItem.AnwenderPermissions, Nothing)
                    If anwender.MayKat Then
                        If anwender.MayKatAll Then
                            newFFdoc.mayKat = True
                        Else
                            If anwender.MayKat Then
                                If newFFdoc(FastFinderCommons.DLM.FieldIDs.Constructor).asString = GlobalDLM.UserName Then
                                    newFFdoc.mayKat = True
                                End If
                            End If
                        End If
                    End If

                End If
                mayKat = mayKat AndAlso newFFdoc.mayKat
                Dim docType As Integer
                ' If reading the type throws, docType keeps its default of 0, and the permission
                ' keeps its value from the group rules.
                Try
                    docType = thisSEDocument.Type
                    mayKat = mayKat AndAlso (docType <> SolidEdgeFramework.DocumentTypeConstants.igUnknownDocument)
                Catch
                End Try

                Dim katStatus As String = ""
                If mayKat Then
                    katStatus = trans.late(746, "darf Kategorisieren!")
                Else
                    katStatus = trans.late(747, "darf nicht Kategorisieren!")
                End If

                Dim docName As String = ""
                If docType <> SolidEdgeFramework.DocumentTypeConstants.igUnknownDocument Then
                    docName = trans.late(748, "SE - Dokument")
                Else
                    docName = trans.late(749, "unbekanntes Dokument")
                End If
                Dim katStatusDocumentType As String
                katStatusDocumentType = trans.late(750, "wird vom Fastfinder nicht überwacht.")
                ' The default text says the document is not monitored, and it is swapped for the
                ' monitored text only when isWatched is true.
                If newFFdoc.isWatched Then katStatusDocumentType = trans.late(751, "wird vom Fastfinder überwacht.")
                ' OnUeber already ends with a line break, so the three document lines are simply
                ' appended, each ending with its own break.
                Dim dialogInhalt As String = OnUeber() &
                    trans.late(755, "Berechtigung zum Kategorisieren") & ": " & katStatus & FastFinderCommons.Configuration.neueZeile &
                    trans.late(756, "DocumentType") & ": " & docName & FastFinderCommons.Configuration.neueZeile &
                    trans.late(757, "Das Dokument ") & katStatusDocumentType & FastFinderCommons.Configuration.neueZeile
                MsgBox(dialogInhalt, MsgBoxStyle.Information, trans.late(758, "Über FFedge"))
            Case 17 'OnOnline Tutorial
                Try
                    System.Diagnostics.Process.Start(String.Format("http://bralevo.example/index.php/FFEdge?userlang={0}",
                                                                   trans.Language))
                Catch
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Picks the categorisation table from the kind derived from the document type: assembly, part
    ''' or drawing. Any other kind gets an information message, and no form is shown.
    ''' </summary>
    Private Sub onKategorisierung(theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As FFDocument = New FFDocument(theDocument)
        Dim newKatForm As New KategorisierungForm
        Select Case getKatTypeFromDocumentTypeConstants(theFFdoc.SEDocument.Type)
            Case FastFinderCommons.Configuration.KatType.Baugruppe
                newKatForm.KatTable = KatAssemb
            Case FastFinderCommons.Configuration.KatType.Bauteil
                newKatForm.KatTable = KatPart
            Case FastFinderCommons.Configuration.KatType.Zeichnung
                newKatForm.KatTable = KatDraft
            Case Else
                MsgBox(trans.late(767, "Dokumente diesen Typs werden nicht kategorisiert."), MsgBoxStyle.Information)
                Exit Sub
        End Select
        newKatForm.Document = theFFdoc
        newKatForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Creates a new revision of the active document. Unsaved changes can first be saved and
    ''' recorded. The document is then saved under the path chosen in NewRevisionForm, its revision
    ''' fields and status are updated, and the result is written to the database. Finally the
    ''' open-file bookkeeping moves from the old path to the new one.
    ''' </summary>
    Private Sub onRevision(theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim Ddocument As New FFDocument(theDocument)
        If isDataAvailable(False) Then
            Dim warningDialog As MsgBoxResult
            ' The question is asked only for a document that has changes, is writable and is not
            ' yet saved. Answering No goes straight on to the revision dialog with the changes
            ' still unsaved, and Cancel aborts the revision.
            If Ddocument.SEDocument.Dirty AndAlso Not Ddocument.SEDocument.ReadOnly AndAlso Not Ddocument.isSaved Then
                warningDialog = MsgBox(String.Format(
                    trans.late(768,
                        "Möchten Sie die Änderungen in {0} speichern?{1}Hinweis:{1} 1. Sie sollten auf jeden Fall speichern, wenn Sie den Dokumentnamen geändert haben.{1} 2. Auch wenn Sie das momentane Dokument nicht speichern, werden alle Änderungen in die neue Revision übernommen."),
                    Ddocument.getPathAndNameReal, FastFinderCommons.Configuration.neueZeile, FastFinderCommons.Configuration.neueZeile), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel,
                    trans.late(769, "Änderungen speichern?"))
                Select Case warningDialog
                    Case MsgBoxResult.Yes
                        Ddocument.SEDocument.Save()
                        Try
                            SaveDocToDB(Ddocument, False) 'set DLM Attributes
                        Catch caught As Exception
                            Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), caught)
                        End Try
                    Case MsgBoxResult.Cancel
                        Exit Sub
                End Select

            End If

            Dim newRevisionForm As New NewRevisionForm
            With newRevisionForm
                .Daten = Ddocument
            End With
            If newRevisionForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Try 'Save-as fehler abfangen
                    Dim oldPathAndName As String = Ddocument.getPathAndNameInternal
                    Dim fileAsReadOnly As Boolean = False
                    Dim file_set_read_only As Boolean = Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.MDAntwort, Nothing)
                    ' A status of 3 or more is handled as a write-protected file. noSaveAction is
                    ' raised around SaveAs, and the read-only attribute is put back on the old
                    ' file afterwards. For example, at status 2 neither happens, and a failing
                    ' SaveAs is rethrown.
                    If Ddocument.Status >= 3 Then
                        fileAsReadOnly = True
                        noSaveAction = True 'unterbindet das Abfragen der Revisionierung
                    End If
                    Try
                        theDocument.SaveAs(newRevisionForm.myPathAndName)
                    Catch ex As Exception
                        ' If SaveAs fails for a protected document, the document is closed without
                        ' saving and the read-only attribute is removed from the old file. The
                        ' user is asked to reopen the model, and the method ends there.
                        If fileAsReadOnly Then
                            theDocument.Close(False) 'close Dokument
                            noSaveAction = False 'wieder aufheben!
                            System.IO.File.SetAttributes(oldPathAndName, IO.File.GetAttributes(oldPathAndName) And Not IO.FileAttributes.ReadOnly) 'Attribut zurücksetzen
                            MsgBox(trans.late(772, "Bitte das Modell noch einmal öffnen!"),
                                   MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, trans.late(510, "Revisionierung"))
                            Exit Sub
                        Else
                            Throw ex
                        End If
                    End Try

                    ' noSaveAction is reset on this path as well as on the failure path above, so
                    ' it is never left raised after this method.
                    noSaveAction = False 'wieder aufheben!
                    ' These revision fields are applied to the document now saved under the new
                    ' path, before it is saved again and written to the database.
                    Ddocument.RevBez = newRevisionForm.Revision
                    Ddocument.updateForNewRevision()
                    Ddocument.RevText = newRevisionForm.RevText
                    If newRevisionForm.MarkAsInWork Then theDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusInWork
                    ' Before a draft is saved, the read-only attribute is removed from each linked
                    ' model file. A link whose attributes cannot be changed is skipped.
                    If theDocument.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then
                        Dim draftDoc As SolidEdgeDraft.DraftDocument = theDocument
                        For Each dftLink As SolidEdgeDraft.ModelLink In draftDoc.ModelLinks
                            Try 'Attribut zurücksetzen
                                IO.File.SetAttributes(dftLink.FileName, IO.File.GetAttributes(dftLink.FileName) And
                                                      Not IO.FileAttributes.ReadOnly)
                            Catch ex As Exception
                            End Try
                        Next
                        draftDoc.Save()
                    Else
                        theDocument.Save()
                    End If

                    Try
                        SaveDocToDB(New FFDocument(theDocument), False)
                    Catch ex As Exception
                        Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), ex)
                    End Try
                    If fileAsReadOnly Then
                        ' The read-only attribute is set again only if it is not already present.
                        ' A failure to set it is ignored.
                        If (IO.File.GetAttributes(oldPathAndName) And IO.FileAttributes.ReadOnly) = 0 Then 'sollte gelesen auf nur-Lesen sein
                            Try
                                System.IO.File.SetAttributes(oldPathAndName, IO.File.GetAttributes(oldPathAndName) Or IO.FileAttributes.ReadOnly) 'Schreibschutz setzen
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    ' The open-file records are updated so the old path counts as closed and the
                    ' new revision path as open.
                    setFileIsClosed(oldPathAndName)
                    setFileIsOpened(newRevisionForm.myPathAndName)
                Catch ex As Exception
                    Throw ex
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the active document under a new name chosen in CopyFilenameForm. It offers to save
    ''' pending changes first and handles write-protected originals like a revision does. It then
    ''' writes the saved result to the database and moves the open-file records. Errors from the
    ''' save-as stage are shown together with the target path instead of being rethrown.
    ''' </summary>
    Private Sub onSaveAs(ByVal SEDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As New FFDocument(SEDocument)
        ' Plain And evaluates both isSaved and isWatched. Only a document that is both saved and
        ' monitored is offered the save question, gets updateForSave(True) and has its old path
        ' marked closed.
        Dim watched As Boolean = theFFdoc.isSaved And theFFdoc.isWatched
        If watched AndAlso Not SEDocument.ReadOnly AndAlso SEDocument.Dirty Then
            Dim warningDialog As MsgBoxResult = MsgBox(String.Format(trans.late(776, "Möchten Sie die Änderungen in {0} speichern?{1}Hinweis: Auch wenn Sie das momentane Dokument nicht speichern, werden alle Änderungen in die Kopie übernommen."), theFFdoc.getPathAndNameReal, FastFinderCommons.Configuration.neueZeile),
                    MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, trans.late(769, "Änderungen speichern?"))
            Select Case warningDialog
                Case MsgBoxResult.Yes
                    SEDocument.Save()
                    Try
                        SaveDocToDB(theFFdoc, False) 'set DLM Attributes
                    Catch caught As Exception
                        Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), caught)
                    End Try
                Case MsgBoxResult.Cancel
                    Exit Sub
            End Select
        End If
        Dim newCopyForm As New CopyFilenameForm

        newCopyForm.Text = trans.late(761, "Speichern unter")
        ' Daten is assigned repeatedly while the form's DialogResult reads Retry, and the dialog
        ' is shown only after that.
        Do
            newCopyForm.Daten = theFFdoc
        Loop Until newCopyForm.DialogResult <> Windows.Forms.DialogResult.Retry
        If newCopyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try 'Save-as fehler abfangen
                Dim oldPathAndName As String = theFFdoc.getPathAndNameInternal
                Dim oldPathAndNameReal As String = theFFdoc.getPathAndNameReal
                Dim fileAsReadOnly As Boolean = False
                ' As in onRevision, a status of 3 or more raises noSaveAction and marks the
                ' original for re-protection. Here, however, the real path is used for the file
                ' attributes and the internal path for the open-file records.
                If theFFdoc.Status >= 3 Then
                    fileAsReadOnly = True
                    noSaveAction = True 'unterbindet das Abfragen der Revisionierung
                End If
                Try
                    SEDocument.SaveAs(newCopyForm.myPathAndName)
                Catch ex As Exception
                    If fileAsReadOnly Then
                        SEDocument.Close(False) 'close Dokument
                        noSaveAction = False 'wieder aufheben!
                        System.IO.File.SetAttributes(oldPathAndNameReal, IO.File.GetAttributes(oldPathAndNameReal) And Not IO.FileAttributes.ReadOnly) 'Attribut zurücksetzen
                        MsgBox(trans.late(772, "Bitte das Modell noch einmal öffnen!"), MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, trans.late(510, "Revisionierung"))
                        Exit Sub
                    Else
                        Throw ex
                    End If
                End Try
                noSaveAction = False 'wieder aufheben!
                ' Monitored documents get updateForSave(True), and drafts among them also have
                ' read-only removed from their linked model files. Unmonitored documents get
                ' updateForSave(False).
                If watched Then
                    theFFdoc.updateForSave(True)
                    If SEDocument.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then
                        Dim draftDoc As SolidEdgeDraft.DraftDocument = SEDocument
                        For Each dftLink As SolidEdgeDraft.ModelLink In draftDoc.ModelLinks
                            Try 'Attribut zurücksetzen
                                IO.File.SetAttributes(dftLink.FileName, IO.File.GetAttributes(dftLink.FileName) And
                                                      Not IO.FileAttributes.ReadOnly)
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                Else
                    theFFdoc.updateForSave(False)
                End If

                ' The in-work status is set before the final Save, so the renamed file is stored
                ' with it.
                If newCopyForm.MarkAsInWork Then SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusInWork
                SEDocument.Save()
                Try
                    SaveDocToDB(theFFdoc, False) 'set DLM Attributes
                Catch ex As Exception
                    Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), ex)
                End Try
                If fileAsReadOnly Then
                    If (IO.File.GetAttributes(oldPathAndNameReal) And IO.FileAttributes.ReadOnly) = 0 Then 'sollte gelesen auf nur-Lesen sein
                        Try
                            System.IO.File.SetAttributes(oldPathAndNameReal,
                                                         IO.File.GetAttributes(oldPathAndNameReal) Or IO.FileAttributes.ReadOnly) 'Schreibschutz setzen
                        Catch ex As Exception
                        End Try
                    End If
                End If
                If watched Then setFileIsClosed(oldPathAndName)
                setFileIsOpened(theFFdoc.getPathAndNameInternal)
            Catch ex As Exception
                Utils.ExceptionBox(
                    trans.late(734, "Fehler beim Speichern in Datenbank") & ":" & newCopyForm.myPathAndName, ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Writes a copy of the active document to a new path while leaving the open document as it
    ''' was. Fifteen metadata fields and the Solid Edge status are captured first. The copy's fields
    ''' are then prepared through a second wrapper, the copy is saved, its entry is written to the
    ''' database, and the captured values are put back.
    ''' </summary>
    Private Sub onSaveCopyAs(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As New FFDocument(theDocument)
        ' Documents that were never saved are ignored without any message.
        If Not theFFdoc.isSaved Then Exit Sub
        Dim newCopyForm As New CopyFilenameForm
        newCopyForm.Text = trans.late(760, "Kopie speichern unter...")
        Do
            newCopyForm.Daten = theFFdoc
        Loop Until newCopyForm.DialogResult <> Windows.Forms.DialogResult.Retry
        If newCopyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim fileName = theFFdoc(FastFinderCommons.DLM.FieldIDs.FileName) 'Vorheriges kopieren
            Dim kat = theFFdoc(FastFinderCommons.DLM.FieldIDs.KatWort)
            Dim anwender = theFFdoc(FastFinderCommons.DLM.FieldIDs.Anwender)
            Dim bez = theFFdoc(FastFinderCommons.DLM.FieldIDs.KatBez)
            Dim kompTerm = theFFdoc(FastFinderCommons.DLM.FieldIDs.KompTerm)
            Dim DLMConstructor = theFFdoc(FastFinderCommons.DLM.FieldIDs.Constructor)
            Dim fertiger = theFFdoc(FastFinderCommons.DLM.FieldIDs.Fertigung)
            Dim prüfstatus = theFFdoc(FastFinderCommons.DLM.FieldIDs.Prüfstatus)
            Dim preDokWort = theFFdoc(FastFinderCommons.DLM.FieldIDs.preDokWort)
            Dim DokWort = theFFdoc(FastFinderCommons.DLM.FieldIDs.DokWort)
            Dim Key = theFFdoc(FastFinderCommons.DLM.FieldIDs.key)
            Dim prüfDatum = theFFdoc(FastFinderCommons.DLM.FieldIDs.GeprueftAm)
            Dim prüfer = theFFdoc(FastFinderCommons.DLM.FieldIDs.geprueftvon)
            Dim erstelltAm = theFFdoc(FastFinderCommons.DLM.FieldIDs.num_ErstellungsDatum)
            Dim erstelltVon = theFFdoc(FastFinderCommons.DLM.FieldIDs.num_ErstelltVon)
            Dim notStatus As SolidEdgeFramework.DocumentStatus = theFFdoc.SEDocument.Status

            ' A second wrapper over the same Solid Edge document is given the copy's target path
            ' and save updates. Creation date and creator are stamped for the copy. The creator
            ' comes from the configured Anwender name, or from the login name when that is empty.
            Dim Copydocument As FFDocument = New FFDocument(theDocument)
            Copydocument.nextFileName = newCopyForm.myPathAndName
            Copydocument.updateForSave(True)

            Dim se_anwender = Config.AsString(FastFinderCommons.Configuration.ConfigItem.Anwender, Nothing)
            If se_anwender.Length = 0 Then se_anwender = GlobalDLM.UserName
            Copydocument(FastFinderCommons.DLM.FieldIDs.num_ErstellungsDatum) = New FFDocument.SEPropType(Now, Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.num_ErstellungsDatum))
            Copydocument(FastFinderCommons.DLM.FieldIDs.num_ErstelltVon) = New FFDocument.SEPropType(se_anwender, Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.num_ErstelltVon))

            ' The in-work status is applied to the open document before SaveCopyAs so that the
            ' copy carries it. It is reset to notStatus once the copy is done.
            If newCopyForm.MarkAsInWork Then theFFdoc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusInWork
            ' A failed SaveCopyAs is only reported. The database entry for the copy is then not
            ' written, but the open document is still restored.
            Dim copySaved As Boolean = False
            Try
                theDocument.SaveCopyAs(newCopyForm.myPathAndName)
                copySaved = True
            Catch ex2 As Exception
                MsgBox(newCopyForm.myPathAndName & ":" & FastFinderCommons.Configuration.neueZeile & ex2.Message, MsgBoxStyle.Critical,
                       trans.late(782, "Menü FFedge : Save or Copy!"))
            End Try

            If copySaved Then
                Try
                    SaveDocToDB(Copydocument, False) 'set DLM Attributes
                Catch ex As Exception
                    Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), ex)
                End Try
            End If
            ' The captured field values are written back through the original wrapper, whether or
            ' not the copy was saved.
            theFFdoc(FastFinderCommons.DLM.FieldIDs.FileName) = fileName 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.KatWort) = kat 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.Anwender) = anwender 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.KatBez) = bez 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.KompTerm) = kompTerm 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.Constructor) = DLMConstructor 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.Fertigung) = fertiger 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.Prüfstatus) = prüfstatus 'zurücksetzen
            theFFdoc(FastFinderCommons.DLM.FieldIDs.preDokWort) = preDokWort
            theFFdoc(FastFinderCommons.DLM.FieldIDs.DokWort) = DokWort
            theFFdoc(FastFinderCommons.DLM.FieldIDs.key) = Key
            theFFdoc(FastFinderCommons.DLM.FieldIDs.GeprueftAm) = prüfDatum
            theFFdoc(FastFinderCommons.DLM.FieldIDs.geprueftvon) = prüfer
            theFFdoc(FastFinderCommons.DLM.FieldIDs.num_ErstellungsDatum) = erstelltAm
            theFFdoc(FastFinderCommons.DLM.FieldIDs.num_ErstelltVon) = erstelltVon
            theFFdoc.SEDocument.Status = notStatus 'zurücksetzen
        End If
    End Sub

    ''' <summary>
    ''' Looks up the drawings recorded for the active part or assembly and opens one of them. The
    ''' first query finds every row whose checksum column matches the document's full path and
    ''' collects the GUIDs from it. The second query resolves each GUID to a file name.
    ''' </summary>
    Private Sub OnOpenDraft(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)

        GlobalDLM.SQLParam(DLM.Tables(3), DLM.DFN(10), DLM.Checksum(theDocument.FullName))
        Dim thePartDocument As System.Data.SqlClient.SqlDataReader = GlobalDLM.SQLExecute(
            "SELECT " & DLM.DFN(1) & " FROM " & DLM.Tables(3).Name & String.Format(" WHERE {0} = @{0}", DLM.DFN(10)), 3, "DLM_SE", Nothing)

        Dim guiDList As New List(Of Guid)
        While thePartDocument.Read
            guiDList.Add(thePartDocument.GetGuid(0))
        End While
        thePartDocument.Close()

        Dim listeZeichnungen As New List(Of String)
        For Each teilGuid As Guid In guiDList
            GlobalDLM.SQLParam(DLM.Tables(0), DLM.DFN(1), teilGuid)
            thePartDocument = GlobalDLM.SQLExecute(
                "SELECT " & DLM.DFN(9) & " FROM " & DLM.Tables(0).Name & String.Format(" WHERE {0} = @{0}", DLM.DFN(1)), 4, "DLM_SE", Nothing)
            ' A GUID with no matching row adds nothing, so the list can be shorter than guiDList.
            If thePartDocument.Read Then listeZeichnungen.Add(thePartDocument.GetString(0))
            thePartDocument.Close()
        Next
        GlobalDLM.SQLExecute("", 6, "DLM_SE", Nothing)

        ' With exactly one drawing, it is opened directly. With several, the user picks one from a
        ' drop-down list, and a Nothing result opens nothing. With none, nothing happens. A
        ' failure to open is ignored.
        If listeZeichnungen.Count > 0 Then
            Dim theZeichnung As String = listeZeichnungen(0)
            If listeZeichnungen.Count > 1 Then theZeichnung = Utils.Auswahl(trans,
                      trans.late(1092,
                          "Wählen Sie in der DropDownListe eine der zugehörigen Zeichnungen aus und drücken dann auf OK."),
                      True, listeZeichnungen, Windows.Forms.ComboBoxStyle.DropDownList, trans.late(1012, "Datei auswählen"), Nothing)
            If theZeichnung IsNot Nothing Then
                Try
                    seApp.Documents.Open(theZeichnung)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reserves a new file name in the database and copies it to the clipboard. The in-work option
    ''' is hidden and no overwrite confirmation is required. With no document, the user first picks
    ''' the extension, defaulting to the previous choice. With a document, the form takes its data
    ''' from that document.
    ''' </summary>
    Private Sub OnReserveFileName(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim newCopyForm As New CopyFilenameForm
        newCopyForm.MarkAsInWorkIsVisible = False   '"Kopie als 'in Bearbeitung' markieren"
        newCopyForm.AskForOverwrite = False         '"Sicherheitsabfrage nicht erforderlich -->OK-Button"
        newCopyForm.Text = trans.late(1019, "Dateinamen reservieren")

        If theDocument Is Nothing Then
            Dim extensionList = New List(Of String)
            extensionList.Add(".asm")
            extensionList.Add(".dft")
            extensionList.Add(".par")
            extensionList.Add(".psm")
            extensionList.Add(".pwd")
            LastExtension = Utils.Auswahl(trans,
                            trans.late(61, "für") & " " & trans.late(351, "Erweiterung"),
                            False, extensionList, Windows.Forms.ComboBoxStyle.DropDownList, newCopyForm.Text, LastExtension)
            ' The chosen extension is also stored in LastExtension, so it is preselected on the
            ' next reservation in this session.
            newCopyForm.Extension = LastExtension

        Else
            Dim theFFdoc As FFDocument = New FFDocument(theDocument)
            Do
                newCopyForm.Daten = theFFdoc
            Loop Until newCopyForm.DialogResult <> Windows.Forms.DialogResult.Retry
        End If
        ' The clipboard is filled only after the reservation has been saved. If saving throws, the
        ' clipboard is left untouched and the error is shown.
        If newCopyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                SaveReservationToDB(newCopyForm.myPathAndName)
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetDataObject(newCopyForm.myPathAndName)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends a document to review or returns it. Only states 0, 1 and 2 open the reviewer dialog,
    ''' and any other state does nothing.
    ''' </summary>
    Private Sub OnPruefung(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As New FFDocument(theDocument)
        Select Case theFFdoc.Status
            Case 0, 1, 2 'angelegt, geändert, inPrüfung
                Dim prüfdialog = New PrueferForm
                If prüfdialog.ShowDialog() = Windows.Forms.DialogResult.OK And prüfdialog.UserName.Length > 0 Then 'ok oder Cancel
                    ' The fixed string "an Bearbeiter zurückgeben" returned by PrueferForm means
                    ' the document goes back to its editor and is made available again. Any other
                    ' name sets in-review status and records that reviewer and the current time.
                    ' In both cases the database state is unlocked and a mail dialog follows.
                    If prüfdialog.UserName = "an Bearbeiter zurückgeben" Then
                        theFFdoc.DLMStatus = FastFinderCommons.DLM.DocumentState.unlocked
                        theFFdoc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable
                    Else
                        theFFdoc.DLMStatus = FastFinderCommons.DLM.DocumentState.unlocked
                        theFFdoc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusInReview
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.geprueftvon) = New FFDocument.SEPropType(prüfdialog.UserName,
                            Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.geprueftvon))
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.GeprueftAm) = New FFDocument.SEPropType(Now,
                            Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.GeprueftAm))
                    End If
                    Dim postMail = New E_Mail(theFFdoc, "")
                    postMail.ShowDialog()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Changes the release status of the active document through FreigabeForm. When the database
    ''' reports a status of 3 or more and the file on disk is read-only, the function refuses to
    ''' run. Nothing is written unless the dialog returns OK with a status different from the
    ''' current one.
    ''' </summary>
    Private Sub onFreigabe(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As New FFDocument(theDocument)
        If theFFdoc.getStatusByDLM AndAlso theFFdoc.DLMStatus >= 3 Then

            Dim pathAndName As String = theFFdoc.getPathAndNameInternal
            If IO.File.Exists(pathAndName) AndAlso (IO.File.GetAttributes(pathAndName) And System.IO.FileAttributes.ReadOnly) > 0 Then
                MsgBox(trans.late(645, "Diese Funktion steht für schreibgeschützte Dateien nicht zur Verfügung."))
                Exit Sub
            End If
        End If
        If theFFdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString.Length = 0 Then
            Dim msg As String = String.Format(
                trans.late(655,
                    "Für eine möglich spätere Revisionierung sollte ein {0} eingegeben sein!") & FastFinderCommons.Configuration.neueZeile &
                trans.late(707, "Wollen Sie den {0} jetzt eingeben?") & FastFinderCommons.Configuration.neueZeile &
                trans.late(722, "Dann starten Sie die Metadateneingabe nachdem Sie auf Ja geklickt haben!"),
                Config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.FileName))
            ' Yes means the user wants to enter the file name first, so the release stops here and
            ' metadata entry is left to the user. No carries on without the name.
            If MsgBox(msg, MsgBoxStyle.YesNo, trans.late(32, "Freigabe")) = MsgBoxResult.Yes Then Exit Sub
        End If
        Dim FreigabeDialog As New FreigabeForm
        Dim act_status As Integer = theFFdoc.Status
        FreigabeDialog.Status = theFFdoc.Status
        If FreigabeDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If act_status <> FreigabeDialog.Status Then
                Select Case FreigabeDialog.Status
                    ' Choosing "available" unlocks the database entry and clears the review date
                    ' and reviewer. Any other status records the current time and user as reviewer
                    ' and stores the chosen status in the database state.
                    Case SolidEdgeFramework.DocumentStatus.igStatusAvailable
                        theFFdoc.DLMStatus = FastFinderCommons.DLM.DocumentState.unlocked
                        theFFdoc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.GeprueftAm) = Nothing
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.geprueftvon) = Nothing
                    Case Else
                        theFFdoc.SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.GeprueftAm) =
                            New FFDocument.SEPropType(Now, Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.GeprueftAm))
                        ' The reviewer name is the configured Anwender, or the login name when the
                        ' configured value is empty.
                        Dim se_anwender = Config.AsString(FastFinderCommons.Configuration.ConfigItem.Anwender, Nothing)
                        If se_anwender.Length = 0 Then se_anwender = GlobalDLM.UserName
                        theFFdoc(FastFinderCommons.DLM.FieldIDs.geprueftvon) =
                            New FFDocument.SEPropType(se_anwender,
                                Config.DokColumnByFieldID(FastFinderCommons.DLM.FieldIDs.geprueftvon))
                        theFFdoc.DLMStatus = FreigabeDialog.Status
                End Select
                ' The wait box is closed on both the success and the failure path before any error
                ' message is shown.
                Try
                    Utils.WaitBox()
                    SaveDocToDB(theFFdoc, False) 'set DLM Attributes
                    Utils.closeWaitBox()
                Catch Ex As Exception
                    Utils.closeWaitBox()
                    Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), Ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user swap the parts of an assembly, or the models of a draft, for other revisions.
    ''' Each link gets a list of known revisions. When the database has none, the list holds a
    ''' single entry for the currently linked file, so the dialog always has a choice. Only the
    ''' links the user selects are replaced.
    ''' </summary>
    Private Sub OnReplaceLink(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim theFFdoc As New FFDocument(theDocument)
        Dim dialog As New SelRevisionsForm, Liste As New List(Of DB.Link)
        dialog.InitialDirectory = theFFdoc.getPath
        Select Case theDocument.Type
            Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument
                Dim theAssem As Object = theDocument
                ' Assemblies that have family members are refused with a message before any link
                ' is collected.
                If theFFdoc.hasMembers Then
                    MsgBox(trans.late(736, "Kein Austausch bei Baugruppefamlilien automatisiert."),
                           MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, trans.late(737, "Schade :"))
                    Exit Sub
                End If
                Utils.WaitBox()
                ' Occurrences are indexed from 1 through late binding on the assembly object.
                ' Occurrences whose file no longer exists are left out of the list.
                For seOccurence As Integer = 1 To theAssem.Occurrences.Count
                    Dim theOccurence As Object = theAssem.Occurrences.Item(seOccurence)
                    Dim occurenceFileName As String = theOccurence.OccurrenceFileName
                    If IO.File.Exists(occurenceFileName) Then
                        Dim theDocumentLink As SolidEdgeFramework.SolidEdgeDocument = theOccurence.OccurrenceDocument
                        Dim theFFfdoc As FFDocument = New FFDocument(theDocumentLink)
                        Dim revisionen As List(Of DB.Revision) = findRevisions(theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString, theFFfdoc.GetExtension)
                        If revisionen.Count = 0 Then
                            revisionen = New List(Of DB.Revision)
                            revisionen.Add(New DB.Revision(theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString,
                                theFFfdoc.RevBez, theFFfdoc.getPathAndNameInternal,
                                theFFfdoc(FastFinderCommons.DLM.FieldIDs.Anwender).asString, theFFfdoc(FastFinderCommons.DLM.FieldIDs.Lastmodified).asString))
                        End If
                        Liste.Add(New DB.Link(theFFfdoc.getPathAndNameInternal, theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString, revisionen, theOccurence))
                    End If

                Next
                Utils.closeWaitBox()
            Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                ' A draft with unsaved changes must be saved first, and answering No cancels the
                ' whole replacement.
                If theDocument.Dirty Then 'es ist noch nicht gespeichert worden
                    If MsgBox(trans.late(770, "Zum Austausch eines Modells müssen Änderungen an der Zeichnung gespeichert werden. Änderungen jetzt speichern?"),
                              MsgBoxStyle.YesNo Or MsgBoxStyle.Question, trans.late(769, "Änderungen speichern?")) =
                        MsgBoxResult.No Then Exit Sub
                    Utils.WaitBox()
                    theDocument.Save()
                    Utils.closeWaitBox()
                End If
                Dim theDraft As SolidEdgeDraft.DraftDocument = theDocument
                Dim ModelLinksCount As Integer = theDraft.ModelLinks.Count
                Utils.WaitBox()
                For linkenIndex As Integer = 1 To theDraft.ModelLinks.Count
                    Dim theFFfdoc As FFDocument
                    Dim revisionen As List(Of DB.Revision)
                    Dim theModelLink As SolidEdgeDraft.ModelLink = theDraft.ModelLinks.Item(linkenIndex)
                    theFFfdoc = Nothing 'Offiziell wegen ReadOnly
                    ' If the linked model cannot be opened or its revisions cannot be read, the
                    ' wrapper stays Nothing and that link is left out of the dialog.
                    Try
                        Dim theDocumentLink As SolidEdgeFramework.SolidEdgeDocument = theModelLink.ModelDocument
                        theFFfdoc = New FFDocument(theDocumentLink)
                        revisionen = findRevisions(theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString, theFFfdoc.GetExtension)
                    Catch caught As Exception
                        revisionen = New List(Of DB.Revision)
                    End Try
                    If theFFfdoc IsNot Nothing Then
                        If revisionen.Count = 0 Then
                            revisionen.Add(New DB.Revision(theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString, theFFfdoc.RevBez, theFFfdoc.getPathAndNameInternal, theFFfdoc(FastFinderCommons.DLM.FieldIDs.Anwender).asString, theFFfdoc(FastFinderCommons.DLM.FieldIDs.Lastmodified).asString))
                        End If
                        Liste.Add(New DB.Link(theFFfdoc.getPathAndNameInternal, theFFfdoc(FastFinderCommons.DLM.FieldIDs.FileName).asString, revisionen, theModelLink))
                    End If
                Next
                Utils.closeWaitBox()
            Case Else
                ' Any other document type raises an exception, which OnCommand catches and shows
                ' to the user.
                Throw New NotImplementedException(String.Format(trans.late(771, "AutoUpdate von Dokumenten des Typs {0} nicht implementiert."),
                                                           theDocument.Type))

        End Select
        dialog.Links = Liste
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Select Case theDocument.Type
                Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument
                    ' Assembly occurrences are replaced in place by the selected file. Draft model
                    ' links have their source changed and their views updated one link at a time.
                    For Each auswahlLink As DB.Link In dialog.SelectedLinks
                        Dim seOccurence As SolidEdgeAssembly.Occurrence = auswahlLink.Occurrence
                        seOccurence.Replace(auswahlLink.SelectedLink, False)
                    Next
                Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                    For Each auswahlLink As DB.Link In dialog.SelectedLinks
                        Dim seModelLink As SolidEdgeDraft.ModelLink = auswahlLink.Occurrence
                        seModelLink.ChangeSource(auswahlLink.SelectedLink)
                        seModelLink.UpdateViews()
                    Next
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Writes the active document to the database, with a wait box shown during the write. Errors
    ''' are reported, and the wait box is closed afterwards in every case.
    ''' </summary>
    Private Sub OnInDB(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        Dim sea As SolidEdgeFramework.Application = seApp
        Utils.WaitBox()
        Try
            SaveDocToDB(New FFDocument(theDocument), False)
        Catch ex As Exception
            Utils.ExceptionBox(trans.late(734, "Fehler beim Speichern in Datenbank"), ex)
        End Try
        Utils.closeWaitBox()
    End Sub

    Private Sub OnFFViewer()
        Dim myProcess As New System.Diagnostics.Process

        ' With shell execute, the configured path can name the viewer program or a file associated
        ' with it.
        myProcess.StartInfo.UseShellExecute = True
        myProcess.StartInfo.RedirectStandardOutput = False
        ' The path goes unquoted: the runtime hands it on as one file name (a quoted one is not
        ' found under Mono). A failed start is ignored.
        myProcess.StartInfo.FileName = Config.AsString(FastFinderCommons.Configuration.ConfigItem.AppPfadFFviewer, Nothing)
        Try
            myProcess.Start()
            SetForegroundWindow(myProcess.MainWindowHandle) 'bringt den Prozess in den Vordergrund
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toggles debug logging. Switching it on creates, or overwrites, FFEdgeLog.txt in the user's
    ''' local application data folder and routes Trace output to it with auto-flush. Switching it
    ''' off removes every trace listener and closes the file.
    ''' </summary>
    Private Sub OnDebug()
        FehlersuchModusEingeschaltet = Not FehlersuchModusEingeschaltet
        FehlersuchModusChanged = True
        If FehlersuchModusEingeschaltet Then
            FastFinderCommons.Configuration.FFEdgeLogFile =
                IO.File.Create(Windows.Forms.Application.LocalUserAppDataPath & "\FFEdgeLog.txt")
            System.Diagnostics.Trace.Listeners.Add(New System.Diagnostics.TextWriterTraceListener(FastFinderCommons.Configuration.FFEdgeLogFile))
            System.Diagnostics.Trace.AutoFlush = True
        Else
            System.Diagnostics.Trace.Listeners.Clear()
            FastFinderCommons.Configuration.FFEdgeLogFile.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the about text line by line: product name, version, commons version and the
    ''' description of the configured user group. The text ends with a line break, so callers can
    ''' append further lines.
    ''' </summary>
    Private Function OnUeber() As String
        Dim anwenderGroup As FastFinderCommons.Configuration.UserGroup =
                Config.AsInteger(FastFinderCommons.Configuration.ConfigItem.UserGroup, Nothing)

        Dim benutzergruppe As String = Config.UserGroupDescription(anwenderGroup)
        Return "FFedge" & FastFinderCommons.Configuration.neueZeile &
               trans.late(752, "Version") & ": 6.503.4.60" &
               FastFinderCommons.Configuration.neueZeile &
               trans.late(753, "CommonsVersion") & ": " & FastFinderCommons.Configuration.FFCVersion() &
               FastFinderCommons.Configuration.neueZeile & trans.late(754, "Benutzergruppe") & ": " & benutzergruppe & FastFinderCommons.Configuration.neueZeile
    End Function


End Class
