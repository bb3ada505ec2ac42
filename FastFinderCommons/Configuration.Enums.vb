' Enums of the settings. Several names of one value are the vocabularies of the three parts for
' the same setting.
Partial Public Module Configuration

    ''' <summary>
    ''' Each value is the number under which a setting is stored: DLM_Konfiguration keys its rows by
    ''' user and an int column Eintrag. Changing a number therefore detaches the rows already stored
    ''' under it. Values 21 to 29 and 69 have no member.
    ''' </summary>
    Public Enum ConfigItem
        Language = 1
        VersionSchema = 2
        KategorienExportPath = 3
        UserGroup = 4
        AnwenderPermissions = 5
        PrueferPermissions = 6
        ViewerPermissions = 7
        ''' <summary>
        ''' Two names on one line share a value, so both read and write the same row. Enum.ToString
        ''' on that value returns only one of the names.
        ''' </summary>
        WatchedFolderList = 8 : WatchFolder = 8
        KategorieListe = 9 : Kategorien = 9
        SchlagwortListe = 10 : Stichwoerter = 10
        UserAlias = 11
        LicenceLocation = 12
        Licence = 13
        LizenzKey = 14
        LizenzUserDatum = 15
        EMail = 16
        Password = 17
        ModifiedColumns = 18
        ModifiedFieldNames = 19
        ''' <summary>
        ''' DateinamenAssiConfigClass.GetFromConfig reads this item with AsObject as a
        ''' DNColumnConfig array. It reads KI_DruckMitKriterium (63) with AsInteger as its
        ''' TypeValue.
        ''' </summary>
        DateinamenSpalten = 20
        ' The custom-property names of the columns DFN(47) to DFN(56).
        SQLBriefDokArt = 30
        ''' <summary>
        ''' The order follows the columns: each value plus 17 is its FieldIDs value. SQLErsteller 31
        ''' gives 48 (Ersteller), and SQLKunde 38 gives 55 (Kunde).
        ''' </summary>
        SQLErsteller = 31
        SQLAenderer = 32
        SQLFreigabestatus = 33
        SQLThemengebiet = 34
        SQLProjektnummer = 35
        SQLProjektname = 36
        SQLGruppe = 37
        SQLKunde = 38
        SQLKategorie = 39
        DoSearchDocs = 40
        DoSearchImages = 41
        DoSearchOthers = 42
        OfficeExtensions = 43
        GraphExtensions = 44
        PDFExtensions = 45
        TextDerRevision = 46
        SERevDelim = 47
        RevAutoNeueDatei = 48
        SyncRevision = 49
        RevBezPrefix = 50
        RevBezSuffix = 51
        RevDateFormat1Prefix = 52
        RevDateFormat1Suffix = 53
        RevisionvonPrefix = 54
        RevisionvonSuffix = 55
        RevDescPrefix = 56
        RevDescSuffix = 57
        RevDescMaxCount = 58
        FreigabeVorRevision = 59
        AutoUpdateDWG = 60
        Pflichtfelder = 61
        SevollerSchutz = 62
        KI_DruckMitKriterium = 63
        Trennzeichen = 64
        RevisionvonDefault = 65
        ' Folders for new drafts (66), parts and other files (67), assemblies (68).
        OrdnerZeichnungen = 66
        OrdnerTeile = 67
        OrdnerBaugruppen = 68
        UserFieldName01 = 70
        UserFieldName02 = 71
        UserFieldName03 = 72
        UserFieldName04 = 73
        UserFieldName05 = 74
        UserFieldName06 = 75
        UserFieldName07 = 76
        UserFieldName08 = 77
        UserFieldName09 = 78
        UserFieldName10 = 79
        ADOMaxVerzoegerungDokW = 80
        Anwender = 81
        AppPfadFFviewer = 82
        ConstructionUsage = 83
        DBAlias = 84
        Default_Ersteller = 85
        DocMgmtAdapter = 86
        DrftSchriftkopfAlwaysErstellen = 87
        DrftSchriftkopfCopyMetaDataFromModel = 88
        DrftSchriftkopfFromDraft = 89
        DrftSchriftkopfNumberOfRevisions = 90
        DumpExtension = 91
        EmailAbsender = 92
        ExportFile = 93
        FfEdgeSchriftfeldAutoScale = 94
        FFuser = 95
        GeprueftAmSEPropertyId = 96
        GeprueftVonSEPropertyId = 97
        ImportFile = 98
        InPlacePartInAsselmbly = 99
        InPlacePartInPart = 100
        EasyDateiName = 101
        KategnrSEPropertyId = 102
        KI_ArticleNr = 103
        KI_Author = 104
        KI_Category = 105
        KI_Comment = 106
        KI_Company = 107
        KI_DateinamenAssistentUeberAlleSondertabellenRegeln = 108
        KI_DateinamenAssistentUeberAlleTabellenRegeln = 109
        KI_DocumentationDesignation = 110
        KI_DraftUseSE = 111
        KI_Manager = 112
        KI_Material = 113
        KI_Project = 114
        KI_ST1 = 115
        KI_ST2 = 116
        KI_ST3 = 117
        KI_Subject = 118
        KI_Title = 119
        KlasseSEPropertyId = 120
        LfdNr = 121
        LfdNrAsm = 122
        LfdNrDft = 123
        LfdNrPar = 124
        LfdNrPsm = 125
        LfdNrPwd = 126
        MDAntwort = 127
        optSetPageSize = 128
        Pflichtfeld_Hinweis = 129
        ProEdition = 130
        RevDescSEPropertyId = 131
        RevisionamSEPropertyId = 132
        RevisionvonSEPropertyId = 133
        SchlagwortTabelle1 = 134
        SchlagwortTabelle2 = 135
        SchlagwortTabelle3 = 136
        SECustomFiCode1 = 137
        SECustomFiCode2 = 138
        SECustomFiCode3 = 139
        SECustomFiCode4 = 140
        SECustomFiCode5 = 141
        SECustomFiName1 = 142
        SECustomFiName2 = 143
        SECustomFiName3 = 144
        SECustomFiName4 = 145
        SECustomFiName5 = 146
        SEPropertyFiDescription = 147
        SEPropertyFiDrawing = 148
        SEPropertyFiMapping = 149
        SEPropertyFiName = 150
        SEPropertyFiPartCode = 151
        SEPropertyFiPartsCount = 152
        SEPropertyFiRawmaterial = 153
        SEPropertyFiSheet = 154
        SEPropertyFiState = 155
        smtpPasswort = 156
        smtpServer = 157
        smtpUser = 158
        St1Name = 159
        St2Name = 160
        St3Name = 161
        UnterkategorieSEPropertyId = 162
        UseSSL = 163
        ZuletztgeaendertamFileEDMSEPropertyId = 164
        ZuletztgeaendertdurchFileEDMSEPropertyId = 165
    End Enum

    ''' <summary>
    ''' Module-level copies of ConfigItem 1 and 2, so code using the Configuration module can name
    ''' these two items without the ConfigItem prefix.
    ''' </summary>
    Public Const Language As ConfigItem = ConfigItem.Language
    Public Const VersionSchema As ConfigItem = ConfigItem.VersionSchema

    ''' <summary>Stored per user with AsInteger.</summary>
    Public Enum UserGroup
        ''' <summary>
        ''' This enum is distinct from ConfigItem.UserGroup (4). Inside this module the bare name
        ''' UserGroup means this enum, so the setting key needs the ConfigItem prefix.
        ''' </summary>
        Betrachter = 0
        Anwender = 1
        Prueferberechtigte = 2
        Administrator = 3
    End Enum

    Public Enum KatType
        ''' <summary>
        ''' For 1 to 3, the value plus 6 is the key of the matching category table in DLM.Tables:
        ''' Zeichnung 3 gives 9, DLM_KategorieZeichnungen. Keine has no table.
        ''' </summary>
        Keine = 0
        Baugruppe = 1
        Bauteil = 2
        Zeichnung = 3
    End Enum

    Public Enum DeletePermission
        ''' <summary>
        ''' DeletePermissions keeps six of these, one per document status 0 to 5. Each starts as
        ''' SEDisabled, the zero value, until MayDeleteStatus sets it.
        ''' </summary>
        SEDisabled = 0
        SEApprove = 1
        SERequsest = 2
    End Enum
End Module
