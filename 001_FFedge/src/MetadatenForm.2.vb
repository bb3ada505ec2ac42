' Sets up the metadata dialog when it loads. OnLoad fills captions from numbered translation
' lookups and from configured field display names, then styles the weight and material boxes. It
' then marks labels gold for the basic licence kind and for each field listed as mandatory in a
' property table. Option Compare Text makes all string comparisons here case-insensitive,
' including the Select Case matches of table names against field names.
Option Compare Text

Imports FastFinderCommons

Partial Friend Class MetadatenForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The document whose metadata the form shows. OnLoad reads the weight display, the weight
    ''' status and the document type from it without a check, so it must be assigned before the form
    ''' is shown.
    ''' </summary>
    Private _FFDocument As FFDocument

    ''' <summary>
    ''' These controls are declared WithEvents so that Handles clauses in the class can attach to
    ''' them. OnLoad uses them only to set captions and, for the file dialog, its filter.
    ''' </summary>
    Private WithEvents ButtonOK As System.Windows.Forms.Button
    Private WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonModelToDraft As System.Windows.Forms.Button
    ''' <summary>
    ''' File dialog for picking additional documents. OnLoad presets its filter and initial file
    ''' name.
    ''' </summary>
    Private WithEvents OpenZusDoku As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Private WithEvents TabBenDef As System.Windows.Forms.TabPage
    Private WithEvents bBenDefRemove As System.Windows.Forms.Button
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents BenDefName As System.Windows.Forms.ColumnHeader
    Private WithEvents BenDefWert As System.Windows.Forms.ColumnHeader
    Private WithEvents Typ As System.Windows.Forms.ColumnHeader
    Private WithEvents TabZusDoku As System.Windows.Forms.TabPage
    Private WithEvents BtnOeffnen As System.Windows.Forms.Button
    Private WithEvents BtnEntfernen As System.Windows.Forms.Button
    Private WithEvents Button1 As System.Windows.Forms.Button
    Private WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents TabHauptwerte As System.Windows.Forms.TabPage

    ''' <summary>
    ''' MyBase.OnLoad raises the Load event first, so any Load handlers run before the captions and
    ''' colours below are applied.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Init Translation
        ButtonOK.Text = DB.trans.late(193, "OK")
        ' Each button and tab caption comes from DB.trans.late, which takes a numeric key and a
        ' German text. Buttons with the same meaning share a key, such as 905 for both "aus
        ' Dateiname" buttons and 416 for both remove buttons.
        ButtonCancel.Text = DB.trans.late(192, "Abbrechen")
        ButtonModelToDraft.Text = DB.trans.late(890, "Von Modell übernehmen...")
        TabKennung.Text = DB.trans.late(332, "Kennung")
        ' Field labels use the configured user-friendly name of the field plus a colon, so
        ' renaming a field in the configuration renames its label here.
        lblRevision.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_DokumentenRevision) & ":"
        lblRevisionsbeschreibung.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.REVISIONSBESCHREIBUNG) & ":"
        ButtonANrFromFile.Text = DB.trans.late(905, "aus Dateiname")
        ButtonDokuBezFromFile.Text = DB.trans.late(905, "aus Dateiname")
        lblDokuBez.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_DokumentenBezeichnung) & ":"
        lblArtikelnummer.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_ArtikelNummer) & ":"
        lblProjekt.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Projektname) & ":"
        lblTitel.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Dokumententitel) & ":"
        lblThema.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_UrsprungStichwort) & ":"
        lblManager.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_ReserviertFuer) & ":"
        lblFirma.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Zweck) & ":"
        lblKommentar.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Kommentare) & ":"
        lblKategorie.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.KATEGORIE) & ":"
        lblMaterial.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.MATERIAL) & ":"
        TabAllgemein.Text = DB.trans.late(307, "Allgemein")
        btnErstelltJetztFuellen.Text = DB.trans.late(901, "jetzt füllen")
        Label4.Text = DB.trans.late(902, "Sind diese Felder beide leer, werden sie beim Speichern des Dokuments automatisch gefüllt.")
        lblErstelltAm.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_ErstellungsDatum) & ":"
        lblErstelltVon.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_ErstelltVon) & ":"
        lblGewicht.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.GEWICHT) & ":"
        lblMaterial.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.MATERIAL) & ":"
        lblProjekt.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Projektname) & ":"
        TabInfo.Text = DB.trans.late(79, "Info")
        BtnKategorisieren.Text = DB.trans.late(690, "Kategorisierung")

        lblKommentar.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Kommentare) & ":"
        lblSchluesselwoerter.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Stichwoerter) & ":"
        lblKategorie.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.KATEGORIE) & ":"
        lblManager.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_ReserviertFuer) & ":"
        lblFirma.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Zweck) & ":"
        lblAutor.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Dokumentenverantwortlicher) & ":"
        lblTitel.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_Dokumententitel) & ":"
        lblThema.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.num_UrsprungStichwort) & ":"
        TabHauptwerte.Text = DB.trans.late(896, "Hauptwerte")
        Button4.Text = DB.trans.late(897, "aus Kategorisierung")
        Label13.Text = DB.trans.late(898, "Werte")
        Label12.Text = DB.trans.late(899, "Bezeichnung/Alias")
        TabZusDoku.Text = DB.trans.late(895, "Zus. Dokumente")
        BtnOeffnen.Text = DB.trans.late(27, "Öffnen")
        BtnEntfernen.Text = DB.trans.late(416, "Entfernen")
        Button1.Text = DB.trans.late(486, "Hinzufügen...")
        ColumnHeader1.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.ZUSDOK_ANR)
        ColumnHeader2.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.ZUSDOK_DOKUBEZ)
        ' The translated text is assigned directly to FileDialog.Filter, so every translation of
        ' key 891 must keep the "description|pattern" form or the assignment throws. FileName
        ' "*.*" presets the name box with the wildcard.
        OpenZusDoku.Filter = DB.trans.late(891, "Alle Dateien|*.*")
        OpenZusDoku.FileName = "*.*"
        ' ColumnHeader3 and ColumnHeader4 get the same field names as ColumnHeader1 and
        ' ColumnHeader2, so both lists show the additional-document number and name columns with
        ' matching headers.
        ColumnHeader3.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.ZUSDOK_ANR)
        ColumnHeader4.Text = DB.Config.UserFriendlyName(DLM.FieldIDs.ZUSDOK_DOKUBEZ)
        TabFixedBenDef.Text = DB.trans.late(1003, "Benutzerfelder")
        TabBenDef.Text = DB.trans.late(836, "Benutzerdef.")
        bBenDefRemove.Text = DB.trans.late(416, "Entfernen")
        Label16.Text = DB.trans.late(892, "Typ") & ":"
        Label15.Text = DB.trans.late(893, "Wert") & ":"
        Label14.Text = DB.trans.late(894, "Name") & ":"
        BenDefName.Text = DB.trans.late(894, "Name")
        BenDefWert.Text = DB.trans.late(893, "Wert")
        Typ.Text = DB.trans.late(892, "Typ")


        ' The weight box is read-only and only displays the document's formatted weight. Its
        ' colour shows the weight status: beige when isGewichtUpToDate is true, light coral
        ' otherwise. ForeColor is set to black in both branches so the text stays readable in the
        ' disabled box.
        Gewicht.Text = _FFDocument.getGewichtsAnzeige
        Gewicht.Enabled = False
        If _FFDocument.isGewichtUpToDate Then
            Gewicht.BackColor = Color.Beige
            Gewicht.ForeColor = Color.Black
        Else
            Gewicht.BackColor = Color.LightCoral
            Gewicht.ForeColor = Color.Black
        End If


        ' When DB.SEVersion equals 107, the material box becomes read-only and gets the same beige
        ' style as an up-to-date weight.
        If DB.SEVersion = 107 Then
            Material.Enabled = False
            Material.BackColor = Color.Beige
            Material.ForeColor = Color.Black
        End If


        ' With the basic licence kind, the document description and article number labels turn
        ' gold. This is the same colour used for mandatory fields below, so these two labels look
        ' marked whether or not the mandatory table lists them.
        If DB.Lizenz.getKind = Licence.eKind.BasicKind Then
            Dim umstellfarbe As System.Drawing.Color = System.Drawing.Color.Gold
            lblDokuBez.BackColor = umstellfarbe
            lblArtikelnummer.BackColor = umstellfarbe
        End If


        ' Mandatory-field highlighting runs only when data is available and the
        ' Pflichtfeld_Hinweis configuration item is true. Otherwise the labels keep their default
        ' colours.
        If DB.isDataAvailable(False) Then
            If DB.Config.AsBoolean(Configuration.ConfigItem.Pflichtfeld_Hinweis, Nothing) Then
                Dim Ergebnis2 As String = ""
                Dim DialogResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK
                Dim Table As DataTable
                ' Any exception in the block, such as a missing column or a value that cannot be
                ' converted, goes to the empty Catch and silently ends the highlighting. Labels
                ' already coloured by earlier rows stay coloured.
                Try
                    ' The type-specific table is tried first: "Pflichtfeld" followed by the
                    ' extension for the document's type. Only when it has no rows is the generic
                    ' "Pflichtfeld" table used. If that one is empty too, the loop simply runs
                    ' zero times.
                    Table = DB.fuellenEigenschaftsTabelle("Pflichtfeld" & DB.getExtensionFromDocumentTypeConstants(_FFDocument.SEDocument.Type))
                    If Table.Rows.Count = 0 Then
                        Table = DB.fuellenEigenschaftsTabelle("Pflichtfeld")
                        If Table.Rows.Count = 0 Then
                        End If
                    End If
                    Dim color_Festzustellen_ob_pflichtfelder_gefuellt As System.Drawing.Color = System.Drawing.Color.Gold
                    Dim Row As DataRow
                    Dim BEZ As String
                    Dim NR As String
                    ' One table row describes one field. The label is coloured when Ja_Nein is
                    ' true, and the other columns pick which label that is.
                    For Each Row In Table.Rows
                        Ergebnis2 = "egal"
                        ' CBool on a DBNull value throws, which ends the whole loop through the
                        ' outer Catch rather than skipping just that row.
                        If CBool(Row("Ja_Nein")) Then
                            Try
                                ' If ID_Nr cannot be read as a string, for example when it is
                                ' DBNull, NR becomes an empty string. The row is then treated as a
                                ' standard field in the Else branch.
                                NR = Row("ID_Nr")
                            Catch ex As Exception
                                NR = ""
                            End Try
                            ' Bezeichnung has no inner handler, so a missing name aborts all
                            ' remaining rows through the outer Catch.
                            BEZ = Row("Bezeichnung")
                            ' Rows whose ID_Nr is "Custom" refer to user-defined fields. Their
                            ' Bezeichnung is compared with the configured names UserFieldName01 to
                            ' 10, which are read again for each row.
                            If NR = "Custom" Then
                                ' Select Case takes only the first matching Case. If two user
                                ' fields are configured with the same name, only the
                                ' lower-numbered label is coloured. A name matching none of them
                                ' changes nothing.
                                Select Case BEZ
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName01, Nothing)
                                        lblBenennung1.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName02, Nothing)
                                        lblBenennung2.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName03, Nothing)
                                        lblBenennung3.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName04, Nothing)
                                        lblUserDef4.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName05, Nothing)
                                        lblUserDef5.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName06, Nothing)
                                        lblUserDef6.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName07, Nothing)
                                        lblUserDef7.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName08, Nothing)
                                        lblUserDef8.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName09, Nothing)
                                        lblUserDef9.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DB.Config.AsString(Configuration.ConfigItem.UserFieldName10, Nothing)
                                        lblUserDef10.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                End Select
                            Else
                                ' All other rows are matched against the default field names from
                                ' DLM.DFN. For example, a row with Ja_Nein true, ID_Nr "5" and
                                ' Bezeichnung equal to DLM.DFN(num_ArtikelNummer) turns
                                ' lblArtikelnummer gold.
                                Select Case BEZ
                                    Case DLM.DFN(DLM.FieldIDs.num_DokumentenBezeichnung)
                                        lblDokuBez.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_ArtikelNummer)
                                        lblArtikelnummer.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_DokumentenRevision)
                                        lblRevision.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.REVISIONSBESCHREIBUNG)
                                        lblRevisionsbeschreibung.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Projektname)
                                        lblProjekt.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.MATERIAL)
                                        lblMaterial.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    ' Weight has no label highlight, because its colour already
                                    ' reflects its status above. The match only stops the row from
                                    ' falling through to a later case.
                                    Case DLM.DFN(DLM.FieldIDs.GEWICHT)
                                    Case DLM.DFN(DLM.FieldIDs.num_ErstellungsDatum)
                                        lblErstelltAm.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_ErstelltVon)
                                        lblErstelltVon.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Dokumententitel)
                                        lblTitel.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_UrsprungStichwort)
                                        lblThema.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Dokumentenverantwortlicher)
                                        lblAutor.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_ReserviertFuer)
                                        lblManager.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Zweck)
                                        lblFirma.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.KATEGORIE)
                                        lblKategorie.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Stichwoerter)
                                        lblSchluesselwoerter.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    Case DLM.DFN(DLM.FieldIDs.num_Kommentare)
                                        lblKommentar.BackColor = color_Festzustellen_ob_pflichtfelder_gefuellt
                                    ' The fields from here to the end are matched but colour
                                    ' nothing, since the form has no label for them here. A row
                                    ' naming one of them has the same effect as a row with an
                                    ' unknown name.
                                    Case DLM.DFN(DLM.FieldIDs.AKTUELLEVERSION)
                                    Case DLM.DFN(DLM.FieldIDs.DATEINAME)
                                    Case DLM.DFN(DLM.FieldIDs.MODELLREPRESENTATION)
                                    Case DLM.DFN(DLM.FieldIDs.ISDELETED)
                                    Case DLM.DFN(DLM.FieldIDs.PART_THICKNESS)
                                    Case DLM.DFN(DLM.FieldIDs.PART_WIDTH)
                                    Case DLM.DFN(DLM.FieldIDs.PART_LENGTH)
                                    Case DLM.DFN(DLM.FieldIDs.GEOM_VOLUMEN)
                                    Case DLM.DFN(DLM.FieldIDs.GEOM_OBERFLAECHE)
                                    Case DLM.DFN(DLM.FieldIDs.GEOM_SCHWERPUNKT_X)
                                    Case DLM.DFN(DLM.FieldIDs.GEOM_SCHWERPUNKT_Y)
                                    Case DLM.DFN(DLM.FieldIDs.GEOM_SCHWERPUNKT_Z)
                                    Case DLM.DFN(DLM.FieldIDs.VERSION)
                                    Case DLM.DFN(DLM.FieldIDs.DATEINAME_OHNE_ENDUNG)
                                    Case DLM.DFN(DLM.FieldIDs.Filetype)
                                End Select
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

End Class
