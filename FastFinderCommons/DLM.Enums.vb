' Enums of the DLM_SE data layer. Several names of one value are the vocabularies of the three
' parts (FFSync, FFprep, FFedge) for the same column; DFN(value) gives its column name.
Partial Public Class DLM

    ''' <summary>Index into DFN: one value per column or document field; 0 = no field.</summary>
    Public Enum FieldIDs
        ''' <summary>
        ''' DFN keeps one member name per value, and that name is the database column name, so
        ''' renaming members can rename columns. DFN(0) is set to "" for None. tID gives the caption
        ''' id 3000 plus the value, for example 3055 for Kunde.
        ''' </summary>
        None = 0 : _NoData = 0
        Id = 1
        SEDateiart = 2 : DATEINAME_OHNE_ENDUNG = 2
        num_DokumentenBezeichnung = 3 : DokuBez = 3 : VorDokuBezeichnung = 3
        num_ArtikelNummer = 4 : ANr = 4
        num_DokumentenRevision = 5 : RevBez = 5
        REVISIONSBESCHREIBUNG = 6 : RevText = 6 : num_RevisionsIndex = 6
        Filename = 7 : DATEINAME = 7 : Dokument = 7
        Filetype = 8 : FileExt = 8 : VorDokuErw = 8
        PathAndName = 9
        ''' <summary>
        ''' The column holds 128 characters, and Checksum gives 32 hex digits, or 64 for a name with
        ''' a member such as "a.asm!m". Together with Id it is the primary key of the three link
        ''' tables.
        ''' </summary>
        Checksum = 10
        num_DatumDerRevision = 11 : RevDatum = 11
        ''' <summary>
        ''' The custom property name is "DLM_" plus the column name, so RevisionVon is kept as
        ''' "DLM_RevisionVon". The other Custom-set fields built with CustomPropertyName follow the
        ''' same rule.
        ''' </summary>
        RevisionVon = 12
        num_Projektname = 13 : Projekt = 13
        Creator = 14
        num_ErstelltVon = 15 : ErstelltVon = 15
        Bearbeiter = 16
        num_ErstellungsDatum = 17 : ErstelltAm = 17
        CreationDate = 18
        LastSaveDate = 19 : Lastmodified = 19
        num_Dokumententitel = 20 : Titel = 20
        num_UrsprungStichwort = 21 : Thema = 21
        num_Dokumentenverantwortlicher = 22 : Autor = 22
        num_ReserviertFuer = 23 : Manager = 23
        LastStatuschange = 24
        ChangedBy = 25
        num_Zweck = 26 : Firma = 26
        Material = 27
        Gewicht = 28
        SEVersion = 29
        SEVersionSaved = 30
        FopStatus = 31
        num_Stichwoerter = 32 : Stichwoerter = 32
        num_Kommentare = 33 : Anmerkungen = 33
        geprueftvon = 34 : Prüfer = 34
        GeprueftAm = 35 : Prüfdatum = 35
        Statusnummer = 36
        Prüfstatus = 37
        Prüfbemerkung = 38
        Statusmerkmale = 39
        BlattFormat = 40
        BlattTemplate = 41
        DokNr = 42
        Klasse = 43
        Unterkategorie = 44
        DLM_NORM_KatNr = 45
        kZeichenNummer = 46
        ' The ten configurable custom-property columns (names of the custom properties: ConfigItem 30 to 39).
        BriefDokArt = 47 : SummaryDocStatus = 47
        ''' <summary>
        ''' One loop adds 47 to 56, from SummaryDocStatus to OK, to the document table as nvarchar
        ''' Custom properties. A value placed inside that range is added too.
        ''' </summary>
        Ersteller = 48
        GeaendertVon = 49
        Freigabestatus = 50
        Themengebiet = 51
        Projektnummer = 52
        Projektname = 53
        Gruppe = 54
        Kunde = 55
        Kategorie = 56 : OK = 56
        Level0 = 57
        Level1 = 58
        Level2 = 59
        Level3 = 60
        Level4 = 61
        ''' <summary>
        ''' KategorieColumn adds the Kategorie value to 62: Familie (2) gives DFN(64),
        ''' "Familie_Nummer". These five are the int columns of the category tables, so they stay
        ''' consecutive and in Kategorie order.
        ''' </summary>
        Hauptgruppe_Nummer = 62
        Warengruppe_Nummer = 63
        Familie_Nummer = 64
        Bauteil_Nummer = 65
        Variante_Nummer = 66
        KategorisierungsCode = 67
        KatBez = 68
        ''' <summary>
        ''' HauptwertDescrColumn adds the Hauptwert to 69, so C (2) gives "Dok_alias_C".
        ''' </summary>
        Dok_alias_A = 69 : AliasA = 69
        Dok_alias_B = 70
        Dok_alias_C = 71
        Dok_alias_D = 72
        Dok_alias_E = 73
        Dok_alias_F = 74
        Dok_alias_G = 75 : AliasG = 75
        GeometrieGeändert = 76
        ZuletztGeändertAmFileEDM = 77
        ZuletztGeändertDurchFileEDM = 78
        Anwender = 79
        Masstab = 80
        ''' <summary>
        ''' CustomPropertyName maps 81 to 87 onto Hauptwert A to G, so num_HW_C (83) gives
        ''' "DLM_HW_C". Masstab instead maps to "DLM_Massstab".
        ''' </summary>
        num_HW_A = 81
        num_HW_B = 82
        num_HW_C = 83
        num_HW_D = 84
        num_HW_E = 85
        num_HW_F = 86
        num_HW_G = 87
        num_Userdef1 = 88 : Benutz1Wert = 88
        num_Userdef2 = 89
        num_Userdef3 = 90
        num_Userdef4 = 91
        num_Userdef5 = 92
        num_Userdef6 = 93
        num_Userdef7 = 94
        num_Userdef8 = 95
        num_Userdef9 = 96
        num_Userdef10 = 97 : Benutz10Wert = 97
        Fertigung = 98
        Constructor = 99
        KatWort = 100
        preDokWort = 101
        DokWort = 102
        key = 103
        KompTerm = 104
        MaterialTabelle = 105
        InWorkDate = 106
        InWorkStart = 107
        ReleaseDate = 108
        ReleaseStart = 109
        createdDate = 110
        CreateStart = 111
        FileNumber = 112
        WorkgroupID = 113
        ZUSDOK_ANR = 114
        ZUSDOK_DOKUBEZ = 115
        AKTUELLEVERSION = 116
        MODELLREPRESENTATION = 117
        ISDELETED = 118
        PART_THICKNESS = 119
        PART_WIDTH = 120
        PART_LENGTH = 121
        GEOM_VOLUMEN = 122
        GEOM_OBERFLAECHE = 123
        GEOM_SCHWERPUNKT_X = 124
        GEOM_SCHWERPUNKT_Y = 125
        GEOM_SCHWERPUNKT_Z = 126
        VERSION = 127
        ErstelltMitVersion = 128
        Status = 129
        CategoryList = 130
        KeywordList = 131
        txt = 132
        ConstructionUsage = 133
        fiCustomCode1 = 134
        fiCustomCode2 = 135
        fiCustomCode3 = 136
        fiCustomCode4 = 137
        fiCustomCode5 = 138
        fiCustomName1 = 139
        fiCustomName2 = 140
        fiCustomName3 = 141
        fiCustomName4 = 142
        fiCustomName5 = 143
        fiDensityGroup = 144
        fiDescriptionGroup = 145
        fiDocumentDownload = 146
        fiMappingGroup = 147
        fiNameGroup = 148
        fiPartCodeGroup = 149
        fiPartsCountGroup = 150
        fiSheetGroup = 151
        ''' <summary>
        ''' This is the largest value and sets the length of DFN, 153 entries.
        ''' </summary>
        fiStateGroup = 152
    End Enum

    ''' <summary>Keys of Tables.</summary>
    Public Enum TableIDs
        ''' <summary>
        ''' These are keys of Tables: 0 DLM_Dokumente, 1 DLM_DokuWerteBen, 2 to 4 the link tables,
        ''' 11 DLM_Blattformat and 12 DLM_Schriftkopf.
        ''' </summary>
        DMS = 0 : DLM = 0
        DMSCustomProps = 1
        DMSasmLinks = 2
        DMSdraftLinks = 3
        DMSlinks = 4
        DLM_Blattformat = 11
        DLM_Schriftkopf = 12
    End Enum

    Public Enum DBTables
        dokumente = 0
        dokuwerteBen = 1
    End Enum

    Public Enum TableName
        ''' <summary>
        ''' AttributeConfig 12 is the key of DLM_Schriftkopf.
        ''' </summary>
        KategorieBaugruppen = 7
        KategorieBauteile = 8
        KategorieZeichnungen = 9
        Blattformat = 11
        AttributeConfig = 12
    End Enum

    ''' <summary>Task codes of SQLExecute.</summary>
    Public Enum DBCmd
        ''' <summary>
        ''' SQLExecute takes the task as an Integer. 6 returns Nothing before any connection is
        ''' made, and a task other than 2, 3, 4 or 6 runs as NonQuery.
        ''' </summary>
        NonQuery = 1
        Scalar = 2
        Reader = 3
        ReaderWithConnection = 4
        cClose = 6
    End Enum

    Public Enum SQLTask
        ''' <summary>
        ''' These are the same numbers as DBCmd, so either can be passed as the task.
        ''' </summary>
        NonQuery = 1
        Scalar = 2
        Reader = 3
        ReaderWithConnection = 4
        Close = 6
    End Enum

    Public Enum Hauptwert
        ''' <summary>
        ''' HauptwertColumn uses the member name, so C gives "HW_C". Each category table gets one
        ''' alias column per member, in order.
        ''' </summary>
        A = 0
        B = 1
        C = 2
        D = 3
        E = 4
        F = 5
        G = 6
    End Enum

    Public Enum Kategorie
        ''' <summary>
        ''' KategorieLetter adds the value to "A", so Familie (2) gives "C", matching KatC.
        ''' </summary>
        Hauptgruppe = 0 : KatA = 0
        Warengruppe = 1 : KatB = 1
        Familie = 2 : KatC = 2
        Bauteil = 3 : KatD = 3
        Variante = 4 : KatE = 4
    End Enum

    Public Enum DocumentState
        unlocked = -1
        angelegt = 0
        geändert = 1
        inPrüfung = 2
    End Enum

    Public Enum SEPropertySetNameIds
        ''' <summary>
        ''' Values 0 to 4 index SEPropertySetNames, so MechanicalModeling 3 gives
        ''' "MechanicalModeling". undefined (-1) has no entry there.
        ''' </summary>
        undefined = -1
        Custom = 0
        SummaryInformation = 1
        DocumentSummaryInformation = 2
        MechanicalModeling = 3
        ProjectInformation = 4
    End Enum

    Public Enum SEPropertySetNameId
        BenutzerDefinierte_Eigenschaften = 0
        Mechanische_Modellierung = 3
    End Enum

    Public Enum FileDFN
        ''' <summary>
        ''' This is 5, the same DFN column as RevBez.
        ''' </summary>
        Revision_Bezeichnung = FieldIDs.RevBez
    End Enum
End Class
