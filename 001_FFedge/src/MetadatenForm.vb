' Shows and edits the metadata of one FFDocument. The constructor ties each combobox to a database
' column or a user-defined property name, which it stores in the control's Tag. It also hides user
' fields that have no configured caption and fills the category, keyword and material lists.
' DBCompleteEnter then fills a combobox's drop-down lazily on its first Enter with a SELECT
' DISTINCT and clears the Tag, so later Enters leave the list as loaded. The write-only Document
' property copies every field of a document into the controls, loads the extra files, custom
' properties and preview picture, and decides whether categorising is allowed.
Option Compare Text
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports System.IO
Imports FastFinderCommons

Partial Friend Class MetadatenForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks>Sucht alle Eintraege in den Feldern ab, um automatisch 
    ''' die moeglichen Eintraege herauszufinden</remarks>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()

        'DBCompleteEnter kann auch direkt als delegate uebergeben werden.
        'Das spart ein wenig Speicher, aber zum Preis der Lesbarkeit
        'da der Bezug zu den Feldnamen verloren geht
        AssignDBComplete(Projekt, DLM.FieldIDs.num_Projektname)

        ' Each user field has the config item of its caption, for example num_Userdef1 with
        ' UserFieldName01. Keep this pairing when adding fields.
        AssignUserDefDBComplete(UserDef1, DLM.FieldIDs.num_Userdef1, Configuration.ConfigItem.UserFieldName01, lblBenennung1)
        AssignUserDefDBComplete(UserDef2, DLM.FieldIDs.num_Userdef2, Configuration.ConfigItem.UserFieldName02, lblBenennung2)
        AssignUserDefDBComplete(UserDef3, DLM.FieldIDs.num_Userdef3, Configuration.ConfigItem.UserFieldName03, lblBenennung3)

        ' User fields 4 to 10 pair with labels named lblUserDef rather than lblBenennung; the
        ' label passed here is the one hidden together with its combobox.
        AssignUserDefDBComplete(UserDef4, DLM.FieldIDs.num_Userdef4, Configuration.ConfigItem.UserFieldName04, lblUserDef4)
        AssignUserDefDBComplete(UserDef5, DLM.FieldIDs.num_Userdef5, Configuration.ConfigItem.UserFieldName05, lblUserDef5)
        AssignUserDefDBComplete(UserDef6, DLM.FieldIDs.num_Userdef6, Configuration.ConfigItem.UserFieldName06, lblUserDef6)
        AssignUserDefDBComplete(UserDef7, DLM.FieldIDs.num_Userdef7, Configuration.ConfigItem.UserFieldName07, lblUserDef7)
        AssignUserDefDBComplete(UserDef8, DLM.FieldIDs.num_Userdef8, Configuration.ConfigItem.UserFieldName08, lblUserDef8)
        AssignUserDefDBComplete(UserDef9, DLM.FieldIDs.num_Userdef9, Configuration.ConfigItem.UserFieldName09, lblUserDef9)
        AssignUserDefDBComplete(UserDef10, DLM.FieldIDs.num_Userdef10, Configuration.ConfigItem.UserFieldName10, lblUserDef10)

        ' These standard fields take their distinct values straight from the matching column of
        ' the document table.
        AssignDBComplete(Titel, DLM.FieldIDs.num_Dokumententitel)
        AssignDBComplete(Thema, DLM.FieldIDs.num_UrsprungStichwort)
        AssignDBComplete(Autor, DLM.FieldIDs.num_Dokumentenverantwortlicher)
        AssignDBComplete(Manager, DLM.FieldIDs.num_ReserviertFuer)
        AssignDBComplete(Firma, DLM.FieldIDs.num_Zweck)
        'Kategorien

        'Je nach Einstellung einschalten oder weglassen
        'Achtung: Das steckt auch in Kategories.Leave, wenn von Hand eingetragen wird
        KategorieOldStyle.Visible = False
        ' The free-text category box starts hidden and disabled and is only switched on below when
        ' the configured category list is empty.
        KategorieOldStyle.Enabled = False

        Dim kat As String
        ' Each element of the configured list is converted to String by the For Each; the category
        ' list is fixed and gets no database lookup.
        For Each kat In CType(DB.Config.AsObject(Configuration.ConfigItem.KategorieListe), System.Collections.IEnumerable)
            Kategories.Items.Add(kat)
        Next

        'Wenn keine Kategorien, dann links die alte TExtBOx erlauben
        If Kategories.Items.Count = 0 Then
            Kategories.Visible = False
            Kategories.Enabled = False
            KategorieOldStyle.Visible = True
            KategorieOldStyle.Enabled = True

            ' Only in this fallback does the category field get database autocomplete; Kategories
            ' itself is never given a Tag or an Enter handler.
            AssignDBComplete(KategorieOldStyle, DLM.FieldIDs.Kategorie)
        End If

        Dim st As String
        ' Keywords come only from the configuration list, with no database lookup.
        For Each st In CType(DB.Config.AsObject(Configuration.ConfigItem.SchlagwortListe), System.Collections.IEnumerable)
            Stichwoerter.Items.Add(st)
        Next

        Dim mats As Object = Nothing
        Dim mru As Integer
        ' When DB.SEVersion equals 107, the recently used materials are read; otherwise the full
        ' material list is read. In both cases mru is the number of entries in mats, so a count of
        ' 0 adds nothing.
        If DB.SEVersion = 107 Then
            Dim MatTab As SolidEdgeFramework.MatTable = DB.seApp.GetMaterialTable
            Dim materialparams As Object = Nothing
            MatTab.GetMRUMaterialList(mats, materialparams, mru)

            For i As Integer = 0 To mru - 1
                Material.Items.Add(mats(i))
            Next
        Else
            DB.seApp.GetMaterialTable().GetMaterialList(mru, mats)
            For i As Integer = 0 To mru - 1
                Material.Items.Add(mats(i))
            Next
        End If


        ' The alias comboboxes A to G are wired like the standard fields and are also filled from
        ' the categorisation code in Document.
        AssignDBComplete(cbAliasA, DLM.FieldIDs.Dok_alias_A)
        AssignDBComplete(cbAliasB, DLM.FieldIDs.Dok_alias_B)
        AssignDBComplete(cbAliasC, DLM.FieldIDs.Dok_alias_C)
        AssignDBComplete(cbAliasD, DLM.FieldIDs.Dok_alias_D)
        AssignDBComplete(cbAliasE, DLM.FieldIDs.Dok_alias_E)
        AssignDBComplete(cbAliasF, DLM.FieldIDs.Dok_alias_F)
        AssignDBComplete(cbAliasG, DLM.FieldIDs.Dok_alias_G)

        ' The cast picks the Shared String overload rather than the FieldIDs one. Tag stays
        ' Nothing, so the Enter handler returns at once until a column name is assigned through
        ' that overload.
        AssignDBComplete(cbBenDefValue, CType(Nothing, String))

        'Ganz am Schluss
        Me.OfferNewCustomProperty()
    End Sub

    ''' <summary>
    ''' Routine zum Aufbau der Kataloge in einem der Felder
    ''' </summary>
    ''' <param name="CB">Kombinationsfeld</param>
    ''' <remarks>Dient zum AbSuchen nach allen Werten in einem der Felder 
    ''' ueber eine SELECT DISTINCT-Abfrage</remarks>
    Private Sub AssignDBComplete(ByVal CB As AutoCompleteCombobox, ByVal fid As DLM.FieldIDs)
        'TAg wird benutzt, um den DB-Feldnamen zu sichern
        Dim tg As String = DLM.DFN(CInt(fid))
        CB.Tag = tg

        ' The normal handler treats the Tag as a column name of the document table.
        AddHandler CB.Enter, AddressOf DBCompleteEnterNormal
    End Sub

    ''' <summary>
    ''' Routine zum Aufbau der Kataloge in einem der benutzerdefinierten Felder
    ''' </summary>
    ''' <param name="CB">Kombinationsfeld</param>
    ''' <param name="fid">Feld</param>
    ''' <param name="cit">Konfigurationsvariable mit dem zugehoerigen Feldnamen</param>
    ''' <param name="lbl">Zugehoeriges Lable. Wenn Cit keinen Wert hat, wird 
    ''' Label und CB dieses unsichtbar gemacht</param>
    Private Sub AssignUserDefDBComplete(ByVal CB As AutoCompleteCombobox, ByVal fid As DLM.FieldIDs, ByVal cit As Configuration.ConfigItem, ByVal lbl As System.Windows.Forms.Label)
        ' A non-empty caption shows the field with its user-friendly name. An empty caption hides
        ' both the combobox and its label and attaches no handler. For example, if UserFieldName04
        ' is empty, UserDef4 and lblUserDef4 disappear.
        If DB.Config.AsString(cit).Length > 0 Then
            lbl.Text = DB.Config.UserFriendlyName(fid) & ":"
            AssignDBComplete(CB, fid)
        Else
            CB.Visible = False
            lbl.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Auslese-Routine fuer Eintraege in ein Feld
    ''' </summary>
    ''' <param name="CB">Kombinationsfeld</param>
    ''' <param name="ColumnName">Name der benutzerdefinierten Spalte. Wenn nicht gesucht wird keiner 
    ''' angegeben</param>
    Public Shared Sub AssignDBComplete(ByVal CB As AutoCompleteCombobox, Optional ByVal ColumnName As String = Nothing)
        ' Here the Tag holds a custom property name, later bound as the Name parameter against the
        ' user-values table. Passing Nothing leaves the box without a lookup.
        CB.Tag = ColumnName

        ' The user-defined handler makes DBCompleteEnter query the property-value table instead of
        ' a document column.
        AddHandler CB.Enter, AddressOf DBCompleteEnterBenutzDef
    End Sub


    ''' <summary>
    ''' Event handlers cannot take an extra argument, so these two adapters fix the mode flag for
    ''' DBCompleteEnter.
    ''' </summary>
    Private Shared Sub DBCompleteEnterNormal(ByVal sender As Object, ByVal e As System.EventArgs)
        DBCompleteEnter(sender, e, False)
    End Sub

    Private Shared Sub DBCompleteEnterBenutzDef(ByVal sender As Object, ByVal e As System.EventArgs)
        DBCompleteEnter(sender, e, True)
    End Sub

    ''' <summary>
    ''' Hier wird beim Klick in jedes Kombinationsfeld abgesucht, ob dort Werte stehen. 
    ''' Als erstes wird der Sinn des Feldes festgestellt.
    ''' </summary>
    ''' <param name="sender">Kombinationsfeld</param>
    ''' <param name="e">Sonstige Events</param>
    ''' <param name="BenutzDef">Benutzerdefinierte Felder muessen auf die 
    ''' zugehoerigen IDs abgesucht werden, da die Feldnamen unbekannt sind</param>
    Private Shared Sub DBCompleteEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByVal BenutzDef As Boolean)
        Dim DCB As AutoCompleteCombobox
        DCB = CType(sender, AutoCompleteCombobox)

        'Suchen, OB DCB einen Feldnamen hat
        'Wenn nicht, kann es sich um das Feld "Kategorie" handeln...
        If DCB.Tag Is Nothing Then
            ' A Nothing Tag means the list was already loaded or the box never got a column, so no
            ' query runs and BeginUpdate is skipped as well.
            Exit Sub
        End If

        'Update sperren
        DCB.BeginUpdate()

        Try
            'alte Inhalte löschen
            DCB.Items.Clear()

            Dim cmd As String
            Dim feld As String = CType(DCB.Tag, String)

            If BenutzDef Then
                'Speichertabelle mit Werten abfragen
                cmd = String.Format("SELECT DISTINCT {1} FROM " & DLM.Tables(CInt(DLM.DBTables.dokuwerteBen)).Name & " WHERE {0} = @{0}", "Name", "SWert")
                DB.GlobalDLM.SQLParam(DLM.Tables(CInt(DLM.DBTables.dokuwerteBen)), "Name", feld)
            Else
                'Dokutabelle mit Spaltennamen abfragen
                cmd = "SELECT DISTINCT [" & feld & "] FROM " & DLM.Tables(CInt(DLM.DBTables.dokumente)).Name
            End If

            ' The reader runs on the DLM_SE connection. It is paired with the Close task in the
            ' Finally below, so that step also runs when reading throws.
            Dim rdr As SqlDataReader = CType(DB.GlobalDLM.SQLExecute(cmd, DLM.SQLTask.Reader, "DLM_SE", Nothing), SqlDataReader)
            Try

                ' The configured seconds become ticks. A setting of 0 cuts the list off right after
                ' the first rows.
                Dim maxdelay As New TimeSpan(DB.Config.AsInteger(Configuration.ConfigItem.ADOMaxVerzoegerungDokW) * TimeSpan.TicksPerSecond)
                ' The timer starts just before the first Read, so query execution time is not
                ' counted. With a setting of 2, maxdelay is 20,000,000 ticks and reading stops
                ' once more than two seconds have passed.
                Dim Anfang As Date = Date.Now
                While rdr.Read()
                    Dim NeuerEintrag As String
                    Try
                        'Kann 0 sein, deshalb Try/Catch
                        If Date.Now.Subtract(Anfang).CompareTo(maxdelay) > 0 Then
                            ' When time runs out, a translated notice is added as the last entry
                            ' so the user sees the list is incomplete. The loop then ends without
                            ' reading further rows.
                            DCB.Items.Add(DB.trans.late(889, ".diese Liste ist unvollständig."))
                            Exit While
                        End If

                        ' A database NULL cannot be converted to String, so it throws here and the
                        ' empty Catch skips that row silently.
                        NeuerEintrag = CType(rdr(0), String)

                        'Leere Werte nicht zufügen...
                        If Trim(NeuerEintrag).Length > 0 Then
                            ' Blank or whitespace-only values are left out, but kept values are
                            ' added as read, untrimmed.
                            DCB.Items.Add(rdr(0))
                        End If
                    Catch

                    End Try
                End While
            Finally
                ' The reader is closed before the DLM_SE Close task runs.
                rdr.Close()

                'Warten Fertig
                DB.GlobalDLM.SQLExecute("", DLM.SQLTask.Close, "DLM_SE", Nothing)

            End Try

            'Muss jedes Mal neu besetzt werden
            DCB.Tag = Nothing

        Catch exdb As SqlException
            ' SQL errors go only to debug output. The Tag is not cleared on this path, so the next
            ' Enter on the box tries the query again.
            Debug.WriteLine(Now() & ": DBCompleteEnter: " & exdb.Message)
        Catch ex As Exception
            ' Other errors are shown to the user; here too the Tag stays set and the lookup is
            ' retried on the next Enter.
            Utils.ExceptionBox("", ex)
        Finally
            ' EndUpdate balances the BeginUpdate on every path that reached it, including after
            ' errors.
            DCB.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Uebernimmt das Dokument und zeigt seine Metadaten in den Feldern an
    ''' </summary>
    Public WriteOnly Property Document() As FFDocument
        Set(ByVal value As FFDocument)
            ' The document is kept in _FFDocument before any control is filled.
            _FFDocument = value
            DokuBez.Text = value(DLM.FieldIDs.num_DokumentenBezeichnung).asString
            ANr.Text = value(DLM.FieldIDs.num_ArtikelNummer).asString
            RevBez.Text = value.RevBez
            RevText.Text = value.RevText

            ' The revision note is shown only when a revision text exists. In the translated
            ' format, {0} takes the revision date and {1} the user who entered it.
            If value.RevText.Length = 0 Then
                LabelRevInfo.Text = ""
            Else
                LabelRevInfo.Text = String.Format(DB.trans.late(906, "(Eingetragen von {1} am {0})"), value(DLM.FieldIDs.num_DatumDerRevision).asDate, value.RevisionVon)
            End If

            Projekt.Text = value(DLM.FieldIDs.num_Projektname).asString
            Material.Text = value.Material
            Gewicht.Text = value.getGewichtsAnzeige
            UserDef1.Text = value(DLM.FieldIDs.num_Userdef1).asString
            UserDef2.Text = value(DLM.FieldIDs.num_Userdef2).asString
            UserDef3.Text = value(DLM.FieldIDs.num_Userdef3).asString
            UserDef4.Text = value(DLM.FieldIDs.num_Userdef4).asString
            UserDef5.Text = value(DLM.FieldIDs.num_Userdef5).asString
            UserDef6.Text = value(DLM.FieldIDs.num_Userdef6).asString
            UserDef7.Text = value(DLM.FieldIDs.num_Userdef7).asString
            UserDef8.Text = value(DLM.FieldIDs.num_Userdef8).asString
            UserDef9.Text = value(DLM.FieldIDs.num_Userdef9).asString
            UserDef10.Text = value(DLM.FieldIDs.num_Userdef10).asString
            Titel.Text = value(DLM.FieldIDs.num_Dokumententitel).asString
            Thema.Text = value(DLM.FieldIDs.num_UrsprungStichwort).asString
            Autor.Text = value(DLM.FieldIDs.num_Dokumentenverantwortlicher).asString
            Manager.Text = value(DLM.FieldIDs.num_ReserviertFuer).asString
            Firma.Text = value(DLM.FieldIDs.num_Zweck).asString
            Kategories.Text = value(DLM.FieldIDs.Kategorie).asString
            ' The category goes into both category controls, since the constructor decides which
            ' of the two is visible.
            KategorieOldStyle.Text = value(DLM.FieldIDs.Kategorie).asString
            Stichwoerter.Text = value(DLM.FieldIDs.num_Stichwoerter).asString
            Anmerkungen.Text = value(DLM.FieldIDs.num_Kommentare).asString
            ErstelltNameOriginal.Text = value(DLM.FieldIDs.num_ErstelltVon).asString
            ErstelltDatumOriginal.Text = value(DLM.FieldIDs.num_ErstellungsDatum).asString
            cbAliasA.Text = value(DLM.FieldIDs.Dok_alias_A).asString
            cbAliasB.Text = value(DLM.FieldIDs.Dok_alias_B).asString
            cbAliasC.Text = value(DLM.FieldIDs.Dok_alias_C).asString
            cbAliasD.Text = value(DLM.FieldIDs.Dok_alias_D).asString
            cbAliasE.Text = value(DLM.FieldIDs.Dok_alias_E).asString
            cbAliasF.Text = value(DLM.FieldIDs.Dok_alias_F).asString
            cbAliasG.Text = value(DLM.FieldIDs.Dok_alias_G).asString

            'Wenn keine Aliase eingetragen sind, aus dem Dokument holen
            If cbAliasA.Text.Length + cbAliasB.Text.Length + cbAliasC.Text.Length + cbAliasD.Text.Length + cbAliasE.Text.Length + cbAliasF.Text.Length + cbAliasG.Text.Length = 0 Then
                ' Aliases are derived only when a categorisation code is set. getAliase must
                ' return at least seven entries, one per alias box; a Nothing result leaves all
                ' seven empty.
                If value(DLM.FieldIDs.KategorisierungsCode).isSet Then
                    Dim aliase As String() = getAliase(value)
                    If Not aliase Is Nothing Then
                        cbAliasA.Text = aliase(0)
                        cbAliasB.Text = aliase(1)
                        cbAliasC.Text = aliase(2)
                        cbAliasD.Text = aliase(3)
                        cbAliasE.Text = aliase(4)
                        cbAliasF.Text = aliase(5)
                        cbAliasG.Text = aliase(6)
                    End If
                End If
            End If

            'Hauptwerte, gesperrte Werte farblich kennzeichnen
            Dim gesperrt As Boolean = False
            ' The same flag variable serves values A to G and is checked right after each call.
            ' Locked values are disabled and shown black on beige; the others get the system
            ' window colours back, which undoes the look left by a previous document.
            tbHWA.Text = CStr(value.getHauptwert(DLM.Hauptwert.A, gesperrt))
            If gesperrt Then
                tbHWA.Enabled = False
                tbHWA.BackColor = Color.Beige
                tbHWA.ForeColor = Color.Black
            Else
                tbHWA.Enabled = True
                tbHWA.BackColor = SystemColors.Window
                tbHWA.ForeColor = SystemColors.WindowText
            End If
            tbHWB.Text = CStr(value.getHauptwert(DLM.Hauptwert.B, gesperrt))
            If gesperrt Then
                tbHWB.Enabled = False
                tbHWB.BackColor = Color.Beige
                tbHWB.ForeColor = Color.Black
            Else
                tbHWB.Enabled = True
                tbHWB.BackColor = SystemColors.Window
                tbHWB.ForeColor = SystemColors.WindowText
            End If
            tbHWC.Text = CStr(value.getHauptwert(DLM.Hauptwert.C, gesperrt))
            If gesperrt Then
                tbHWC.Enabled = False
                tbHWC.BackColor = Color.Beige
                tbHWC.ForeColor = Color.Black
            Else
                tbHWC.Enabled = True
                tbHWC.BackColor = SystemColors.Window
                tbHWC.ForeColor = SystemColors.WindowText
            End If
            tbHWD.Text = CStr(value.getHauptwert(DLM.Hauptwert.D, gesperrt))
            If gesperrt Then
                tbHWD.Enabled = False
                tbHWD.BackColor = Color.Beige
                tbHWD.ForeColor = Color.Black
            Else
                tbHWD.Enabled = True
                tbHWD.BackColor = SystemColors.Window
                tbHWD.ForeColor = SystemColors.WindowText
            End If
            tbHWE.Text = CStr(value.getHauptwert(DLM.Hauptwert.E, gesperrt))
            If gesperrt Then
                tbHWE.Enabled = False
                tbHWE.BackColor = Color.Beige
                tbHWE.ForeColor = Color.Black
            Else
                tbHWE.Enabled = True
                tbHWE.BackColor = SystemColors.Window
                tbHWE.ForeColor = SystemColors.WindowText
            End If
            tbHWF.Text = CStr(value.getHauptwert(DLM.Hauptwert.F, gesperrt))
            If gesperrt Then
                tbHWF.Enabled = False
                tbHWF.BackColor = Color.Beige
                tbHWF.ForeColor = Color.Black
            Else
                tbHWF.Enabled = True
                tbHWF.BackColor = SystemColors.Window
                tbHWF.ForeColor = SystemColors.WindowText
            End If
            tbHWG.Text = CStr(value.getHauptwert(DLM.Hauptwert.G, gesperrt))
            If gesperrt Then
                tbHWG.Enabled = False
                tbHWG.BackColor = Color.Beige
                tbHWG.ForeColor = Color.Black
            Else
                tbHWG.Enabled = True
                tbHWG.BackColor = SystemColors.Window
                tbHWG.ForeColor = SystemColors.WindowText
            End If

            Dim typ As Integer
            Try
                ' Only a document Type of 2 shows ButtonModelToDraft. If the type cannot be read,
                ' for example when there is no SEDocument, the button is hidden.
                typ = CInt(value.SEDocument.Type)
                ButtonModelToDraft.Visible = typ = 2
            Catch
                ButtonModelToDraft.Visible = False
            End Try

            'Zusaetzliche Dokumente
            Dim zus As String() = value.ZusDoku
            ' Entries that are Nothing are skipped, but each added entry keeps its original index
            ' i, so positions match the document's array.
            lvZusDoku.Items.Clear()
            For i As Integer = 0 To zus.Length - 1
                If Not zus(i) Is Nothing Then AddZusDoku(zus(i), i)
            Next
            If lvZusDoku.Items.Count > 0 Then
                ' In WinForms a ListView column width of -1 sizes the column to its longest item
                ' and -2 sizes it to the header, so an empty list still shows readable headers.
                lvZusDoku.Columns(0).Width = -1
                lvZusDoku.Columns(1).Width = -1
            Else
                lvZusDoku.Columns(0).Width = -2
                lvZusDoku.Columns(1).Width = -2
            End If

            'Benutzerdefinierte Eigenschaften
            LVBenDef.BeginUpdate()
            Try
                LVBenDef.Items.Clear()
                For Each cp As FFDocument.CustomProperty In value.BenDef
                    AddBenDef(cp)
                Next
                ' The middle column takes the list width minus 150, which leaves room for the 80
                ' and 60 wide outer columns plus 10 pixels. A 500 pixel list gives a 350 pixel
                ' value column.
                LVBenDef.Columns(0).Width = 80
                LVBenDef.Columns(1).Width = LVBenDef.Width - 150
                LVBenDef.Columns(2).Width = 60
            Finally
                LVBenDef.EndUpdate()
            End Try
            ' The change flag is reset after the list is filled from the document, so loading does
            ' not count as an edit.
            BenDefChanged = False

            'Vorschaubild
            If value.isSaved Then
                ' A preview is built only for saved documents, from the real file path, and is
                ' sized to Panel2. The old image is held in altesBild so it can be released after
                ' it is replaced.
                Dim fi As New FileInfo(value.getPathAndNameReal)
                Dim altesBild As System.Drawing.Image = picPreview.Image
                Try
                    picPreview.Width = Panel2.Width
                    picPreview.Height = Panel2.Height
                    Dim bmp As System.Drawing.Bitmap = FileThumbnail.ExtractThumbNail(fi, New System.Drawing.Size(Panel2.Width, Panel2.Height))
                    picPreview.Image = bmp
                    picPreview.Dock = DockStyle.Fill
                Catch ex As Exception
                    picPreview.Image = Nothing
                End Try
                ' The replaced picture is released in either case.
                If altesBild IsNot Nothing Then altesBild.Dispose()
            End If

            'Rechte zum Kategorisieren
            Dim grp As Configuration.UserGroup = CType(DB.Config.AsInteger(Configuration.ConfigItem.UserGroup), Configuration.UserGroup)
            ' Administrators may always categorise, and Prueferberechtigte take the flag from
            ' their permissions. Anwender need MayKat and then either MayKatAll or to be the
            ' document's responsible person. Apart from the Prueferberechtigte branch, this block
            ' only ever sets the flag to True, so any value the document already held stays in the
            ' other cases.
            If grp = Configuration.UserGroup.Administrator Then
                value.mayKat = True
            ElseIf grp = Configuration.UserGroup.Prueferberechtigte Then
                Dim pp As Configuration.PrueferPermissions = CType(DB.Config.AsObject(Configuration.ConfigItem.PrueferPermissions), Configuration.PrueferPermissions)
                value.mayKat = pp.MayKat
            ElseIf grp = Configuration.UserGroup.Anwender Then
                Dim ap As Configuration.AnwenderPermissions = CType(DB.Config.AsObject(Configuration.ConfigItem.AnwenderPermissions), Configuration.AnwenderPermissions)
                If ap.MayKat Then
                    If ap.MayKatAll Then
                        value.mayKat = True
                    ElseIf ap.MayKat Then
                        ' Under Option Compare Text this comparison of the responsible person with
                        ' the current user ignores case.
                        If value(DLM.FieldIDs.num_Dokumentenverantwortlicher).asString = DB.GlobalDLM.UserName Then value.mayKat = True
                    End If
                End If
            End If

            Try
                typ = CInt(value.SEDocument.Type)
                ' A document Type of 5 forbids categorising whatever the rights. If the type
                ' cannot be read, the flag keeps the value worked out above.
                value.mayKat = value.mayKat AndAlso typ <> 5
            Catch
            End Try

            ' The button mirrors the final flag. NichtSchneiden only leaves the setter early, and
            ' it is already the last step.
            BtnKategorisieren.Enabled = value.mayKat
            If value.NichtSchneiden Then Exit Property
        End Set
    End Property
End Class
