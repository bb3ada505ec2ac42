' Sets up and labels the configuration dialog. The constructor runs the designer setup, fills the
' user-group dropdown from the UserGroup enum, docks every page panel and builds six status labels
' in code. Load then sets every visible caption through trans.late, passing a numeric text key and
' a German text, and finishes with ZeigeLfdNr. The trans object comes from the TempConfig instance
' in the constructor, so Load depends on the constructor having run first. TempConfig, DuringInit
' and DuringSet are form-wide state shared with the rest of the partial class.
Option Strict On
Option Explicit On

Imports FastFinderCommons
Imports FastFinderCommons.Configuration

Partial Public Class ConfigForm
   Inherits Form

   Sub New()
      FormBorderStyle = FormBorderStyle.Sizable
      ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
      InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

      FolderBrowserDialog = New FolderBrowserDialog
      ' TempConfig has a field initializer, and VB runs field initializers before the constructor
      ' body, so TempConfig already exists here; every caption set in Load relies on trans being
      ' assigned at this point.
      trans = TempConfig.trans
      ' Needs the UserList created by InitializeComponent, so it must stay after that call; the
      ' result is UserList's current font in bold.
      DefaultUserFont = New Font(UserList.Font, FontStyle.Bold)

      ' Items are added in enum order so that an item's index equals its UserGroup value, which
      ' lets a selected index be cast straight to UserGroup.
      With cbGroup  'Dropdownliste mit Benutzergruppen aufbauen
         .Items.Clear()
         For Each grp As UserGroup In System.Enum.GetValues((GetType(UserGroup)))
            Dim idx As Integer = .Items.Add(TempConfig.UserGroupDescription(grp))
            ' The assertion holds only while the enum values run 0, 1, 2, … with no gaps; a member
            ' valued 5 after members 0 to 3 would be added at index 4 and fail in debug builds.
            Debug.Assert(CType(idx, UserGroup) = grp)
         Next
      End With

      '---- Alle Panels ohne Border einstellen, weil sie sich sonst verschieben, so wie sie im Designer-Code abgelegt sind
      For Each ctrl As Control In PanelPages.Controls
         ' Fill docking makes every page panel cover the whole of PanelPages, whatever position
         ' and size the designer stored, so the pages stack in the same area.
         ctrl.Dock = DockStyle.Fill
      Next

      ' Must run after InitializeComponent, because the labels are added to gbBetrachterOptionen,
      ' which the designer creates.
      BetrachterStatusLabels()
   End Sub

   ''' <summary>
   ''' The six viewer status labels are created in code, not by the designer; WithEvents lets
   ''' Handles clauses elsewhere in the class attach to them once they are assigned.
   ''' </summary>
   Private WithEvents lbb1 As StatusLabel
   Private WithEvents lbb2 As StatusLabel
   Private WithEvents lbb3 As StatusLabel
   Private WithEvents lbb4 As StatusLabel
   Private WithEvents lbb5 As StatusLabel
   Private WithEvents lbb6 As StatusLabel

   ''' <summary>
   ''' Label lbbN gets Status and ImageIndex N−1 and TabIndex 14+N. It sits at x 40, y 24·N, so lbb4
   ''' is at y 96. Each label is 22 high with a 24-pixel step, which leaves a 2-pixel gap between
   ''' labels.
   ''' </summary>
   Private Sub BetrachterStatusLabels()


      lbb6 = New StatusLabel
      lbb5 = New StatusLabel
      lbb4 = New StatusLabel
      lbb3 = New StatusLabel
      lbb2 = New StatusLabel
      lbb1 = New StatusLabel
      '
      'lbb1
      '

      lbb1.ImageList = FFPrepMain.imgs.imgsSEStatus
      ' Every label uses the same image list, so an equal Status and ImageIndex shows the same
      ' icon on each label.
      lbb2.ImageList = FFPrepMain.imgs.imgsSEStatus
      lbb3.ImageList = FFPrepMain.imgs.imgsSEStatus
      lbb4.ImageList = FFPrepMain.imgs.imgsSEStatus
      lbb5.ImageList = FFPrepMain.imgs.imgsSEStatus
      lbb6.ImageList = FFPrepMain.imgs.imgsSEStatus

      '
      lbb6.Config = Nothing
      lbb6.ImageAlign = ContentAlignment.MiddleLeft
      lbb6.ImageIndex = 5
      lbb6.Location = New Point(40, 144)
      lbb6.Name = "lbb6"
      lbb6.Size = New Size(150, 22)
      ' Status matches ImageIndex (4 and 4 here); change both together to keep the icon and the
      ' status in step.
      lbb6.Status = 5
      lbb6.TabIndex = 20
      lbb6.TextAlign = ContentAlignment.MiddleLeft
      lbb6.TextDistance = 7
      lbb6.UseDescription = True
      '
      'lbb5
      '
      lbb5.Config = Nothing
      lbb5.ImageAlign = ContentAlignment.MiddleLeft
      lbb5.ImageIndex = 4
      lbb5.Location = New Point(40, 120)
      lbb5.Name = "lbb5"
      lbb5.Size = New Size(150, 22)
      lbb5.Status = 4
      lbb5.TabIndex = 19
      lbb5.TextAlign = ContentAlignment.MiddleLeft
      lbb5.TextDistance = 7
      lbb5.UseDescription = True
      '
      'lbb4
      '
      lbb4.Config = Nothing
      lbb4.ImageAlign = ContentAlignment.MiddleLeft
      lbb4.ImageIndex = 3
      lbb4.Location = New Point(40, 96)
      lbb4.Name = "lbb4"
      lbb4.Size = New Size(150, 22)
      lbb4.Status = 3
      lbb4.TabIndex = 18
      lbb4.TextAlign = ContentAlignment.MiddleLeft
      lbb4.TextDistance = 7
      lbb4.UseDescription = True
      '
      'lbb3
      '
      lbb3.Config = Nothing
      lbb3.ImageAlign = ContentAlignment.MiddleLeft
      lbb3.ImageIndex = 2
      lbb3.Location = New Point(40, 72)
      lbb3.Name = "lbb3"
      lbb3.Size = New Size(150, 22)
      lbb3.Status = 2
      lbb3.TabIndex = 17
      lbb3.TextAlign = ContentAlignment.MiddleLeft
      lbb3.TextDistance = 7
      lbb3.UseDescription = True
      '
      'lbb2
      '
      lbb2.Config = Nothing
      lbb2.ImageAlign = ContentAlignment.MiddleLeft
      lbb2.ImageIndex = 1
      lbb2.Location = New Point(40, 48)
      lbb2.Name = "lbb2"
      lbb2.Size = New Size(150, 22)
      lbb2.Status = 1
      lbb2.TabIndex = 16
      lbb2.TextAlign = ContentAlignment.MiddleLeft
      lbb2.TextDistance = 7
      lbb2.UseDescription = True
      '
      'lbb1
      '
      lbb1.Config = Nothing
      lbb1.ImageAlign = ContentAlignment.MiddleLeft
      lbb1.ImageIndex = 0
      lbb1.Location = New Point(40, 24)
      lbb1.Name = "lbb1"
      lbb1.Size = New Size(150, 22)
      lbb1.Status = 0
      lbb1.TabIndex = 15
      lbb1.TextAlign = ContentAlignment.MiddleLeft
      lbb1.TextDistance = 7
      lbb1.UseDescription = True
      ' The labels are added from lbb6 down to lbb1. Their positions are fixed and do not overlap,
      ' so this order does not change the layout, and keyboard order follows TabIndex 15 to 20.
      gbBetrachterOptionen.Controls.Add(lbb6)
      gbBetrachterOptionen.Controls.Add(lbb5)
      gbBetrachterOptionen.Controls.Add(lbb4)
      gbBetrachterOptionen.Controls.Add(lbb3)
      gbBetrachterOptionen.Controls.Add(lbb2)
      gbBetrachterOptionen.Controls.Add(lbb1)


   End Sub

   ''' <summary>
   ''' Created when the form is constructed; WithEvents lets Handles clauses in the class react to
   ''' events raised by this ConfigClass instance.
   ''' </summary>
   Private WithEvents TempConfig As New ConfigClass
   ''' <summary>
   ''' ReadOnly fixes only the reference; the list contents can still be changed by the form and by
   ''' any caller.
   ''' </summary>
   Public ReadOnly UpdateDatabaseUsers As New ArrayList



   ''' <summary>
   ''' Starts True, so any code that tests it treats the form as still initialising until it is set
   ''' to False.
   ''' </summary>
   Private DuringInit As Boolean = True
   Private DuringSet As Boolean = False

   ''' <summary>
   ''' Each caption is a trans.late call with a numeric key and a German text. Several keys are
   ''' shared: 167, 466 and 467 appear in both delete-permission groups, 510 names the revisions tab
   ''' and its group box, and 507 the assistant tab and its group box.
   ''' </summary>
   Private Sub ConfigForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      Me.Text = trans.late(532, "Konfiguration")

      BtnAbbrechen.Text = trans.late(192, "Abbrechen")
      BtnOK.Text = trans.late(193, "OK")

      tpBenutzer.Text = trans.late(177, "Benutzer")

      gbAnwenderOptions.Text = trans.late(460, "Anwender-Optionen")
      CBAnwMayUndoFreigabe.Text = trans.late(461, "eigene Freigabe undo")
      CBAnwMayUndoFreigabeAll.Text = trans.late(462, "alle Freigabe undo")
      CBAnwMayKat.Text = trans.late(463, "eigene Kategorisieren")
      CBAnwKatALL.Text = trans.late(464, "alle Kategorisieren")

      gbDelOwn.Text = trans.late(465, "Berechtigung zum Löschen von eigenen Dokumenten")

      ' These three labels use the same keys as Label6 to Label8 below, so both delete-permission
      ' groups always show identical captions.
      Label5.Text = trans.late(167, "Nein")
      Label4.Text = trans.late(466, "im Verz.")
      Label3.Text = trans.late(467, "in DB")

      gbPrueferOptions.Text = trans.late(468, "Prüfer-Optionen")
      CBPruefMayUndoFreigabe.Text = trans.late(469, "darf Freigabe aufheben")
      CBPruefMayKat.Text = trans.late(470, "darf Kategorisieren")

      gbDelDoks.Text = trans.late(471, "Berechtigung zum Löschen von Dokumenten")

      Label6.Text = trans.late(167, "Nein")
      Label7.Text = trans.late(466, "im Verz.")
      Label8.Text = trans.late(467, "in DB")

      gbAdminOptions.Text = trans.late(472, "Administrator-Optionen")

      Label9.Text = trans.late(473, "Administratoren haben uneingeschänkte Rechte")

      gbViewerOptions.Text = trans.late(474, "Betrachter-Optionen")

      Label12.Text = trans.late(475, "Hinweis: Betrachter können keine Dokumente löschen.")

      gbBetrachterOptionen.Text = trans.late(476, "Anzeige der Dokumente mit Status")

      lbSprache.Text = trans.late(477, "Sprache:")

      ButtonImportUserXLS.Text = trans.late(478, "Einstellungen importieren")

      ' Here the colon is appended outside the translation, so the translated text has no colon.
      ' For lbUsername and lbUsergroup, the colon is part of the German text itself.
      lbAlias.Text = trans.late(479, "Alias") & ":"
      lbEMail.Text = trans.late(480, "E-Mail") & ":"

      CBStandardBeibehalten.Text = trans.late(481, "Standard beibehalten")

      lbUsername.Text = trans.late(482, "Benutzername:")
      lbUsergroup.Text = trans.late(483, "Benutzergruppe:")
      LabelNoSelection.Text = trans.late(484, "Wählen Sie einen Benutzer aus")

      ColumnHeader1.Text = trans.late(175, "Name")
      ColumnHeader2.Text = trans.late(485, "Gruppe")

      BtnEntfernen.Text = trans.late(416, "Entfernen")
      BtnHinzufuegen.Text = trans.late(486, "Hinzufügen...")

      tpSondertabellen.Text = trans.late(487, "Sondertabellen")

      ' The keys do not follow the group numbers (493 for table 1, 492 for table 2, 488 for table
      ' 3). Each key identifies a text, not a position, so keep each key with its own caption when
      ' editing.
      gbST1.Text = trans.late(493, "Sondertabelle 1")
      lbST1Path.Text = trans.late(489, "Teilpfadname:")
      lbST1Bezeichnung.Text = trans.late(490, "Bezeichnung:")
      cbST1.Text = trans.late(491, "Verwenden")

      gbST2.Text = trans.late(492, "Sondertabelle 2")
      lbST2Path.Text = trans.late(489, "Teilpfadname:")
      lbST2Bezeichnung.Text = trans.late(490, "Bezeichnung:")
      cbST2.Text = trans.late(491, "Verwenden")

      gbST3.Text = trans.late(488, "Sondertabelle 3")
      lbST3Path.Text = trans.late(489, "Teilpfadname:")
      lbST3Bezeichnung.Text = trans.late(490, "Bezeichnung:")
      cbST3.Text = trans.late(491, "Verwenden")


      tpAuswahllisten.Text = trans.late(494, "Auswahllisten")

      tpBezeichnungen.Text = trans.late(497, "Bezeichnungen")

      gbTxtBezeichnungenEigenschaften.Text = trans.late(551, "Globale Eigenschaftsnamen")

      lbl01Dokuname.Text = trans.late(141, "Dokumentname") & ":"
      lbl02Artikelnr.Text = trans.late(333, "Artikelnummer") & ":"
      lbl03Projekt.Text = trans.late(358, "Projekt") & ":"
      lbl04Thema.Text = trans.late(360, "Thema") & ":"
      lbl05Firma.Text = trans.late(368, "Firma") & ":"
      lbl06Kategorie.Text = trans.late(258, "Kategorie") & ":"
      lbl07Titel.Text = trans.late(359, "Titel") & ":"
      lbl08Manager.Text = trans.late(367, "Manager") & ":"
      lbl09Kommentar.Text = trans.late(363, "Kommentar") & ":"
      lbl10Material.Text = trans.late(369, "Material") & ":"
      lbl11Autor.Text = trans.late(361, "Autor") & ":"

      tpBenutzerfelder.Text = trans.late(1003, "Benutzerfelder")
      gbTxtBenutzerfelder.Text = trans.late(498, "Benutzerfelder der Hauptansicht")
      lblUserFld01.Text = trans.late(552, "Name Feld 1:")
      lblUserFld02.Text = trans.late(553, "Name Feld 2:")
      lblUserFld03.Text = trans.late(554, "Name Feld 3:")
      ' Field names 4 to 10 use keys 995 to 1001, a separate range from keys 552 to 554 for fields
      ' 1 to 3.
      lblUserFld04.Text = trans.late(995, "Name Feld 4:")
      lblUserFld05.Text = trans.late(996, "Name Feld 5:")
      lblUserFld06.Text = trans.late(997, "Name Feld 6:")
      lblUserFld07.Text = trans.late(998, "Name Feld 7:")
      lblUserFld08.Text = trans.late(999, "Name Feld 8:")
      lblUserFld09.Text = trans.late(1000, "Name Feld 9:")
      lblUserFld10.Text = trans.late(1001, "Name Feld 10:")

      tpEMail.Text = trans.late(480, "E-Mail")
      gbEMail.Text = trans.late(525, "E-Mail Absender Konto ")
      cbUseSSL.Text = trans.late(1070, "Benutze SSL Verbindung")
      ShowPassword.Text = trans.late(526, "Passwort anzeigen")
      lblPasswort.Text = trans.late(527, "smtp Passwort")
      lblAnmeldung.Text = trans.late(528, "smtp Anmeldung")
      lblSmtpServer.Text = trans.late(529, "smtp Server")
      lblAbsender.Text = trans.late(530, "Absender E-Mail")

      ' FolderBrowserDialog is created in the constructor, so its Description can only be set
      ' after construction, as done here.
      FolderBrowserDialog.Description = trans.late(531, "Wählen Sie das überwachte Verzeichnis:")

      tpRevisions.Text = trans.late(510, "Revisionierung")

      gbRevisionierung.Text = trans.late(510, "Revisionierung")
      gbAufbau.Text = trans.late(322, "Aufbau")

      lbRevBaseIndex.Text = trans.late(13, "Basis") & ":"
      lbTrennzeichen.Text = trans.late(348, "Trennzeichen") & ":"
      gbRevHandling.Text = trans.late(379, "Besonderheiten")

      ' Long question texts go into checkbox captions unchanged, so the designer's checkbox sizes
      ' must allow for translated texts of different lengths.
      cbNeueRevision.Text = trans.late(524, "Erstellen neuer Revisionen nur von freigegebenen Dokumenten ?")
      cbAssiForName.Text = trans.late(262, "Benutze den Dateinamen Assistent (keine Revision im Dateinamen)")

      gbOlderRevisions.Text = trans.late(512, "Ältere Revisionen im FFViewer")
      rbOlderRevisionsShowNormal.Text = trans.late(513, "Normal anzeigen")
      rbOlderRevisionsShowDimmed.Text = trans.late(514, "Abgeschwächt anzeigen")
      rbOlderRevisionsHide.Text = trans.late(515, "Nicht anzeigen")

      gbRevUserFields.Text = trans.late(380, "Benutzerdefinierte Revisionsfelder")

      cbUseBenRev.Text = trans.late(523, "Ausfüllen benutzerdefinierter  Revisionsfelder ?")
      Label42.Text = trans.late(517, "Rev Name") & ":"
      Label41.Text = trans.late(518, "Rev Datum") & ":"
      Label19.Text = trans.late(519, "Rev Text") & ":"
      Label44.Text = trans.late(511, "Länge") & ":"
      Label18.Text = trans.late(308, "Revision") & ":"
      Label11.Text = trans.late(521, "PostFix") & ":"
      Label10.Text = trans.late(522, "Prefix") & ":"

      tpSonstiges.Text = trans.late(499, "Allgemein")

      gbLizenz.Text = trans.late(503, "Lizenzdatei Verzeichnis")
      gbZeichnungen.Text = trans.late(107, "Zeichnungen")
      cbDraftAutomatischAktualisieren.Text = trans.late(504, "Sollen nicht aktuelle Zeichnungen beim Öffnen automatisch aktualisiert werden ?")

      gbPflichtfelder.Text = trans.late(505, "Pflichtfelder")
      cbPflichtfeld.Text = trans.late(506, "Soll mit Pflichtfeldern gearbeitet werden ?")

      tpAssi.Text = trans.late(507, "Dateinamen Assistent")
      gbDateinamensAssistent.Text = trans.late(507, "Dateinamen Assistent")
      gpDNAssiMethod.Text = trans.late(1071, "Verfahren")
      ' The four assistant methods are radio buttons, so only one of them can be checked at a time
      ' inside gpDNAssiMethod.
      rbLfdNr.Text = trans.late(819, "über laufende Nummer")
      rbDatum.Text = trans.late(820, "über Datum und eindeutige 3-stellige Nummer")
      rbTime.Text = trans.late(821, "über Datum und Uhrzeit")
      rbProperties.Text = trans.late(1060, "Über Eigenschaften")

      cbUseDateinamenAssi.Text = trans.late(508, "Sollen Dateinamen vom Assistenten autmatisch erzeugt werden ?")
      cbDateinamenAssiUeberAlleTypen.Text = trans.late(509, "Sollen alle SolidEdge Dokumenttypen zur Bestimmung des Dateinnamens verwendet werden?")

      cbDateinamenAssiUeberSondertabellen.Text = trans.late(1015, "Sollen Dateien in den Sondertabellen berücksichtigt werden?")

      ' The counter labels get their captions here, before ZeigeLfdNr runs at the end of Load.
      lbLfdNr.Text = trans.late(1084, "Laufende Nummer")
      lbLfdNrAsm.Text = trans.late(1085, "Laufende Nummer Baugruppen")
      lbLfdNrDft.Text = trans.late(1086, "Laufende Nummer Zeichnungen")
      lbLfdNrPar.Text = trans.late(1087, "Laufende Nummer Bauteile")
      lbLfdNrPsm.Text = trans.late(1088, "Laufende Nummer Bleche")
      lbLfdNrPwd.Text = trans.late(1089, "Laufende Nummer Schweißteile")

      gbStati.Text = trans.late(1080, "Status")
      cbAuchSEStatiSetzen.Text = trans.late(1081, "SE Status zusätzlich setzen (Freigegeben, Festgeschrieben und Ungültig)?")

      ' Runs last, after every caption has been assigned, so nothing in this method overwrites
      ' what it sets on the form.
      ZeigeLfdNr()

   End Sub


End Class
