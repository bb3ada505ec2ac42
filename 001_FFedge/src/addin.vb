' Connects a document-management add-in to Solid Edge: it registers itself under COM, checks the
' shared commons library version and a licence, publishes localized command buttons for each
' environment, and hooks application and file-UI events. Save events fill workflow, creator and
' date properties, prompt for mandatory fields through the shared metadata dialog and flag the
' document in DirtyFlagCache. The following close event of a flagged document write-protects it
' when it is released and writes it to the database. OnCreateInPlacePartUI picks a template and
' file name and leaves the name in OnCreateInPlacePartFilename, which the next matching open event
' uses to store the new part. OnConnection has to run before the other members, because it fills
' seApp and SEVersion, which they read.
Option Compare Text

Imports System.Runtime.InteropServices

Imports SolidEdgeFrameworkSupport
Imports SolidEdgeFramework

Imports SolidEdgePart
Imports SolidEdgeAssembly
Imports SolidEdgeDraft

''' <summary>
''' COM identity under which RegisterFunction writes its CLSID keys; if it is changed, the keys are
''' written under a new CLSID and the old entry is left alone.
''' </summary>
<Guid("CC2D7FD3-B5D1-4C1B-9845-6D4296B695FD"), _
   ProgId("FFedge.Addin")> _
Public Class Addin
   Implements SolidEdgeFramework.ISolidEdgeAddIn

   ''' <summary>
   ''' Created in OnConnection from the add-in instance and disposed as the first step of
   ''' OnDisconnection.
   ''' </summary>
   Private addinEventsHandler As AddinEventsHandler

   ''' <summary>
   ''' WithEvents field: the Handles methods below receive nothing until OnConnection assigns the
   ''' event source.
   ''' </summary>
   Private WithEvents applicationEvents As SolidEdgeFramework.ISEApplicationEvents_Event
   ''' <summary>
   ''' Once assigned in OnConnection, this event source drives OnCreateInPlacePartUI.
   ''' </summary>
   Private WithEvents FileUIEvents As SolidEdgeFramework.DISEFileUIEvents_Event

   ''' <summary>
   ''' Kept from OnConnection because OnConnectToEnvironment only receives an environment ID, yet it
   ''' must call SetAddInInfo and AddCommandBarButton on this object.
   ''' </summary>
   Private objaddin As SolidEdgeFramework.AddIn

   ''' <summary>
   ''' Handshake between OnCreateInPlacePartUI, which stores the chosen file name, and
   ''' AfterDocumentOpen, which saves the matching document once and resets this to "". Under Option
   ''' Compare Text the comparison ignores case.
   ''' </summary>
   Private OnCreateInPlacePartFilename As String = ""
   ''' <summary>
   ''' Keys are internal path-and-name strings and True means "saved in this session". A missing key
   ''' reads as Nothing, which CBool turns into False, so documents that were never saved are
   ''' skipped at close.
   ''' </summary>
   Private DirtyFlagCache As New Hashtable

   ''' <summary>
   ''' This is For "late bound" calls To Invoke the Setaddininfo method To set the Solid Edge 
   ''' resource file To use And the description That appears In the Add-ins dialog.
   ''' </summary>
   Public Declare Ansi Function api_LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer

   ''' <summary>
   ''' Gates the forced collections in the close, save and quit handlers. AfterActiveDocumentChange
   ''' collects whatever this flag says.
   ''' </summary>
   Private Shared DoManualGC As Boolean = True

#Region "COM Registration"
   ''' Register the addin as ComVisible in the Windows Registry
   ''' Needed for SolidEdge add-in
   <ComRegisterFunction()> _
   Public Shared Sub RegisterFunction(ByVal t As Type)

      ' Failures are shown in a message box and swallowed, so the registration call itself returns
      ' normally.
      Try
         ' CreateSubKey opens the key if it already exists, so running registration again
         ' overwrites the values instead of failing.
         Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\{" + t.GUID.ToString() + "}")
         Dim keyName As String = key.ToString

         If Not (key Is Nothing) Then
            key.SetValue("AutoConnect", 1)
            key.SetValue("409", "FastFinder")

            ' Each Environment Categories subkey below lists one environment in which Solid Edge
            ' offers the add-in. OnConnectToEnvironment later receives that environment's ID as
            ' EnvCatID.
            key.CreateSubKey("Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}")

            ' Part 
            key.CreateSubKey("Environment Categories\{26618394-09D6-11d1-BA07-080036230602}")

            'Assembly
            key.CreateSubKey("Environment Categories\{26618395-09D6-11D1-BA07-080036230602}")

            ' Sheet Metal 
            key.CreateSubKey("Environment Categories\{08244193-B78D-11D2-9216-00C04F79BE98}")

            ' Draft 
            key.CreateSubKey("Environment Categories\{26618396-09D6-11D1-BA07-080036230602}")

            ' In-Place Part
            key.CreateSubKey("Environment Categories\{26618398-09D6-11D1-BA07-080036230602}")

            ' in-place assembly
            key.CreateSubKey("Environment Categories\{7313526A-276F-11D4-B64E-00C04F79B2BF}")

            ' weldments
            key.CreateSubKey("Environment Categories\{2C3C2A72-3A4A-471D-98B5-E3A8CFA4A2BF}")

            ' Cable Harness (not used in 102)
            key.CreateSubKey("Environment Categories\{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}")

            ' bill of materials
            key.CreateSubKey("Environment Categories\{9CBF2809-FF80-4DBC-98F2-B82DABF3530F}")

            ' Summary info for Add-Ins dialog
            key.CreateSubKey("Summary\").SetValue("409", "Verwaltung von Solid Edge Dokumenten")

            key.Close()
         End If
      Catch ex As Exception
         ' Error in SolidEdge  Registration
         MsgBox(ex.Message, MsgBoxStyle.Critical, "Eintrag der Registrierung")
      End Try
   End Sub

   ''' Delete addin registration information
   ''' Needed for SolidEdge add-in
   <ComUnregisterFunction()> _
   Public Shared Sub UnregisterFunction(ByVal t As Type)
      Try

         ' Removes the CLSID key and every subkey RegisterFunction wrote in one call. If the key
         ' is absent, DeleteSubKeyTree throws and the message box reports it.
         Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" + t.GUID.ToString() + "}")

      Catch ex As Exception
         'Error in SolidEdge  Registration
         MsgBox(ex.Message, MsgBoxStyle.Critical, "Löschen der Registrierung")
      End Try
   End Sub

#End Region

#Region "SolidEdgeFramework.ISolidEdgeAddIn Implementation"

   '------------------------------------------------------------------------------------
   ' This method is called when the add-in is connected.
   '------------------------------------------------------------------------------------
   Private Sub OnConnection(ByVal Application As Object,
         ByVal ConnectMode As SolidEdgeFramework.SeConnectMode,
         ByVal AddInInstance As SolidEdgeFramework.AddIn) Implements SolidEdgeFramework.ISolidEdgeAddIn.OnConnection
      Dim modulePath As String
      Dim doc As SolidEdgeFramework.SolidEdgeDocument

      Try

         ' Get a reference to the Application object.
         seApp = CType(Application, SolidEdgeFramework.Application)

         ' We need to cache SE version of the linked assembly due to .NET security issues where we
         ' are not able to run this code later in a "random" UI thread. Doing so throws security exception...
         SEVersion = CInt(Split(seApp.Version, ".")(0))

         If isDataAvailable(False) Then

         End If

         ' This is how the add-in describes itself.
         AddInInstance.GuiVersion = CInt(Split("6.503.4.60", ".")(1))
         AddInInstance.Description = vbLf & DB.ProductName

         ' Stored so later environment callbacks can register buttons on the same add-in object.
         objaddin = AddInInstance

         '
         '  Prüfen gemeinsame Version
         '----------------------------
         modulePath = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName)
         ' The shared library is looked for beside the executable of the hosting process, not
         ' beside this add-in's own assembly.
         modulePath = modulePath & "\FastFinderCommons.dll"

         Dim VersionMissmatch As Boolean
         VersionMissmatch = (Not System.IO.File.Exists(modulePath))
         ' Or evaluates both sides, so FFCVersion is read even when the file is missing. The
         ' version must equal the same literal that GuiVersion is derived from.
         VersionMissmatch = VersionMissmatch Or "6.503.4.60" <> FastFinderCommons.Configuration.FFCVersion

         ' On a mismatch the user is told to quit, the updater is started, and the active document
         ' is closed without saving. The connection then continues and hooks the events anyway.
         If VersionMissmatch Then

            MsgBox(DB.trans.late(724, "Die Datei FastFinderCommons.DLL existiert nicht oder hat eine falsche Version.") & FastFinderCommons.Configuration.neueZeile _
                   & DB.trans.late(725, "Beenden Sie Solid Edge. Es wird dann ein Update durchgefürt.") & FastFinderCommons.Configuration.neueZeile _
                   & DB.trans.late(726, "Starten Sie anschliessend Solid Edge erneut.") & FastFinderCommons.Configuration.neueZeile _
                   & DB.trans.late(727, "Falls das Problem weiterhin besteht, deaktivieren Sie das Fastfinder ADD-In") & FastFinderCommons.Configuration.neueZeile _
                   & DB.trans.late(728, "und setzen sich mit dem Support in Verbindung."), MsgBoxStyle.Exclamation, DB.trans.late(729, "FFCommons Fehler"))

            Dim ffPath As String
            ' This is the add-in assembly's own folder. It is passed to the updater as its
            ' argument and also used to locate the updater.
            ffPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Try
               ' A failure to start the updater is swallowed, so the message box above is the only
               ' feedback.
               System.Diagnostics.Process.Start(ffPath & "\myupdate.exe", ffPath)
            Catch es As Exception

            End Try
            ' Closing with False discards unsaved changes of the active document.
            doc = CType(seApp.ActiveDocument, SolidEdgeFramework.SolidEdgeDocument)
            doc.Close(False)
         End If

         ' ApplicationEvents
         addinEventsHandler = New AddinEventsHandler(AddInInstance)

         ' Get the EventSink for the Application Events.
         applicationEvents = seApp.ApplicationEvents
         ' After these two assignments the Handles methods of this class start receiving Solid
         ' Edge events.
         FileUIEvents = seApp.FileUIEvents

      Catch ex As Exception
         ' Do what you need To handle the exception...
         MsgBox(ex.Message, MsgBoxStyle.Critical, DB.trans.late(730, "Keine Verbindung zu Solid Edge"))
      End Try

   End Sub

   '------------------------------------------------------------------------------------
   ' This method is called when an environment is entered.
   ' ConnectToEnvironment event is fired by SEApp
   '------------------------------------------------------------------------------------
   Public Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironmentDispatch As Object, ByVal bFirstTime As Boolean)
      ' Runs on every environment entry, so the licence is rebuilt from the stored key each time,
      ' and a changed key takes effect on the next entry.
      Try
         Dim NewLine As Char = vbLf
         Dim tmp As String

         'Lizenzobjekt herstellen mit aktuellem user datum und key
         tmp = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.LizenzKey)
         ' The licence object is kept on DB, where the save handler later reads its kind.
         DB.Lizenz = New FastFinderCommons.Licence(tmp, True)

         ' On an invalid licence the stored user text becomes the translated "no licence" text and
         ' the key is overwritten with 256 dashes. Return leaves the whole method, so no buttons
         ' are registered and DB.MetaDaten is not rebuilt.
         If DB.Lizenz.isInValid Then
            MsgBox(DB.trans.late(19, "Sie haben keine gültige FastFinder Lizenz für diese Version von Solid Edge."), , DB.trans.late(20, "Keine Lizenz"))
            Dim FFreg As String
            FFreg = DB.trans.late(20, "Keine Lizenz")
            DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.LizenzUserDatum) = FFreg
            DB.Config.AsObject(FastFinderCommons.Configuration.ConfigItem.LizenzKey) = "".PadRight(256, "-"c)

            Return
         End If

         ' Lizenz ist gültig, aber WIE lange noch?
         tmp = DB.Lizenz.VerifyLicence(SEVersion)
         ' The VerifyLicence result has three cases. An empty string means nothing to report. A
         ' leading "-" means expired, with the same reset and early return as above. Any other
         ' text is shown as the end date, and setup continues.
         If tmp.Length > 0 Then
            If tmp.StartsWith("-") Then
               'abgelaufen
               Dim FFreg As String
               FFreg = DB.trans.late(20, "Keine Lizenz")
               DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.LizenzUserDatum) = FFreg
               DB.Config.AsObject(FastFinderCommons.Configuration.ConfigItem.LizenzKey) = "".PadRight(256, "-"c)

               MsgBox(DB.trans.late(19, "Sie haben keine gültige FastFinder Lizenz für diese Version von Solid Edge.") & NewLine & tmp, , DB.trans.late(20, "Keine Lizenz"))
               Return

            Else
               'Gültigkeitsdauer
               MsgBox(DB.trans.late(63, "Ende der Gültigkeit am ") & NewLine & tmp, , DB.trans.late(60, "Lizenz"))
            End If
         End If

         ' Activate the commands associated with this add-in.
         Dim Trenner As Char = "\"c

         ' elements is the highest array index, not a count. For example, 22 fields give elements
         ' = 20, so each array holds 21 entries (0..20), and SetAddInInfo is later told 21
         ' commands.
         Dim elements As Integer
         ' die letzten 2 sind die Sprachversion und das Setzen von Werten
         elements = GetType(FFEdgeCommand).GetFields.Length - 2

         Dim Titel(elements) As String
         Dim Kurztext(elements) As String
         Dim Langtext(elements) As String
         Dim Gruppe(elements) As String

         ' Each command gets a title, a short text, a long text and a group, all indexed by its
         ' FFEdgeCommand value, so the order of these assignments does not matter. The loops below
         ' walk the arrays by index.
         Titel(FFEdgeCommand.E_dokEigenschaften) = DB.trans.late(684, "Metadaten bearbeiten")
         Kurztext(FFEdgeCommand.E_dokEigenschaften) = DB.trans.late(685, "Metadaten bearbeiten!")
         Langtext(FFEdgeCommand.E_dokEigenschaften) = DB.trans.late(686, "Metadaten bearbeiten.")
         Gruppe(FFEdgeCommand.E_dokEigenschaften) = DB.trans.late(217, "Eigenschaften")

         Titel(FFEdgeCommand.E_ExcelImportExport) = DB.trans.late(687, "Excel Import / Export")
         Kurztext(FFEdgeCommand.E_ExcelImportExport) = DB.trans.late(688, "Excel Import / Export!")
         Langtext(FFEdgeCommand.E_ExcelImportExport) = DB.trans.late(689, "Import / Export.")
         Gruppe(FFEdgeCommand.E_ExcelImportExport) = DB.trans.late(217, "Eigenschaften")

         Titel(FFEdgeCommand.E_klass) = DB.trans.late(690, "Kategorisierung")
         Kurztext(FFEdgeCommand.E_klass) = DB.trans.late(691, "Kategorisierung des Solid Edge-Dokuments!")
         Langtext(FFEdgeCommand.E_klass) = DB.trans.late(692, "Kategorisierung des Solid Edge-Dokuments.")
         Gruppe(FFEdgeCommand.E_klass) = DB.trans.late(217, "Eigenschaften")

         'Schriftkopf
         Titel(FFEdgeCommand.E_Schriftkopf) = DB.trans.late(693, "Schriftkopf ausfüllen")
         Kurztext(FFEdgeCommand.E_Schriftkopf) = DB.trans.late(694, "Schriftkopf ausfüllen!")
         Langtext(FFEdgeCommand.E_Schriftkopf) = DB.trans.late(695, "Schriftkopf ausfüllen.")
         Gruppe(FFEdgeCommand.E_Schriftkopf) = DB.trans.late(696, "Schriftfeld")

         'Maßstab
         Titel(FFEdgeCommand.E_Scale) = DB.trans.late(712, "Maßstab")
         Kurztext(FFEdgeCommand.E_Scale) = DB.trans.late(713, "Maßstab setzen!")
         Langtext(FFEdgeCommand.E_Scale) = DB.trans.late(714, "Maßstab setzen.")
         Gruppe(FFEdgeCommand.E_Scale) = DB.trans.late(696, "Schriftfeld")

         Titel(FFEdgeCommand.E_3_Namens_Assistant) = DB.trans.late(761, "Speichern unter...")
         Kurztext(FFEdgeCommand.E_3_Namens_Assistant) = DB.trans.late(705, "Speichern unter mit Dateinamen-Assistent!")
         Langtext(FFEdgeCommand.E_3_Namens_Assistant) = DB.trans.late(706, "Speichert die Datei unter einem neuen Namen und hilft beim Finden eines eindeutigen Dateinamens.")
         Gruppe(FFEdgeCommand.E_3_Namens_Assistant) = DB.trans.late(704, "Speichern")

         'revision
         Titel(FFEdgeCommand.E_revision) = DB.trans.late(701, "Revisionierung")
         Kurztext(FFEdgeCommand.E_revision) = DB.trans.late(702, "Revisionierung!")
         Langtext(FFEdgeCommand.E_revision) = DB.trans.late(703, "Revision erstellen.")
         Gruppe(FFEdgeCommand.E_revision) = DB.trans.late(700, "Workflow")

         ' E_austauschen, and E_Pruefung further down, get a fixed untranslated title text, while
         ' their other strings are translated.
         Titel(FFEdgeCommand.E_austauschen) = "<Link austauschen ... Zur Laufzeit>"
         Kurztext(FFEdgeCommand.E_austauschen) = DB.trans.late(717, "Verwendete Teile oder Modelle durch neue Revisionen ersetzen.")
         Langtext(FFEdgeCommand.E_austauschen) = DB.trans.late(718, "Verwendete Teile oder Modelle austauschen...")
         Gruppe(FFEdgeCommand.E_austauschen) = DB.trans.late(704, "Speichern")

         Titel(FFEdgeCommand.E_3_Namens_Assistant_Kopie) = DB.trans.late(760, "Kopie speichern unter...")
         Kurztext(FFEdgeCommand.E_3_Namens_Assistant_Kopie) = DB.trans.late(705, "Speichern unter mit Dateinamen-Assistent!")
         Langtext(FFEdgeCommand.E_3_Namens_Assistant_Kopie) = DB.trans.late(706, "Speichert die Datei unter einem neuen Namen und hilft beim Finden eines eindeutigen Dateinamens.")
         Gruppe(FFEdgeCommand.E_3_Namens_Assistant_Kopie) = DB.trans.late(704, "Speichern")

         Titel(FFEdgeCommand.E_Dateinamen_reservieren) = DB.trans.late(1019, "Dateinamen reservieren")
         Kurztext(FFEdgeCommand.E_Dateinamen_reservieren) = DB.trans.late(1020, "Dateinamen reservieren mit Dateinamen-Assistent!")
         ' The long text reuses the short text's translation id, 1020.
         Langtext(FFEdgeCommand.E_Dateinamen_reservieren) = DB.trans.late(1020, "Dateinamen reservieren mit Dateinamen-Assistent!")
         Gruppe(FFEdgeCommand.E_Dateinamen_reservieren) = DB.trans.late(704, "Speichern")

         Titel(FFEdgeCommand.E_ReversibleFreigabe) = DB.trans.late(697, "FastFinder-Freigabe")
         Kurztext(FFEdgeCommand.E_ReversibleFreigabe) = DB.trans.late(698, "Reversible Freigabe des Solid Edge-Dokuments mit FastFinder!")
         Langtext(FFEdgeCommand.E_ReversibleFreigabe) = DB.trans.late(699, "Reversible Freigabe des Solid Edge-Dokuments mit FastFinder.")
         Gruppe(FFEdgeCommand.E_ReversibleFreigabe) = DB.trans.late(700, "Workflow")

         'prüfung
         Titel(FFEdgeCommand.E_Pruefung) = "<Prüfung ... zur Laufzeit>"
         Kurztext(FFEdgeCommand.E_Pruefung) = DB.trans.late(715, "Zur Prüfung geben oder Prüfung beenden!")
         Langtext(FFEdgeCommand.E_Pruefung) = DB.trans.late(716, "Gibt ein Dokument zur Prüfung oder gibt es zurück an den Bearbeiter.")
         Gruppe(FFEdgeCommand.E_Pruefung) = DB.trans.late(700, "Workflow")

         'Eigenschaften in Db eintragen
         Titel(FFEdgeCommand.E_EigScriptEventHandler) = DB.trans.late(708, "in DB eintragen")
         Kurztext(FFEdgeCommand.E_EigScriptEventHandler) = DB.trans.late(709, "in DB eintragen!")
         Langtext(FFEdgeCommand.E_EigScriptEventHandler) = DB.trans.late(710, "in DB eintragen.")
         Gruppe(FFEdgeCommand.E_EigScriptEventHandler) = DB.trans.late(711, "Sonstiges")

         'FFviewer starten
         Titel(FFEdgeCommand.E_FFviewer) = DB.trans.late(65, "FFViewer")
         Kurztext(FFEdgeCommand.E_FFviewer) = DB.trans.late(65, "FFViewer") & "!"
         Langtext(FFEdgeCommand.E_FFviewer) = DB.trans.late(65, "FFViewer") & "."
         Gruppe(FFEdgeCommand.E_FFviewer) = DB.trans.late(711, "Sonstiges")

         'Debugging ON/OFF schalten
         Titel(FFEdgeCommand.E_ToggleDebugging) = DB.trans.late(1016, "Fehlersuchmodus") & " " & DB.trans.late(1017, "einschalten")
         Kurztext(FFEdgeCommand.E_ToggleDebugging) = DB.trans.late(1016, "Fehlersuchmodus") & "!"
         Langtext(FFEdgeCommand.E_ToggleDebugging) = DB.trans.late(1016, "Fehlersuchmodus") & "."
         Gruppe(FFEdgeCommand.E_ToggleDebugging) = DB.trans.late(711, "Sonstiges")


         Titel(FFEdgeCommand.E_AboutBox) = DB.trans.late(719, "über")
         Kurztext(FFEdgeCommand.E_AboutBox) = DB.trans.late(720, "Version!")
         Langtext(FFEdgeCommand.E_AboutBox) = DB.trans.late(721, "Versionsinfo.")
         Gruppe(FFEdgeCommand.E_AboutBox) = DB.trans.late(711, "Sonstiges")

         Titel(FFEdgeCommand.E_Child_Dwg_Open) = DB.trans.late(1091, "zug. Zeichnung öffnen")
         Kurztext(FFEdgeCommand.E_Child_Dwg_Open) = DB.trans.late(1091, "zug. Zeichnung öffnen") & "!"
         Langtext(FFEdgeCommand.E_Child_Dwg_Open) = DB.trans.late(1091, "zug. Zeichnung öffnen") & "."
         Gruppe(FFEdgeCommand.E_Child_Dwg_Open) = DB.trans.late(704, "Speichern")

         Titel(FFEdgeCommand.E_Hilfe) = DB.trans.late(46, "Hilfe")
         Kurztext(FFEdgeCommand.E_Hilfe) = DB.trans.late(46, "Hilfe") & "!"
         Langtext(FFEdgeCommand.E_Hilfe) = DB.trans.late(46, "Hilfe") & "."
         Gruppe(FFEdgeCommand.E_Hilfe) = DB.trans.late(711, "Sonstiges")

         Titel(FFEdgeCommand.E_FitView) = DB.trans.late(1110, "Ansicht einpassen")
         Kurztext(FFEdgeCommand.E_FitView) = DB.trans.late(1110, "Ansicht einpassen") & "!"
         Langtext(FFEdgeCommand.E_FitView) = DB.trans.late(1110, "Ansicht einpassen") & "."
         Gruppe(FFEdgeCommand.E_FitView) = DB.trans.late(711, "Sonstiges")

         '' To add a button for this add-in in Addin dialog we need a string array
         '' it contains as many Value as many buttons under same cathegory
         Dim NewButtonList As New ArrayList
         ' OrgIndex records each button's command index. The same list goes to SetAddInInfo and to
         ' AddCommandBarButton, so button IDs and FFEdgeCommand values stay aligned.
         Dim OrgIndex As New ArrayList

         ' Each entry is ProductName & i, then title, short text and long text separated by line
         ' feeds; for i = 3 it starts "<ProductName>3". Above version 20 every group text also
         ' gets a leading line feed, which becomes part of the bar name used below.
         If SEVersion > 20 Then
            ' das Schriftfeld bekommt im Bereich Properties eine Unterlinie
            For i As Integer = 0 To elements
               NewButtonList.Add(DB.ProductName & i.ToString & NewLine & _
                                 Titel(i) & NewLine & _
                                 Kurztext(i) & NewLine & _
                                 Langtext(i))
               OrgIndex.Add(i)
               Gruppe(i) = NewLine & Gruppe(i)
            Next
         Else
            ' At version 20 and below, a "\" before the title marks a group change. Entry i gets
            ' it when its group text differs from entry i-1's, and entry 0 never gets it.
            For i As Integer = 0 To elements
               If i = 0 Then
                  NewButtonList.Add(DB.ProductName & i.ToString & NewLine & _
                                    Titel(i) & NewLine & _
                                    Kurztext(i) & NewLine & _
                                    Langtext(i))
                  OrgIndex.Add(i)
               ElseIf Gruppe(i).Equals(Gruppe(i - 1)) Then
                  NewButtonList.Add(DB.ProductName & i.ToString & NewLine & _
                                    Titel(i) & NewLine & _
                                    Kurztext(i) & NewLine & _
                                    Langtext(i))
                  OrgIndex.Add(i)
               Else

                  NewButtonList.Add(DB.ProductName & i.ToString & NewLine & _
                                    Trenner & _
                                    Titel(i) & NewLine & _
                                    Kurztext(i) & NewLine & _
                                    Langtext(i))
                  OrgIndex.Add(i)
               End If
            Next
         End If

         ' The typed ToArray calls turn the lists into String and Integer arrays rather than
         ' Object arrays for the late-bound call.
         Dim buttonList As Array = NewButtonList.ToArray(GetType(System.String))
         Dim OriginalIndex As Array = OrgIndex.ToArray(GetType(System.Int32))

         ' Strangly enough SolidEdge DEMANDS a path for *FFEdgeIcons.dll*, but in REALITY
         ' SolidEdge LOADS the dll from its real location. Thats why we look in every step for the
         ' FFEdge.DLL to find static declared FFEdgeIcons.dll (see about.vb), and use the bitmap from there.
         Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
         ' When the icon library file is missing, hModule stays 0 and is still passed to
         ' SetAddInInfo.
         Dim modulePath1 As String = thisAssembly.Location
         modulePath1 = System.IO.Path.GetDirectoryName(modulePath1) & "\FFEdgeIcons.dll"

         Dim hModule As Integer
         hModule = Nothing
         If (System.IO.File.Exists(modulePath1)) Then
            hModule = api_LoadLibrary(modulePath1)
         End If


         ' Positional arguments: library handle, environment ID, a caption, four numbers passed as
         ' they stand, the command count elements + 1, the button strings and the command indices.
         Dim args() As Object = {hModule, EnvCatID, _
                                 "FastFinder", _
                                 101, 102, 101, 102, _
                                 elements + 1, _
                                 buttonList, _
                                 OriginalIndex}

         ' The modifier covers all ten arguments. Flagging index 9 makes the reflection call pass
         ' OriginalIndex by reference.
         Dim paramModifier As New System.Reflection.ParameterModifier(10)
         paramModifier.Item(9) = True

         Dim paramModifiers() As System.Reflection.ParameterModifier = {paramModifier}

         ' SetAddInInfo is called through reflection with InvokeMethod instead of through the
         ' typed interface.
         objaddin.GetType.InvokeMember("SetAddInInfo", _
                                       System.Reflection.BindingFlags.InvokeMethod, _
                                       Nothing, _
                                       objaddin, _
                                       args, _
                                       paramModifiers, _
                                       Nothing, _
                                       Nothing)


         '
         '   Buttons
         With objaddin
            ' Buttons are only added when Solid Edge reports the first entry into this
            ' environment; later entries add none.
            If bFirstTime Then
               If SEVersion > 20 Then
                  For i As Integer = 0 To elements
                     ' Above version 20 the bar name is the product name plus the
                     ' line-feed-prefixed group, giving one bar per group. Style 4 is set on every
                     ' button created.
                     With objaddin.AddCommandBarButton(EnvCatID, DB.ProductName & Gruppe(i), CInt(OrgIndex(i)))
                        .Style = CType(4, SolidEdgeFramework.SeButtonStyle)
                     End With
                  Next
               Else

                  ' At version 20 and below all buttons go onto one bar named after the product.
                  ' Group changes are shown only by the "\" markers in the button strings.
                  For i As Integer = 0 To elements
                     'seButtonCaption' Displays the caption as text only.
                     objaddin.AddCommandBarButton(EnvCatID, DB.ProductName, CInt(OrgIndex(i)))
                  Next

               End If

            End If
         End With

         ' Only the first environment entry of the session calls isDataAvailable(True). Clearing
         ' the flag first prevents repeats.
         If DB.FirstOnConnectToEnvironment Then
            DB.FirstOnConnectToEnvironment = False
            DB.isDataAvailable(True)
         End If

      Catch ex As Exception
         ' Do what you need to handle the exception...
         MsgBox(ex.ToString, MsgBoxStyle.Critical, DB.trans.late(723, "Keine Verbindung zur Anwendungsumgebung"))
      End Try

      ' was man überall brauch
      If DB.MetaDaten IsNot Nothing Then DB.MetaDaten.Dispose()
      ' Reached after the Try even when it threw, but not after the licence returns. The previous
      ' metadata form is disposed and a fresh one built on every environment entry.
      DB.MetaDaten = New MetadatenForm
   End Sub

   '------------------------------------------------------------------------------------
   ' This method is called when the add-in is disconnected.
   '------------------------------------------------------------------------------------
   Private Sub OnDisconnection(ByVal DisconnectMode As SolidEdgeFramework.SeDisconnectMode) Implements SolidEdgeFramework.ISolidEdgeAddIn.OnDisconnection

      ' Order: the event handler is disposed first, then the configuration is saved, then the
      ' application reference is released.
      Try
         'store global FastFinderCommons Conifuration to registry
         addinEventsHandler.Dispose()

         ' Persists the shared configuration through GlobalDLM before the COM objects go away.
         DB.Config.Save(DB.GlobalDLM)

         ' Release SE HIER! VB.NET told use as much to get
         ' rid of all SE objects or else the Marshal.ReleaseComObject() call
         ' will yield a Exception in the next SE restart otherwise.
         ' http://support.microsoft.com/kb/828988/en-us (Visual Studio .NET 2003)
         If seApp IsNot Nothing Then
            ' ReleaseComObject returns the remaining reference count, so the loop drains it. A
            ' count of 3 becomes 2, 1, 0, and the loop exits at 0. IsComObject guards against a
            ' non-COM object.
            While Marshal.IsComObject(seApp) AndAlso Marshal.ReleaseComObject(seApp) > 0
               ' Do nothing; the ReleaseComObject() call will decrement the reference
               ' count on the COM object and release it once the count reaches zero.
               '
            End While
            ' Cleared so no later code touches the released wrapper.
            seApp = Nothing
         End If

      Catch ex As Exception
         ' Do what you need To handle the exception...
         MsgBox(ex.Message, MsgBoxStyle.Critical, DB.trans.late(731, "Fehler beim Schliessen der Anwendung"))
         ' On an error the sub exits here, which also skips the forced collection below.
         Exit Sub
      End Try

      ' Setting objects To Nothing Just To make sure the garbage collector releases them.
      ' this disposees of all UI objects, such as mainform , bars...
      GC.Collect()
      ' Waiting for pending finalizers lets the finalizers of released wrappers run before
      ' disconnection returns.
      GC.WaitForPendingFinalizers()

   End Sub

#End Region

   Private Sub applicationEvents_AfterActiveDocumentChange(ByVal theDocument As Object) Handles applicationEvents.AfterActiveDocumentChange
      ' A Nothing document, meaning no active document, is ignored.
      If theDocument Is Nothing Then

      Else
         Dim Doc As SolidEdgeDocument
         Doc = CType(theDocument, SolidEdgeDocument)
         ' Type 2 is handled as a drawing and cast to DraftDocument, and only when the
         ' AutoUpdateDWG option is on. And evaluates both operands.
         If Doc.Type = 2 And DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.AutoUpdateDWG) Then
            Dim SEdraftDoc As SolidEdgeDraft.DraftDocument
            SEdraftDoc = CType(theDocument, DraftDocument)
            ' Only views on the active sheet are checked, and each one that is not up to date is
            ' updated.
            For Each _dwgpart As SolidEdgeDraft.DrawingView In SEdraftDoc.ActiveSheet.DrawingViews
               If Not _dwgpart.IsUpToDate Then
                  _dwgpart.Update()
               End If
            Next
         End If
         ' This event's document wrapper is released and a collection forced on every change,
         ' regardless of DoManualGC.
         If Marshal.IsComObject(theDocument) Then Marshal.ReleaseComObject(theDocument)
         GC.Collect()
         GC.WaitForPendingFinalizers()
      End If
   End Sub


   '''  "bool AfterDocumentOpen( dispid(121) );"
   ''' The Open, New, SaveAs, and SaveCopyAs functions return information about
   ''' the open, new or saved document in a FileResults object. If you open SE-objects out of
   ''' This applicationEvent is the only way to keep track of them.

   Private Sub applicationEvents_AfterDocumentOpen(ByVal theDocument As Object) Handles applicationEvents.AfterDocumentOpen

      ' A wrapper is built for every opened document, including documents that are not top-level.
      Dim Doc As New FFDocument(CType(theDocument, SolidEdgeDocument))

      ' Only documents found in the application's Documents collection are registered as opened. A
      ' failure is reported with the internal path and does not stop the handler.
      If IsMainDocument(theDocument) Then
         Try
            DB.setFileIsOpened(Doc.getPathAndNameInternal)
         Catch ex As Exception
            MsgBox(DB.trans.late(732, "Fehler bei Eintrag Verwendung in InitOnOpen von ") & FastFinderCommons.Configuration.neueZeile _
                   & Doc.getPathAndNameInternal, MsgBoxStyle.Critical, DB.trans.late(733, "Verwendung"))
         End Try
      End If

      ' Compares the name left by OnCreateInPlacePartUI with the real path. The first match saves
      ' the document to the database and clears the name, so later opens of the same file do not
      ' save again.
      If OnCreateInPlacePartFilename = Doc.getPathAndNameReal Then
         Try
            SaveDocToDB(Doc, False)
         Catch ex As Exception
            MsgBox(DB.trans.late(734, "Fehler beim Speichern in Datenbank") & FastFinderCommons.Configuration.neueZeile _
                   & ex.Message, MsgBoxStyle.Critical, DB.trans.late(735, "Speichern in Datenbank"))
         End Try
         OnCreateInPlacePartFilename = ""
      End If
   End Sub

   ''' <summary>
   ''' Überprüfe, ob Raushandeln per Macro verboten wurde, Schreibschutz verhindert getätigte Änderungen 
   ''' </summary>
   Private Sub applicationEvents_BeforeDocumentClose(ByVal theDocument As Object) Handles applicationEvents.BeforeDocumentClose

      ' A failure anywhere in this block, including building the wrapper, silently skips all
      ' remaining steps.
      Try
         Dim Doc As New FFDocument(CType(theDocument, SolidEdgeDocument))

         Dim MainDoc As Boolean
         MainDoc = IsMainDocument(theDocument)
         If MainDoc Then
            Try
               ' Errors while marking the file as closed are ignored, so the close continues.
               DB.setFileIsClosed(Doc.getPathAndNameInternal)
            Catch

            End Try
         End If

         Dim tmp As String

         ' Only documents flagged by BeforeDocumentSave in this session get the write-protect and
         ' database steps.
         If CBool(DirtyFlagCache(Doc.getPathAndNameInternal)) Then
            '       //////////////   Workflow / Status = 3 Freigegeben
            Try
               ' The status comes from the document-management data. At status 3 or higher the
               ' real file is made read-only. Errors in this step are ignored.
               If Doc.getStatusByDLM Then
                  If Doc.Status >= 3 Then
                     tmp = Doc.getPathAndNameReal
                     'readonly set
                     If (System.IO.File.GetAttributes(tmp) And System.IO.FileAttributes.ReadOnly) = 0 Then
                        System.IO.File.SetAttributes(tmp, System.IO.File.GetAttributes(tmp) Or System.IO.FileAttributes.ReadOnly)
                     End If
                  Else

                  End If
               End If
            Catch
            End Try

            Try
               ' The database save runs after the read-only step. Its errors are shown but do not
               ' stop the flag removal.
               SaveDocToDB(Doc, False)
            Catch ex As Exception
               MsgBox(DB.trans.late(734, "Fehler beim Speichern in Datenbank") & FastFinderCommons.Configuration.neueZeile _
                      & ex.Message, MsgBoxStyle.Critical, DB.trans.late(735, "Speichern in Datenbank"))
            End Try
            ' The flag is removed so a later close without saving does not save to the database
            ' again.
            DirtyFlagCache.Remove(Doc.getPathAndNameInternal)
         End If
      Catch
         ' doc im in place edit nicht auslesen
      End Try

      If DoManualGC Then
         GC.Collect()
         GC.WaitForPendingFinalizers()
      End If

   End Sub

   '''///   beim Speichern aus Solid Edge raus
   ''' BeforeSave does not happen for pasted components because an instance of myself is not running while the insert process
   ''' Does not happen on cancel Save as Process or copy Save-As-Process
   '''   "bool BeforeDocumentSave( dispid(122) ); (VB.NET EnforceSingular)"
   '''   this function performs no save or data checks to the document  
   Private Sub applicationEvents_BeforeDocumentSave(ByVal theDocument As Object) Handles applicationEvents.BeforeDocumentSave

      ' When noSaveAction is set, the whole handler is skipped, including the dirty flag.
      If noSaveAction Then
      Else

         ' Unless an exception occurs, the document ends up flagged in DirtyFlagCache, whatever
         ' the mandatory-field dialogs returned.
         Try
            ' workflow temporär
            Dim Doc As New FFDocument(CType(theDocument, SolidEdgeDocument))

            'Seitendimension setzen
            If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.optSetPageSize) Then
               ' Fitting only happens when the page-size option is on and the document has at
               ' least one window. Item(1) is the first window, since the collection is 1-based.
               Dim SEDocWin As SolidEdgeFramework.Windows
               SEDocWin = Doc.SEDocument.Windows
               If SEDocWin.Count > 0 Then
                  Select Case Doc.SEDocument.Type
                     Case 2 'igDrawingDocument
                        ' Seite einpassen... (Seite fit)
                        Dim SEsheetwindow As SolidEdgeDraft.SheetWindow
                        SEsheetwindow = CType(SEDocWin.Item(1), SolidEdgeDraft.SheetWindow)
                        ' Drawings fit their sheet window, type 5 is left alone, and every other
                        ' type fits the view of its first window.
                        SEsheetwindow.FitEx(1)

                     Case 5
                        ' nothing


                     Case Else

                        SEDocWin.Item(1).View.Fit()
                  End Select
               End If
            End If

            ' Dokumentstatus nicht oder in Arbeit
            ' immer : wer hat es geändert (auch Copy Save as...)
            If Doc.Status = FFDocument.ePkzStatus.noManaged OrElse _
               Doc.Status = FFDocument.ePkzStatus.inProgress Then
               ' Unmanaged or in-progress documents get the current user written as creator on
               ' every save.
               Doc.Item(FastFinderCommons.DLM.FieldIDs.Creator) = New FFDocument.SEPropType(DB.GlobalDLM.UserName, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.Creator))
            End If

            ' Dokumentstatus in Arbeit
            If Doc.Status = FFDocument.ePkzStatus.inProgress Then
               ' Beginn Arbeiten ( Arbeiten beginnen wenn noch nicht gefüllt)
               If Not Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkDate).isSet Then
                  ' Set only once while in progress: InWorkDate receives the user name and
                  ' InWorkStart the current time.
                  Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkDate) = New FFDocument.SEPropType(DB.GlobalDLM.UserName, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.InWorkDate))
                  Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkStart) = New FFDocument.SEPropType(Now, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.InWorkStart))

               End If
            Else
               ' Any status other than in progress clears both in-work fields.
               If Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkDate).isSet Then Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkDate) = Nothing
               If Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkStart).isSet Then Doc.Item(FastFinderCommons.DLM.FieldIDs.InWorkStart) = Nothing
            End If

            ' workflow released >= 2 = released,..obselete
            Dim setpdmuser As String
            ' setpdmuser is the configured user when that is non-empty, otherwise the
            ' document-management user name.
            setpdmuser = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.FFuser)
            If setpdmuser.Length = 0 Then setpdmuser = DB.GlobalDLM.UserName
            ' At released status or higher, the release user and time are written once, guarded by
            ' ReleaseDate being unset.
            If Doc.Status >= FFDocument.ePkzStatus.released Then
               If Not Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseDate).isSet Then
                  Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseStart) = New FFDocument.SEPropType(Now, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.ReleaseStart))
                  Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseDate) = New FFDocument.SEPropType(setpdmuser, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.ReleaseDate))

               End If

               ' Dokumentstatus in Solid Edge übernehmen
               If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.SevollerSchutz) Then
                  ' When the option is on, the workflow status is also copied into the Solid Edge
                  ' document's own Status.
                  Doc.SEDocument.Status = Doc.Status
               End If
            Else
               ' Below released, both release fields are cleared, so a demoted document loses
               ' them.
               If Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseDate).isSet Then Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseDate) = Nothing
               If Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseStart).isSet Then Doc.Item(FastFinderCommons.DLM.FieldIDs.ReleaseStart) = Nothing
            End If

            ' Einmalige Werte setzen
            '-----------------------
            If Not Doc.Item(FastFinderCommons.DLM.FieldIDs.createdDate).isSet _
             Then Doc.Item(FastFinderCommons.DLM.FieldIDs.createdDate) = New FFDocument.SEPropType(setpdmuser, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.createdDate))

            ' The creator and creation start time are only written when empty, so the first save
            ' fixes them.
            If Not Doc.Item(FastFinderCommons.DLM.FieldIDs.CreateStart).isSet _
             Then Doc.Item(FastFinderCommons.DLM.FieldIDs.CreateStart) = New FFDocument.SEPropType(Now, DB.Config.DoKColumnByFieldID(FastFinderCommons.DLM.FieldIDs.CreateStart))

            ' Gewicht: eval(32)/EOMaterialDensity*eval(784)/eval(30)/1000
            Doc.setGewicht()

            ' setGewicht above runs for every type, while the scale is only set for type 2, which
            ' is handled as a drawing here.
            If Doc.SEDocument.Type = 2 Then Doc.setMassstab()

            ' DatenCheck

            Dim DialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK

            ' Mandatory fields are only checked when the database is available.
            If DB.isDataAvailable(False) Then

               If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.Pflichtfelder) Then

                  Dim PflichtfeldName As String = ""
                  Dim Pflichtfelder As DataTable

                  Try
                     ' A type-specific table, "Pflichtfeld" plus the extension for the document
                     ' type, is tried first, then the generic one. If both are empty,
                     ' PflichtfeldMissing sees no rows and returns False.
                     Pflichtfelder = DB.fuellenEigenschaftsTabelle("Pflichtfeld" & getExtensionFromDocumentTypeConstants(Doc.SEDocument.Type))
                     If Pflichtfelder.Rows.Count = 0 Then
                        Pflichtfelder = DB.fuellenEigenschaftsTabelle("Pflichtfeld")
                        If Pflichtfelder.Rows.Count = 0 Then ' configurations missing...
                           ' Do nothing...
                        End If
                     End If

                     ' The check is repeated after each dialog, and Feldname updates the dialog
                     ' title. The loop ends when no field is missing or the dialog returns
                     ' anything other than OK.
                     While PflichtfeldMissing(Doc, Pflichtfelder, PflichtfeldName) And DialogResult = System.Windows.Forms.DialogResult.OK
                        DB.MetaDaten.Document = Doc
                        DB.MetaDaten.Text = DB.trans.late(738, "Pflichtfeldeingabe (") & Doc.SEDocument.Name & "): " & PflichtfeldName
                        DialogResult = DB.MetaDaten.ShowDialog
                     End While

                  Catch ex As Exception
                     ' Errors here are shown, and the rest of the save handling continues.
                     MsgBox(ex.Message & DB.trans.late(739, " Fehler Pflichtfelder."))
                  End Try
               Else ' nur die unbedingt nötigen Felder ausfüllen
                  ' Lizenz Standart ==> andere Habgen Pflichtfelder

                  If DB.Lizenz.getKind = FastFinderCommons.Licence.eKind.Standart Then
                     'filenumber,propertystatus
                     While Not Doc.Item(FastFinderCommons.DLM.FieldIDs.FileNumber).isSet And _
                               DialogResult = System.Windows.Forms.DialogResult.OK
                        ' With a Standard licence the file number and then the workgroup ID are
                        ' each prompted until set. DialogResult carries over, so cancelling the
                        ' first prompt also skips the second.
                        DB.MetaDaten.Document = Doc
                        DB.MetaDaten.Text = DB.trans.late(738, "Pflichtfeldeingabe (") & Doc.SEDocument.Name & "): " & DB.Config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.FileNumber)
                        DialogResult = DB.MetaDaten.ShowDialog
                     End While

                     While Not Doc.Item(FastFinderCommons.DLM.FieldIDs.WorkgroupID).isSet And _
                               DialogResult = System.Windows.Forms.DialogResult.OK
                        DB.MetaDaten.Document = Doc
                        DB.MetaDaten.Text = DB.trans.late(738, "Pflichtfeldeingabe (") & Doc.SEDocument.Name & "): " & DB.Config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.WorkgroupID)
                        DialogResult = DB.MetaDaten.ShowDialog
                     End While
                  End If
               End If
            End If

            ' DATEN
            '----------
            DirtyFlagCache(Doc.getPathAndNameInternal) = True

         Catch ex As Exception
            MsgBox(DB.trans.late(740, "Fehler beim Speichern des Dokuments") & FastFinderCommons.Configuration.neueZeile _
                   & ex.Message, MsgBoxStyle.Critical, DB.trans.late(741, "Speichern des Dokuments"))
         End Try

         If DoManualGC Then
            GC.Collect()
            GC.WaitForPendingFinalizers()
         End If

      End If
   End Sub

   Private Sub applicationEvents_BeforeQuit() Handles applicationEvents.BeforeQuit
      ' Every error in this handler is ignored, so quitting is never interrupted.
      On Error Resume Next
      DB.setAllFilesAreClosed()

      If DoManualGC Then
         GC.Collect()
         GC.WaitForPendingFinalizers()
      End If
   End Sub

   ''' <summary>
   ''' checks if the specified documents is the main Document in SE Application 
   ''' </summary>
   Private Function IsMainDocument(ByVal Document As SolidEdgeFramework.SolidEdgeDocument) As Boolean
      ' The Documents collection is 1-based, and documents are matched by reference with Is. A
      ' document not in the collection gives False.
      For i As Integer = 1 To DB.seApp.Documents.Count()
         If DB.seApp.Documents.Item(i) Is Document Then Return True
      Next
      Return False
   End Function

   ''' <summary>
   ''' Returns True at the first missing field and leaves its display name in Feldname for the
   ''' dialog title.
   ''' </summary>
   Private Function PflichtfeldMissing(ByVal Doc As FFDocument, ByVal Table As DataTable, ByRef Feldname As String) As Boolean
      ' do not check readonly docs
      If Doc.SEDocument.ReadOnly = True Then Return False

      ' Only documents under a watched path are checked; all others count as complete.
      If DB.unc.getWatchedPathAndName(Doc.getPathAndNameReal).Length > 0 Then
         Dim tmp As String
         For Each zeile As DataRow In Table.Rows
            ' "egal" is a non-empty placeholder, so rows whose Ja_Nein is False never count as
            ' missing.
            Dim value As Object = "egal"

            If CBool(zeile("Ja_Nein")) Then
               Try
                  ' An ID_Nr that cannot be converted, such as DBNull, becomes "" and is treated
                  ' as a standard field.
                  tmp = CStr(zeile("ID_Nr"))
               Catch ex As Exception
                  tmp = ""
               End Try
               Dim Bez As String = CStr(zeile("Bezeichnung"))
               Feldname = Bez

               ' "custom" matches case-insensitively and selects a custom property named by
               ' Bezeichnung. The field name then carries a translated suffix.
               If tmp.ToLower.Equals("custom") Then
                  value = Doc.getCustomProperty(Bez)
                  Feldname = Bez & DB.trans.late(742, " (Benutzerdefiniert)")
               Else
                  Dim DokField As FFDocument.SEPropType
                  DokField = Doc.Item(DB.Config.DoKColumnByName(Bez).DBFieldID)
                  ' A _NoData field means the row maps to no document field. It is reported as
                  ' missing under the configured name, so the caller's dialog reopens until it is
                  ' cancelled.
                  If DokField.FieldID = FastFinderCommons.DLM.FieldIDs._NoData Then
                     Diagnostics.Debug.WriteLine(CStr(Now) & ": fehlerhafte Definition Pflichtfelder " & Feldname)
                     Return True
                  End If
                  Feldname = DB.Config.UserFriendlyName(DokField.FieldID)
                  value = DokField.asString
               End If
            End If
            ' A value consisting only of whitespace counts as missing.
            If value.ToString.Trim.Length = 0 Then Return True
         Next
      End If

      Return False
   End Function

   ''' <summary>
   ''' Solid Edge reads the ByRef parameters as the answer: the new part's file name, the title
   ''' suffix and the template path.
   ''' </summary>
   Private Sub OnCreateInPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String, ByRef Template As String) Handles FileUIEvents.OnCreateInPlacePartUI
      Filename = Nothing
      AppendToTitle = Nothing

      Try
         AppendToTitle = ""
         Dim AddinPath As Object = Nothing
         ' Global parameter 51 is read into AddinPath. When it is Nothing the string stays empty,
         ' and the application's TemplatePath is used as the base folder.
         seApp.GetGlobalParameter(CType(51, SolidEdgeFramework.ApplicationGlobalConstants), AddinPath)
         Dim addinPathAsString As String
         addinPathAsString = ""
         If Not AddinPath Is Nothing Then addinPathAsString = AddinPath.ToString

         ' For weldment assemblies the assembly-specific configuration is used, falling back to
         ' "din part.par" in the base folder.
         If seApp.ActiveDocumentType = SolidEdgeFramework.DocumentTypeConstants.igWeldmentAssemblyDocument Then
            Template = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.InPlacePartInAsselmbly)
            If Template.Length = 0 Then
               If addinPathAsString.Length = 0 Then
                  Template = seApp.Documents.TemplatePath & "\din part.par"
               Else
                  Template = addinPathAsString & "\din part.par"
               End If
            End If
         Else
            Template = DB.Config.AsString(FastFinderCommons.Configuration.ConfigItem.InPlacePartInPart)
            If Template.Length = 0 Then
               ' Otherwise the part configuration is used. With no value configured, versions
               ' below 21 fall back to "normal.par" and later ones to "din part.par".
               If SEVersion < 21 Then
                  If addinPathAsString.Length = 0 Then
                     Template = seApp.Documents.TemplatePath & "\normal.par"
                  Else
                     Template = addinPathAsString & "\normal.par"
                  End If
               Else
                  If addinPathAsString.Length = 0 Then
                     Template = seApp.Documents.TemplatePath & "\din part.par"
                  Else
                     Template = addinPathAsString & "\din part.par"
                  End If
               End If
            End If
         End If
         ' If the chosen template file does not exist, it becomes a wildcard in the base folder,
         ' for example "<TemplatePath>\*.*".
         If Not System.IO.File.Exists(Template) Then

            If addinPathAsString.Length = 0 Then
               Template = seApp.Documents.TemplatePath & "\*.*"
            Else
               Template = addinPathAsString & "\*.*"
            End If
         End If

         ' Without database data no dialog is shown, and the method returns with Filename Nothing
         ' and the template chosen above.
         If DB.isDataAvailable(False) Then
            Dim EditorFProp As New CreateInPlacePartForm
            Dim TempDoc As New FFDocument(CType(seApp.ActiveDocument, SolidEdgeFramework.SolidEdgeDocument))
            ' Doubled backslashes are collapsed, so "C:\T\\din part.par" becomes "C:\T\din
            ' part.par".
            EditorFProp.Template = Template.Replace("\\", "\")
            ' Daten is assigned, and assigned again as long as the form's DialogResult reads Retry
            ' afterwards.
            Do
               EditorFProp.Daten = TempDoc
            Loop While EditorFProp.DialogResult = System.Windows.Forms.DialogResult.Retry

            ' On OK the dialog's path becomes the file name, is remembered for AfterDocumentOpen,
            ' and the template is taken from the dialog.
            If EditorFProp.ShowDialog = System.Windows.Forms.DialogResult.OK Then
               Try
                  Filename = EditorFProp.myPathAndName
                  OnCreateInPlacePartFilename = Filename
                  Template = EditorFProp.Template
               Catch ex As Exception
                  Marshal.ThrowExceptionForHR(HRESULT.E_NOTIMPL)
               End Try
            Else
               'kein Dokument Ausgesucht
               Filename = EditorFProp.myPathAndName
               ' Otherwise the dialog's path is still remembered and put on the clipboard, and
               ' E_NOTIMPL is raised to Solid Edge.
               OnCreateInPlacePartFilename = Filename
               System.Windows.Forms.Clipboard.Clear()
               System.Windows.Forms.Clipboard.SetDataObject(Filename)
               Marshal.ThrowExceptionForHR(HRESULT.E_NOTIMPL)
            End If
         End If

      Catch ex As Exception
         ' Any error in this handler reaches Solid Edge as an E_NOTIMPL COM exception.
         Marshal.ThrowExceptionForHR(HRESULT.E_NOTIMPL)
      End Try
   End Sub

   ''' <summary>
   ''' Values for ThrowExceptionForHR. Within this class only E_NOTIMPL is raised.
   ''' </summary>
   Public Enum HRESULT As Integer
      S_OK = 0
      S_FALSE = 1
      E_NOTIMPL = &H80004001
      E_INVALIDARG = &H80070057
      E_NOINTERFACE = &H80004002
      E_FAIL = &H80004005
      E_UNEXPECTED = &H8000FFFF
   End Enum

End Class
