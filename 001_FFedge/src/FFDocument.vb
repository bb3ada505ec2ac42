' Wraps one Solid Edge document and maps database field IDs to values stored in its property sets,
' so the rest of the program reads and writes document metadata through the default SEProp
' indexer, written as Me(fid). For each field the indexer checks the column configuration. Fields
' without a Solid Edge property are computed from the path, versions or status. All other fields
' are read from the Custom set by name or from other sets by ID, then converted into SEPropType
' values. Revision, weight, material, scale and free custom-property helpers are built on that
' indexer and on the private get, set and unSet helpers at the end. Option Compare Text makes
' every =, <> and Select Case string comparison here case-insensitive.
Option Compare Text
Imports FastFinderCommons

Partial Friend Class FFDocument

	''' <summary>
	''' The wrapped COM document; every property read and write in this class goes through its
	''' Properties collection, and FirstModel and the weight and unit helpers query it directly.
	''' </summary>
	Private _SEDocument As SolidEdgeFramework.SolidEdgeDocument
    ''' <summary>
    ''' When non-empty, this name replaces the document's FullName in all path and file-name
    ''' properties below; the constructor starts it empty so the live FullName is used.
    ''' </summary>
    Private _nextFileName As String
    Private _MayKat As Boolean
    ''' <summary>
    ''' Starts True and is rewritten only by getGewicht: True after a non-zero computed weight,
    ''' False when the stored DLM_Gewicht value had to be used instead.
    ''' </summary>
    Private _GewichtIsUpToDate As Boolean = True

    ''' <summary>
    ''' Keeps a reference to the document without reading anything from it, so construction is
    ''' cheap; Material creates a temporary instance this way for the linked model.
    ''' </summary>
    Friend Sub New(ByVal pSEDocument As SolidEdgeFramework.SolidEdgeDocument)
        _SEDocument = pSEDocument
        _nextFileName = ""
    End Sub
    Friend ReadOnly Property SEDocument() As SolidEdgeFramework.SolidEdgeDocument
        Get
            Return _SEDocument
        End Get
    End Property
    ''' <summary>
    ''' Setting an empty string restores the use of the document's own FullName, because the path
    ''' properties only test for length zero.
    ''' </summary>
    Friend Property nextFileName() As String
        Get
            Return _nextFileName
        End Get
        Set(ByVal value As String)
            _nextFileName = value
        End Set
    End Property

    'Beim Speichern oder Aufnahmen werden neue Eigenschaften geschrieben:
    Friend Sub updateForSave(Optional ByVal Kopie As Boolean = False)
        ' With Kopie, kZeichenNummer, num_DokumentenRevision and DLM_NORM_KatNr are cleared too,
        ' so the saved file does not keep those values of its source.
        If Kopie Then
            Me(DLM.FieldIDs.kZeichenNummer) = Nothing
            Me(DLM.FieldIDs.num_DokumentenRevision) = Nothing
            Me(DLM.FieldIDs.DLM_NORM_KatNr) = Nothing
        End If
        ' Resetting the Solid Edge status may throw; the exception is swallowed so the field
        ' resets below still run.
        Try
            _SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable
        Catch ex As Exception
        End Try
        ' Assigning Nothing goes through the SEProp setter: Custom-set fields are deleted from the
        ' document, while fields in other sets are overwritten with Nothing only when they
        ' currently hold a value.
        Me(DLM.FieldIDs.Statusnummer) = Nothing
        ' Bearbeiter and geprueftvon are both set to the current user name, built with the column
        ' config so the text is formatted like the database column; the setter skips the write
        ' when the formatted text already matches.
        Me(DLM.FieldIDs.Bearbeiter) = New SEPropType(DB.GlobalDLM.UserName, DB.Config.DokColumnByFieldID(DLM.FieldIDs.Bearbeiter))
        Me(DLM.FieldIDs.geprueftvon) = New SEPropType(DB.GlobalDLM.UserName, DB.Config.DokColumnByFieldID(DLM.FieldIDs.geprueftvon))
        Me(DLM.FieldIDs.num_DatumDerRevision) = Nothing
        Me(DLM.FieldIDs.RevisionVon) = Nothing
        Me(DLM.FieldIDs.REVISIONSBESCHREIBUNG) = Nothing
        Me(DLM.FieldIDs.GeprueftAm) = Nothing
        Me(DLM.FieldIDs.GeometrieGeändert) = Nothing
        Me(DLM.FieldIDs.ZuletztGeändertDurchFileEDM) = Nothing
        Me(DLM.FieldIDs.ZuletztGeändertAmFileEDM) = Nothing
        Me(DLM.FieldIDs.Klasse) = Nothing
        Me(DLM.FieldIDs.Unterkategorie) = Nothing
    End Sub
    ''' <summary>
    ''' Same reset as updateForSave without Kopie, but it keeps revision date, revision author,
    ''' revision description, Klasse and Unterkategorie, and always clears DLM_NORM_KatNr, which
    ''' updateForSave clears only for copies.
    ''' </summary>
    Friend Sub updateForNewRevision()
        With Me
            Try
                ._SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable
            Catch ex As Exception
            End Try
            .SEProp(DLM.FieldIDs.Statusnummer) = Nothing
            .SEProp(DLM.FieldIDs.Bearbeiter) = New SEPropType(DB.GlobalDLM.UserName, DB.Config.DokColumnByFieldID(DLM.FieldIDs.Bearbeiter))
            .SEProp(DLM.FieldIDs.geprueftvon) = New SEPropType(DB.GlobalDLM.UserName, DB.Config.DokColumnByFieldID(DLM.FieldIDs.geprueftvon))
            .SEProp(DLM.FieldIDs.GeprueftAm) = Nothing
            .SEProp(DLM.FieldIDs.GeometrieGeändert) = Nothing
            .SEProp(DLM.FieldIDs.ZuletztGeändertDurchFileEDM) = Nothing
            .SEProp(DLM.FieldIDs.ZuletztGeändertAmFileEDM) = Nothing
            .SEProp(DLM.FieldIDs.DLM_NORM_KatNr) = Nothing
        End With
    End Sub
    Friend ReadOnly Property FirstModel() As SolidEdgeFramework.SolidEdgeDocument
        Get
            ' Only draft documents yield a model; any other type, a draft without links, or a link
            ' whose model cannot be resolved (the call throws) all give Nothing, which each caller
            ' in this class tests before use.
            Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
            If SEDocument.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then
                Dim SEDraftDocument As SolidEdgeDraft.DraftDocument = SEDocument
                If SEDraftDocument.ModelLinks.Count > 0 Then
                    Try
                        ' ModelLinks is a 1-based COM collection, so Item(1) is the first link.
                        SEModelDocument = SEDraftDocument.ModelLinks.Item(1).ModelDocument
                    Catch ex As Exception
                        SEModelDocument = Nothing
                    End Try
                Else
                    SEModelDocument = Nothing
                End If
            Else
                SEModelDocument = Nothing
            End If
            Return SEModelDocument
        End Get
    End Property
    ''' <summary>
    ''' Collects the Custom properties not managed elsewhere in this class. It skips names with the
    ''' reserved prefixes, the fixed names and the names configured for check, revision,
    ''' last-change, category, class and subcategory fields. It also skips properties of type
    ''' CustomProperty.tillegalOLEDatum. BenDef builds its list from this result, so whatever is
    ''' filtered here is never rewritten or deleted by BenDef's setter.
    ''' </summary>
    Friend Function AllOtherCustom() As SolidEdgeFramework.Property()
        Dim SEProperties As SolidEdgeFramework.Properties
        Dim SEPropertySets As SolidEdgeFramework.PropertySets
        Dim AllOtherList As New ArrayList
        SEPropertySets = _SEDocument.Properties
        SEProperties = SEPropertySets.Item("Custom")
        ' Properties is 1-based, so the loop runs from 1 to Count inclusive.
        For i As Integer = 1 To SEProperties.Count
            Dim SEProperty As SolidEdgeFramework.Property = SEProperties.Item(i)
            Try
                Dim Add2List As Boolean = True
                ' StartsWith is not affected by Option Compare Text, so these prefix tests stay
                ' case-sensitive, while the Select Case below compares names case-insensitively.
                If SEProperty.Name.StartsWith("ZusDoku_") _
                    Or SEProperty.Name.StartsWith("DLM_") _
                    Or SEProperty.Name.StartsWith("Hauptmerkmal ") _
                    Or SEProperty.Name.StartsWith("Hauptwert ") _
                    Or SEProperty.Name.StartsWith("Benennung ") Then
                    Add2List = False
                Else
                    Select Case SEProperty.Name
                        Case "Erstellt_Name", "Erstellt_Datum", "Bearbeiter", _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.GeprueftVonSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.GeprueftAmSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionamSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDescSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.ZuletztgeaendertdurchFileEDMSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.ZuletztgeaendertamFileEDMSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.KategnrSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.KlasseSEPropertyId), _
                             DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.UnterkategorieSEPropertyId)
                            Add2List = False
                    End Select
                End If
                If Add2List Then
                    ' The raw type code 7 equals CustomProperty.tillegalOLEDatum; properties of
                    ' that type are not returned.
                    If CInt(SEProperty.Type) <> 7 Then
                        AllOtherList.Add(SEProperty)
                    End If
                End If
            Catch ex As Exception
                ' A property that throws while being read is logged to the debug output and
                ' skipped, so one bad entry does not stop the scan.
                Debug.WriteLine(Now() & ": AllOtherCustom: " & ex.Message)
            End Try
        Next
        ' ToArray with the element type gives a typed Property array; an empty Custom set gives an
        ' empty array rather than Nothing.
        Return AllOtherList.ToArray(GetType(SolidEdgeFramework.Property))
    End Function

    'DLM-Stuff:

    Friend ReadOnly Property getPathAndNameInternal() As String
        Get
            ' Returns the pending nextFileName when one is set, otherwise FullName, and unlike the
            ' Real variants below it does not pass the result through DLM.RemoveMemberName.
            If _nextFileName.Length = 0 Then
                Return _SEDocument.FullName
            Else
                Return _nextFileName
            End If
        End Get
    End Property
    Friend ReadOnly Property GetFileNameInternal() As String
        Get
            Return System.IO.Path.GetFileName(getPathAndNameInternal)
        End Get
    End Property
    ''' <summary>
    ''' Same choice between nextFileName and FullName, but passed through DLM.RemoveMemberName;
    ''' getPath, GetFileNameReal, GetFileNameWithoutExtension, GetExtension, isWatched and the Level
    ''' fields all derive from this value.
    ''' </summary>
    Friend ReadOnly Property getPathAndNameReal() As String
        Get
            If _nextFileName.Length = 0 Then
                Return DLM.RemoveMemberName(_SEDocument.FullName)
            Else
                Return DLM.RemoveMemberName(nextFileName)
            End If
        End Get
    End Property
    Friend ReadOnly Property getPath() As String
        Get
            Return System.IO.Path.GetDirectoryName(getPathAndNameReal)
        End Get
    End Property
    Friend ReadOnly Property GetFileNameReal() As String
        Get
            Return System.IO.Path.GetFileName(getPathAndNameReal)
        End Get
    End Property
    Friend ReadOnly Property GetFileNameWithoutExtension() As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(getPathAndNameReal)
        End Get
    End Property
    Friend ReadOnly Property GetExtension() As String
        Get
            ' The extension is lower-cased; when the real path has none,
            ' DB.getExtensionFromDocumentTypeConstants supplies one for the document type, so the
            ' Filetype field is still filled.
            Dim Extension As String = System.IO.Path.GetExtension(getPathAndNameReal).ToLower
            If Extension.Length = 0 Then
                Extension = DB.getExtensionFromDocumentTypeConstants(SEDocument.Type)
            End If
            Return Extension
        End Get
    End Property
    Friend ReadOnly Property isSaved() As Boolean
        Get
            ' Treats the document as saved when FullName differs from Name; with Option Compare
            ' Text the comparison ignores case.
            Return (_SEDocument.FullName <> _SEDocument.Name)
        End Get
    End Property
    Friend ReadOnly Property isWatched() As Boolean
        Get
            ' True when DB.unc.getWatchedPathAndName returns a non-empty string for the real path,
            ' including a pending nextFileName.
            Return DB.unc.getWatchedPathAndName(getPathAndNameReal).Length > 0
        End Get
    End Property
    Friend ReadOnly Property hasMembers() As Boolean
        Get
            ' Looks only at the document's own FullName, not at nextFileName.
            Return DLM.GetMemberName(_SEDocument.FullName).Length <> 0
        End Get
    End Property
#Region "datei"
    Public Property mayKat() As Boolean
        Get
            Return _MayKat
        End Get
        Set(ByVal value As Boolean)
            _MayKat = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Default indexer used throughout as Me(fid). The getter computes fields whose column config
    ''' has no SEProperty. Otherwise it looks the property up in the configured set, by name in
    ''' Custom and by ID elsewhere, and converts it to the column's SQL type. Reading can write to
    ''' the document: a stored value whose Solid Edge type does not match the column type is
    ''' rewritten in the matching type. The setter writes only real changes and turns empty values
    ''' into deletions or Nothing.
    ''' </summary>
    Default Public Property SEProp(ByVal fid As DLM.FieldIDs) As SEPropType
        Get
            Dim SetNameId As DLM.SEPropertySetNameIds
            ' The column config drives everything here: its SEProperty says where the value lives,
            ' its Type selects the conversion and its CellStyleFormat shapes asString.
            Dim cc As FastFinderCommons.Configuration.ColumnConfig = DB.Config.DokColumnByFieldID(fid)
            Dim ID As Object
            Dim SEProperty As SolidEdgeFramework.Property
            If cc.SEProperty Is Nothing Then
                Select Case fid
                    Case DLM.FieldIDs.Checksum
                        ' The checksum is computed by DLM.Checksum from getPathAndNameInternal, so
                        ' with a pending nextFileName it refers to that name rather than the open
                        ' file.
                        Return New SEPropType(DLM.Checksum(getPathAndNameInternal), cc)
                    Case DLM.FieldIDs.PathAndName
                        Return New SEPropType(getPathAndNameInternal, cc)
                    Case DLM.FieldIDs.Dokument
                        Return New SEPropType(GetFileNameReal, cc)
                    Case DLM.FieldIDs.Filetype
                        Return New SEPropType(GetExtension, cc)
                    Case DLM.FieldIDs.Level0, DLM.FieldIDs.Level1, DLM.FieldIDs.Level2, DLM.FieldIDs.Level3, DLM.FieldIDs.Level4
                        ' Level0 to Level4 read entries 0 to 4 of the folder levels below the
                        ' watch folder.
                        Dim Ebenen() As String = DB.getEbenenUnderWatchFolder(getPathAndNameReal, DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.WatchedFolderList))
                        Select Case fid
                            Case DLM.FieldIDs.Level0
                                Return New SEPropType(Ebenen(0), cc)
                            Case DLM.FieldIDs.Level1
                                Return New SEPropType(Ebenen(1), cc)
                            Case DLM.FieldIDs.Level2
                                Return New SEPropType(Ebenen(2), cc)
                            Case DLM.FieldIDs.Level3
                                Return New SEPropType(Ebenen(3), cc)
                            Case DLM.FieldIDs.Level4
                                Return New SEPropType(Ebenen(4), cc)
                        End Select
                    Case DLM.FieldIDs.ErstelltMitVersion
                        ' Only the text before the first dot of CreatedVersion is kept, so a value
                        ' a.b.c becomes a.
                        Return New SEPropType(_SEDocument.CreatedVersion.Split("."c)(0), cc)
                    Case DLM.FieldIDs.SEVersion
                        Return New SEPropType(DB.SEVersion, cc)
                    Case DLM.FieldIDs.Status
                        ' Status reads the Statusnummer field, not Status, so this case does not
                        ' call itself.
                        Return New SEPropType(Status, cc)
                    Case Else
                        ' Computed fields not listed above get an SEPropType built from an empty
                        ' string with their column config.
                        Return New SEPropType("", cc)
                End Select
            Else
                SetNameId = cc.SEProperty.SetNameId
            End If
            ' SetNameId is only assigned in the Else branch above; every computed case returns, so
            ' here it always comes from the column config.
            Dim SetName As String = DLM.SEPropertySetNames(SetNameId)
            ID = DB.Config.DokColumnByFieldID(fid).SEProperty.ID
            ' Custom properties are located by name and all other sets by ID, matching the way the
            ' setter writes them.
            Select Case SetNameId
                Case DLM.SEPropertySetNameIds.Custom
                    SEProperty = getPropertyObject(SetName, ID, True)
                Case Else
                    SEProperty = getPropertyObject(SetName, ID, False)
            End Select
            If SEProperty Is Nothing Then
                ' A missing property, or a property in a non-Custom set whose value is Nothing,
                ' produces the field-only SEPropType.
                Return New SEPropType(fid)
            Else
                ' A property whose Solid Edge type is not a key of CustomProperty.KnownTypes is
                ' reported through Utils.ExceptionBox and then treated like a missing one.
                If Not CustomProperty.KnownTypes().ContainsKey(SEProperty.Type) Then
                    Utils.ExceptionBox(String.Format("Unbekannt ({0})", SEProperty.Type), Nothing)
                    Return New SEPropType(fid)
                Else
                    Select Case DB.Config.DokColumnByFieldID(fid).Type
                        Case SqlDbType.NVarChar
                            ' Text columns take the raw value through CStr, and the string
                            ' constructor then formats it with the column's CellStyleFormat.
                            Return New SEPropType(CStr(SEProperty.Value), cc)
                        Case SqlDbType.DateTime
                            ' An unparsable date becomes Nothing, which is Date.MinValue, and that
                            ' value is what callers receive.
                            Dim Datum As Date
                            Try
                                Datum = CDate(SEProperty.Value)
                            Catch ex As Exception
                                Datum = Nothing
                            End Try
                            ' A stored type other than 64 (CustomProperty.tDate) is rewritten. In
                            ' Custom the property is deleted and recreated only for a real date,
                            ' so a MinValue date leaves it deleted; in other sets it is
                            ' overwritten by ID. Failures are ignored and the converted value is
                            ' still returned.
                            If CInt(SEProperty.Type) <> 64 Then
                                'falscher Typ, neu schreiben:
                                Try
                                    If SetNameId = DLM.SEPropertySetNameIds.Custom Then
                                        unSet(SetName, CStr(ID))
                                        If Datum <> Date.MinValue Then
                                            setPropertyByName(SetName, CStr(ID), Datum)
                                        End If
                                    Else
                                        setPropertyByID(SetName, ID, Datum)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            Return New SEPropType(Datum, cc)
                        Case SqlDbType.Float
                            Dim Zahl As Double
                            Try
                                Zahl = CDbl(SEProperty.Value)
                            Catch ex As Exception
                                Zahl = 0
                            End Try
                            ' Float and Int columns both expect CustomProperty.tNumber. For
                            ' example, a Custom text property holding 12.5 for a Float column is
                            ' deleted and written back as the number 12.5, while text that fails
                            ' CDbl becomes 0, so the Custom property is only deleted.
                            If CInt(SEProperty.Type) <> 3 Then
                                Try
                                    If SetNameId = DLM.SEPropertySetNameIds.Custom Then
                                        unSet(SetName, CStr(ID))
                                        If Zahl <> 0 Then
                                            setPropertyByName(SetName, CStr(ID), Zahl)
                                        End If
                                    Else
                                        setPropertyByID(SetName, ID, Zahl)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            Return New SEPropType(Zahl, cc)
                        Case SqlDbType.Int
                            Dim GanzZahl As Integer
                            Try
                                ' CInt rounds halves to even, so a numeric 2.5 reads as 2; a
                                ' rewrite only happens when the stored type is not tNumber.
                                GanzZahl = CInt(SEProperty.Value)
                            Catch ex As Exception
                                GanzZahl = 0
                            End Try
                            If CInt(SEProperty.Type) <> 3 Then
                                Try
                                    If SetNameId = DLM.SEPropertySetNameIds.Custom Then
                                        unSet(SetName, CStr(ID))
                                        If GanzZahl <> 0 Then
                                            setPropertyByName(SetName, CStr(ID), GanzZahl)
                                        End If
                                    Else
                                        setPropertyByID(SetName, ID, GanzZahl)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            Return New SEPropType(GanzZahl, cc)
                        Case SqlDbType.Bit
                            Dim JaNein As Boolean
                            Try
                                JaNein = CBool(SEProperty.Value)
                            Catch ex As Exception
                                JaNein = False
                            End Try
                            ' Bit columns expect CustomProperty.tBoolean; in Custom a False value
                            ' is not recreated after the deletion, so an absent property and False
                            ' read the same.
                            If CInt(SEProperty.Type) <> 11 Then
                                Try
                                    If SetNameId = DLM.SEPropertySetNameIds.Custom Then
                                        unSet(SetName, CStr(ID))
                                        If JaNein Then
                                            setPropertyByName(SetName, CStr(ID), JaNein)
                                        End If
                                    Else
                                        setPropertyByID(SetName, ID, JaNein)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            Return New SEPropType(JaNein, cc)
                        Case Else
                            ' Column types other than the five handled ones are reported and
                            ' answered with the field-only SEPropType.
                            Utils.ExceptionBox(String.Format("unbehandelter Type ({0})", DB.Config.DokColumnByFieldID(fid).Type), Nothing)
                            Return New SEPropType(fid)
                    End Select
                End If
            End If
        End Get
        Set(ByVal value As SEPropType)
            If DB.Config.DokColumnByFieldID(fid).SEProperty Is Nothing Then Return ' not kept in the file (path, file name...)
            ' The set name and ID are resolved exactly as in the getter, so a value written here
            ' is found by the next read.
            Dim SetNameId As DLM.SEPropertySetNameIds = DB.Config.DokColumnByFieldID(fid).SEProperty.SetNameId
            Dim SetName As String = DLM.SEPropertySetNames(SetNameId)
            Dim ID As Object = DB.Config.DokColumnByFieldID(fid).SEProperty.ID
            If ID.ToString.Length = 0 Then
                'ohne ID wird nichts geschrieben
            Else
                ' A value counts as present only when it is not Nothing, isSet is True and its
                ' formatted text is non-empty; everything else takes the clearing branch below.
                If Not value Is Nothing AndAlso value.isSet AndAlso value.asString.Length > 0 Then
                    ' Reads the current value through the getter first, which may itself rewrite a
                    ' mistyped property. String.Equals ignores Option Compare Text, so a change
                    ' that only alters letter case is still written, while equal text skips the
                    ' write entirely.
                    Dim OldValue As SEPropType = Me(fid)
                    If OldValue.isSet Then
                        If OldValue.asString.Equals(value.asString) Then
                            Return
                        End If
                    End If
                    If SetNameId = DLM.SEPropertySetNameIds.Custom Then
                        ' For non-text columns in Custom the old property is deleted first, so it
                        ' is recreated with the type of value.Value; text properties are written
                        ' in place.
                        If DB.Config.DokColumnByFieldID(fid).Type <> SqlDbType.NVarChar Then
                            unSet(SetName, CStr(ID))
                        End If
                        setPropertyByName(SetName, CStr(ID), value.Value)
                    Else
                        setPropertyByID(SetName, ID, value.Value)
                    End If
                Else
                    ' Clearing: a Custom property is deleted outright, while a property in another
                    ' set is not deleted but overwritten with Nothing, or with the unset value's
                    ' Value, and only if it currently holds something; any failure there is
                    ' ignored.
                    Select Case SetNameId
                        Case DLM.SEPropertySetNameIds.Custom
                            unSet(SetName, CStr(ID))
                        Case Else
                            Try
                                Dim OldValue As SEPropType = Me(fid)
                                If OldValue.isSet Then
                                    If value Is Nothing Then
                                        setPropertyByID(SetName, ID, Nothing)
                                    Else
                                        setPropertyByID(SetName, ID, value.Value)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                    End Select
                End If
            End If
        End Set
    End Property

#Region "allgemein"

    Partial Public Class SEPropType

        'asString
        Private _isSet As Boolean
        ''' <summary>
        ''' Display text formatted with the column's CellStyleFormat; asString and the SEProp
        ''' setter's change test compare this text.
        ''' </summary>
        Private _s As String
        'asInteger:
        Private _i As Integer

        'asDouble
        Private _f As Double

        'asBoolean
        Private _b As Boolean

        'asDate
        Private _d As Date

        ''' <summary>
        ''' Value and Equals look up the column type again through DB.Config with this ID, so both
        ''' follow the current configuration rather than the config passed at construction.
        ''' </summary>
        Private _fid As DLM.FieldIDs
        Private _cc As FastFinderCommons.Configuration.ColumnConfig

        ''' <summary>
        ''' Property anlegen für Übergabe mit asString
        ''' </summary>
        ''' <param name="s">Inhalt der Eigenschaft</param>
        ''' <param name="cc">Für Formatierung und Type</param>
        Public Sub New(ByVal s As String, ByVal cc As FastFinderCommons.Configuration.ColumnConfig)
            ' Text columns are formatted unless CellStyleFormat is icon in any letter case, and
            ' count as set only when the result is non-empty. For other columns the raw text is
            ' kept and parsed below, and isSet becomes True only when the parse succeeds. For
            ' example, an Int column given abc or an empty string stays unset, with asInteger 0.
            If cc.Type = SqlDbType.NVarChar Then
                If cc.CellStyleFormat.ToLower.Equals("icon") Then
                    _s = s
                Else
                    _s = Format(s, cc.CellStyleFormat)
                End If

                If _s.Length > 0 Then
                    Me._isSet = True
                End If
            Else

                _s = s

            End If

            If cc.Type = SqlDbType.Int Then
                Try
                    _i = CInt(s)
                    ' The parsed number is re-rendered with the column format, so an Int column
                    ' with format 00 turns 7 into 07.
                    _s = Format(_i, cc.CellStyleFormat)
                    _isSet = True
                Catch ex As Exception
                    _i = 0
                End Try
            ElseIf cc.Type = SqlDbType.Float Then
                Try
                    _f = CDbl(s)
                    _s = Format(_f, cc.CellStyleFormat)
                    _isSet = True
                Catch ex As Exception
                    _f = 0
                End Try
            ElseIf cc.Type = SqlDbType.Bit Then
                Try
                    _b = CBool(s)
                    _s = Format(_b, cc.CellStyleFormat)
                    _isSet = True
                Catch ex As Exception
                    _b = False
                End Try
            ElseIf cc.Type = SqlDbType.DateTime Then
                Try
                    ' An empty date text is treated as unset without calling CDate.
                    If s.Length > 0 Then
                        _d = CDate(s)
                        _s = Format(_d, cc.CellStyleFormat)
                        _isSet = True
                    Else
                        _d = Nothing
                    End If
                Catch ex As Exception
                    _d = Nothing
                End Try
            End If

            _fid = cc.DBFieldID

        End Sub

        'Alle anderen Konstruktoren dienen nur der Rückgabe der tatsächlichen Typen

        Public Sub New(ByVal i As Integer, ByVal cc As FastFinderCommons.Configuration.ColumnConfig)
            ' The typed constructors always mark the value as set, even for 0 or False; if
            ' formatting returns the format text itself unchanged, the plain number text is used
            ' instead.
            _s = Format(i, cc.CellStyleFormat)
            If _s.Equals(cc.CellStyleFormat) Then
                _s = i.ToString
            End If
            ' The number is mirrored into the field matching the column type, so Value returns it
            ' whichever constructor was used; for a Bit column any non-zero integer becomes True.
            If cc.Type = SqlDbType.Float Then
                _f = CDbl(i)
            ElseIf cc.Type = SqlDbType.Bit Then
                _b = i <> 0
            End If
            _i = i
            _isSet = True
            _fid = cc.DBFieldID
        End Sub

        Public Sub New(ByVal f As Double, ByVal cc As FastFinderCommons.Configuration.ColumnConfig)
            _s = Format(f, cc.CellStyleFormat)

            If cc.Type = SqlDbType.Int Then
                ' CInt rounds halves to even here too, so 3.5 for an Int column gives asInteger 4
                ' and 2.5 gives 2.
                _i = CInt(f)
            ElseIf cc.Type = SqlDbType.Bit Then
                If f = 0 Then
                    _b = False
                Else
                    _b = True
                End If
            End If

            _f = f
            _isSet = True
            _fid = cc.DBFieldID
        End Sub

        Public Sub New(ByVal b As Boolean, ByVal cc As FastFinderCommons.Configuration.ColumnConfig)
            _s = Format(b, cc.CellStyleFormat)

            ' True maps to 1 and False to 0 for Int and Float columns.
            If cc.Type = SqlDbType.Int Then
                If b Then
                    _i = 1
                Else
                    _i = 0
                End If
            ElseIf cc.Type = SqlDbType.Float Then
                If b Then
                    _f = 1
                Else
                    _f = 0
                End If
            End If

            _b = b
            _isSet = True
            _fid = cc.DBFieldID
        End Sub

        Public Sub New(ByVal d As Date, ByVal cc As FastFinderCommons.Configuration.ColumnConfig)
            ' Only the date and its text are filled, so for an Int, Float or Bit column Value
            ' returns 0 or False, and for NVarChar it returns the formatted text.
            _s = Format(d, cc.CellStyleFormat)

            _d = d
            _isSet = True
            _fid = cc.DBFieldID
        End Sub

        Public ReadOnly Property asString() As String
            Get
                Return _s
            End Get
        End Property
        Public ReadOnly Property asInteger() As Integer
            Get
                Return _i
            End Get
        End Property
        Public ReadOnly Property asDouble() As Double
            Get
                Return _f
            End Get
        End Property
        Public ReadOnly Property asBoolean() As Boolean
            Get
                Return _b
            End Get
        End Property
        Public ReadOnly Property asDate() As Date
            Get
                Return _d
            End Get
        End Property
        Public ReadOnly Property isSet() As Boolean
            Get
                Return _isSet
            End Get
        End Property
        ''' <summary>
        ''' Returns the field that matches the column type from the current config, so a value built
        ''' from text for a Float column yields a Double; unhandled types give Nothing.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                Select Case DB.Config.DokColumnByFieldID(_fid).Type
                    Case SqlDbType.Int
                        Return _i
                    Case SqlDbType.Float
                        Return _f
                    Case SqlDbType.Bit
                        Return _b
                    Case SqlDbType.DateTime
                        Return _d
                    Case SqlDbType.NVarChar
                        Return _s
                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Compares only the field belonging to the column type, so Int and Float values with the
        ''' same number but different display text are equal, while NVarChar compares the formatted
        ''' text case-sensitively. Unhandled types never compare equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal obj As SEPropType) As Boolean
            '2 Properties sind gleich...
            Select Case DB.Config.DokColumnByFieldID(_fid).Type
                Case SqlDbType.NVarChar
                    If obj.asString.Equals(_s) Then
                        Return True
                    Else
                        Return False
                    End If
                Case SqlDbType.Int
                    If obj.asInteger = _i Then
                        Return True
                    Else
                        Return False
                    End If
                Case SqlDbType.Float
                    If obj.asDouble = _f Then
                        Return True
                    Else
                        Return False
                    End If
                Case SqlDbType.DateTime
                    If obj.asDate = _d Then
                        Return True
                    Else
                        Return False
                    End If
                Case SqlDbType.Bit
                    If obj.asBoolean = _b Then
                        Return True
                    Else
                        Return False
                    End If
            End Select
            Return False
        End Function

        Public ReadOnly Property FieldID() As DLM.FieldIDs
            Get
                Return _fid
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Plain holder for a custom property's name, value and Solid Edge type code; BenDef exchanges
    ''' lists of these with callers, and setGewicht uses one to inspect DLM_Gewicht.
    ''' </summary>
    Public Class CustomProperty
        Public Const tUnKnown As Integer = -1
        Public Const tNumber = 3
        Public Const tNumber1 = 5
        Public Const tBoolean = 11
        Public Const tString = 30
        Public Const tString1 = 31
        Public Const tDate = 64
        ''' <summary>
        ''' The type code that AllOtherCustom filters out.
        ''' </summary>
        Public Const tillegalOLEDatum As Integer = 7
        Private _name As String
        Private _value As Object
        Private _type As Integer
        ''' <summary>
        ''' Built on the first call to KnownTypes and then shared by all instances.
        ''' </summary>
        Private Shared _knowntypes As Collections.Hashtable = Nothing

        Public Sub New(ByVal name As String, ByVal value As Object, ByVal type As Integer)
            _name = name
            _value = value
            _type = type
        End Sub
        ''' <summary>
        ''' A Nothing property gives an empty name, a Nothing value and type tUnKnown, which
        ''' setGewicht relies on to treat a missing DLM_Gewicht as the wrong type.
        ''' </summary>
        Public Sub New(ByVal p As SolidEdgeFramework.Property)
            If Not p Is Nothing Then
                _name = p.Name
                _value = p.Value
                _type = p.Type
            Else
                _name = ""
                Me.Value = Nothing
                _type = CustomProperty.tUnKnown
            End If
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property Type() As Integer
            Get
                Return _type
            End Get
            Set(ByVal value As Integer)
                _type = value
            End Set
        End Property
        Public Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property
        Public Property ValueAsString() As String
            Get
                Return Value.ToString
            End Get
            Set(ByVal value As String)
                ' Converts the text by Type: tNumber via CDbl with 0 on failure, tBoolean via
                ' CBool with False on failure, and tDate via CDate with Date.MinValue for empty or
                ' bad text; tNumber1 and every other code store the text unchanged, like the two
                ' string codes.
                Select Case Type
                    Case CustomProperty.tNumber
                        Try
                            Me.Value = CDbl(value)
                        Catch ex As Exception
                            Me.Value = CDbl("0")
                        End Try
                    Case CustomProperty.tBoolean
                        Try
                            Me.Value = CBool(value)
                        Catch ex As Exception
                            Me.Value = False
                        End Try
                    Case CustomProperty.tDate
                        Try
                            If value.Length > 0 Then
                                Me.Value = CDate(value)
                            Else
                                Me.Value = Date.MinValue
                            End If
                        Catch ex As Exception
                            Me.Value = Date.MinValue
                        End Try
                    Case CustomProperty.tString, CustomProperty.tString1
                        Me.Value = value
                    Case Else
                        Me.Value = value
                End Select
            End Set
        End Property
        Public ReadOnly Property TypeAsString() As String
            Get
                If KnownTypes.ContainsKey(Type) Then
                    Return KnownTypes.Item(Type)
                Else
                    Return String.Format("Unbekannt ({0})", Type)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Maps each accepted type code to its German display name; both number codes share Zahl
        ''' and both string codes share Text, so TypeAsString cannot tell the pairs apart.
        ''' </summary>
        Public Shared Function KnownTypes() As Collections.Hashtable
            If _knowntypes Is Nothing Then
                Dim ht As New Collections.Hashtable

                ht.Add(tString, "Text")
                ht.Add(tString1, "Text")
                ht.Add(tNumber, "Zahl")
                ht.Add(tNumber1, "Zahl")
                ht.Add(tBoolean, "Ja oder Nein")
                ht.Add(tDate, "Datum")
                _knowntypes = ht
            End If
            Return _knowntypes
        End Function
    End Class


#End Region

#Region "statusupdate nach checkin für Master"

    ''' <summary>
    ''' Statusnummer read as an integer; -1 means no value, empty text, or text that CInt cannot
    ''' parse. Writing -1 clears the field; any other value is stored as its decimal text and then
    ''' formatted by the column.
    ''' </summary>
    Public Property DLMStatus() As Integer
        Get
            Try
                Dim p As SEPropType = Me(DLM.FieldIDs.Statusnummer)
                If p.isSet AndAlso p.asString.Length > 0 Then
                    Return CInt(p.asString)
                Else
                    Return -1
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then
                Me(DLM.FieldIDs.Statusnummer) = Nothing
            Else
                Me(DLM.FieldIDs.Statusnummer) = New SEPropType(CStr(value), DB.Config.DokColumnByFieldID(DLM.FieldIDs.Statusnummer))
            End If
        End Set
    End Property

#End Region

#Region "statusupdate nach release"

    Public ReadOnly Property Status() As Integer
        Get
            ' Uses the DLM status number only while the Solid Edge status is igStatusAvailable and
            ' a status number exists; otherwise the Solid Edge status is returned, which is also
            ' what happens after updateForSave has cleared Statusnummer.
            If getStatusByDLM Then
                Return DLMStatus
            Else
                Return SEDocument.Status
            End If
        End Get
    End Property

    Public ReadOnly Property getStatusByDLM() As Boolean
        Get
            Return _SEDocument.Status = SolidEdgeFramework.DocumentStatus.igStatusAvailable AndAlso DLMStatus > -1
        End Get
    End Property

    Public Property RevBez() As String
        Get
            Return Me(DLM.FieldIDs.num_DokumentenRevision).asString
        End Get
        Set(ByVal value As String)
            ' Order matters: the revision designation is written first because RevisionVon and the
            ' synced Custom names below read RevBez back from the document, so they pick up the
            ' new revision.
            Me(DLM.FieldIDs.num_DokumentenRevision) = New SEPropType(value, DB.Config.DokColumnByFieldID(DLM.FieldIDs.num_DokumentenRevision))

            Me(DLM.FieldIDs.num_DatumDerRevision) = New SEPropType(Now(), DB.Config.DokColumnByFieldID(DLM.FieldIDs.num_DatumDerRevision))
            ' The RevisionVon getter reads back what was just stored, so the empty test sees the
            ' stored value; an empty configured default leads to the current user name.
            RevisionVon = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonDefault)
            If RevisionVon.Length = 0 Then
                RevisionVon = DB.GlobalDLM.UserName
            End If
            ' With SyncRevision the revision is also stored under a name built from prefix, RevBez
            ' and suffix; for example prefix Rev and an empty suffix give RevB for revision B. No
            ' copy is written when the built name equals RevBez (both affixes empty, compared
            ' case-insensitively) or when RevBez is empty, 0, a space or an underscore.
            If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.SyncRevision) Then
                'Hier sicherheitshalber die Custom-Properties neu schreiben
                Dim PropName As String 'Eigenschafts-Name von der Revision
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevBezPrefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevBezSuffix)
                If PropName <> RevBez _
                    And RevBez.Length > 0 _
                    And RevBez <> "0" _
                    And RevBez <> " " _
                    And RevBez <> "_" Then
                    setPropertyByName("Custom", PropName, value)
                End If
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDateFormat1Prefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDateFormat1Suffix)
                If PropName <> RevBez _
                    And RevBez.Length > 0 _
                    And RevBez <> "0" _
                    And RevBez <> " " _
                    And RevBez <> "_" Then
                    ' The revision date is stored as text in day.month.year form, not as a date
                    ' property.
                    setPropertyByName("Custom", PropName, Format(Now(), "dd.MM.yyyy"))
                End If
            End If
        End Set
    End Property
    Public Property RevText() As String
        Get
            ' When REVISIONSBESCHREIBUNG is unset, the getter falls back to the revision-specific
            ' Custom property and copies any text found into that field, so a read can modify the
            ' document.
            Dim FFSP As SEPropType = Me(DLM.FieldIDs.REVISIONSBESCHREIBUNG)
            Dim PropName As String
            Dim RT As String
            If FFSP.isSet Then
                RT = FFSP.asString
            Else
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDescPrefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDescSuffix)
                RT = getPropertyByName("Custom", PropName, "")
                If RT.Length > 0 Then
                    Me(DLM.FieldIDs.REVISIONSBESCHREIBUNG) = New SEPropType(RT, DB.Config.DokColumnByFieldID(DLM.FieldIDs.REVISIONSBESCHREIBUNG))
                End If
            End If
            Return RT
        End Get
        Set(ByVal value As String)
            Me(DLM.FieldIDs.REVISIONSBESCHREIBUNG) = New SEPropType(value, DB.Config.DokColumnByFieldID(DLM.FieldIDs.REVISIONSBESCHREIBUNG))

            'Hier sicherheitshalber die Custom-Properties neu schreiben
            If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.SyncRevision) Then
                Dim PropName As String
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDescPrefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevDescSuffix)
                If PropName <> RevBez _
                    And RevBez.Length > 0 _
                    And RevBez <> "0" _
                    And RevBez <> " " _
                    And RevBez <> "_" Then
                    ' RevDescMaxCount limits only the synced copy, and 0 means no limit; with 40,
                    ' a 55-character description is stored there as its first 40 characters, while
                    ' REVISIONSBESCHREIBUNG keeps the full text.
                    Dim Laenge As Integer = DB.Config.AsInteger(FastFinderCommons.Configuration.ConfigItem.RevDescMaxCount)
                    If Laenge = 0 Or value.Length <= Laenge Then
                        setPropertyByName("Custom", PropName, value)
                    Else
                        setPropertyByName("Custom", PropName, value.Substring(0, Laenge))
                    End If
                End If
            End If
        End Set
    End Property

    Public Property RevisionVon() As String
        Get
            ' Same fallback and copy-back as RevText, using the Revisionvon prefix and suffix
            ' around the current RevBez.
            Dim FFSP As SEPropType = Me(DLM.FieldIDs.RevisionVon)
            Dim PropName As String
            Dim RV As String
            If FFSP.isSet Then
                RV = FFSP.asString
            Else
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonPrefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonSuffix)
                RV = getPropertyByName("Custom", PropName, "")
                If RV.Length > 0 Then
                    Me(DLM.FieldIDs.RevisionVon) = New SEPropType(RV, DB.Config.DokColumnByFieldID(DLM.FieldIDs.RevisionVon))
                End If
            End If
            Return RV
        End Get
        Set(ByVal value As String)
            ' The synced name embeds RevBez, so this setter must run after the revision
            ' designation is written, as the RevBez setter does, or the value lands under the
            ' previous revision's name.
            Me(DLM.FieldIDs.RevisionVon) = New SEPropType(value, DB.Config.DokColumnByFieldID(DLM.FieldIDs.RevisionVon))

            'Hier sicherheitshalber die Custom-Properties neu schreiben
            If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.SyncRevision) Then
                Dim PropName As String 'Eigenschafts-Name von der Revision
                PropName = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonPrefix) & RevBez & DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.RevisionvonSuffix)
                If PropName <> RevBez _
                    And RevBez.Length > 0 _
                    And RevBez <> "0" _
                    And RevBez <> " " _
                    And RevBez <> "_" Then
                    setPropertyByName("Custom", PropName, value)
                End If
            End If
        End Set
    End Property

#End Region

#Region "spezifisch"

    Public Property Material() As String
        Get
            ' Drafts take the material from their first linked model. Assemblies give an empty
            ' string, part-like models are read through a temporary FFDocument wrapper, and any
            ' other model type or any error also gives an empty string. Other document types
            ' return their own MaterialTabelle only when
            ' DB.isMechanicalModelingTypeFromDocumentTypeConstants accepts the type.
            Select Case SEDocument.Type
                Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                    Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
                    Try
                        SEModelDocument = FirstModel
                        If Not SEModelDocument Is Nothing Then
                            Select Case SEModelDocument.Type
                                Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igWeldmentAssemblyDocument
                                    Return ""
                                Case SolidEdgeFramework.DocumentTypeConstants.igPartDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igSyncPartDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igSheetMetalDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igSyncSheetMetalDocument, _
                                     SolidEdgeFramework.DocumentTypeConstants.igWeldmentDocument
                                    Dim ffdoc As New FFDocument(SEModelDocument)
                                    Return ffdoc(DLM.FieldIDs.MaterialTabelle).asString
                                Case Else
                                    Return ""
                            End Select
                        Else
                            Return ""
                        End If
                    Catch ex As Exception
                        Return ""
                    End Try
                Case Else
                    Try
                        If DB.isMechanicalModelingTypeFromDocumentTypeConstants(SEDocument.Type) Then
                            Return Me(DLM.FieldIDs.MaterialTabelle).asString
                        Else
                            Return ""
                        End If
                    Catch ex As Exception
                        Return ""
                    End Try
            End Select
        End Get
        Set(ByVal value As String)
            If DB.SEVersion = 107 Then
                Dim MatTable As SolidEdgeFramework.MatTable = DB.seApp.GetMaterialTable()
            Else
                'Variante 2: geht auch in 111. fehlende Materialien werden hier mit Dialogfenster installiert
                DB.seApp.GetMaterialTable.ApplyMaterial(SEDocument, value)
            End If

            'Screenupdate:
            DB.seApp.StartCommand(32876)

        End Set
    End Property

    ''' <summary>
    ''' Returns the mass from the first model whose GetPhysicalProperties reports status 1; models
    ''' that throw are skipped. If no model qualifies and Mass is still 0, the document's
    ''' user-defined physical properties are read, and their mass is returned, or 0 if that call
    ''' throws.
    ''' </summary>
    Private Function getGewichtPartDocument(ByVal SEPartDocument As SolidEdgePart.PartDocument) As Double
        Dim Status As Integer
        Dim Density As Double
        Dim Accuracy As Double
        Dim Volume As Double
        Dim Area As Double
        Dim Mass As Double
        Dim CenterOfGravity(2) As Double
        Dim CenterOfVolume(2) As Double
        Dim GlobalMomentsOfInertia(5) As Double
        Dim PrincipalMomentsOfInertia(2) As Double
        Dim PrincipalAxes(8) As Double
        Dim RadiiOfGyration(2) As Double
        Dim RelativeAccuracyAchieved As Double
        ' Models is 1-based, and the ByRef output variables are reused on every iteration.
        For ModelNumber As Integer = 1 To SEPartDocument.Models.Count
            With SEPartDocument.Models.Item(ModelNumber)
                Try
                    .GetPhysicalProperties(Status, Density, Accuracy, Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxes, RadiiOfGyration, RelativeAccuracyAchieved)
                    If Status = 1 Then
                        Return Mass
                    End If
                Catch ex As Exception

                End Try
            End With
        Next
        If Mass = 0 Then
            Try
                SEPartDocument.GetUserPhysicalProperties(Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxes, RadiiOfGyration)
                Return Mass
            Catch ex As Exception
                Return 0
            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns the assembly mass only when the physical properties are up to date and the Flags
    ''' output is True; otherwise 0, which makes getGewicht fall back to the stored DLM_Gewicht.
    ''' </summary>
    Private Function getGewichtAssemblyDocument(ByVal SEAssemblyDocument As SolidEdgeAssembly.AssemblyDocument) As Double
        Dim Mass As Double
        Dim Volume As Double
        Dim Area As Double
        Dim CenterOfGravity(2) As Double
        Dim CenterOfVolume(2) As Double
        Dim GlobalMomentsOfInertia(5) As Double
        Dim PrincipalMomentsOfInertia(2) As Double
        Dim PrincipalAxis1(2) As Double
        Dim PrincipalAxis2(2) As Double
        Dim PrincipalAxis3(2) As Double
        Dim RadiiOfGyration(2) As Double
        Dim AccuracyFlag As Boolean
        Dim Flags As Boolean
        If SEAssemblyDocument.PhysicalProperties.IsUpToDate Then
            With SEAssemblyDocument.PhysicalProperties
                .GetAssemblyPhysicalProperties(Mass, Volume, Area, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxis1, PrincipalAxis2, PrincipalAxis3, RadiiOfGyration, AccuracyFlag, Flags)
                If Flags Then
                    Return Mass
                Else
                    Return 0
                End If
            End With
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Same strategy as getGewichtPartDocument for sheet metal: the first model reporting status 1
    ''' wins, then the user-defined properties while the mass is still 0.
    ''' </summary>
    Private Function getGewichtSheetMetalDocument(ByVal SEPartDocument As SolidEdgePart.SheetMetalDocument) As Double
        Dim Status As Long
        Dim Density As Double
        Dim Accuracy As Double
        Dim Volume As Double
        Dim Area As Double
        Dim Mass As Double
        Dim CenterOfGravity() As Double
        Dim CenterOfVolume() As Double
        Dim GlobalMomentsOfInertia() As Double
        Dim PrincipalMomentsOfInertia() As Double
        Dim PrincipalAxes() As Double
        Dim RadiiOfGyration() As Double
        Dim RelativeAccuracyAchieved As Double
        For ModelNumber As Integer = 1 To SEPartDocument.Models.Count
            With SEPartDocument.Models.Item(ModelNumber)
                Try
                    .GetPhysicalProperties(Status, Density, Accuracy, Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxes, RadiiOfGyration, RelativeAccuracyAchieved)
                Catch ex As Exception
                End Try
            End With
            If Status = 1 Then
                Return Mass
            End If
        Next
        If Mass = 0 Then
            Try
                SEPartDocument.GetUserPhysicalProperties(Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxes, RadiiOfGyration)
                Return Mass
            Catch ex As Exception
                Return 0
            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns the mass of the first weldment model whose value type is 1; otherwise it reads the
    ''' document's user-defined physical properties and returns their mass, or 0 if that call
    ''' throws.
    ''' </summary>
    Private Function getGewichtWeldmentDocument(ByVal SEWeldmentDocument As SolidEdgePart.WeldmentDocument) As Double
        Dim UserVolume As Double
        Dim UserArea As Double
        Dim UserMass As Double
        Dim CenterOfGravity(2) As Double
        Dim CenterOfVolume(2) As Double
        Dim GlobalMomentsOfInertia(5) As Double
        Dim PrincipalMomentsOfInertia(2) As Double
        Dim PrincipalAxes(8) As Double
        Dim RadiiOfGyration(2) As Double
        Dim WeldmentModelNumber As Integer
        For WeldmentModelNumber = 1 To SEWeldmentDocument.WeldmentModels.Count
            With SEWeldmentDocument.WeldmentModels.Item(WeldmentModelNumber)
                Dim ValueType As Integer
                Dim Volume As Double
                Dim Mass As Double
                Dim Density As Double
                Dim ElementP1(2) As Double
                Dim ElementP2(2) As Double
                Dim ElementP3(5) As Double
                Dim ElementP4(2) As Double
                Dim ElementP5(8) As Double
                Dim ElementP6(2) As Double
                Dim TotalWeight As Double

                .GetPhysicalProperties(ValueType, Volume, Density, Mass, ElementP1, ElementP2, ElementP3, ElementP4, ElementP5, ElementP6, TotalWeight)

                'Im Modus "Benutzerdefiniert" und im Modus "Material" stimmen die Werte überein.
                'Den Gesamtgewichtswert holt man mit Groupnr = 1
                '*    = 0 - Benutzerdefiniert
                '*    = 1 - Material
                If ValueType = 1 Then
                    Return Mass
                End If
            End With
        Next

        If UserMass = 0 Then
            Try
                SEWeldmentDocument.GetUserPhysicalProperties(UserVolume, UserArea, UserMass, CenterOfGravity, CenterOfVolume, GlobalMomentsOfInertia, PrincipalMomentsOfInertia, PrincipalAxes, RadiiOfGyration)
                Return UserMass
            Catch ex As Exception
                Return 0
            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Reflects the most recent getGewicht call, and is True before any weight has been computed.
    ''' </summary>
    Public ReadOnly Property isGewichtUpToDate() As Boolean
        Get
            Return _GewichtIsUpToDate
        End Get
    End Property
    ''' <summary>
    ''' Dispatches on the document type to the matching mass routine. Sync and weldment assembly
    ''' variants share the part, sheet metal and assembly routines, and a draft recurses once into
    ''' its first linked model. A computed 0 marks the weight as not up to date and returns the
    ''' stored DLM_Gewicht value instead, or 0 when it is absent, so writing that value back with
    ''' setGewicht leaves it unchanged.
    ''' </summary>
    Private Function getGewicht(ByVal SEDoc As SolidEdgeFramework.SolidEdgeDocument) As Double
        Dim Gewicht As Double = 0
        Select Case SEDoc.Type

            Case SolidEdgeFramework.DocumentTypeConstants.igPartDocument
                Gewicht = getGewichtPartDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
                SEModelDocument = FirstModel
                If Not SEModelDocument Is Nothing Then
                    Gewicht = getGewicht(SEModelDocument)
                Else
                    Gewicht = 0
                End If

            Case SolidEdgeFramework.DocumentTypeConstants.igAssemblyDocument
                Gewicht = getGewichtAssemblyDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igSheetMetalDocument
                Gewicht = getGewichtSheetMetalDocument(SEDoc)

            Case CType(5, SolidEdgeFramework.DocumentTypeConstants)
                Gewicht = 0

            Case SolidEdgeFramework.DocumentTypeConstants.igWeldmentDocument
                Gewicht = getGewichtWeldmentDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igWeldmentAssemblyDocument
                Gewicht = getGewichtAssemblyDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igSyncPartDocument
                Gewicht = getGewichtPartDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igSyncSheetMetalDocument
                Gewicht = getGewichtSheetMetalDocument(SEDoc)

            Case SolidEdgeFramework.DocumentTypeConstants.igSyncAssemblyDocument
                Gewicht = getGewichtAssemblyDocument(SEDoc)

            Case Else
                Gewicht = 0

        End Select

        ' Assumes a computed weight first; only a zero result clears the flag and switches to the
        ' stored value.
        _GewichtIsUpToDate = True
        If Gewicht = 0 Then
            _GewichtIsUpToDate = False
            Gewicht = getPropertyByName("Custom", "DLM_Gewicht", 0)
        End If

        Return Gewicht

    End Function
    ''' <summary>
    ''' Each access recomputes the weight and updates isGewichtUpToDate; setGewicht reads it up to
    ''' twice.
    ''' </summary>
    Public ReadOnly Property getGewichtNormiert() As Double
        Get
            Return getGewicht(Me.SEDocument)
        End Get
    End Property
    'Eigenschaft "Masse" in SE
    Private Function getPositionOfMass() As Integer
        Return 5
    End Function
    ''' <summary>
    ''' Unit code of the mass entry in UnitsOfMeasure, taken from the first linked model for drafts;
    ''' a draft without a model reports 5, which getGewichtInGewichtsEinheit treats as kg.
    ''' </summary>
    Public ReadOnly Property getGewichts_Einheit() As Integer
        Get
            If SEDocument.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then
                Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
                Dim functions_DotNet As SolidEdgeFramework.UnitOfMeasure
                SEModelDocument = FirstModel()
                If Not SEModelDocument Is Nothing Then
                    functions_DotNet = SEModelDocument.UnitsOfMeasure.Item(getPositionOfMass)
                    Return functions_DotNet.Units
                Else
                    Return 5
                End If

            Else
                Return SEDocument.UnitsOfMeasure.Item(getPositionOfMass).Units
            End If
        End Get
    End Property
    ''' <summary>
    ''' Converts the normalized weight, which these factors take as kilograms, into the document's
    ''' mass unit; for example 2.5 with unit 6 gives 2500 and with unit 2 about 5.512. Unknown unit
    ''' codes give 0.
    ''' </summary>
    Public ReadOnly Property getGewichtInGewichtsEinheit() As Double
        Get
            Dim Einheit As Integer = Me.getGewichts_Einheit
            Dim Gewicht As Double = getGewichtNormiert
            Select Case Einheit
                Case 6 'g
                    Return 1000 * Gewicht

                Case 5 'kg
                    Return Gewicht

                Case 7 'Mg
                    Return 0.001 * Gewicht

                Case 4 'NettoTonne
                    Return Gewicht * 0.001102311311

                Case 2 'lbm
                    Return Gewicht / 0.45359237

                Case 1 'SlInch
                    Return Gewicht * 0.005710147155

                Case 0 'Slug
                    Return Gewicht / 14.5939

                Case 3 'Tonne(US)
                    Return Gewicht * 0.000984206528

                Case 8 'Tonne
                    Return Gewicht * 0.001

                Case Else
                    Return 0
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Stores the current weight in the Custom property DLM_Gewicht. A missing property (type
    ''' tUnKnown) or one of another type is deleted and recreated as a number; an existing number is
    ''' rewritten only when it differs from the recomputed weight.
    ''' </summary>
    Public Sub setGewicht()
        Dim CP As New CustomProperty(getPropertyObject("Custom", "DLM_Gewicht", True))
        If CP.Type <> CustomProperty.tNumber Then
            '  Falscher Typ, neu schreiben:
            unSet("Custom", "DLM_Gewicht")
            setPropertyByName("Custom", "DLM_Gewicht", getGewichtNormiert)
        Else
            Dim Wert As Double = getGewichtNormiert
            If CDbl(CP.Value) <> Wert Then
                setPropertyByName("Custom", "DLM_Gewicht", getGewichtNormiert)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps the mass unit code to the same unit labels used in getGewichtInGewichtsEinheit; unknown
    ''' codes give an empty label.
    ''' </summary>
    Private Function getGewichtseinheit(ByVal SEDoc As SolidEdgeFramework.SolidEdgeDocument) As String
        Select Case SEDoc.UnitsOfMeasure.Item(getPositionOfMass).Units
            Case 6
                Return "g"
            Case 5
                Return "kg"
            Case 7
                Return "Mg"
            Case 4
                Return "NettoTonne"
            Case 2
                Return "lbm"
            Case 1
                Return "SlInch"
            Case 0
                Return "Slug"
            Case 3
                Return "Tonne(US)"
            Case 8
                Return "Tonne"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Drafts take the label from their first linked model and give an empty label without one.
    ''' </summary>
    Private Function getGewichtseinheit() As String
        If SEDocument.Type = SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then
            Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
            SEModelDocument = FirstModel
            If Not SEModelDocument Is Nothing Then
                Return getGewichtseinheit(SEModelDocument)
            Else
                Return ""
            End If
        Else
            Return getGewichtseinheit(SEDocument)
        End If
    End Function
    Public ReadOnly Property getGewichtsAnzeige() As String
        Get
            ' The format gets as many decimals as the unit's Precision, so Precision 2 gives 0.00
            ' and a 2.5 kg part shows 2.50 kg, using the current culture's decimal separator. A
            ' draft without a model uses Precision 0 and an empty unit label.
            Dim Precision As Integer
            Select Case SEDocument.Type
                Case SolidEdgeFramework.DocumentTypeConstants.igDraftDocument
                    Dim SEModelDocument As SolidEdgeFramework.SolidEdgeDocument
                    SEModelDocument = FirstModel
                    If Not SEModelDocument Is Nothing Then
                        Precision = SEModelDocument.UnitsOfMeasure.Item(getPositionOfMass).Precision
                    Else
                        Precision = 0
                    End If
                Case Else
                    Precision = SEDocument.UnitsOfMeasure.Item(getPositionOfMass).Precision
            End Select
            Dim FormatString As String = "0."
            For i As Integer = 1 To Precision
                FormatString &= "0"
            Next
            Return Format(getGewichtInGewichtsEinheit(), FormatString) & " " & getGewichtseinheit()

        End Get
    End Property


    ''' <summary>
    ''' First looks up the variable named by DLM.HauptwertColumn and returns its value times 1000,
    ''' setting FromVariables to True. If the variable is missing or anything throws, FromVariables
    ''' is False and the Custom property named by DLM.HauptwertPropertyName is returned; a missing
    ''' property yields Nothing, which converts to 0.
    ''' </summary>
    Public Function getHauptwert(ByVal hw As DLM.Hauptwert, Optional ByRef FromVariables As Boolean = False) As Double
        Try
            Dim f As Double
            Dim Variables As SolidEdgeFramework.Variables = SEDocument.Variables
            Dim HaWoName As String = DLM.HauptwertColumn(hw)
            Try
                f = Variables.Translate(HaWoName).Value * 1000
                FromVariables = True
                Return f
            Catch ex As Exception
            End Try
        Catch ex As Exception

        End Try
        FromVariables = False
        Try
            Return getPropertyByName("Custom", DLM.HauptwertPropertyName(hw), Nothing)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Property ZusDoku() As String()
        'Die Zusätzliche Dokumentation:
        Get
            ' Always returns 100 entries, ZusDoku_00 to ZusDoku_99, with Nothing for missing
            ' properties; the index is formatted with two digits, so entry 7 is ZusDoku_07.
            Dim AnzZDs As Integer = 99
            Dim a(AnzZDs) As String
            For i As Integer = 0 To AnzZDs
                a(i) = getPropertyByName("Custom", "ZusDoku_" & Format(i, "00"), Nothing)
            Next
            Return a
        End Get
        Set(ByVal value() As String)
            ' Writes entries by position: a Nothing entry deletes its property, and indexes beyond
            ' the array are left untouched, so a shorter array does not delete later entries.
            ' These names are excluded from AllOtherCustom, so BenDef never touches them.
            Dim PropertyName As String
            For i As Integer = 0 To value.Length - 1
                PropertyName = "ZusDoku_" & Format(i, "00")
                If value(i) Is Nothing Then
                    unSet("Custom", PropertyName)
                Else
                    setPropertyByName("Custom", PropertyName, value(i))
                End If
            Next
        End Set
    End Property

    Public Property NichtSchneiden() As Boolean
        Get
            ' Stored as ID 14 in the ExtendedSummaryInformation set, and only for the types
            ' hasNichtSchneiden accepts; other types read False and ignore writes, and a missing
            ' property also reads False.
            If hasNichtSchneiden(SEDocument.Type) Then
                Return getPropertyByID("ExtendedSummaryInformation", 14, False)
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If hasNichtSchneiden(SEDocument.Type) Then
                setPropertyByID("ExtendedSummaryInformation", 14, value)
            Else
                'nicht schneiden gibt es nur bei geometrien. sinnlos diesen wert zu schreiben.
            End If
        End Set
    End Property
    ''' <summary>
    ''' True only for part and sheet metal documents and their Sync variants.
    ''' </summary>
    Friend Function hasNichtSchneiden(ByVal Type As SolidEdgeFramework.DocumentTypeConstants) As Boolean
        Try
            If Type = SolidEdgeFramework.DocumentTypeConstants.igPartDocument _
                Or Type = SolidEdgeFramework.DocumentTypeConstants.igSheetMetalDocument _
                Or Type = SolidEdgeFramework.DocumentTypeConstants.igSyncPartDocument _
                Or Type = SolidEdgeFramework.DocumentTypeConstants.igSyncSheetMetalDocument Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public ReadOnly Property getMassstab() As String
        Get
            ' Non-draft documents give an empty string. For drafts, the scale factors of the
            ' active sheet's views are collected, at most 50, with a warning box when there are
            ' more; duplicates are then removed and the remaining scales are joined with
            ' semicolons.
            If SEDocument.Type <> SolidEdgeFramework.DocumentTypeConstants.igDraftDocument Then Return ""

            'Alle Ansichtenmaßstäbe ermitteln und zusammenfassen:
            Dim SEDraftDoc As SolidEdgeDraft.DraftDocument = SEDocument
            Dim Skalen(50) As Double
            Dim AnzahlAnsichten As Integer
            AnzahlAnsichten = SEDraftDoc.ActiveSheet.DrawingViews.Count
            If AnzahlAnsichten > 50 Then
                MsgBox("Es werden maximal 50 Ansichten verarbeitet!", MsgBoxStyle.Exclamation, "50 Ansichten")
                AnzahlAnsichten = 50
            End If
            Dim i As Integer
            For i = 1 To AnzahlAnsichten
                Dim SEDrawingView As SolidEdgeDraft.DrawingView
                Try
                    SEDrawingView = SEDraftDoc.ActiveSheet.DrawingViews.Item(i)
                Catch ex As Exception
                    Debug.WriteLine(Now() & ": " & ex.Message)
                End Try
                SEDrawingView = SEDraftDoc.ActiveSheet.DrawingViews.Item(i)
                Skalen(i - 1) = SEDrawingView.ScaleFactor
            Next
            If AnzahlAnsichten > 1 Then
                For i = 0 To AnzahlAnsichten - 1
                    For j As Integer = i + 1 To AnzahlAnsichten
                        ' Two scales count as equal when CInt((scale + 0.005) * 100) matches; for
                        ' example 0.333 and 0.334 both give 34, so the later one is set to 0 and
                        ' skipped in the output.
                        If CInt((Skalen(j) + 0.005) * 100) = CInt((Skalen(i) + 0.005) * 100) Then
                            Skalen(j) = 0
                        End If
                    Next
                Next
            End If
            Dim Ergebnis As String
            Ergebnis = ""
            For i = 0 To AnzahlAnsichten - 1
                If Not Skalen(i) = 0 Then
                    ' Scales above 1 are written as n:1 and all others as 1:n from the reciprocal,
                    ' so views at 0.5 and 2 give 1:2; 2:1, and scale 1 gives 1:1.
                    If Skalen(i) > 1 Then
                        Ergebnis &= Format(Skalen(i), "0.##") & ":1; "
                    Else
                        Ergebnis &= "1:" & Format(1 / Skalen(i), "0.##") & "; "
                    End If
                End If
            Next
            ' Removes the trailing separator; a result without any scales stays empty.
            Dim L As Integer = Ergebnis.Length
            If L > 2 Then
                Ergebnis = Ergebnis.Substring(0, L - 2)
            End If
            Return Ergebnis
        End Get
    End Property
    ''' <summary>
    ''' Stores the summary in the Custom property DLM_Massstab; for non-draft documents that is an
    ''' empty string.
    ''' </summary>
    Public Sub setMassstab()
        setPropertyByName("Custom", "DLM_Massstab", getMassstab)
    End Sub

    Public Property BenDef() As CustomProperty()
        Get
            ' Returns copies of the properties from AllOtherCustom as CustomProperty objects;
            ' changing them does not touch the document until they are assigned back.
            Dim Liste As New ArrayList
            For Each p As SolidEdgeFramework.Property In AllOtherCustom()
                Dim v As Object = p.Value
                Dim t As Integer = p.Type
                Dim Einzel As New CustomProperty(p.Name, v, t)
                Liste.Add(Einzel)
            Next
            Return DirectCast(Liste.ToArray(GetType(CustomProperty)), CustomProperty())
        End Get
        Set(ByVal value() As CustomProperty)
            ' Synchronizes the free custom properties with the given list: each entry is written,
            ' and previously present names that are not in the list are deleted.
            ' ArrayList.Contains and Remove use String.Equals, so a name must match in letter case
            ' to be taken off the delete list.
            Dim OldProps As New ArrayList
            For Each Old As CustomProperty In BenDef
                OldProps.Add(Old.Name)
            Next

            For Each Cust As CustomProperty In value
                If OldProps.Contains(Cust.Name) Then
                    'Ist nicht zum löschen und muss beibehalten weden
                    OldProps.Remove(Cust.Name)
                End If
                setPropertyByName("Custom", Cust.Name, Cust.Value)
            Next

            'Alle anderen Löschen:
            For Each ToDeLete As String In OldProps
                unSet("Custom", ToDeLete)
            Next

        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns the Custom property's value, or an empty string when it is missing.
    ''' </summary>
    Friend Function getCustomProperty(ByVal Name As String) As Object
        Return getProperty("Custom", Name, "", True)
    End Function
    Friend Sub setCustomProperty(ByVal Name As String, ByVal Value As Object)
        setPropertyByName("Custom", Name, Value)
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing for a missing name, a Nothing-valued property in ID
    ''' mode, or any COM error, so callers only test for Nothing; in name mode, existence is checked
    ''' with hasPropertyByName before Item is called.
    ''' </summary>
    Private Function getPropertyObject(ByVal SetName As String, ByVal IDName As Object, ByVal ByName As Boolean) As SolidEdgeFramework.Property
        Try
            Dim SEProperty As SolidEdgeFramework.Property
            Dim SEProperties As SolidEdgeFramework.Properties
            Dim SEPropertySets As SolidEdgeFramework.PropertySets
            SEPropertySets = _SEDocument.Properties
            SEProperties = SEPropertySets.Item(SetName)
            If ByName Then
                If hasPropertyByName(SEProperties, IDName) Then
                    Return SEProperties.Item(IDName)
                Else
                    Return Nothing
                End If
            Else
                'PropertyByID UNScharf, Gross-Kleinschreibung nicht berücksichtigt
                SEProperty = SEProperties.PropertyByID(IDName)
                ' A Nothing value is treated as absent; otherwise the property is fetched again
                ' for the return value.
                If SEProperty.Value Is Nothing Then
                    Return Nothing
                End If
                Return SEProperties.PropertyByID(IDName)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns DefaultValue whenever getPropertyObject gives Nothing, so the caller's default also
    ''' stands in for Nothing-valued properties in ID-addressed sets.
    ''' </summary>
    Private Function getProperty(ByVal SetName As String, ByVal IDName As Object, ByVal DefaultValue As Object, ByVal ByName As Boolean) As Object
        Dim Prop As SolidEdgeFramework.Property = getPropertyObject(SetName, IDName, ByName)
        If Prop Is Nothing Then
            Return DefaultValue
        Else
            Return Prop.Value
        End If
    End Function
    Private Function getPropertyByName(ByVal SetName As String, ByVal Name As String, ByVal DefaultValue As Object) As Object
        Return getProperty(SetName, Name, DefaultValue, True)
    End Function
    Private Function getPropertyByID(ByVal SetName As String, ByVal ID As Object, ByVal DefaultValue As Object) As Object
        Return getProperty(SetName, ID, DefaultValue, False)
    End Function

    ''' <summary>
    ''' Linear, 1-based scan; with Option Compare Text the name match ignores case, so Farbe and
    ''' FARBE count as the same property.
    ''' </summary>
    Private Function hasPropertyByName(ByVal properties As SolidEdgeFramework.Properties, ByVal Name As String) As Boolean
        For I As Integer = 1 To properties.Count
            Dim prop As SolidEdgeFramework.Property = properties.Item(I)
            If prop.Name = Name Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub setPropertyByName(ByVal SetName As String, ByVal Name As String, ByVal Value As Object)
        setProperty(SetName, Name, Value, True)
    End Sub
    Private Sub setPropertyByID(ByVal SetName As String, ByVal ID As Object, ByVal Value As Object)
        setProperty(SetName, ID, Value, False)
    End Sub
    ''' <summary>
    ''' Unlike SEPropType.isSet, this only reports whether a property of that name exists in the
    ''' set; unlike the other helpers, it has no exception handler.
    ''' </summary>
    Private Function isSet(ByVal SetName As String, ByVal Name As String) As Boolean
        Dim SEProperties As SolidEdgeFramework.Properties
        Dim SEPropertySets As SolidEdgeFramework.PropertySets
        SEPropertySets = _SEDocument.Properties
        SEProperties = SEPropertySets.Item(SetName)
        Return hasPropertyByName(SEProperties, Name)
    End Function
    ''' <summary>
    ''' Deletes the named property if present; a missing property is a no-op and any exception is
    ''' swallowed, so callers can delete before recreating without checking first.
    ''' </summary>
    Private Sub unSet(ByVal SetName As String, ByVal Name As String)
        Try
            Dim SEProperties As SolidEdgeFramework.Properties
            Dim SEPropertySets As SolidEdgeFramework.PropertySets
            SEPropertySets = _SEDocument.Properties
            SEProperties = SEPropertySets.Item(SetName)
            If hasPropertyByName(SEProperties, Name) Then
                Dim SEProperty As SolidEdgeFramework.Property
                SEProperty = SEProperties.Item(Name)
                SEProperty.Delete()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
