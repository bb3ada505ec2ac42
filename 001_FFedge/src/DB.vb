Option Compare Text
Imports FastFinderCommons

''' <summary>
''' What the whole add-in shares: host, settings, translation, licence, the connection to DLM_SE and
''' the tables that are loaded once, and the writing of the documents into the database.
''' </summary>
Friend Module DB

    ''' <summary>
    ''' Product name shared as a constant across the add-in.
    ''' </summary>
    Friend Const ProductName As String = "FastFinder"

    ''' <summary>
    ''' The Solid Edge application object shared by the whole add-in.
    ''' </summary>
    Friend seApp As SolidEdgeFramework.Application
    Friend SEVersion As Integer
    ''' <summary>
    ''' The single DLM object every query and write in this module goes through; isDataAvailable
    ''' points it at the registry's SQL server before anything is loaded.
    ''' </summary>
    Friend GlobalDLM As New DLM
    Friend Config As New Configuration.ConfigClass
    ''' <summary>
    ''' Taken from Config when the module starts and taken again after Config.Load in
    ''' isDataAvailable, so the module field follows the loaded settings.
    ''' </summary>
    Friend trans As Configuration.TranslationClass = Config.trans
    Friend Lizenz As Licence
    Friend MetaDaten As MetadatenForm
    Friend FirstOnConnectToEnvironment As Boolean = True
    ''' <summary>While set, BeforeDocumentSave stamps nothing (SaveAs of the revision).</summary>
    Friend noSaveAction As Boolean
    ''' <summary>
    ''' Category tables of assemblies, parts and drafts; they stay Nothing until isDataAvailable has
    ''' run its load step by step, and a failure part-way leaves the later ones unset.
    ''' </summary>
    Friend KatAssemb, KatPart, KatDraft As DataTable

    ''' <summary>
    ''' DatenVersucht marks that a load was attempted and DatenDa that every step of it succeeded;
    ''' together they cache the outcome between calls.
    ''' </summary>
    Private DatenVersucht, DatenDa As Boolean

    ''' <summary>
    ''' On the first call (or with Neu) connects to the server of the registry, loads the settings
    ''' (the user's own and every other user's records) and the category tables; tells whether that worked.
    ''' </summary>
    Friend Function isDataAvailable(Optional ByVal Neu As Boolean = False) As Boolean
        ' Only the first call or an explicit Neu retries; a failed attempt is remembered as well,
        ' so later calls return False at once instead of reconnecting.
        If Neu OrElse Not DatenVersucht Then
            DatenVersucht = True
            ' Cleared before the attempt so an exception at any step leaves the result False.
            DatenDa = False
            Try
                GlobalDLM.ServerName = Configuration.SQLServerNameOfRegistry
                Config.Load(GlobalDLM.LoginName, True)
                trans = Config.trans
                KatAssemb = Tabelle("SELECT * FROM " & DLM.Tables(DLM.TableName.KategorieBaugruppen).Name)
                KatPart = Tabelle("SELECT * FROM " & DLM.Tables(DLM.TableName.KategorieBauteile).Name)
                KatDraft = Tabelle("SELECT * FROM " & DLM.Tables(DLM.TableName.KategorieZeichnungen).Name)
                DatenDa = True
            Catch ex As Exception
                ' The error is only written to the debug output; callers learn of it only through
                ' the False result.
                Debug.WriteLine(Now & ": isDataAvailable: " & ex.Message)
            End Try
        End If
        Return DatenDa
    End Function

    ''' <summary>Reads a whole query into a DataTable (the caller sets the parameters).</summary>
    Private Function Tabelle(ByVal Sql As String) As DataTable
        ' The reader is opened before the Try, so an exception from SQLExecute itself propagates
        ' to the caller without a reader to close.
        Dim dr As SqlClient.SqlDataReader = GlobalDLM.SQLExecute(Sql, DLM.DBCmd.Reader, "DLM_SE", Nothing)
        Dim t As New DataTable
        Try
            ' Load consumes the whole result set into memory, so the connection behind the reader
            ' is not needed once this returns.
            t.Load(dr)
        Finally
            ' Closed in Finally so a Load failure still releases the reader before the exception
            ' goes on.
            dr.Close()
        End Try
        Return t
    End Function

    ''' <summary>The rows of DLM_Schriftkopf with this name (title block, mandatory fields, import, export).</summary>
    Friend Function fuellenEigenschaftsTabelle(ByVal Name As String) As DataTable
        Dim T As DLM.TableSpec = DLM.Tables(DLM.TableName.AttributeConfig)
        ' The parameter is registered on the table spec first; Tabelle then runs the query text
        ' that refers to @Name.
        GlobalDLM.SQLParam(T, "Name", Name)
        Return Tabelle("SELECT * FROM " & T.Name & " WHERE Name = @Name")
    End Function

#Region "Dokumenttypen"
    Friend Function getExtensionFromDocumentTypeConstants(ByVal Typ As SolidEdgeFramework.DocumentTypeConstants) As String
        Select Case Typ
            ' Synchronous and ordered variants map to the same extension, so callers cannot tell
            ' them apart by the result.
            Case SolidEdgeFramework.DocumentTypeConstants.igPartDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncPartDocument
                Return ".par"
            Case SolidEdgeFramework.DocumentTypeConstants.igSheetMetalDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncSheetMetalDocument
                Return ".psm"
            ' A weldment assembly counts as an assembly here, while a plain weldment gets its own
            ' ".pwd".
            Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument,
                 SolidEdgeFramework.DocumentTypeConstants.igWeldmentAssemblyDocument
                Return ".asm"
            Case SolidEdgeFramework.DocumentTypeConstants.igWeldmentDocument
                Return ".pwd"
            Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                Return ".dft"
            Case Else
                ' Any other document type gives "", which getKatTypeFromDocumentTypeConstants
                ' turns into Keine.
                Return ""
        End Select
    End Function

    Friend Function getKatTypeFromDocumentTypeConstants(ByVal Typ As SolidEdgeFramework.DocumentTypeConstants) As Configuration.KatType
        Select Case getExtensionFromDocumentTypeConstants(Typ)
            Case ".asm" : Return Configuration.KatType.Baugruppe
            Case ".dft" : Return Configuration.KatType.Zeichnung
            Case "" : Return Configuration.KatType.Keine
            ' ".par", ".psm" and ".pwd" all fall here, so weldments count as Bauteil.
            Case Else : Return Configuration.KatType.Bauteil
        End Select
    End Function

    ''' <summary>Parts, sheet metal parts and weldments carry a material (Mechanical Modeling).</summary>
    Friend Function isMechanicalModelingTypeFromDocumentTypeConstants(ByVal Typ As SolidEdgeFramework.DocumentTypeConstants) As Boolean
        ' True exactly for the types whose extension is ".par", ".psm" or ".pwd".
        Return getKatTypeFromDocumentTypeConstants(Typ) = Configuration.KatType.Bauteil
    End Function
#End Region

#Region "Überwachte Verzeichnisse"
    ''' <summary>
    ''' Up to five folder levels below the first matching watched folder, filled up with ""; e.g.
    ''' watched \\srv\cad, file \\srv\cad\Proj\A\x.par gives {"Proj", "A", "", "", ""}.
    ''' </summary>
    Friend Function getEbenenUnderWatchFolder(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String()
        ' Always five entries, so callers can index levels 0 to 4 without checking the length.
        Dim retVal() As String = {"", "", "", "", ""}
        ' The watched folders are a ";" list; only the first one that prefixes the path is used.
        For Each d As String In configWatchFolder.Split(";"c)
            ' The path is brought into the same form as the watched folder (UNC or drive letter)
            ' before comparing, so Z:\cad\x.par still matches \\srv\cad when Z: is mapped there.
            Dim p As String = If(unc.isUNC(d), unc.toUNC(PathToCheck), unc.toLocal(PathToCheck))
            ' Blank entries are skipped, and the comparison ignores case and the entry's
            ' surrounding blanks.
            If d.Trim.Length > 0 AndAlso p.ToLower.StartsWith(d.ToLower.Trim()) Then
                ' Empty pieces from doubled or leading separators are dropped, so "\Proj\A\x.par"
                ' gives {"Proj", "A", "x.par"}.
                Dim Dirs() As String = p.Substring(d.Trim.Length).Split("\"c, "/"c).Where(Function(s) s.Length > 0).ToArray
                ' The last piece is the file name and is left out: for {"Proj", "A", "x.par"} the
                ' bound is Min(2, 5) - 1 = 1, filling levels 0 and 1; with seven pieces the bound
                ' is 4 and five levels are filled.
                For i As Integer = 0 To Math.Min(Dirs.Length - 1, 5) - 1
                    retVal(i) = Dirs(i)
                Next
                Exit For
            End If
        Next
        Return retVal
    End Function

    ''' <summary>Paths in UNC or drive form, as the watched folders are written.</summary>
    Public Class unc
        ''' <summary>The path in the form of the first matching watched folder, else "".</summary>
        Public Shared Function getWatchedPathAndName(ByVal PathToCheck As String) As String
            ' Same matching as getEbenenUnderWatchFolder, but the whole converted path is returned
            ' rather than its levels.
            For Each d As String In Config.AsString(Configuration.ConfigItem.WatchFolder).Split(";"c)
                Dim p As String = If(isUNC(d), toUNC(PathToCheck), toLocal(PathToCheck))
                If d.Trim.Length > 0 AndAlso p.ToLower.StartsWith(d.ToLower.Trim()) Then Return p
            Next
            Return ""
        End Function

        Public Shared Function isUNC(ByVal Filename As String) As Boolean
            Return Filename.StartsWith("\\")
        End Function

        ''' <summary>Z:\p\a.par becomes \\srv\cad\p\a.par when Z: is mapped to \\srv\cad.</summary>
        Public Shared Function toUNC(ByVal Filename As String) As String
            If isUNC(Filename) Then Return Filename
            ' Each call enumerates the drives again through the Scripting FileSystemObject, so a
            ' drive mapped in the meantime is taken into account.
            For Each si As Scripting.Drive In New Scripting.FileSystemObject().Drives
                ' The first drive whose Path prefixes the name wins; its ShareName replaces that
                ' prefix and a leading "\" of the remainder is dropped so exactly one separator
                ' joins them.
                If si.ShareName IsNot Nothing AndAlso Filename.ToLower.StartsWith(si.Path.ToLower) Then
                    Return si.ShareName & "\" & Filename.Substring(si.Path.Length).TrimStart("\"c)
                End If
            Next
            ' A name on no mapped drive comes back unchanged, so callers may still receive a
            ' drive-letter path.
            Return Filename
        End Function

        ''' <summary>The reverse of toUNC.</summary>
        Public Shared Function toLocal(ByVal Filename As String) As String
            If Not isUNC(Filename) Then Return Filename
            For Each si As Scripting.Drive In New Scripting.FileSystemObject().Drives
                ' Drives without a share name are skipped; the comparison of the share prefix
                ' ignores case.
                If Not String.IsNullOrEmpty(si.ShareName) AndAlso Filename.ToLower.StartsWith(si.ShareName.ToLower) Then
                    Return si.Path & "\" & Filename.Substring(si.ShareName.Length).TrimStart("\"c)
                End If
            Next
            ' A UNC path that no drive maps to stays in UNC form.
            Return Filename
        End Function
    End Class
#End Region

#Region "Revisionen"
    ''' <summary>A revision of a document, as the choice of the used parts shows it.</summary>
    Friend Class Revision
        ''' <summary>
        ''' All fields are fixed at construction; Datum holds the date as text from the database.
        ''' </summary>
        Public ReadOnly Name, RevBez, Filename, Anwender, Datum As String
        Public Sub New(ByVal Name As String, ByVal RevBez As String, ByVal Filename As String, ByVal Anwender As String, ByVal Datum As String)
            Me.Name = Name : Me.RevBez = RevBez : Me.Filename = Filename : Me.Anwender = Anwender : Me.Datum = Datum
        End Sub
        Public ReadOnly Property Description As String
            Get
                ' Without a revision label only the file name (the full path as stored) is shown.
                If RevBez.Length = 0 Then Return Filename
                ' Example: Name "Welle", RevBez "B", Filename "C:\cad\Welle.par", Anwender "mm",
                ' Datum "01.01.2020" gives "Welle B (Welle.par, mm 01.01.2020)".
                Return String.Format("{0} {1} ({2}, {3} {4})", Name, RevBez, IO.Path.GetFileName(Filename), Anwender, Datum)
            End Get
        End Property
        Public Overrides Function ToString() As String
            ' ToString returns Description so list controls display it.
            Return Description
        End Function
    End Class

    ''' <summary>A used part (Occurrence) or model (ModelLink) with its revisions.</summary>
    Friend Class Link
        Public ReadOnly CurrentLink, Name As String
        Public ReadOnly Occurrence As Object
        ''' <summary>
        ''' The only mutable member: holds the link the user picked, while CurrentLink keeps the one
        ''' in the document.
        ''' </summary>
        Public SelectedLink As String
        Private ReadOnly _Revisions As List(Of Revision)
        Public Sub New(ByVal CurrentLink As String, ByVal Name As String, ByVal Revisions As List(Of Revision), ByVal Occurrence As Object)
            Me.CurrentLink = CurrentLink : Me.Name = Name : _Revisions = Revisions : Me.Occurrence = Occurrence
        End Sub
        Public ReadOnly Property Revisions As List(Of Revision)
            Get
                ' Returns the list given to the constructor, not a copy, so changes to it are seen
                ' by every holder.
                Return _Revisions
            End Get
        End Property
    End Class

    ''' <summary>All documents of the database with this file-name field and this extension.</summary>
    Friend Function findRevisions(ByVal FileName As String, ByVal Extension As String) As List(Of Revision)
        Dim T0 As DLM.TableSpec = DLM.Tables(0)
        ' The order of F fixes the column positions read below: 0 name, 1 revision, 2 path, 3
        ' user, 4 last modified.
        Dim F As DLM.FieldIDs() = {DLM.FieldIDs.FileName, DLM.FieldIDs.RevBez, DLM.FieldIDs.PathAndName, DLM.FieldIDs.Anwender, DLM.FieldIDs.Lastmodified}
        GlobalDLM.SQLParam(T0, "Name", FileName)
        GlobalDLM.SQLParam(T0, "Ext", Extension)
        Dim rv As New List(Of Revision)
        ' Column names come from DLM.DFN in brackets, while the compared values go in as @Name and
        ' @Ext parameters.
        For Each r As DataRow In Tabelle("SELECT " & String.Join(", ", F.Select(Function(x) "[" & DLM.DFN(x) & "]")) & " FROM " & T0.Name &
                                         " WHERE [" & DLM.DFN(F(0)) & "] = @Name AND [" & DLM.DFN(DLM.FieldIDs.Filetype) & "] = @Ext").Rows
            ' Database nulls become "", so Revision.Description falls back to the file name when
            ' the revision label is null.
            rv.Add(New Revision(Text(r(0)), Text(r(1)), Text(r(2)), Text(r(3)), Text(r(4))))
        Next
        Return rv
    End Function

    Private Function Text(ByVal o As Object) As String
        ' DBNull becomes ""; any other value is converted with CStr, so a date becomes text in the
        ' current culture.
        Return If(IsDBNull(o), "", CStr(o))
    End Function

    ''' <summary>
    ''' The revisions of a document sorted by revision, rows 0 to 3: number, date, name and text;
    ''' one column per revision.
    ''' </summary>
    Friend Function getAllRevisionsFromDB(ByVal DokuBez As String, ByVal Extension As String) As String(,)
        Dim T0 As DLM.TableSpec = DLM.Tables(0)
        ' The order of F is the row order of the result: 0 revision label, 1 revision date, 2
        ' reviser, 3 revision text.
        Dim F As DLM.FieldIDs() = {DLM.FieldIDs.RevBez, DLM.FieldIDs.RevDatum, DLM.FieldIDs.RevisionVon, DLM.FieldIDs.RevText}
        GlobalDLM.SQLParam(T0, "DokuBez", DokuBez)
        GlobalDLM.SQLParam(T0, "Ext", Extension)
        ' ORDER BY 1 sorts by the first selected column, the revision label, as text.
        Dim t As DataTable = Tabelle("SELECT " & String.Join(", ", F.Select(Function(x) "[" & DLM.DFN(x) & "]")) & " FROM " & T0.Name &
                                     " WHERE [" & DLM.DFN(DLM.FieldIDs.DokuBez) & "] = @DokuBez AND [" & DLM.DFN(DLM.FieldIDs.Filetype) & "] = @Ext ORDER BY 1")
        ' With no matching row the upper bound is -1, giving a 4 by 0 array and an empty loop.
        Dim rv(3, t.Rows.Count - 1) As String
        For i As Integer = 0 To t.Rows.Count - 1
            For z As Integer = 0 To 3
                rv(z, i) = Text(t.Rows(i)(z))
            Next
        Next
        Return rv
    End Function
#End Region

#Region "Schreiben"
    ''' <summary>Records a reserved file name for the user.</summary>
    Friend Sub SaveReservationToDB(ByVal PathAndName As String)
        Dim T As DLM.TableSpec = DLM.Tables(6)
        ' Each insert records the path, the current user as editor and the current time.
        GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.PathAndName), PathAndName)
        GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.Bearbeiter), GlobalDLM.UserName)
        GlobalDLM.SQLParam(T, "Date", Now)
        GlobalDLM.SQLExecute(GlobalDLM.CreateInsertCommandText(T), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    ''' <summary>
    ''' Writes the document anew into DLM_SE: its row with every field the FFDocument gives, its
    ''' custom properties and (unless OhneLinks) the parts of an assembly or the models of a draft.
    ''' An entry already there (same checksum) keeps its Id and is replaced.
    ''' </summary>
    Friend Sub SaveDocToDB(ByVal Doc As FFDocument, ByVal OhneLinks As Boolean)
        Dim T0 As DLM.TableSpec = DLM.Tables(0)
        Dim IdName As String = DLM.DFN(DLM.FieldIDs.Id)
        ' The document is identified by the checksum of its internal path and name, so the same
        ' file is found again under its old Id.
        GlobalDLM.SQLParam(T0, DLM.DFN(DLM.FieldIDs.Checksum), DLM.Checksum(Doc.getPathAndNameInternal))
        Dim AltId As Object = GlobalDLM.SQLExecute("SELECT " & IdName & " FROM " & T0.Name & " WHERE " & DLM.DFN(DLM.FieldIDs.Checksum) & " = @" & DLM.DFN(DLM.FieldIDs.Checksum), DLM.DBCmd.Scalar, "DLM_SE", Nothing)
        ' A new Guid is made only when the lookup returns Nothing; otherwise the earlier Id is
        ' kept so other rows referring to it stay valid.
        Dim Id As Guid = If(AltId Is Nothing, Guid.NewGuid, CType(AltId, Guid))
        ' All rows with this Id in tables 0 to 4 are deleted first, so the inserts below replace
        ' the old entry instead of duplicating it.
        For t As Integer = 0 To 4
            GlobalDLM.SQLParam(DLM.Tables(t), IdName, Id)
            GlobalDLM.SQLExecute("DELETE FROM " & DLM.Tables(t).Name & " WHERE " & IdName & " = @" & IdName, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
        Next

        ' Every field of table 0 gets a parameter, set or not, so the generated insert always
        ' finds one for each column.
        For Each fs As DLM.FieldSpec In T0.Fields
            Dim Wert As Object = Nothing
            Select Case fs.FieldID
                Case DLM.FieldIDs.Id : Wert = Id
                Case DLM.FieldIDs.LastStatuschange : Wert = Now
                Case DLM.FieldIDs.ChangedBy : Wert = GlobalDLM.UserName
                Case Else
                    ' Other fields take the document's value for that FieldID; an unset field
                    ' stays Nothing.
                    Dim p As FFDocument.SEPropType = Doc(fs.FieldID)
                    If p.isSet Then Wert = p.Value
            End Select
            GlobalDLM.SQLParam(T0, fs.Name, Wert)
        Next
        GlobalDLM.SQLExecute(GlobalDLM.CreateInsertCommandText(T0), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)

        Dim T1 As DLM.TableSpec = DLM.Tables(1)
        For Each cp As FFDocument.CustomProperty In Doc.BenDef
            ' The index of the value's runtime type in cBenTypes chooses its value column; a null
            ' value or a type not in the list gives -1.
            Dim i As Integer = If(cp.Value Is Nothing, -1, Array.IndexOf(DLM.cBenTypes, cp.Value.GetType))
            If i < 0 Then Continue For
            GlobalDLM.SQLParam(T1, IdName, Id)
            GlobalDLM.SQLParam(T1, "Name", cp.Name)
            For j As Integer = 0 To DLM.cBenWert.Length - 1
                ' Only the column matching the type receives the value, the rest get Nothing: a
                ' value whose type is entry 1 of cBenTypes fills only cBenWert(1).
                GlobalDLM.SQLParam(T1, DLM.cBenWert(j), If(i = j, cp.Value, Nothing))
            Next
            ' The type label is taken from the same index, so cBenType must be aligned with
            ' cBenTypes.
            GlobalDLM.SQLParam(T1, "Type", DLM.cBenType(i))
            GlobalDLM.SQLParam(T1, DLM.DFN(DLM.FieldIDs.LastStatuschange), Now)
            GlobalDLM.SQLExecute(GlobalDLM.CreateInsertCommandText(T1), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
        Next

        ' Runs after the document row is written and uses the same Id as its key.
        If Not OhneLinks Then SaveLinksToDB(Doc.SEDocument, Id)
    End Sub

    ''' <summary>One row per linked file with the number of its uses.</summary>
    Private Sub SaveLinksToDB(ByVal SEDoc As SolidEdgeFramework.SolidEdgeDocument, ByVal Id As Guid)
        ' Counts ignore case, so "C:\a\b.par" and "c:\A\B.PAR" are one link; the key keeps the
        ' spelling seen first.
        Dim Anzahl As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim T As DLM.TableSpec
        Select Case SEDoc.Type
            Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument,
                 SolidEdgeFramework.DocumentTypeConstants.igWeldmentAssemblyDocument
                T = DLM.Tables(DLM.TableIDs.DMSasmLinks)
                ' The assignment works because the Select branch has already checked the document
                ' type.
                Dim Asm As SolidEdgeAssembly.AssemblyDocument = SEDoc
                For Each o As SolidEdgeAssembly.Occurrence In Asm.Occurrences
                    ' Each occurrence adds one, so a part placed three times gets one row with
                    ' Anzahl 3.
                    Anzahl(o.OccurrenceFileName) = If(Anzahl.ContainsKey(o.OccurrenceFileName), Anzahl(o.OccurrenceFileName), 0) + 1
                Next
            Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                T = DLM.Tables(DLM.TableIDs.DMSdraftLinks)
                Dim Dft As SolidEdgeDraft.DraftDocument = SEDoc
                For Each m As SolidEdgeDraft.ModelLink In Dft.ModelLinks
                    Anzahl(m.FileName) = If(Anzahl.ContainsKey(m.FileName), Anzahl(m.FileName), 0) + 1
                Next
            Case Else
                ' Parts and other types have no links; returning here also avoids using T before
                ' it is assigned.
                Return
        End Select
        For Each kv As KeyValuePair(Of String, Integer) In Anzahl
            GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.Id), Id)
            ' Each row holds the bare file name, the full path and the checksum of that path.
            GlobalDLM.SQLParam(T, "LinkDateiname", IO.Path.GetFileName(kv.Key))
            GlobalDLM.SQLParam(T, "LinkPathAndName", kv.Key)
            GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.Checksum), DLM.Checksum(kv.Key))
            GlobalDLM.SQLParam(T, "Anzahl", kv.Value)
            GlobalDLM.SQLParam(T, "LinkTyp", 0)
            GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.LastStatuschange), Now)
            GlobalDLM.SQLExecute(GlobalDLM.CreateInsertCommandText(T), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
        Next
    End Sub
#End Region

#Region "Geöffnete Dateien"
    ''' <summary>Records in DLM_SE that the user has the file open.</summary>
    Friend Sub setFileIsOpened(ByVal PathAndName As String)
        ' Any earlier entry of this user for the same file is deleted first, so opening a file
        ' twice leaves one row.
        setFileIsClosed(PathAndName)
        Dim T As DLM.TableSpec = DLM.Tables(14)
        GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.PathAndName), PathAndName)
        GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.Checksum), DLM.Checksum(PathAndName))
        GlobalDLM.SQLParam(T, "Benutzer", GlobalDLM.UserName)
        GlobalDLM.SQLParam(T, "Date", Now)
        GlobalDLM.SQLExecute(GlobalDLM.CreateInsertCommandText(T), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    Friend Sub setFileIsClosed(ByVal PathAndName As String)
        Dim T As DLM.TableSpec = DLM.Tables(14)
        ' Only this user's row for the file is deleted; other users' entries for it remain.
        GlobalDLM.SQLParam(T, DLM.DFN(DLM.FieldIDs.Checksum), DLM.Checksum(PathAndName))
        GlobalDLM.SQLParam(T, "Benutzer", GlobalDLM.UserName)
        GlobalDLM.SQLExecute("DELETE FROM " & T.Name & " WHERE " & DLM.DFN(DLM.FieldIDs.Checksum) & " = @" & DLM.DFN(DLM.FieldIDs.Checksum) &
                             " AND Benutzer = @Benutzer", DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    ''' <summary>On quitting: no file of the user is open any more.</summary>
    Friend Sub setAllFilesAreClosed()
        Dim T As DLM.TableSpec = DLM.Tables(14)
        GlobalDLM.SQLParam(T, "Benutzer", GlobalDLM.UserName)
        ' Deletes every row of the user regardless of file, rather than closing them one by one.
        GlobalDLM.SQLExecute("DELETE FROM " & T.Name & " WHERE Benutzer = @Benutzer", DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub
#End Region
End Module
