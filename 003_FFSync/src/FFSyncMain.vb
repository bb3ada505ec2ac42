' Synchronises a database of documents with the files below a watched folder and returns 0 when
' any row changed, 1 otherwise. Main loads the connection and configuration, deletes rows whose
' files have vanished, then walks the watch folder recursively and hands each selected file to
' addFileToDB. addFileToDB uses exitstsInDB to skip, replace or add the file. SE-type files go
' through AddSldEdgeDoks, which reads versions, FOP status, properties and links through Revision
' Manager and PropertySets; other files get placeholder rows from AddDok. Module fields carry the
' counters, the error list and the open property sets between calls, and the unc class converts
' between drive-letter and share paths so paths compare in the watched-folder form.
Imports System.IO
Imports FastFinderCommons
Imports FastFinderCommons.DLM
Imports FastFinderCommons.Configuration
Imports SolidEdgeFileProperties
Imports System.Data.SqlClient

Module FFSyncMain
    Private theDLM As DLM
    Private config As ConfigClass
    Private trans As TranslationClass
    ''' <summary>
    ''' Counters summed in Main to choose the exit code. DeleteDokFromDB raises DeleteCount during
    ''' updates too, so a replaced file counts once in DeleteCount and once in UpdateCount.
    ''' </summary>
    Private DeleteCount As Long = 0
    Private AddCount As Long = 0
    Private UpdateCount As Long = 0
    ''' <summary>
    ''' Created in Main only after DLM and configuration are loaded; every other method adds to it
    ''' without checking for Nothing, so it must exist before removeFromDB runs.
    ''' </summary>
    Private errorList As List(Of FileError)
    Private dbg As Boolean = False
    ''' <summary>
    ''' One recorded problem: the affected path, or an empty string for errors not tied to a file,
    ''' plus the message text.
    ''' </summary>
    Private Structure FileError
        Public ReadOnly Filename As String
        Public ReadOnly Message As String
        Public Sub New(ByVal Filename As String, ByVal Message As String)
            Me.Filename = Filename
            Me.Message = Message
        End Sub
    End Structure
    ''' <summary>
    ''' One custom property of the entry being read; ID is the cBenType code whose cBenTypes entry
    ''' matched the runtime type of Value.
    ''' </summary>
    Public Structure SEFileProperty
        Public Name As String
        Public Value As Object
        Public ID As Integer
    End Structure
    ''' <summary>
    ''' Built lazily by GetProp for the current entry. Entries consumed by mapped fields are
    ''' removed, and AddSldEdgeDoks writes whatever remains as custom-property rows.
    ''' </summary>
    Private CustomProperties As Dictionary(Of String, SEFileProperty) = Nothing
    ''' <summary>
    ''' Property sets of the file being read. Nothing means GetProp opens the file on its next call,
    ''' so callers reset it before each new entry.
    ''' </summary>
    Private oPropSets As PropertySets = Nothing
    ''' <summary>
    ''' Sets the main thread to a single-threaded apartment, which the COM objects created here
    ''' (Revision Manager, property sets, FileSystemObject) then run in.
    ''' </summary>
    <STAThread()> _
    Function Main() As Integer
        Dim Param As String
        Dim retval As Integer = 0
        Dim WatchFolder As String = ""
        ' The argument "debug" in any case turns on the trace log. Any other argument becomes the
        ' watch folder, and the last one wins. Example: arguments "D:\Data debug" give watch
        ' folder D:\Data with logging on.
        For Each Param In My.Application.CommandLineArgs
            If (Param.ToLower.Equals("debug")) Then
                dbg = True
                ' File.Create overwrites the log on every debug run. Debug.WriteLine output
                ' reaches this listener because Debug and Trace share one listener collection, and
                ' AutoFlush keeps the log complete if the process ends abruptly.
                Dim logStream As IO.Stream = IO.File.Create(System.Windows.Forms.Application.LocalUserAppDataPath & "\FFSyncLog.txt")
                Trace.Listeners.Add(New TextWriterTraceListener(logStream))
                Trace.AutoFlush = True
            Else
                WatchFolder = Param
            End If
        Next
        Debug.WriteLine(Now & ": " & "Start FFSync at " & Now)
        Try
            ' Order matters here: the server name must be set before the login name is read, the
            ' configuration is loaded for that login, and trans must be set before any translated
            ' message is built.
            theDLM = New DLM
            theDLM.ServerName = SQLServerNameOfRegistry
            config = New ConfigClass
            config.Load(theDLM.LoginName)
            trans = config.trans
            ' With no folder argument, the first watched folder from the configuration is used.
            If WatchFolder.Length = 0 Then
                WatchFolder = config.firstWatchFolder
            End If
            errorList = New List(Of FileError)
            ' Vanished files are removed before the scan and independently of whether the watch
            ' folder is valid.
            removeFromDB()
            ' The folder must lie inside one of the semicolon-separated watched folders. If not, a
            ' single error ("no watched directory given") is recorded and no file is scanned.
            If WatchFolder.Length = 0 OrElse Not (isWatched(WatchFolder, config.AsString(ConfigItem.WatchedFolderList))) Then
                errorList.Add(New FileError("", "kein überwachtes Verzeichnis angegeben"))
            Else
                Dim sFiles As List(Of String) = addFolderFilesToSelectionList(WatchFolder, True)
                If sFiles.Count > 0 Then
                    addFilesToDb(sFiles)
                End If
            End If
        Catch ex As Exception
            ' Any exception from setup, removal or the scan ends that phase, but the summary and
            ' exit code below still run.
            Debug.WriteLine(Now & ": " & ex.Message)
            If Not errorList Is Nothing Then
                errorList.Add(New FileError("", ex.Message))
            End If
        End Try
        theDLM.SQLExecute("", CommandType.TableDirect, "DLM_SE")
        Try
            ' Exit code 0 means at least one row was deleted, updated or added. Errors are written
            ' to the log only when nothing changed and debug mode is on.
            If (DeleteCount + AddCount + UpdateCount > 0) Then
                ' LastDBChange is stamped only when the database actually changed.
                theDLM.LastDBChange = Now
                If DeleteCount > 0 Then
                    Debug.WriteLine(Now & ": " & DeleteCount.ToString & " nicht mehr vorhandene Dateien gelöscht.")
                End If
                If UpdateCount > 0 Then
                    Debug.WriteLine(Now & ": " & UpdateCount.ToString & " geänderte Dateien in DB aktualisiert.")
                End If
                If AddCount > 0 Then
                    Debug.WriteLine(Now & ": " & AddCount.ToString & " neue Dateien zur DB hinzugefügt.")
                End If
                retval = 0
            Else
                If dbg = True Then
                    For Each err As FileError In errorList
                        Debug.WriteLine(Now & ": " & err.Filename & ": " & err.Message)
                    Next
                End If
                retval = 1
            End If
        Catch ex As Exception
        End Try
        Debug.WriteLine(Now & ": " & "Stop FFSync at " & Now)
        Return retval
    End Function
    ''' <summary>
    ''' Reads every stored PathAndName and deletes the rows whose files no longer exist. Paths
    ''' containing "!" are assembly-family member entries (written as base &amp; "!" &amp; member by
    ''' AddSldEdgeDoks); they are never checked against the file system.
    ''' </summary>
    Private Sub removeFromDB()
        Dim li As Object = New List(Of String)
        Try
            Dim StrSQL As String = "SELECT " & DFN(FieldIDs.PathAndName) & " FROM " & Tables(TableIDs.DMS).Name
            ' Paths are collected first and deleted only after the reader is closed, so reading
            ' and the delete commands do not overlap.
            Dim DbData As SqlClient.SqlDataReader = theDLM.SQLExecute(StrSQL, CommandType.Text, "DLM_SE")
            Try
                Do While (DbData.Read())
                    If Not DbData(0) Is DBNull.Value Then
                        If Not CStr(DbData(0)).Contains("!") Then
                            If IO.File.Exists(CStr(DbData(0))) = False Then
                                li.add(CStr(DbData(0)))
                            End If
                        End If
                    End If
                Loop
            Finally
                DbData.Close()
            End Try
        Catch e As Exception
            errorList.Add(New FileError("", e.Message))
        End Try
        Dim strPathAndName As String
        For Each strPathAndName In li
            ' A failed deletion is recorded with its path and the loop continues. DoEvents keeps
            ' the message loop serviced during long runs.
            Dim msg As String = DeleteDokFromDB(strPathAndName)
            If msg.Length > 0 Then
                errorList.Add(New FileError(strPathAndName, msg))
            End If
            System.Windows.Forms.Application.DoEvents()
        Next
        li.Clear()
    End Sub
    ''' <summary>
    ''' Depth-first recursion: a folder's matching files come before those of its subfolders.
    ''' Exceptions from GetFiles or GetDirectories, such as denied access, propagate up to Main and
    ''' end the whole scan.
    ''' </summary>
    Private Function addFolderFilesToSelectionList(ByVal Path As String, ByVal IncludeSubFolders As Boolean) As List(Of String)
        Dim liFiles As New List(Of String)
        Dim di As New DirectoryInfo(Path)
        Dim fi As FileInfo
        For Each fi In di.GetFiles
            If IsFileToAdd(fi.Name) Then
                liFiles.Add(IO.Path.Combine(Path, fi.Name))
            End If
        Next
        System.Windows.Forms.Application.DoEvents()
        If IncludeSubFolders Then
            Dim dir As String
            For Each dir In System.IO.Directory.GetDirectories(Path)
                liFiles.AddRange(addFolderFilesToSelectionList(dir, IncludeSubFolders))
            Next
        End If
        Return liFiles
    End Function
    ''' <summary>
    ''' One Revision Manager instance serves every file in the run. If it cannot be created, the
    ''' error is recorded and nothing is added. The Finally quits it and forces a garbage collection
    ''' so its COM references are released; errors while quitting are ignored.
    ''' </summary>
    Private Sub addFilesToDb(ByVal selectedFiles As List(Of String))
        Dim oRevManager As RevisionManager.Application
        Dim s As String
        Try
            oRevManager = New RevisionManager.Application
        Catch e As Exception
            errorList.Add(New FileError("", e.Message))
            Exit Sub
        End Try
        Try
            For Each FileName As String In selectedFiles
                ' A non-empty result is a per-file error. It is recorded and the next file is
                ' still processed.
                s = addFileToDB(FileName, oRevManager)
                If s.Length > 0 Then
                    errorList.Add(New FileError(FileName, s))
                End If
                System.Windows.Forms.Application.DoEvents()
            Next
        Finally
            Try
                oRevManager.Quit()
                oRevManager = Nothing
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()
            Catch ex As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Chooses what to do with one file. If a stored row is as new as the file, nothing happens. A
    ''' stale row is deleted and re-added, counted as an update. An unknown file is counted as an
    ''' add. Counters rise before the insert, so they count attempts. Returns an empty string on
    ''' success, otherwise the message.
    ''' </summary>
    Private Function addFileToDB(ByVal PathAndName As String, ByVal oRevManager As RevisionManager.Application) As String
        Try
            Dim bUpToDate As Boolean
            If exitstsInDB(PathAndName, bUpToDate) = True Then
                If bUpToDate Then
                    Return ""
                End If
                ' If deleting the stale row fails, its message is returned and the file is not
                ' re-added or counted.
                Dim mess As String = DeleteDokFromDB(PathAndName)
                If mess.Length > 0 Then
                    Return mess
                End If
                UpdateCount += 1
            Else
                AddCount += 1
            End If
            ' The five SE extensions take the property-reading path; any other accepted file gets
            ' a placeholder row.
            If IsSolidEdgeFile(PathAndName) Then
                ' man nehme nur den vordersten Eintrag und füge die noch nicht enthaltenen Verknüpfungen hinzu:
                Return AddSldEdgeDoks(PathAndName, oRevManager)
            End If
            If IsFileToAdd(PathAndName) Then
                Return AddDok(PathAndName)
            End If
        Catch ex As Exception
            ' Message number 607 from the translation table, with German default text, formatted
            ' with the exception message.
            Return String.Format(trans.late(607, "Unerwarteter Ausnahmefehler: {0}"), ex.Message)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Case-insensitive match on the five SE extensions. Names beginning with "~" are excluded, so
    ''' "~part.par" gives False while "part.PAR" gives True.
    ''' </summary>
    Private Function IsSolidEdgeFile(ByVal Filename As String) As Boolean
        Dim tmp As String = System.IO.Path.GetExtension(Filename).ToLower
        If tmp = ".par" OrElse tmp = ".psm" OrElse tmp = ".pwd" OrElse tmp = ".asm" OrElse tmp = ".dft" Then
            If System.IO.Path.GetFileName(Filename).StartsWith("~") Then
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Accepts a bare name or a path and tests "~" on the string it is given. The extension is
    ''' compared without its dot. SE types are always accepted, ".cfg" never, and all other types
    ''' only through the configured lists.
    ''' </summary>
    Private Function IsFileToAdd(ByVal Filename As String) As Boolean
        If Filename.StartsWith("~") Then
            Return False
        End If
        Dim tmp As String = System.IO.Path.GetExtension(Filename).ToLower
        If tmp.Length = 0 Then
            Return False
        End If
        tmp = tmp.Substring(1)
        Select Case tmp
            Case "cfg"
                Return False      ' Don't insert .cfg files (Solid Edge) into DB - No search for catalogue parts
            Case "par", "psm", "pwd", "asm", "dft"
                Return True
            Case Else
                ' Each category counts only when its own flag is on. Matching uses Contains on the
                ' lowercased list, so an extension qualifies when it occurs anywhere inside that
                ' list's text.
                If (config.AsBoolean(ConfigItem.DoSearchImages) And _
                    config.AsString(ConfigItem.GraphExtensions).ToLower.Contains(tmp)) Or _
                   (config.AsBoolean(ConfigItem.DoSearchDocs) And _
                    config.AsString(ConfigItem.OfficeExtensions).ToLower.Contains(tmp)) Or _
                   (config.AsBoolean(ConfigItem.DoSearchOthers) And _
                    config.AsString(ConfigItem.PDFExtensions).ToLower.Contains(tmp)) Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function
    ''' <summary>
    ''' Writes one main row per entry: the file itself, plus one "base!member" entry per member when
    ''' the file is an assembly family. Each entry also gets custom-property rows, and only the base
    ''' entry gets link rows. The first exception returns its message, and entries already inserted
    ''' stay in place.
    ''' </summary>
    Private Function AddSldEdgeDoks(ByVal BaseFileName As String, ByVal oRevManager As RevisionManager.Application) As String
        Try
            oPropSets = Nothing
            Dim FileList As New List(Of String)
            FileList.Add(BaseFileName)
            ' SE Baugruppe: alle Teile in die DB einfügen !
            If (BaseFileName.ToLower.EndsWith(".asm")) Then
                oPropSets = New PropertySets
                Dim bAsmFamily As Boolean
                ' Both calls return their results through ByRef arguments. Example: C:\W\Frame.asm
                ' with members A and B yields entries C:\W\Frame.asm, C:\W\Frame.asm!A and
                ' C:\W\Frame.asm!B.
                oPropSets.IsFileFamilyOfAssembly(BaseFileName, bAsmFamily)
                Dim Teile As System.Array = Nothing
                If bAsmFamily = True Then
                    Dim Anz As Integer
                    Dim strTeil As String
                    oPropSets.GetFamilyOfAssemblyMemberNames(BaseFileName, Anz, Teile)
                    For Each strTeil In Teile
                        FileList.Add(BaseFileName & "!" & strTeil)
                    Next
                End If
            End If
            For Each FileFromList As String In FileList
                Try
                    ' Any row with the same checksum is removed first. Errors are ignored here so
                    ' that the insert is still attempted.
                    Dim strSqlDelete As String = "DELETE FROM " & Tables(TableIDs.DMS).Name & " WHERE " & _
                                DFN(FieldIDs.Checksum) & " = '" & Checksum(FileFromList) & "'"
                    theDLM.SQLExecute(strSqlDelete)
                Catch e As Exception
                End Try
                ' Clearing the property sets and the custom property list makes GetProp open this
                ' entry's file and rebuild its list on its first call.
                oPropSets = Nothing
                CustomProperties = Nothing
                ' A new Guid per entry ties its main row to its custom-property and link rows.
                Dim newId As Guid = Guid.NewGuid
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Id), newId)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.LastStatuschange), Now)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.ChangedBy), theDLM.UserName)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Filename), System.IO.Path.GetFileName(FileFromList))
                ' Filetype comes from the base file, so assembly-family member entries are stored
                ' with ".asm".
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Filetype), System.IO.Path.GetExtension(BaseFileName).ToLower)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.PathAndName), FileFromList)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Checksum), Checksum(FileFromList))
                ' Up to five folder names below the watched folder, with empty strings for missing
                ' levels.
                Dim Ebenen() As String = getEbenenUnderWatchFolder(FileFromList, _
                                                                   config.AsString(ConfigItem.WatchedFolderList))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level0), Ebenen(0))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level1), Ebenen(1))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level2), Ebenen(2))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level3), Ebenen(3))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level4), Ebenen(4))
                Dim lngID As Integer
                ' lngID is reused as the ByRef output for the created version, the saved version
                ' and then the FOP status.
                oRevManager.GetCreatedSEFileVersion(FileFromList, lngID)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.SEVersion), lngID)
                oRevManager.GetSavedSEFileVersion(FileFromList, lngID)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.SEVersionSaved), lngID)
                Dim fopStatus As RevisionManager.DocFOPStatus = RevisionManager.DocFOPStatus.FopStatusUnknown
                ' True only for the base entry. Only it is opened in Revision Manager for FOP
                ' status and links; member entries keep FopStatusUnknown.
                Dim onlyTopElem As Boolean = RemoveMemberName(FileFromList).Equals(FileFromList)
                If onlyTopElem Then
                    Dim oRevDoc As RevisionManager.Document = oRevManager.Open(FileFromList)
                    ' The FOP status arrives through the ByRef lngID, and only that value is used.
                    Dim statusValid As Integer = oRevDoc.IsDocumentFOP(lngID)
                    fopStatus = CType(lngID, RevisionManager.DocFOPStatus)
                End If
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.FopStatus), fopStatus)
                Try
                    ' Every SEPropertyField is read through GetProp, which opens the property sets
                    ' on its first call. The Finally closes them even when a read throws.
                    For Each df As FieldSpec In Tables(TableIDs.DMS).Fields
                        If TypeOf df Is SEPropertyField Then
                            Dim df2 As SEPropertyField = CType(df, SEPropertyField)
                            Dim val As Object = GetProp(FileFromList, df2)
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, val)
                        End If
                    Next
                Finally
                    If Not oPropSets Is Nothing Then
                        oPropSets.Close()
                    End If
                End Try
                Dim strSqlInsert As String = theDLM.CreateInsertCommandText(Tables(TableIDs.DMS))
                theDLM.SQLExecute(strSqlInsert)
                ' Custom Properties ?
                If Not CustomProperties Is Nothing Then
                    For Each p As KeyValuePair(Of String, SEFileProperty) In CustomProperties
                        theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), DFN(FieldIDs.Id), newId)
                        theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), "Name", p.Key)
                        Dim i As Integer
                        For i = 0 To cBenType.Length - 1
                            If cBenType(i) = p.Value.ID Then
                                theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), cBenWert(i), p.Value.Value)
                            Else
                                theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), cBenWert(i), DBNull.Value)
                            End If
                        Next
                        theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), "Type", p.Value.ID)
                        theDLM.SQLParam(Tables(TableIDs.DMSCustomProps), DFN(FieldIDs.LastStatuschange), Now)
                        strSqlInsert = theDLM.CreateInsertCommandText(Tables(TableIDs.DMSCustomProps))
                        theDLM.SQLExecute(strSqlInsert)
                    Next
                End If
                ' The link table depends on the base extension: .asm and .pwd use the assembly
                ' links, .dft the draft links, and every other type the general links.
                If onlyTopElem Then     ' Verbindung eintragen:
                    Select Case System.IO.Path.GetExtension(BaseFileName).ToLower
                        Case ".asm", ".pwd"
                            InsertLinksInDB(Tables(TableIDs.DMSasmLinks), FileFromList, newId, oRevManager)
                        Case ".dft"
                            InsertLinksInDB(Tables(TableIDs.DMSdraftLinks), FileFromList, newId, oRevManager)
                        Case Else
                            InsertLinksInDB(Tables(TableIDs.DMSlinks), FileFromList, newId, oRevManager)
                    End Select
                End If
            Next
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Returns the value of one mapped property, converted to the field's SQL type, or DBNull. It
    ''' relies on AddSldEdgeDoks clearing oPropSets and CustomProperties before each entry, because
    ''' both are reused across calls for the same file.
    ''' </summary>
    Private Function GetProp(ByVal FileName As String, ByVal df As SEPropertyField) As Object
        If oPropSets Is Nothing Then
            oPropSets = New PropertySets
            Debug.WriteLine(Now & ": " & "[AddSldEdgeDoks]" & FileName)
            oPropSets.Open(FileName, True)
        End If
        ' The field's SetNameId selects the property-set name to look for. For .asm files the
        ' Mechanische_Modellierung set is never searched, so such fields fall through to the type
        ' defaults below.
        Dim fieldName As String = SEPropertySetNames(CInt(df.SEProperty.SetNameId))
        Dim fieldId As Object = df.SEProperty.ID ' ID of prop set (e.g. pidDocumentMasterProps)
        Dim retVal As Object = Nothing
        Dim propSetFound As Boolean = False
        ' propSetFound is always false, if FastFinder-Property set does not exist for this file !
        If fieldName.Equals(SEPropertySetNames(SEPropertySetNameId.Mechanische_Modellierung)) And FileName.ToLower.EndsWith(".asm") Then
        Else
            ' Sets are matched by name. A set whose Name property throws is treated as unnamed and
            ' never matches.
            For Each p As SolidEdgeFileProperties.Properties In oPropSets
                Dim NameOfPropSet As String
                Try
                    NameOfPropSet = p.Name
                Catch ex As Exception
                    NameOfPropSet = ""
                End Try
                If NameOfPropSet.Equals(fieldName) Then
                    propSetFound = True
                    Exit For
                End If
            Next
        End If
        If propSetFound Then
            If fieldName.Equals(SEPropertySetNames(SEPropertySetNameId.BenutzerDefinierte_Eigenschaften)) Then
                ' Built once per entry. A property is kept only if it has a name and its value's
                ' runtime type matches a cBenTypes entry. Null values, unmatched types and
                ' duplicate names all end in the empty Catch and are skipped.
                If CustomProperties Is Nothing Then     ' building list of custom properties:
                    CustomProperties = New Dictionary(Of String, SEFileProperty)
                    Dim p As Properties = Nothing
                    p = CType(oPropSets(fieldName), Properties)
                    Dim i As Integer
                    For i = 0 To p.Count - 1
                        Dim aProp As [Property] = p(CType(i, Object))
                        Dim fp As SEFileProperty
                        Try
                            fp.Value = aProp.Value
                            If Not aProp.Name Is Nothing Then
                                fp.Name = aProp.Name
                                fp.Value = aProp.Value
                                Dim j As Integer
                                For j = 0 To cBenType.Length - 1
                                    If aProp.Value.GetType Is cBenTypes(j) Then
                                        fp.ID = cBenType(j)
                                        CustomProperties.Add(fp.Name, fp)
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' now, get the current property:
                Dim specialPropSet As String = CType(fieldId, String)
                If specialPropSet.Equals(DFN(FieldIDs.BriefDokArt)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLBriefDokArt)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Ersteller)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLErsteller)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.GeaendertVon)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLAenderer)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Freigabestatus)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLFreigabestatus)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Themengebiet)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLThemengebiet)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Projektnummer)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLProjektnummer)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Projektname)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLProjektname)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Gruppe)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLGruppe)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Kunde)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLKunde)
                ElseIf specialPropSet.Equals(DFN(FieldIDs.Kategorie)) Then
                    specialPropSet = config.AsString(ConfigItem.SQLKategorie)
                End If
                ' A claimed property is removed so that it is not written again as a
                ' custom-property row. A second field mapped to the same name then gets DBNull.
                If CustomProperties.ContainsKey(specialPropSet) Then
                    Dim p As SEFileProperty = CustomProperties(specialPropSet)
                    retVal = p.Value
                    CustomProperties.Remove(specialPropSet)
                End If
            Else ' DocumentSummaryprops or SummaryInfoProps
                ' A string ID looks the property up by name, any other ID by numeric property ID.
                ' A failed lookup gives Nothing and therefore DBNull.
                Dim p As [Property] = Nothing
                Dim pr As Properties
                pr = oPropSets(fieldName)
                Try
                    If TypeOf fieldId Is String Then
                        p = pr(fieldId)
                    Else
                        p = pr.PropertyByID(CType(fieldId, Integer))
                    End If
                Catch e As Exception
                    p = Nothing
                End Try
                If IsNothing(p) OrElse IsNothing(p.Value) Then
                    retVal = Nothing
                Else
                    retVal = p.Value ' only one-valued properties now ...
                End If
            End If
        End If
        ' NVarChar turns a missing value into "". Int and Float convert when a value is present; a
        ' failed conversion throws to the caller. DateTime keeps only parseable dates from 1753
        ' on, the lower bound of SQL Server datetime, so 1601-01-01 becomes DBNull. Bit treats a
        ' missing value as False.
        Select Case df.SqlDBType
            Case SqlDbType.NVarChar
                If Not TypeOf retVal Is String Then
                    If retVal Is Nothing Then
                        retVal = ""
                    Else
                        retVal = retVal.ToString
                    End If
                End If
            Case SqlDbType.Int
                If Not retVal Is Nothing Then
                    retVal = CInt(retVal)
                End If
            Case SqlDbType.DateTime
                If IsDate(retVal) Then
                    Dim datValue As Date = CDate(retVal)
                    If datValue.Year < 1753 Then
                        retVal = Nothing
                    End If
                Else
                    retVal = Nothing
                End If
            Case SqlDbType.Float
                If Not retVal Is Nothing Then
                    retVal = CDbl(retVal)
                End If
            Case SqlDbType.Bit
                If retVal Is Nothing Then
                    retVal = False
                Else
                    retVal = CBool(retVal)
                End If
        End Select
        If retVal Is Nothing Then
            retVal = DBNull.Value
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Writes one link row per distinct linked path of ParentFileName. Paths are first mapped into
    ''' the form of the matching watched folder. Occurrences of repeated links are summed, and the
    ''' first FOP status is kept; a differing one is only logged.
    ''' </summary>
    Private Sub InsertLinksInDB(ByVal Table As TableSpec, _
                                ByVal ParentFileName As String, _
                                ByVal docId As Guid, _
                                ByVal oRevManager As RevisionManager.Application)
        Dim oRevDoc As RevisionManager.Document = oRevManager.Open(ParentFileName)
        Dim oLinkedDocs As RevisionManager.LinkedDocuments = oRevDoc.LinkedDocuments
        Dim linkFiles As New Dictionary(Of String, Integer())
        Dim linkName As String
        Dim parentDirectory As String = System.IO.Path.GetDirectoryName(ParentFileName)
        Dim expectedLinkName As String
        For Each oLinkDoc As RevisionManager.Document In oLinkedDocs
            Dim linkFullName As String = oLinkDoc.FullName
            Dim fopStatus As Integer
            Dim StatusGilt As Integer = oLinkDoc.IsDocumentFOP(fopStatus)
            Dim linkFullSQLPath As String = FFSyncMain.unc.getWatchedPathAndName(linkFullName)
            linkName = FastFinderCommons.DLM.RemoveMemberName(linkFullSQLPath)
            Dim SEBaseFileName As String = System.IO.Path.GetFileName(linkName)
            expectedLinkName = System.IO.Path.Combine(parentDirectory, SEBaseFileName)
            ' When a file with the linked name exists in the parent's own folder, that location
            ' replaces the stored link path. Example: parent C:\W\A\top.asm linking
            ' C:\Old\part.par, with C:\W\A\part.par present, gives C:\W\A\part.par. The existence
            ' test uses the name without a member part, while the replacement keeps the file-name
            ' part of the full link path.
            If Not expectedLinkName.Equals(linkName) Then
                If System.IO.File.Exists(expectedLinkName) Then
                    linkFullSQLPath = System.IO.Path.Combine(parentDirectory, IO.Path.GetFileName(linkFullSQLPath))
                End If
            End If
            ' Element 0 is the summed occurrence count and element 1 the FOP status. A repeated
            ' path updates the stored array in place before it is re-added.
            Dim fNames As Integer() = New Integer() {0, 0}
            If linkFiles.ContainsKey(linkFullSQLPath) Then
                fNames = linkFiles(linkFullSQLPath)
                linkFiles.Remove(linkFullSQLPath)
                fNames(0) += oLinkDoc.Occurrences
                If fNames(1) <> fopStatus Then
                    Debug.WriteLine(Now & ": " & linkFullSQLPath & " different FOP - Information")
                End If
                linkFiles.Add(linkFullSQLPath, fNames)
            Else
                fNames(0) = oLinkDoc.Occurrences
                fNames(1) = fopStatus
                linkFiles.Add(linkFullSQLPath, fNames)
            End If
        Next
        For Each kvp As KeyValuePair(Of String, Integer()) In linkFiles
            Dim strSqlInsert As String = theDLM.CreateInsertCommandText(Table)
            theDLM.SQLParam(Table, DFN(FieldIDs.Id), docId)
            theDLM.SQLParam(Table, "LinkDateiname", System.IO.Path.GetFileName(kvp.Key))
            theDLM.SQLParam(Table, "LinkPathAndName", kvp.Key)
            theDLM.SQLParam(Table, DFN(FieldIDs.Checksum), Checksum(kvp.Key))
            theDLM.SQLParam(Table, "Anzahl", kvp.Value(0))
            theDLM.SQLParam(Table, "LinkTyp", kvp.Value(1))
            ' jetzt noch LastStatuschange eintragen:
            theDLM.SQLParam(Table, DFN(FieldIDs.LastStatuschange), Now)
            Try
                theDLM.SQLExecute(strSqlInsert)
            Catch e As System.Data.SqlClient.SqlException
                ' Only SQL errors other than 2627 propagate, ending the entry in AddSldEdgeDoks.
                If e.Number <> 2627 Then       ' doppelter Primärschlüssel
                    Throw e
                End If
            End Try
        Next
    End Sub
    ' Do we have this file in our db ?
    Private Function exitstsInDB(ByVal strFilename As String, ByRef IsUpToDate As Boolean) As Boolean
        Dim DbData As SqlDataReader
        ' Finds stored rows by the file's checksum. With several rows, the last one read decides.
        ' IsUpToDate is true when the stored change time is not older than the file's last write
        ' time: stored 10:00 with the file written at 09:30 means up to date, written at 10:05
        ' means stale. IsUpToDate is left unset when no row exists.
        Dim strSQL As String = "SELECT " & DFN(FieldIDs.LastStatuschange) & ", " & DFN(FieldIDs.Id) & " FROM " & _
                                Tables(TableIDs.DMS).Name & " WHERE " & DFN(FieldIDs.Checksum) & " = '" & Checksum(strFilename) & "'"
        DbData = theDLM.SQLExecute(strSQL, CommandType.Text, "DLM_SE")
        Try
            If DbData.HasRows Then
                Dim lastChange As Date
                Dim Id As Guid
                While DbData.Read()
                    lastChange = CDate(DbData(DFN(FieldIDs.LastStatuschange)))
                    Id = DbData(DFN(FieldIDs.Id))
                End While
                Dim fInfo As DateTime = IO.File.GetLastWriteTime(strFilename)
                IsUpToDate = DateTime.Compare(lastChange, fInfo) >= 0
                Return True
            Else
                Return False
            End If
        Finally
            DbData.Close()
        End Try
    End Function
    Private Function DeleteDokFromDB(ByVal PathAndName As String) As String
        ' The LIKE prefix on the checksum of the path without its member part removes every row
        ' whose checksum starts with it. DeleteCount rises once per successful call, not once per
        ' row.
        Dim StrSQL As String = "DELETE FROM " & Tables(TableIDs.DMS).Name & " WHERE " & _
                                DFN(FieldIDs.Checksum) & " LIKE '" & Checksum(RemoveMemberName(PathAndName)) & "%'"
        Try
            ' The result is taken as the number of rows removed; zero gives the "not in the
            ' database" message, while an exception returns its message.
            If CInt(theDLM.SQLExecute(StrSQL)) = 0 Then
                Return trans.late(677, "Dokument ist nicht in der Datenbank enthalten")
            Else
                DeleteCount += 1
            End If
        Catch e As Exception
            Return e.Message
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Inserts a placeholder row for non-SE files. The SE version and FOP fields are -1, and
    ''' Projektnummer is the file name without extension, for example "Offer123" for
    ''' C:\W\Offer123.pdf. The field loop skips Projektnummer so that this value is kept.
    ''' </summary>
    Private Function AddDok(ByVal pFileName As String) As String
        ' Muss auch als DMS Dokument einfügbar sein !
        Try
            CustomProperties = Nothing
            oPropSets = Nothing
            Dim FileList As New List(Of String)
            FileList.Add(pFileName)
            For Each fn As String In FileList
                oPropSets = Nothing
                Dim newId As Guid = Guid.NewGuid
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Id), newId)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.LastStatuschange), Now)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.ChangedBy), theDLM.UserName)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Filename), System.IO.Path.GetFileName(fn))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Filetype), System.IO.Path.GetExtension(pFileName).ToLower)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Projektnummer), System.IO.Path.GetFileNameWithoutExtension(fn))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.PathAndName), fn)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Checksum), Checksum(fn))
                Dim Ebenen() As String = getEbenenUnderWatchFolder(fn, _
                                                                   config.AsString(ConfigItem.WatchedFolderList))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level0), Ebenen(0))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level1), Ebenen(1))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level2), Ebenen(2))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level3), Ebenen(3))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.Level4), Ebenen(4))
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.SEVersion), -1)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.SEVersionSaved), -1)
                theDLM.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.FopStatus), -1)
                Dim fi As New FileInfo(fn)
                ' Every other mapped field gets a default by type: "" for text, 0 for Int, True
                ' for Bit and 0.0 for Float. Dates are the current time, except creation and
                ' last-save dates, which come from the file system.
                For Each df As FieldSpec In Tables(TableIDs.DMS).Fields
                    If df.FieldID = FieldIDs.Projektnummer Then
                        ' Eventuell später eigener Text, falls unerwünschter Text aus SE-Dokumentinfo gelesen
                    ElseIf TypeOf df Is SEPropertyField Then
                        Dim df2 As SEPropertyField = CType(df, SEPropertyField)
                        If df2.SqlDBType = SqlDbType.NVarChar Then
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, "")
                        ElseIf df2.SqlDBType = SqlDbType.DateTime Then
                            Dim dtv As Date = Now ' know nothing about creation or save time ...
                            If df2.FieldID = FieldIDs.CreationDate Then
                                dtv = fi.CreationTime
                            End If
                            If df2.FieldID = FieldIDs.LastSaveDate Then
                                dtv = fi.LastWriteTime
                            End If
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, dtv)
                        ElseIf df2.SqlDBType = SqlDbType.Int Then
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, 0)
                        ElseIf df2.SqlDBType = SqlDbType.Bit Then
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, True)
                        ElseIf df2.SqlDBType = SqlDbType.Float Then
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, 0.0)
                        Else
                            theDLM.SQLParam(Tables(TableIDs.DMS), df2.Name, "")
                        End If
                    End If
                Next
                Dim strSqlInsert As String = theDLM.CreateInsertCommandText(Tables(TableIDs.DMS))
                theDLM.SQLExecute(strSqlInsert)
            Next
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' True when the path, converted to the form of an entry (share form for share entries, drive
    ''' form otherwise), starts with that entry, compared case-insensitively after trimming. Each
    ''' conversion is done at most once. An empty entry, such as one left by a trailing semicolon,
    ''' matches every path.
    ''' </summary>
    Private Function isWatched(ByVal PathToCheck As String, ByVal configWatchFolder As String) As Boolean
        Dim directories() As String = configWatchFolder.Split(";"c)
        Dim newFileNameInUNC As String = Nothing
        Dim newFilenameInLocal As String = Nothing
        For Each d As String In directories
            If FFSyncMain.unc.isUNC(d) Then
                If newFileNameInUNC Is Nothing Then
                    newFileNameInUNC = FFSyncMain.unc.toUNC(PathToCheck)
                End If
                If newFileNameInUNC.ToLower.StartsWith(d.ToLower.Trim()) Then
                    Return True
                End If
            Else
                If newFilenameInLocal Is Nothing Then
                    newFilenameInLocal = FFSyncMain.unc.toLocal(PathToCheck)
                End If
                If newFilenameInLocal.ToLower.StartsWith(d.ToLower.Trim()) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Uses the same matching as isWatched but returns the trimmed matching entry, or "" when no
    ''' entry matches.
    ''' </summary>
    Private Function getWatchFolderOf(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String
        Dim directories() As String = configWatchFolder.Split(";"c)
        Dim newFileNameInUNC As String = Nothing
        Dim newFilenameInLocal As String = Nothing
        For Each d As String In directories
            If FFSyncMain.unc.isUNC(d) Then
                If newFileNameInUNC Is Nothing Then
                    newFileNameInUNC = FFSyncMain.unc.toUNC(PathToCheck)
                End If
                If newFileNameInUNC.ToLower.StartsWith(d.ToLower.Trim()) Then
                    Return d.Trim()
                End If
            Else
                If newFilenameInLocal Is Nothing Then
                    newFilenameInLocal = FFSyncMain.unc.toLocal(PathToCheck)
                End If
                If newFilenameInLocal.ToLower.StartsWith(d.ToLower.Trim()) Then
                    Return d.Trim()
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Takes the part of the path below the first matching watched entry, drops the file name and
    ''' splits the folders into five slots. Example: entry \\srv\cad and file
    ''' \\srv\cad\Proj\A\B\part.par give {"Proj","A","B","",""}. A file directly in the watched
    ''' folder gives five empty strings, and levels deeper than five are dropped.
    ''' </summary>
    Private Function getEbenenUnderWatchFolder(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String()
        Dim i As Integer
        Dim directories() As String = configWatchFolder.Split(";"c)
        Dim newFileNameInUNC As String = Nothing
        Dim newFilenameInLocal As String = Nothing
        Dim watchedFolder As String = ""
        For Each d As String In directories
            If FFSyncMain.unc.isUNC(d) Then
                If newFileNameInUNC Is Nothing Then
                    newFileNameInUNC = FFSyncMain.unc.toUNC(PathToCheck)
                End If
                If newFileNameInUNC.ToLower.StartsWith(d.ToLower.Trim()) Then
                    watchedFolder = newFileNameInUNC.Substring(d.Trim.Length)
                    Exit For
                End If
            Else
                If newFilenameInLocal Is Nothing Then
                    newFilenameInLocal = FFSyncMain.unc.toLocal(PathToCheck)
                End If
                If newFilenameInLocal.ToLower.StartsWith(d.ToLower.Trim()) Then
                    watchedFolder = newFilenameInLocal.Substring(d.Trim.Length)
                    Exit For
                End If
            End If
        Next
        If watchedFolder.StartsWith(IO.Path.DirectorySeparatorChar) Then
            watchedFolder = watchedFolder.Substring(1)
        End If
        watchedFolder = System.IO.Path.GetDirectoryName(watchedFolder)
        Dim retVal() As String = {"", "", "", "", ""}
        Dim Dirs() As String = watchedFolder.Split(IO.Path.DirectorySeparatorChar)
        Dim MaxIndex As Integer = Dirs.Length - 1
        If MaxIndex > 4 Then
            MaxIndex = 4
        End If
        For i = 0 To MaxIndex
            retVal(i) = Dirs(i)
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Shared path helpers that convert between drive-letter paths and share paths, using the
    ''' drives reported by FileSystemObject.
    ''' </summary>
    Public Class unc
        ''' <summary>
        ''' Returns the path converted into the form of the first watched entry it falls under, or
        ''' "" when it is under none. Unlike isWatched, it converts separately for each entry.
        ''' </summary>
        Public Shared Function getWatchedPathAndName(ByVal PathToCheck As String) As String
            Dim configWatchFolder As String = FFSyncMain.config.AsString(ConfigItem.WatchedFolderList)
            Dim directories() As String = configWatchFolder.Split(";"c)
            For Each d As String In directories
                Dim newFileNameInUNC As String = Nothing
                Dim newFilenameInLocal As String = Nothing
                If FFSyncMain.unc.isUNC(d) Then
                    newFileNameInUNC = FFSyncMain.unc.toUNC(PathToCheck)
                    If newFileNameInUNC.ToLower.StartsWith(d.ToLower.Trim()) Then
                        Return newFileNameInUNC
                    End If
                Else
                    newFilenameInLocal = FFSyncMain.unc.toLocal(PathToCheck)
                    If newFilenameInLocal.ToLower.StartsWith(d.ToLower.Trim()) Then
                        Return newFilenameInLocal
                    End If
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' A path counts as a share path when it begins with two backslashes.
        ''' </summary>
        Public Shared Function isUNC(ByVal Filename As String) As Boolean
            Return Filename.StartsWith("\\")
        End Function
        ''' <summary>
        ''' Replaces the prefix of a network drive with its share name. Example: drive Z: mapped to
        ''' \\srv\cad turns Z:\Proj\a.par into \\srv\cad\Proj\a.par. A backslash is inserted when
        ''' the remainder lacks one. Paths already in share form, or on no matching drive, come back
        ''' unchanged.
        ''' </summary>
        Public Shared Function toUNC(ByVal Filename As String) As String
            If isUNC(Filename) Then
                Return Filename
            End If
            Dim fso As New Scripting.FileSystemObject
            Dim si As Scripting.Drive
            For Each si In fso.Drives
                If Not si.ShareName Is Nothing Then
                    If Filename.ToLower.StartsWith(si.Path.ToLower) Then
                        Dim rest As String = Filename.Substring(si.Path.Length)
                        If rest.StartsWith("\") Then
                            Return si.ShareName & rest
                        Else
                            Return si.ShareName & "\" & rest
                        End If
                    End If
                End If
            Next
            Return Filename
        End Function
        ''' <summary>
        ''' The inverse of toUNC: a share-name prefix is replaced by the drive path, so
        ''' \\srv\cad\Proj\a.par becomes Z:\Proj\a.par. Drives with an empty share name are skipped,
        ''' and unmatched paths come back unchanged.
        ''' </summary>
        Public Shared Function toLocal(ByVal Filename As String) As String
            If isUNC(Filename) Then
                Dim fso As New Scripting.FileSystemObject
                Dim si As Scripting.Drive
                For Each si In fso.Drives
                    If Not String.IsNullOrEmpty(si.ShareName) Then
                        If Filename.ToLower.StartsWith(si.ShareName.ToLower) Then
                            Dim rest As String = Filename.Substring(si.ShareName.Length)
                            If rest.StartsWith("\") Then
                                Return si.Path & rest
                            Else
                                Return si.Path & "\" & rest
                            End If
                        End If
                    End If
                Next
                Return Filename
            Else
                Return Filename
            End If
        End Function


    End Class ' unc
End Module
