' Main window of an administration tool. It connects to a database server, creates or drops the
' DLM_SE database, and moves configuration tables between that database and .xls workbooks. At
' startup the server name is read from the registry and passed to UseNewServer, which builds or
' repoints the shared theDLM object; UpdateCreateDeleteButtonText then decides which buttons are
' usable, based on whether DLM_SE exists and whether it holds a watched-folder list. Import
' handlers read the first worksheet through XLSReadOpen and insert rows by registering values with
' theDLM.SQLParam and then calling CreateInsertCommandText. Export handlers stream SQL rows
' through XLSCreateOpen, XLSWrite and XLSClose, in that order, on one SXLS value. The _einlesenKat
' flag is set by two buttons before they show a shared context menu, and it decides whether a menu
' item imports or exports a category scheme.
Option Strict On
Option Explicit On 

Imports System.IO
Imports FastFinderCommons
Imports System.ComponentModel


Public Class FFPrepMain

    ''' <summary>
    ''' Starts the message loop with the project's default instance of this form. STAThread is
    ''' required because the form opens common file and folder dialogs, which need a single-threaded
    ''' apartment.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.FFPrepMain)
    End Sub

    ''' <summary>
    ''' Shared, so the filter, title and multi-select settings made in MainForm_Load stay on this
    ''' one dialog for every form instance. The filter accepts several CAD file extensions at once,
    ''' and CheckFileExists is off so that names can be typed freely.
    ''' </summary>
    Friend Shared WithEvents OpenSolidEdgeFiles As New System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Stays Nothing until the first successful construction in UseNewServer; after that the same
    ''' object is only repointed to other servers. UseNewServer keeps the task, extras and configure
    ''' controls disabled while it is Nothing, and the handlers behind those controls use it without
    ''' checking.
    ''' </summary>
    Private theDLM As DLM
    ''' <summary>
    ''' Every visible string is fetched through late with a numeric key and German text passed
    ''' alongside. Language is assigned in UpdateCreateDeleteButtonText or in
    ''' setLanguageFromRegOrAsk.
    ''' </summary>
    Friend trans As New Configuration.TranslationClass
    Friend imgs As New FastFinderCommons.Images
    Friend FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog

    ''' <summary>
    ''' Only an argument equal to "debug", in any letter case, turns on logging; other arguments are
    ''' ignored.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each arg As String In My.Application.CommandLineArgs
            If arg.ToLower.Equals("debug") Then
                ' File.Create replaces any log from a previous run. AutoFlush below writes each
                ' Trace line at once, so the file holds everything written up to the moment the
                ' program ends.
                Dim s As Stream = File.Create(Application.LocalUserAppDataPath + "\FFPrepLog.txt")
                Trace.Listeners.Add(New TextWriterTraceListener(s))
                Trace.AutoFlush = True
            End If
        Next arg

        ' Connecting comes before the captions because UseNewServer, through
        ' UpdateCreateDeleteButtonText, is where trans.Language gets set or asked for. The texts
        ' fetched after this call therefore use that language.
        UseNewServer(Configuration.SQLServerNameOfRegistry)

        GroupBoxExtras.Text = trans.late(419, "Sonder-Aufgaben (Administrator)")
        ButtonAddToDB.Text = trans.late(420, "Dokumente zur Datenbank hinzufügen...")
        ButtonRemoveFromDB.Text = trans.late(421, "Dokumente aus der Datenbank entfernen...")
        GroupBoxTasks.Text = trans.late(422, "Aufgaben")

        GroupBox1.Text = trans.late(205, "Datenbank")
        ButtonDBWechseln.Text = trans.late(423, "Wechseln")
        ButtonConfigure.Text = trans.late(424, "Konfigurieren")
        Label1.Text = trans.late(410, "Servername") + ": "

        ButtonBlattformatExport.Text = trans.late(425, "Blattformat Export")
        ButtonEigenschaftenExport.Text = trans.late(426, "Eigenchaften Export")
        btnSpeichernKat.Text = trans.late(427, "Kategorisierung Export")

        ButtonBlattformate.Text = trans.late(428, "Blattformate einlesen...")
        ButtonSchriftkopfvorlagen.Text = trans.late(429, "Eigenschaften einlesen...")
        btnEinlesenKat.Text = trans.late(430, "Kategorisierung einlesen...")
        ButtonSchliessen.Text = trans.late(180, "Schließen")
        MenuItemBaugruppen.Text = trans.late(105, "Baugruppen")
        MenuItemBauteile.Text = trans.late(103, "Bauteile")
        MenuItemZeichnungen.Text = trans.late(107, "Zeichnungen")

        ' The part before "|" is the description shown to the user; the part after it is the
        ' semicolon-separated list of patterns.
        OpenSolidEdgeFiles.Filter = trans.late(408, "Solid Edge Dateien") + " |*.par;*.psm;*.pwd;*.asm;*.dft"
        OpenSolidEdgeFiles.CheckFileExists = False
        OpenSolidEdgeFiles.Multiselect = True
        OpenSolidEdgeFiles.Title = trans.late(409, "Solid Edge Dateien auswählen")
        OpenSolidEdgeFiles.ValidateNames = True


        ' The folder dialog is created here in code. ShowNewFolderButton set to False limits the
        ' user to folders that already exist.
        FolderBrowserDialog = New FolderBrowserDialog
        FolderBrowserDialog.ShowNewFolderButton = False
    End Sub

    ''' <summary>
    ''' Asks for a server name, prefilled with the current one. A Nothing answer leaves the
    ''' connection and the button states as they are.
    ''' </summary>
    Private Sub ButtonDBWechseln_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDBWechseln.Click
        Dim SN As String = Configuration.InputServerName(Me, trans, TextBoxServer.Text)
        If SN IsNot Nothing Then
            UseNewServer(SN)
        End If
    End Sub

    ''' <summary>
    ''' The requested name is shown first, so it stays visible even if connecting fails. The first
    ''' call builds theDLM; later calls only set its ServerName, so one object serves the form for
    ''' its whole life.
    ''' </summary>
    Private Sub UseNewServer(ByVal ServerName As String)
        TextBoxServer.Text = ServerName
        Me.Cursor = Cursors.WaitCursor
        Try
            If theDLM Is Nothing Then
                theDLM = New DLM(ServerName)
            Else
                theDLM.ServerName = ServerName
            End If
        Catch ex As Exception
            ' No error box appears for an empty name, which is the state before any server has
            ' been stored. If the very first construction fails, theDLM stays Nothing and every
            ' control that depends on it is disabled below.
            If ServerName.Length > 0 Then Utils.ExceptionBox("UseNewServer.New.DLM " & ServerName, ex)
        End Try
        Me.Cursor = Cursors.Default
        ' IsAdmin stays False when there is no connection object, which keeps the create/delete
        ' button, the configure button and the admin extras off.
        Dim IsAdmin As Boolean = False
        If Not theDLM Is Nothing Then
            ' The configuration (ConfigClass.Load) is read from the server kept in the registry, so
            ' the name is kept there as soon as the connection stands.
            If Not theDLM.ServerName Is Nothing Then
                TextBoxServer.Text = theDLM.ServerName
                Configuration.SQLServerNameOfRegistry = theDLM.ServerName
            End If
            If theDLM.IsSysAdmin Then IsAdmin = theDLM.IsSysAdmin
        End If

        ' This call sets ButtonCreateDelete.Tag, which the next three statements read; True means
        ' DLM_SE does not exist yet. Example: an administrator on a server without DLM_SE gets Tag
        ' True, so only the create button is usable. Once the database exists, Tag False enables
        ' Configure and the extras.
        UpdateCreateDeleteButtonText(IsAdmin)

        ' CBool of a Tag that was never assigned gives False. So if the existence check threw
        ' before setting Tag, the admin controls follow IsAdmin alone.
        ButtonConfigure.Enabled = Not CBool(ButtonCreateDelete.Tag) And IsAdmin And Not theDLM Is Nothing
        ' This keeps the value UpdateCreateDeleteButtonText just set, so the tasks stay off until
        ' the configuration holds a watched folder.
        GroupBoxTasks.Enabled = GroupBoxTasks.Enabled And Not CBool(ButtonCreateDelete.Tag) And Not theDLM Is Nothing
        GroupBoxExtras.Enabled = Not CBool(ButtonCreateDelete.Tag) And IsAdmin And Not theDLM Is Nothing
    End Sub

    ''' <summary>
    ''' The same button creates or removes the database. UpdateCreateDeleteButtonText changes its
    ''' caption and Tag after each change of state.
    ''' </summary>
    Private Sub ButtonCreateDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCreateDelete.Click
        ' tag is true: create database
        If CBool(CType(sender, Button).Tag) Then
            Try
                Dim FC As CreateDatabaseForm = New CreateDatabaseForm

                ' Creation is allowed only on the database host itself: the server text must begin
                ' with this machine's name, ignoring case. For example, 'WS07\SQLEXPRESS' works on
                ' machine WS07. On any other machine, the part before the backslash is named in
                ' the message as the machine to use.
                If TextBoxServer.Text.ToLower.StartsWith(Environment.MachineName.ToLower) Then
                    FC.Execute(TextBoxServer.Text)
                    Dim iSchemaVersion As Integer = CInt(Split("6.503.4.60", ".")(2))
                    Dim C As Configuration.ConfigClass = New Configuration.ConfigClass
                    ' The ConfigClass is loaded with an empty user argument, given the schema
                    ' number, and saved through a DLM built for the same server after the Execute
                    ' call above has run.
                    C.Load("")
                    C.AsInteger(Configuration.VersionSchema, "") = iSchemaVersion

                    Dim Local_theDLM As DLM = New DLM(TextBoxServer.Text)
                    C.Save(Local_theDLM)
                Else
                    ' Split returns the whole text when there is no backslash, so a plain host
                    ' name is shown unchanged.
                    Dim sservername As String = Nothing
                    Try
                        sservername = TextBoxServer.Text.Split(New Char() {"\"c})(0)
                    Catch ex As Exception
                    End Try
                    Utils.ExceptionBox(String.Format(trans.late(994, "Um die Datenbank erstellen zu können, müssen Sie dieses Programm auf dem Rechner {0} starten"), sservername), Nothing)
                End If
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(411, "Unerwarteter Fehler beim Erstellen der Datenbank."), ex)
            End Try
        Else
            ' tag is false: remove database
            If MsgBox(trans.late(412, "Alle Daten gehen unwiderruflich verloren! Wollen Sie die Datenbank wirklich vollständig entfernen?"), _
                MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
                trans.late(413, "Wirklich entfernen?")) = MsgBoxResult.Yes Then
                Try
                    ' The three steps must run in this order. First the class's own DLM_SE
                    ' connection is released. Then single-user mode with immediate rollback
                    ' disconnects every other session. Only then can DROP DATABASE succeed. The
                    ' last two steps run in master because a database cannot be dropped while it
                    ' is the connection's current database.
                    theDLM.SQLExecute("", DLM.DBCmd.cClose, "DLM_SE", Nothing)
                    theDLM.SQLExecute("ALTER DATABASE DLM_SE set single_user with rollback immediate", DLM.DBCmd.NonQuery, "master", Nothing)
                    theDLM.SQLExecute("DROP DATABASE DLM_SE", DLM.DBCmd.NonQuery, "master", Nothing)
                Catch ex As Exception
                    Utils.ExceptionBox(trans.late(414, "Unerwarteter Fehler beim Entfernen der Datenbank."), ex)
                End Try
                ' The form closes after the removal attempt, whether or not it succeeded. Return
                ' skips the refresh at the end of the method, while a "No" answer falls through to
                ' it.
                MsgBox(trans.late(636, "Das Programm wird beendet. Bitte erneut starten!"), MsgBoxStyle.Exclamation, trans.late(637, "Ende"))
                Me.Close()
                Return
            End If
        End If
        ' Refreshes the connection, the language and the button states after a create attempt or a
        ' declined removal.
        UseNewServer(TextBoxServer.Text)
    End Sub

    ' Updates the DB, Deletes and Configure Buttons (depends on IsAdmin)
    ' 1. Disable all buttons
    ' 2. set language
    ' 3. if admin: ( Delete, Configure, IsAdmin) else (Create)
    ' 4. if configured: enable all buttons
    Private Sub UpdateCreateDeleteButtonText(ByVal IsAdmin As Boolean)
        ' Starts from a locked state: the create/delete button follows IsAdmin, and the task group
        ' stays off until a configured watched folder is found.
        ButtonCreateDelete.Enabled = IsAdmin
        GroupBoxTasks.Enabled = False
        Try
            If DBExists() Then
                Dim C As Configuration.ConfigClass = New Configuration.ConfigClass
                C.trans = trans
                ' The ConfigClass is loaded for theDLM.LoginName. If hasOwnEntries is set, its
                ' stored Language is used; otherwise setLanguageFromRegOrAsk decides.
                C.Load(theDLM.LoginName)
                If C.hasOwnEntries Then
                    trans.Language = C.AsString(Configuration.Language, Nothing)
                Else
                    setLanguageFromRegOrAsk()
                End If
                ' Tag False marks an existing database. ButtonCreateDelete_Click reads it to
                ' choose removal, and UseNewServer reads it to enable the admin controls.
                ButtonCreateDelete.Text = trans.late(416, "Entfernen")
                ButtonCreateDelete.Tag = False

                ' Tasks are enabled only when the watched-folder list is non-empty. A freshly
                ' created database therefore keeps them off until Configure has stored at least
                ' one folder.
                If C.AsString(Configuration.ConfigItem.WatchedFolderList, Nothing).Length > 0 Then
                    GroupBoxTasks.Enabled = True
                End If
            Else
                setLanguageFromRegOrAsk()
                ButtonCreateDelete.Text = trans.late(417, "Erstellen")
                ' Tag True marks a missing database, so the shared button creates one.
                ButtonCreateDelete.Tag = True
            End If
        Catch ex As Exception
            ' Any failure, including a failed existence check or a failed configuration load,
            ' leaves the button disabled with the neutral caption. It is reported only to debug
            ' output, not to the user.
            ButtonCreateDelete.Enabled = False
            ButtonCreateDelete.Text = trans.late(415, "Erstellen/Entfernen")
            Debug.WriteLine(Now & ": " & ex.ToString)
        End Try
    End Sub

    ' Ask user to set his language properly
    Private Sub setLanguageFromRegOrAsk()
        ' The prompt appears only when no language is set yet. The candidate codes are the
        ' short-named .txt files next to the executable, lowercased, so 'EN.txt' offers 'en'.
        If trans.Language.Length = 0 Then
            Dim avail As New List(Of String)
            For Each fn As String In Directory.GetFiles(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "??.txt")
                avail.Add(Path.GetFileNameWithoutExtension(fn).ToLower)
            Next fn
            ' The question is written in several languages because no language is known at this
            ' point.
            Dim lang As String = Utils.Auswahl(trans, "Wählen Sie bitte Ihre Sprache!" & vbLf & _
                                            "Please select your language!" & vbLf & _
                                            "S'il vous plaît sélectionner votre langue!" & vbLf & _
                                            "Si prega di selezionare la lingua!" & vbLf, _
                False, avail, ComboBoxStyle.DropDownList, Nothing, Nothing)
            ' In VB a Nothing string compares equal to an empty one, so both a cancelled choice
            ' and an empty choice fall back to 'de'.
            If lang = Nothing Then lang = "de"
            trans.Language = lang
        End If

    End Sub

    ' Checks whether the DLM_SE Database exists
    Private Function DBExists() As Boolean
        ' The query runs in master, where sysdatabases lists every database, and a non-Nothing
        ' scalar means a row named DLM_SE was found. A missing connection object or any exception
        ' yields the Boolean default False. Finally restores the cursor in every case.
        Cursor = Cursors.WaitCursor
        Try
            If theDLM Is Nothing Then Return False
            Dim DBCheck As String
            DBCheck = "SELECT * FROM MASTER.DBO.SYSDATABASES WHERE NAME='DLM_SE'"

            Return theDLM.SQLExecute(DBCheck, DLM.DBCmd.Scalar, "master", Nothing) IsNot Nothing
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function


    Private Sub ButtonConfigure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonConfigure.Click
        Try
            ' After the dialog, the refresh passes IsAdmin True. This matches the only state in
            ' which UseNewServer enables this button, so the task group reflects any watched
            ' folders just configured.
            Dim c As ConfigForm = New ConfigForm()
            c.Execute(theDLM)
            UpdateCreateDeleteButtonText(True)
        Catch ex As Exception
            Utils.ExceptionBox(trans.late(418, "Unerwarteter Ausnahmefehler"), ex)
        End Try
    End Sub

    Private Sub ButtonAddToDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAddToDB.Click
        Try
            Dim af As AddToDBForm = New AddToDBForm()
            af.Execute(theDLM)
        Catch ex As Exception
            Utils.ExceptionBox(trans.late(418, "Unerwarteter Ausnahmefehler"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' The removal dialog receives the connection together with a ConfigClass loaded with an empty
    ''' user argument.
    ''' </summary>
    Private Sub ButtonRemoveFromDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRemoveFromDB.Click
        Try
            Dim C As Configuration.ConfigClass
            Dim rf As RemoveFromDBForm = New RemoveFromDBForm()
            C = New Configuration.ConfigClass
            C.Load("")
            rf.Execute(theDLM, C)
        Catch ex As Exception
            Utils.ExceptionBox(trans.late(418, "Unerwarteter Ausnahmefehler"), ex)
        End Try
    End Sub

    Private Sub ButtonBlattformate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBlattformate.Click
        ' OpenFileDialog is shared by several import handlers. Reset clears the filter, name and
        ' title left from an earlier use before this import's settings are applied.
        With OpenFileDialog
            .Reset()
            .Filter = trans.late(431, "Alle Excel-Dateien") & " (*.xls)|*.xls"
            .FileName = "Blattformat.xls"
            .Multiselect = False
            .Title = trans.late(432, "Excel-Datei mit Blattformat auswählen")
            If .ShowDialog <> DialogResult.OK Then Exit Sub
        End With
        Dim strfilename As String = OpenFileDialog.FileName
        Me.Cursor = Cursors.WaitCursor
        ' The inner Try reports the error. The outer Finally restores the cursor whether or not
        ' the report itself fails.
        Try
            Try
                ReadBlattformatExcel(strfilename)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(433, "Unerwarteter Ausnahemfehler beim Einlesen der Blattformate."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the sheet-format table with the first worksheet of the chosen workbook. All rows
    ''' are deleted first. Each data row is then read with column A as Template, B as Blattformat, C
    ''' and D as the X and Y offsets, and E as the Schriftkopftabelle name.
    ''' </summary>
    Private Sub ReadBlattformatExcel(ByVal strfilename As String)

        ' first delete all content of the table
        theDLM.SQLExecute("DELETE FROM " & DLM.Tables(DLM.TableName.Blattformat).Name, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
        Dim reader As System.Data.OleDb.OleDbDataReader
        Try
            reader = XLSReadOpen(strfilename, "")
        Catch ex As Exception
            Utils.ExceptionBox(trans.late(434, "Die Blattformate können nicht eingelesen werden."), ex)
            Return
        End Try

        ' A row that fails anywhere is not inserted but counted. Example: 10 data rows, 2 of them
        ' with text in an offset column, give 8 written rows and a note about 2 faulty ones.
        Dim errors As Integer = 0
        Dim CountRowsWritten As Integer = 0
        While reader.Read
            Try
                Dim strTemplate As String = ""
                Dim strBlattformat As String = ""
                Try
                    ' An unreadable cell, such as an empty one, becomes the empty string instead
                    ' of failing the row.
                    strTemplate = CStr(reader.GetValue(0))
                Catch ex As Exception
                End Try
                theDLM.SQLParam(DLM.Tables(DLM.TableName.Blattformat), "Template", strTemplate)
                Try
                    strBlattformat = CStr(reader.GetValue(1))
                Catch ex As Exception
                End Try
                theDLM.SQLParam(DLM.Tables(DLM.TableName.Blattformat), "Blattformat", strBlattformat)
                ' GetDouble throws for empty or non-numeric cells, which moves the row into the
                ' error count.
                theDLM.SQLParam(DLM.Tables(DLM.TableName.Blattformat), "VersatzX", reader.GetDouble(2))
                theDLM.SQLParam(DLM.Tables(DLM.TableName.Blattformat), "VersatzY", reader.GetDouble(3))
                ' CStr of an empty cell throws and counts the row as faulty. Longer names are cut
                ' to their first 63 characters.
                theDLM.SQLParam(DLM.Tables(DLM.TableName.Blattformat), "Schriftkopftabelle", Strings.Left(CStr(reader.GetValue(4)), 63))
                ' All five parameters must be registered through SQLParam before the insert text
                ' is built from the table description.
                Dim InsertCmd As String = theDLM.CreateInsertCommandText(DLM.Tables(DLM.TableName.Blattformat))
                theDLM.SQLExecute(InsertCmd, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
                CountRowsWritten += 1
            Catch ex As Exception
                errors += 1
            End Try
        End While

        ' The reader was opened with CloseConnection, so closing it also closes the workbook
        ' connection.
        reader.Close()

        Dim errText As String = ""
        If errors > 0 Then
            errText = String.Format(trans.late(435, "{0} Zeilen der Excel-Tabelle enthielten fehlerhafte Daten und konnten nicht in die Datenbank eingefügt werden."), errors)
        End If

        MsgBox(String.Format(trans.late(436, "{0} Daten zum Blattformat wurden in die Tabelle eingelesen. {1}"), CountRowsWritten, errText), vbOKOnly Or vbInformation, trans.late(437, "Blattformat"))
    End Sub

    Private Sub ButtonBlattformatExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBlattformatExport.Click
        SaveFileDialog1.Reset()
        SaveFileDialog1.Filter = trans.late(431, "Alle Excel-Dateien") + " (*.xls)|*.xls"
        SaveFileDialog1.FileName = "Blattformat.xls"
        SaveFileDialog1.Title = trans.late(432, "Excel-Datei für Blattformat auswählen")
        If SaveFileDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim strfilename As String = SaveFileDialog1.FileName
        Me.Cursor = Cursors.WaitCursor
        Try
            Try
                WriteBlattformatExcel(strfilename)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(438, "Unerwarteter Ausnahemfehler beim Schreiben der Blattformate."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub WriteBlattformatExcel(ByVal FNameBlattFormat As String)
        ' Index holds the key columns that XLSWrite matches on. Fields holds the column names and
        ' types used when the sheet is created. Values holds the cells of the current row. Values
        ' keys must be column names from Fields, because XLSWrite puts them into the SQL text as
        ' given.
        Dim Index As New Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)
        Fields.Clear()
        Fields.Add("Template", "char(255)")
        Fields.Add("Blattformat", "char(255)")
        Fields.Add("VersatzX", "Double")
        Fields.Add("VersatzY", "Double")
        Fields.Add("Schrifkopftabelle", "char(255)")

        Dim Values As New Dictionary(Of String, String)
        ' XLSCreateOpen first tries to delete any existing file of that name, then creates the
        ' sheet from Fields.
        Dim xlsxls As SXLS = XLSCreateOpen(FNameBlattFormat, Fields)
        Try
            Dim cmdtxt As String = String.Format("SELECT {0}, {1}, {2}, {3}, {4} FROM {5}",
                "Template",
                "Blattformat",
                "VersatzX",
                "VersatzY",
                "Schriftkopftabelle",
                DLM.Tables(DLM.TableName.Blattformat).Name)
            ' ReaderWithConnection hands back an open reader. The Finally below closes the reader
            ' and then issues cClose, and it does both even when a row throws.
            Dim dr As SqlClient.SqlDataReader = CType(theDLM.SQLExecute(cmdtxt, DLM.DBCmd.ReaderWithConnection, "DLM_SE", Nothing), SqlClient.SqlDataReader)

            With dr
                Try
                    Dim Schriftkopftabelle As String = Nothing
                    Dim Template As String = Nothing
                    Dim Blattformat As String = Nothing
                    ' Template plus Blattformat form the key, so a second database row with the
                    ' same pair overwrites that sheet row instead of adding another.
                    While .Read
                        Dim VersatzX As Double = CDbl(.Item("VersatzX"))
                        Dim VersatzY As Double = CDbl(.Item("VersatzY"))
                        Schriftkopftabelle = .Item("Schriftkopftabelle").ToString
                        Template = .Item("Template").ToString
                        Blattformat = .Item("Blattformat").ToString


                        If Schriftkopftabelle IsNot Nothing Then
                            Index.Clear()
                            Index.Add("Template", Template)
                            Index.Add("Blattformat", Blattformat)
                            Values.Clear()
                            Values.Add("Template", Template)
                            Values.Add("Blattformat", Blattformat)
                            ' ToString uses the current culture, so 12.5 is written as '12,5'
                            ' under a German setting.
                            Values.Add("VersatzX", VersatzX.ToString)
                            Values.Add("VersatzY", VersatzY.ToString)
                            Values.Add("Schrifkopftabelle", Schriftkopftabelle)
                            xlsxls = XLSWrite(xlsxls, Index, Fields, Values)
                        Else
                            Throw New Exception
                        End If
                    End While
                Finally
                    .Close()
                    theDLM.SQLExecute("", DLM.DBCmd.cClose, "DLM_SE", Nothing)
                End Try
            End With

        Finally
            ' XLSClose runs even after an error, and it reports how many rows were written.
            XLSClose(xlsxls)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the sheet-format import: choose a file, then run
    ''' ReadSchriftkopfXExcel under a wait cursor, with any error shown in a box.
    ''' </summary>
    Private Sub ButtonSchriftkopfvorlagen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSchriftkopfvorlagen.Click
        With OpenFileDialog
            .Reset()
            .Filter = trans.late(431, "Alle Excel-Dateien") + " (*.xls)|*.xls"
            .FileName = "Properties.xls"
            .Multiselect = False
            .Title = trans.late(439, "Excel-Datei für Behandlung der Eigenschaften auswählen")
            If .ShowDialog <> DialogResult.OK Then Exit Sub
        End With
        Dim strFileName As String = OpenFileDialog.FileName
        Me.Cursor = Cursors.WaitCursor
        Try
            Try
                ReadSchriftkopfXExcel(strFileName)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(440, "Unerwarteter Ausnahemfehler beim Einlesen der Eigenschaftsbeschreibungen."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ReadSchriftkopfXExcel(ByVal Filename As String)

        ' first delete all content of the table
        theDLM.SQLExecute("DELETE FROM " & DLM.Tables(DLM.TableName.AttributeConfig).Name, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)

        Dim strCommand As String
        Dim ColIndex As Integer
        Dim reader As System.Data.OleDb.OleDbDataReader
        Try
            reader = XLSReadOpen(Filename, "")
        Catch ex As Exception
            MsgBox(ex.Message & Configuration.neueZeile & trans.late(441, "Die Eigenschaften Vorlagen können nicht eingelesen werden."), MsgBoxStyle.Critical, trans.late(15, "Fehler"))
            Return
        End Try
        ' RowIndex starts at 1 for the header row and is raised before each data row, so it
        ' matches the sheet row number; the first data row is row 2.
        Dim RowIndex As Integer = 1
        Dim RowsWritten As Integer = 0
        Dim EigenschaftenListe As New Dictionary(Of String, DLM.FieldSpec)

        Dim C As New Configuration.ConfigClass
        C.Load("")

        While reader.Read
            Try
                RowIndex += 1

                ' ColIndex advances before each cell, so the error message can name the column
                ' that failed.
                ColIndex = 0
                Dim EigenschaftsName As String = reader.GetString(ColIndex)
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Name", EigenschaftsName)

                ColIndex += 1
                Dim IDNr As String = ""
                ' Column B may be empty. Only DBNull becomes an empty string; any other cell must
                ' be text, or GetString throws.
                If reader.GetValue(ColIndex) IsNot DBNull.Value Then IDNr = reader.GetString(ColIndex)
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "ID_Nr", IDNr)

                ColIndex += 1
                Dim strMETA As String = reader.GetString(ColIndex)
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Bezeichnung", strMETA)

                ColIndex += 1
                Dim ja_nein As Boolean = s2b(reader.GetValue(ColIndex))
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Ja_Nein", ja_nein)

                ' Displayed rows whose name starts with 'import', in any case, add their
                ' Bezeichnung as an NVarChar field of size 255 for the Import table. A Bezeichnung
                ' already collected is added only once.
                If ja_nein Then
                    If EigenschaftsName.ToLower.StartsWith("import") Then
                        If Not EigenschaftenListe.ContainsKey(strMETA) Then EigenschaftenListe.Add(strMETA, New DLM.TableField(strMETA, "", SqlDbType.NVarChar, 255))
                    End If
                End If

                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "UrsprungX", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "UrsprungY", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Breite", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Hoehe", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "MaxZeichen", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "L_Z_R", reader.GetString(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Schriftart", reader.GetString(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Schriftgrad", reader.GetDouble(ColIndex))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Fett", s2b(reader.GetValue(ColIndex)))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Kursiv", s2b(reader.GetValue(ColIndex)))
                ColIndex += 1
                theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Unterstrichen", s2b(reader.GetValue(ColIndex)))
                ColIndex += 1
                ' Swaps the lowest byte and the third byte of the colour number while the middle
                ' byte stays. For example, 255 becomes 255 << 16 = 16711680. A cell that is not
                ' numeric stores 0.
                Try
                    Dim Farbe As Integer = CInt(reader.GetDouble(ColIndex))
                    Dim R As Integer = (Farbe And 255) << 16
                    Dim G As Integer = (Farbe And 65280)
                    Dim B As Integer = (Farbe And 16711680) >> 16
                    Farbe = R Or G Or B
                    theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Farbe", Farbe)
                Catch ex As Exception
                    theDLM.SQLParam(DLM.Tables(DLM.TableName.AttributeConfig), "Farbe", 0)
                End Try
                strCommand = theDLM.CreateInsertCommandText(DLM.Tables(DLM.TableName.AttributeConfig))
                theDLM.SQLExecute(strCommand, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
                RowsWritten += 1
            Catch ex As Exception
                ' Chr(ColIndex + Asc("A")) turns the index into a column letter: a failing height
                ' cell (index 7) on the first data row reports row 2, column H. Reading then
                ' continues with the next row.
                Utils.ExceptionBox(String.Format(trans.late(442, "Zeile {0}, Spalte {1} wurde nicht eingelesen"), RowIndex, Chr(ColIndex + Asc("A"))), ex)
            End Try
        End While
        reader.Close()
        ' The Import table is rebuilt, dropping any earlier one, only when at least one matching
        ' row was found.
        If EigenschaftenListe.Count > 0 Then
            createImportTable(EigenschaftenListe)
        End If

        MsgBox(String.Format(trans.late(443, "{0} Zeilen zur Eigenschaftsbehandlung wurden eingelesen."), RowsWritten), vbOKOnly Or vbInformation, trans.late(444, "Eigenschaftsbehandlung eingelesen"))
    End Sub

    ''' <summary>
    ''' Converts sheet cells to Boolean. Strings are compared in lowercase: 'wahr', 'true', or any
    ''' text starting with 'w' or 't' gives True; 'falsch', 'false', or any text starting with 'f'
    ''' gives False. Boolean values pass through. Every other value, including 'Ja', numbers and
    ''' DBNull, gives False.
    ''' </summary>
    Private Function s2b(ByVal ss As Object) As Boolean
        If TypeOf ss Is String Then
            Dim s As String = CType(ss, String)
            If s.ToLower = "wahr" Then Return True
            If s.ToLower = "falsch" Then Return False
            If s.ToLower = "true" Then Return True
            If s.ToLower = "false" Then Return False
            If s.ToLower.StartsWith("w") Then Return True
            If s.ToLower.StartsWith("f") Then Return False
            If s.ToLower.StartsWith("t") Then Return True
        End If
        If TypeOf ss Is Boolean Then Return CBool(ss)
        Return False
    End Function

    Private Sub ButtonEigenschaftenExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonEigenschaftenExport.Click
        SaveFileDialog1.Reset()
        SaveFileDialog1.Filter = trans.late(431, "Alle Excel-Dateien") + " (*.xls)|*.xls"
        SaveFileDialog1.FileName = "Properties.xls"
        SaveFileDialog1.Title = trans.late(439, "Excel-Datei der Eigenschaften auswählen")
        If SaveFileDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim strFileName As String = SaveFileDialog1.FileName
        Me.Cursor = Cursors.WaitCursor
        Try
            Try
                WriteEigenschaftenExcel(strFileName)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(445, "Unerwarteter Ausnahemfehler beim Schreiben der Eigenschaften."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes the attribute configuration back in the column order the import reads, under the
    ''' workbook headers Name, Art, Meta, Anzeigen and so on. Several headers differ from the SQL
    ''' names: Art holds ID_Nr, Meta holds Bezeichnung, Höhe holds Hoehe, AnzahlZeichen holds
    ''' MaxZeichen and Bündigkeit holds L_Z_R.
    ''' </summary>
    Private Sub WriteEigenschaftenExcel(ByVal FNameEigenschaften As String)
        Dim Index As New Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)
        Fields.Clear()
        Fields.Add("Name", "char(255)")
        Fields.Add("Art", "char(255)")
        Fields.Add("Meta", "char(255)")
        Fields.Add("Anzeigen", "char(255)")
        Fields.Add("UrsprungX", "Double")
        Fields.Add("UrsprungY", "Double")
        Fields.Add("Breite", "Double")
        Fields.Add("Höhe", "Double")
        Fields.Add("AnzahlZeichen", "Double")
        Fields.Add("Bündigkeit", "char(255)")
        Fields.Add("Schriftart", "char(255)")
        Fields.Add("Schriftgrad", "Double")
        Fields.Add("Fett", "char(255)")
        Fields.Add("Kursiv", "char(255)")
        Fields.Add("Unterstrichen", "char(255)")
        Fields.Add("Farbe", "Double")

        Dim Values As New Dictionary(Of String, String)
        Dim Xlsxls As SXLS = XLSCreateOpen(FNameEigenschaften, Fields)
        Try
            Dim CmdTxt As String = "SELECT * FROM " & DLM.Tables(DLM.TableName.AttributeConfig).Name
            Dim dr As SqlClient.SqlDataReader = CType(theDLM.SQLExecute(CmdTxt, DLM.DBCmd.ReaderWithConnection, "DLM_SE", Nothing), SqlClient.SqlDataReader)

            With dr
                Try
                    While .Read
                        Dim Name As String = .Item("Name").ToString
                        If Name IsNot Nothing Then
                            Index.Clear()
                            ' Name plus Bezeichnung form the sheet key, so database rows that
                            ' share both end up in one sheet row.
                            Index.Add("Name", Name)
                            Index.Add("Meta", .Item("Bezeichnung").ToString)
                            Values.Clear()
                            Values.Add("Name", Name)
                            Values.Add("Art", .Item("ID_Nr").ToString)
                            Values.Add("Meta", .Item("Bezeichnung").ToString)
                            ' The flag columns are written with ToString. A Boolean value gives
                            ' 'True' or 'False', which s2b reads back on import.
                            Values.Add("Anzeigen", .Item("Ja_Nein").ToString)
                            Values.Add("UrsprungX", CDbl(.Item("UrsprungX")).ToString)
                            Values.Add("UrsprungY", CDbl(.Item("UrsprungY")).ToString)
                            Values.Add("Breite", CDbl(.Item("Breite")).ToString)
                            Values.Add("Höhe", CDbl(.Item("Hoehe")).ToString)
                            Values.Add("AnzahlZeichen", CDbl(.Item("MaxZeichen")).ToString)
                            Values.Add("Bündigkeit", .Item("L_Z_R").ToString)
                            Values.Add("Schriftart", .Item("Schriftart").ToString)
                            Values.Add("Schriftgrad", CDbl(.Item("Schriftgrad")).ToString)
                            Values.Add("Fett", .Item("Fett").ToString)
                            Values.Add("Kursiv", .Item("Kursiv").ToString)
                            Values.Add("Unterstrichen", .Item("Unterstrichen").ToString)

                            ' Applies the same byte swap as the import. The swap is its own
                            ' inverse, so a stored 16711680 is written back as 255, the number the
                            ' sheet held.
                            Dim Farbe As Integer = CInt(.Item("Farbe"))
                            Dim R As Integer = (Farbe And 255) << 16
                            Dim G As Integer = (Farbe And 65280)
                            Dim B As Integer = (Farbe And 16711680) >> 16
                            Farbe = B Or G Or R
                            Values.Add("Farbe", Farbe.ToString)
                            Xlsxls = XLSWrite(Xlsxls, Index, Fields, Values)
                        Else
                            Throw New Exception
                        End If
                    End While
                Finally
                    .Close()
                    theDLM.SQLExecute("", DLM.DBCmd.cClose, "DLM_SE", Nothing)
                End Try
            End With

        Finally
            XLSClose(Xlsxls)
        End Try
    End Sub

    ''' <summary>
    ''' Set by the import button and the export button just before they open the shared category
    ''' menu. Each menu item reads it to choose between import and export for its category type.
    ''' </summary>
    Private _einlesenKat As Boolean

    ''' <summary>
    ''' The three menu handlers differ only in the KatType they pass on.
    ''' </summary>
    Private Sub MenuItemBaugruppen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemBaugruppen.Click
        If Me._einlesenKat Then
            einlesenKategorisierung(Configuration.KatType.Baugruppe)
        Else
            exportierenKategorisierung(Configuration.KatType.Baugruppe)
        End If
    End Sub

    Private Sub MenuItemBauteile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemBauteile.Click
        If Me._einlesenKat Then
            einlesenKategorisierung(Configuration.KatType.Bauteil)
        Else
            exportierenKategorisierung(Configuration.KatType.Bauteil)
        End If
    End Sub

    Private Sub MenuItemZeichnungen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemZeichnungen.Click
        If Me._einlesenKat Then
            einlesenKategorisierung(Configuration.KatType.Zeichnung)
        Else
            exportierenKategorisierung(Configuration.KatType.Zeichnung)
        End If
    End Sub

    Private Sub btnEinlesenKat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEinlesenKat.Click
        Me._einlesenKat = True
        ' The menu opens directly below the button, at x 0 and y equal to the button's height,
        ' relative to the button.
        Me.ContextMenuKategorie.Show(Me.btnEinlesenKat, New System.Drawing.Point(0, Me.btnEinlesenKat.Height))
    End Sub

    ''' <summary>
    ''' Each category type has its own suggested file name. Any other KatType returns before a
    ''' dialog is shown.
    ''' </summary>
    Private Sub einlesenKategorisierung(ByVal iKatGruppe As Configuration.KatType)
        Dim strExcelfilename As String
        Select Case iKatGruppe
            Case Configuration.KatType.Bauteil
                strExcelfilename = "Kategorien_Bauteile.xls"
            Case Configuration.KatType.Baugruppe
                strExcelfilename = "Kategorien_Baugruppen.xls"
            Case Configuration.KatType.Zeichnung
                strExcelfilename = "Kategorien_Zeichnungen.xls"
            Case Else
                Return
        End Select

        With OpenFileDialog
            .Reset()
            .FileName = strExcelfilename
            .Filter = trans.late(446, "Excel-Tabelle Kategorien") + " (Kategorien_*.xls)|Kategorien_*.xls"
            .Multiselect = False
            .Title = trans.late(447, "Excel-Tabelle mit Kategorienschema auswählen")
            If .ShowDialog <> DialogResult.OK Then Exit Sub
        End With

        Try
            Me.Cursor = Cursors.WaitCursor
            Try
                ReadKategorienExcel(OpenFileDialog.FileName, iKatGruppe)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(449, "Fehler beim Einlesen der Kategorien."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' After the user confirms, the table for that category type is emptied, and the first
    ''' worksheet is read as a tree. Columns A to E hold the five levels, one name per cell, and the
    ''' columns from F on hold one alias per Hauptwert value.
    ''' </summary>
    Private Sub ReadKategorienExcel(ByVal strfilename As String, ByVal iKatGruppe As Configuration.KatType)

        If MsgBox(trans.late(450, "Sofern ein Kategorisierungsschema bereits in der Datenbank eingetragen ist, wird dieses überschrieben! Möchten Sie fortfahren?"), _
        MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, _
        trans.late(451, "Vorhandene Einträge überschreiben?")) = MsgBoxResult.No Then
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Try
            DeleteAllKat(iKatGruppe)


            Dim reader As System.Data.OleDb.OleDbDataReader = Nothing
            Try
                reader = XLSReadOpen(strfilename, "")
                ' exceldatavalues holds the running number for each level, with -1 meaning the
                ' level is not in use. exceldatavaluesNEW holds the previous row's texts so that
                ' changes can be spotted.
                Dim exceldatavalues As Integer() = {-1, -1, -1, -1, -1}
                Dim exceldatavaluesOLD As String() = {"", "", "", "", ""}
                Dim exceldatavaluesNEW As String() = {"", "", "", "", ""}

                Dim i As Integer

                While reader.Read
                    i = 0
                    Try
                        Do
                            Dim val As Object = reader.GetValue(i)
                            If val Is DBNull.Value Then
                                exceldatavaluesOLD(i) = ""
                            Else
                                exceldatavaluesOLD(i) = Trim(CStr(val))
                            End If
                            i += 1
                        Loop While i <> 5

                        Dim hwcount As Integer = System.Enum.GetValues(GetType(DLM.Hauptwert)).Length

                        Dim Aliase As String() = New String(hwcount - 1) {}

                        ' An alias column missing from the sheet makes GetValue throw, which is
                        ' treated like an empty cell, so sheets with fewer columns still import.
                        For i = 5 To 5 + hwcount - 1
                            Dim val As Object
                            Try
                                val = reader.GetValue(i)
                            Catch
                                val = DBNull.Value
                            End Try

                            If val IsNot DBNull.Value Then
                                Aliase(i - 5) = Trim(CStr(val))
                            End If
                        Next i

                        ' A level whose text differs from the previous row gets the next number,
                        ' and all deeper levels reset to -1. Then one line is inserted with the
                        ' current five numbers. Example: the rows (Motor), (Motor, Welle), (Motor,
                        ' Lager), (Getriebe, Rad) insert Motor as 0,-1, Welle as 0,0, Lager as
                        ' 0,1, Getriebe as 1,-1 and Rad as 1,0.
                        For i = 0 To 4
                            ' Empty cells insert nothing. But because the stored previous text
                            ' then becomes empty, the next non-empty cell in that column always
                            ' counts as new. This is how a sparse layout with one name per row is
                            ' read.
                            If exceldatavaluesOLD(i).Length > 0 Then
                                Dim colindex As Integer
                                If exceldatavaluesOLD(i) <> exceldatavaluesNEW(i) Then
                                    exceldatavalues(i) += 1
                                    For colindex = i + 1 To 4
                                        exceldatavalues(colindex) = -1
                                    Next colindex

                                    ' Every line inserted for one row gets that row's aliases, so
                                    ' a row that opens two levels gives both lines the same
                                    ' aliases.
                                    AddLineKat(iKatGruppe, exceldatavalues(0), exceldatavalues(1), exceldatavalues(2), exceldatavalues(3), exceldatavalues(4), exceldatavaluesOLD(i), Aliase)
                                End If
                            End If
                        Next i
                        For i = 0 To 4
                            exceldatavaluesNEW(i) = exceldatavaluesOLD(i)
                        Next i

                    Catch ex As Exception
                        ' The first faulty row ends the import. Lines inserted before it stay in
                        ' the table, and Finally closes the reader.
                        ExceptionBoxForm.Display(trans.late(452, "Fehler beim Eintrag der Kategorien."), ex)
                        Return
                    End Try
                End While
                reader.Close()

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, trans.late(15, "Fehler"))
            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try
            If iKatGruppe = Configuration.KatType.Baugruppe Then
                MsgBox(trans.late(453, "Das Kategorienschema für Baugruppen wurde in die Tabelle eingelesen."), vbInformation, trans.late(454, "Einlesen Kategorienschema Baugruppen"))
            ElseIf iKatGruppe = Configuration.KatType.Bauteil Then
                MsgBox(trans.late(455, "Das Kategorienschema für Bauteile wurde in die Tabelle eingelesen."), vbInformation, trans.late(456, "Einlesen Kategorienschema Bauteile"))
            Else
                MsgBox(trans.late(457, "Das Kategorienschema für Zeichnungen wurde in die Tabelle eingelesen."), vbInformation, trans.late(458, "Einlesen Kategorienschema Zeichnungen"))
            End If

        Catch ex As Exception
            Utils.ExceptionBox(trans.late(449, "Fehler beim Einlesen der Kategorien."), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a category type to its table description; any other value returns Nothing.
    ''' </summary>
    Private Function KatTable(ByVal KatGruppe As FastFinderCommons.Configuration.KatType) As FastFinderCommons.DLM.TableSpec
        Select Case KatGruppe
            Case Configuration.KatType.Baugruppe
                Return DLM.Tables(DLM.TableName.KategorieBaugruppen)
            Case Configuration.KatType.Bauteil
                Return DLM.Tables(DLM.TableName.KategorieBauteile)
            Case Configuration.KatType.Zeichnung
                Return DLM.Tables(DLM.TableName.KategorieZeichnungen)
        End Select
        Return Nothing
    End Function

    Private Sub DeleteAllKat(ByVal iKatGruppe As Configuration.KatType)
        ' TRUNCATE removes every row of that table in one statement.
        theDLM.SQLExecute("TRUNCATE TABLE " & KatTable(iKatGruppe).Name, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    ''' <summary>
    ''' Inserts one category line: the five level numbers, the name cut to 63 characters, and one
    ''' alias column per Hauptwert value, each cut to 123 characters or DBNull when absent. Aliase
    ''' must hold exactly one entry per Hauptwert value, in enum order, as ReadKategorienExcel
    ''' builds it.
    ''' </summary>
    Private Sub AddLineKat(ByVal KatGruppe As Configuration.KatType, ByVal intKatA As Integer, ByVal intKatB As Integer, ByVal intKatC As Integer, ByVal intKatD As Integer, ByVal intKatE As Integer, ByVal strBezeichnung As String, ByVal Aliase As String())
        Dim hwcount As Integer = System.Enum.GetValues(GetType(DLM.Hauptwert)).Length
        Debug.Assert(hwcount = Aliase.Length)

        Dim qv As String = ""
        Dim qp As String = ""
        For Each hw As DLM.Hauptwert In System.Enum.GetValues(GetType(DLM.Hauptwert))
            qv &= ", " & DLM.HauptwertDescrColumn(hw)
            qp &= ", @" & DLM.HauptwertDescrColumn(hw)
        Next

        ' Each SQLParam call registers a value under its column name. CreateInsertCommandText
        ' below turns the registered set into the insert statement.
        theDLM.SQLParam(KatTable(KatGruppe), DLM.KategorieColumn(DLM.Kategorie.KatA), intKatA)
        theDLM.SQLParam(KatTable(KatGruppe), DLM.KategorieColumn(DLM.Kategorie.KatB), intKatB)
        theDLM.SQLParam(KatTable(KatGruppe), DLM.KategorieColumn(DLM.Kategorie.KatC), intKatC)
        theDLM.SQLParam(KatTable(KatGruppe), DLM.KategorieColumn(DLM.Kategorie.KatD), intKatD)
        theDLM.SQLParam(KatTable(KatGruppe), DLM.KategorieColumn(DLM.Kategorie.KatE), intKatE)
        theDLM.SQLParam(KatTable(KatGruppe), "Bezeichnung", Strings.Left(strBezeichnung, 63))

        Dim nr As Integer = 0
        For Each hw As DLM.Hauptwert In System.Enum.GetValues(GetType(DLM.Hauptwert))
            Dim val As Object = DBNull.Value
            If Aliase(nr) IsNot Nothing Then
                val = Strings.Left(Aliase(nr), 123)
            End If
            theDLM.SQLParam(KatTable(KatGruppe), DLM.HauptwertDescrColumn(hw), val)
            nr += 1
        Next

        Dim strCommand As String = theDLM.CreateInsertCommandText(KatTable(KatGruppe))
        theDLM.SQLExecute(strCommand, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    ' 1. Button: Kategorisierung Export
    Private Sub ButtonKategorisierungExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSpeichernKat.Click
        Me._einlesenKat = False
        Me.ContextMenuKategorie.Show(Me.btnSpeichernKat, New System.Drawing.Point(0, Me.btnSpeichernKat.Height))
    End Sub

    ''' <summary>
    ''' Uses the same suggested names as the import. An unknown type leaves the name empty but still
    ''' shows the dialog.
    ''' </summary>
    Private Sub exportierenKategorisierung(ByVal iKatGruppe As Configuration.KatType)
        Dim strExcelfilename As String = ""
        Select Case iKatGruppe
            Case Configuration.KatType.Baugruppe
                strExcelfilename = "Kategorien_Baugruppen.xls"
            Case Configuration.KatType.Zeichnung
                strExcelfilename = "Kategorien_Zeichnungen.xls"
            Case Configuration.KatType.Bauteil
                strExcelfilename = "Kategorien_Bauteile.xls"
        End Select
        SaveFileDialog1.Reset()
        SaveFileDialog1.Filter = trans.late(446, "Excel-Tabelle Kategorien") + " (Kategorien_*.xls)|Kategorien_*.xls"
        SaveFileDialog1.FileName = strExcelfilename
        SaveFileDialog1.Title = trans.late(447, "Excel-Tabelle mit Kategorienschema auswählen")
        If SaveFileDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim strfilename As String = SaveFileDialog1.FileName
        Try
            Me.Cursor = Cursors.WaitCursor
            Try
                WriteKategorisierungExportExcel(strfilename, iKatGruppe)
            Catch ex As Exception
                Utils.ExceptionBox(trans.late(459, "Fehler beim Export der Kategorien."), ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes a category table in the sparse layout the import reads: rows are ordered by the five
    ''' level numbers, and each row carries its name in the column of its deepest used level.
    ''' </summary>
    Private Sub WriteKategorisierungExportExcel(ByVal FNameKategorie As String, ByVal iKatGruppe As Configuration.KatType)
        Dim Index As New Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)
        Fields.Clear()
        Fields.Add("Kat_A", "char(255)")
        Fields.Add("Kat_B", "char(255)")
        Fields.Add("Kat_C", "char(255)")
        Fields.Add("Kat_D", "char(255)")
        Fields.Add("Kat_E", "char(255)")
        Fields.Add("Alias_a", "char(255)")
        Fields.Add("Alias_b", "char(255)")
        Fields.Add("Alias_c", "char(255)")
        Fields.Add("Alias_d", "char(255)")
        Fields.Add("Alias_e", "char(255)")
        Fields.Add("Alias_f", "char(255)")
        Fields.Add("Alias_g", "char(255)")

        Dim Values As New Dictionary(Of String, String)
        Dim Xlsxls As SXLS = XLSCreateOpen(FNameKategorie, Fields)
        Try
            ' Sorting by the numbers puts every parent before its children, because an unused
            ' level is -1, lower than any real number; for example, 0,-1 comes before 0,0.
            Dim CmdTxt As String = "SELECT * FROM " & KatTable(iKatGruppe).Name & _
                String.Format(" ORDER BY [{0}], [{1}], [{2}], [{3}], [{4}]", _
                DLM.KategorieColumn(DLM.Kategorie.KatA), _
                DLM.KategorieColumn(DLM.Kategorie.KatB), _
                DLM.KategorieColumn(DLM.Kategorie.KatC), _
                DLM.KategorieColumn(DLM.Kategorie.KatD), _
                DLM.KategorieColumn(DLM.Kategorie.KatE))
            Dim dr As SqlClient.SqlDataReader = CType(theDLM.SQLExecute(CmdTxt, DLM.DBCmd.ReaderWithConnection, "DLM_SE", Nothing), SqlClient.SqlDataReader)

            With dr
                Try
                    While .Read
                        Dim Kat_A As Integer = CInt(.Item(DLM.KategorieColumn(DLM.Kategorie.KatA)))
                        Dim Kat_B As Integer = CInt(.Item(DLM.KategorieColumn(DLM.Kategorie.KatB)))
                        Dim Kat_C As Integer = CInt(.Item(DLM.KategorieColumn(DLM.Kategorie.KatC)))
                        Dim Kat_D As Integer = CInt(.Item(DLM.KategorieColumn(DLM.Kategorie.KatD)))
                        Dim Kat_E As Integer = CInt(.Item(DLM.KategorieColumn(DLM.Kategorie.KatE)))
                        Dim Bezeichnung As String = .Item("Bezeichnung").ToString
                        If Bezeichnung IsNot Nothing Then
                            Dim KAX(4) As Integer
                            KAX(0) = -1
                            KAX(1) = -1
                            KAX(2) = -1
                            KAX(3) = -1
                            KAX(4) = -1
                            Dim K() As Integer = KAX
                            K(0) = Kat_A
                            K(1) = Kat_B
                            K(2) = Kat_C
                            K(3) = Kat_D
                            K(4) = Kat_E

                            Dim nr As Integer = 4
                            Dim cellbez(4) As String
                            cellbez(0) = ""
                            cellbez(1) = ""
                            cellbez(2) = ""
                            cellbez(3) = ""
                            cellbez(4) = ""
                            Dim CB() As String = cellbez

                            ' Walks from level E back to A and places the name at the first level
                            ' whose number is not -1. Example: numbers 0,1,-1,-1,-1 with the name
                            ' Lager fill only Kat_B, and re-importing that sheet gives 0,1 again.
                            Do
                                If K(nr) > -1 Then
                                    CB(nr) = Bezeichnung
                                    Exit Do
                                End If
                                nr -= 1
                            Loop Until nr < 0
                            ' The five cells are the key, so two lines that produce identical
                            ' cells share one sheet row, and the later one overwrites the earlier.
                            Index.Clear()
                            Index.Add("Kat_A", CB(0))
                            Index.Add("Kat_B", CB(1))
                            Index.Add("Kat_C", CB(2))
                            Index.Add("Kat_D", CB(3))
                            Index.Add("Kat_E", CB(4))
                            Values.Clear()
                            Values.Add("Kat_A", CB(0))
                            Values.Add("Kat_B", CB(1))
                            Values.Add("Kat_C", CB(2))
                            Values.Add("Kat_D", CB(3))
                            Values.Add("Kat_E", CB(4))
                            ' Alias_a to Alias_g take the columns that DLM.DFN returns for seven
                            ' consecutive arguments.
                            Values.Add("Alias_a", .Item(DLM.DFN(69)).ToString)
                            Values.Add("Alias_b", .Item(DLM.DFN(70)).ToString)
                            Values.Add("Alias_c", .Item(DLM.DFN(71)).ToString)
                            Values.Add("Alias_d", .Item(DLM.DFN(72)).ToString)
                            Values.Add("Alias_e", .Item(DLM.DFN(73)).ToString)
                            Values.Add("Alias_f", .Item(DLM.DFN(74)).ToString)
                            Values.Add("Alias_g", .Item(DLM.DFN(75)).ToString)
                            Xlsxls = XLSWrite(Xlsxls, Index, Fields, Values)
                        Else
                            Throw New Exception
                        End If
                    End While
                Finally
                    .Close()
                    theDLM.SQLExecute("", DLM.DBCmd.cClose, "DLM_SE", Nothing)
                End Try
            End With

        Finally
            XLSClose(Xlsxls)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a table description named Import from the collected fields and hands it to
    ''' CreateTable, which replaces any existing table of that name.
    ''' </summary>
    Private Sub createImportTable(ByVal ListOfFields As Dictionary(Of String, DLM.FieldSpec))
        Dim ieFelder As New List(Of FastFinderCommons.DLM.FieldSpec)(ListOfFields.Values)

        Dim TS As New DLM.TableSpec("Import", ieFelder, Nothing, Nothing, True, True)

        CreateTable(TS)
    End Sub

    ''' <summary>
    ''' Probes with a count query. If the query runs, the table exists, since any count, including
    ''' 0, is &gt;= 0. Any error, such as an unknown table name, returns False.
    ''' </summary>
    Private Function existsTable(ByVal name As String) As Boolean
        Try
            Dim cmdt As String = String.Format("SELECT count(*) FROM {0}", name)
            Dim n As Integer = CInt(theDLM.SQLExecute(cmdt, DLM.DBCmd.Scalar, "DLM_SE", Nothing))
            Return n >= 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops the table only if the probe finds it; errors during the drop are ignored.
    ''' </summary>
    Private Sub DeleteTable(ByVal Name As String)
        Try
            If existsTable(Name) Then
                Dim DestroyTable As String = String.Format("DROP TABLE {0}", Name)
                theDLM.SQLExecute(DestroyTable, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Create a new Table, replacing an existing one.
    Private Sub CreateTable(ByVal TS As DLM.TableSpec)
        ' The old table is dropped first, so its data is lost whenever this runs.
        DeleteTable(TS.Name)
        Dim cmdtxt As String = String.Format("CREATE TABLE {0} (", TS.Name)
        Dim isFirst As Boolean = True
        ' Create Fields
        For Each fs As DLM.FieldSpec In TS.Fields
            If Not TypeOf fs Is DLM.AdditionalField Then
                If Not isFirst Then cmdtxt &= ", "
                isFirst = False
                ' Column names are put in brackets with any "]" doubled, so 'a]b' becomes [a]]b].
                ' AdditionalField entries get no column. Example: fields Werkstoff and Farbe give
                ' CREATE TABLE Import ([Werkstoff] <type>, [Farbe] <type>).
                cmdtxt &= "[" & fs.Name.Replace("]", "]]") & "] " & fs.TypeSpec
            End If
        Next fs

        ' MoreArgs goes inside the parentheses after the columns. AlterAdd runs afterwards as a
        ' separate ALTER TABLE ADD statement.
        If TS.MoreArgs IsNot Nothing Then
            cmdtxt &= " " & TS.MoreArgs
        End If
        cmdtxt &= ")"

        theDLM.SQLExecute(cmdtxt, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)

        If TS.AlterAdd IsNot Nothing Then
            cmdtxt = String.Format("ALTER TABLE {0} ADD {1}", TS.Name, TS.AlterAdd)
            theDLM.SQLExecute(cmdtxt, DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
        End If

    End Sub

    ' opens a XLS file for reading.
    ' first table will be ready, if Tablename is = ""
    Private Function XLSReadOpen(ByVal FileName As String, Optional ByVal Tablename As String = "") As System.Data.OleDb.OleDbDataReader
        ' Reading uses HDR=YES, so the first sheet row supplies the column names and is not
        ' returned as data.
        Dim ConnectionString As String = XLSConnectionString(FileName, True)

        Dim objConn As New OleDb.OleDbConnection(ConnectionString)
        ' Connect to the Database
        objConn.Open()

        ' Without a name, the first entry of the provider's table list is used. No sheet, or an
        ' error, closes the connection and returns Nothing.
        If Tablename.Length = 0 Then
            Try
                Dim dt As DataTable = objConn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, _
                                New Object() {Nothing, Nothing, Nothing, "TABLE"})


                If dt.Rows.Count > 0 Then
                    Tablename = CStr(dt.Rows(0).Item("TABLE_NAME"))
                Else
                    objConn.Close()
                    Return Nothing
                End If

            Catch ex As Exception
                objConn.Close()
                Return Nothing
            End Try
        End If

        ' Quotes around sheet names are removed and a trailing "$" is added, because worksheets
        ' are addressed that way; for example, Tabelle1 becomes [Tabelle1$].
        Tablename = Tablename.Replace("'", "")
        If Not Tablename.EndsWith("$") Then Tablename &= "$"

        Dim reader As System.Data.OleDb.OleDbDataReader = Nothing

        Try
            Dim objCmdSelect As OleDb.OleDbCommand
            objCmdSelect = New OleDb.OleDbCommand("Select * From [" & Tablename & "]", objConn)
            ' CloseConnection ties the connection's lifetime to the reader, so callers only close
            ' the reader. Exceptions from the provider lookup or from Open are not caught here and
            ' reach the caller's Try.
            reader = objCmdSelect.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            objConn.Close()
            Return Nothing
        End Try

        Return reader
    End Function

    ' don't forget to XLSClose
    Private Structure SXLS
        ''' <summary>
        ''' SXLS is a Structure, so it is copied on every pass and return. XLSWrite returns an
        ''' updated copy, and callers must assign it back or records_written loses its count.
        ''' </summary>
        Public FileName As String
        Public TableName As String
        Public Verbdg As System.Data.OleDb.OleDbConnection
        Public cmd As System.Data.OleDb.OleDbCommand
        Public records_written As Integer
    End Structure

    ''' <summary>
    ''' Deletes any existing file (errors ignored) and opens it for writing without HDR=YES. If the
    ''' workbook lists no table, it creates one named after the file with the columns and types in
    ''' Items; for example, Blattformat.xls gets CREATE TABLE [Blattformat]([Template] char(255),
    ''' ...).
    ''' </summary>
    Private Function XLSCreateOpen(ByVal FileName As String, ByVal Items As Dictionary(Of String, String)) As SXLS
        Dim xs As SXLS = Nothing
        xs.cmd = Nothing
        xs.Verbdg = Nothing
        xs.TableName = ""
        xs.records_written = 0
        xs.FileName = FileName

        Try
            File.Delete(FileName)
        Catch ex As Exception
        End Try
        Dim ConnectionString As String = XLSConnectionString(FileName, False)

        Dim connection As New OleDb.OleDbConnection(ConnectionString)
        connection.Open()
        ' A connection that is not in the Open state returns the structure with no connection and
        ' no command.
        If connection.State <> ConnectionState.Open Then
            Return xs
        Else
            xs.Verbdg = connection
            xs.cmd = connection.CreateCommand
            If xs.TableName.Length = 0 Then
                Try
                    Dim dt As DataTable = xs.Verbdg.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, _
                                                                        New Object() {Nothing, Nothing, Nothing, "TABLE"})

                    If dt.Rows.Count > 0 Then
                        xs.TableName = dt.Rows.Item(0).Item("TABLE_NAME").ToString
                        If Not xs.TableName.EndsWith("$") Then xs.TableName &= "$"
                    Else

                        xs.TableName = Path.GetFileNameWithoutExtension(FileName)

                        Dim cmdString As String = "CREATE TABLE [" & xs.TableName & "]("
                        Dim isFirst As Boolean = True
                        For Each Field As KeyValuePair(Of String, String) In Items
                            If isFirst Then
                                cmdString &= "[" & Field.Key & "] " & Field.Value
                                isFirst = False
                            Else
                                cmdString &= ", [" & Field.Key & "] " & Field.Value
                            End If
                        Next Field
                        cmdString &= ")"
                        xs.cmd.CommandText = cmdString
                        xs.cmd.ExecuteNonQuery()
                    End If
                Catch excpt As Exception
                    ' Any failure while finding or creating the table is shown in a box, the
                    ' connection is closed, and an empty structure is returned; XLSClose on that
                    ' structure returns False.
                    MsgBox(excpt.Message, MsgBoxStyle.Exclamation)
                    xs.Verbdg.Close()
                    Return Nothing
                End Try
            End If

            If Not xs.TableName.EndsWith("$") Then xs.TableName &= "$"
            ' The name is stored with "$" and wrapped in spaces and brackets, as ' [Blattformat$]
            ' ', so that XLSWrite can append it directly after FROM, INTO or UPDATE.
            xs.TableName = " [" & xs.TableName & "] "
            Return xs
        End If
    End Function

    ''' <summary>
    ''' Inserts or updates one sheet row. A SELECT with the Index columns as "?" conditions decides
    ''' between an INSERT of all Values and an UPDATE of the Values in the matching row. Example:
    ''' Index Template=A4, Blattformat=quer gives SELECT * FROM [Blattformat$] WHERE [Template] = ?
    ''' AND [Blattformat] = ?.
    ''' </summary>
    Private Function XLSWrite(ByVal XLS As SXLS, ByVal Index As Dictionary(Of String, String), ByVal Items As Dictionary(Of String, String), ByVal Values As Dictionary(Of String, String)) As SXLS
        Dim whereString As String = "WHERE ["
        Dim isFirst As Boolean = True
        For Each Item As KeyValuePair(Of String, String) In Index
            If isFirst Then
                whereString &= Item.Key & "] = ?"
                isFirst = False
            Else
                whereString &= " AND [" & Item.Key & "] = ?"
            End If
        Next Item

        Dim CmdTxt As String = "SELECT * FROM" & XLS.TableName & whereString
        XLS.cmd.CommandText = CmdTxt
        XLS.cmd.Parameters.Clear()
        For Each Item As KeyValuePair(Of String, String) In Index
            XLS.cmd.Parameters.AddWithValue("?", Item.Value)
        Next Item
        ' ExecuteScalar returns Nothing when no row matches, which selects the INSERT branch.
        Dim res As Object = XLS.cmd.ExecuteScalar
        XLS.cmd.Parameters.Clear()
        If res Is Nothing Then
            Dim s1 As String = "("
            Dim s2 As String = " VALUES("
            isFirst = True
            For Each Item As KeyValuePair(Of String, String) In Values
                If isFirst Then
                    s1 &= "[" & Item.Key & "]"
                    s2 &= "?"
                    isFirst = False
                Else
                    s1 &= ", [" & Item.Key & "]"
                    s2 &= ", ?"
                End If
                XLS.cmd.Parameters.AddWithValue("?", Item.Value)
            Next
            s1 &= ")"
            s2 &= ")"
            CmdTxt = "INSERT INTO" & XLS.TableName & s1 & s2
            XLS.cmd.CommandText = CmdTxt
        Else
            Dim s As String = "SET "
            isFirst = True
            For Each Item As KeyValuePair(Of String, String) In Values
                If isFirst Then
                    s &= "[" & Item.Key & "] = ? "
                    isFirst = False
                Else
                    s &= ", [" & Item.Key & "] = ? "
                End If
                ' OLE DB binds "?" by position, so the SET values are added first and the key
                ' values after them, in the order the SET and WHERE parts appear in the text.
                XLS.cmd.Parameters.AddWithValue("?", Item.Value)
            Next
            For Each Item As KeyValuePair(Of String, String) In Index
                XLS.cmd.Parameters.AddWithValue("?", Item.Value)
            Next
            CmdTxt = "UPDATE" & XLS.TableName & s & whereString
            XLS.cmd.CommandText = CmdTxt
        End If
        XLS.cmd.ExecuteNonQuery()
        ' Updates and inserts both count toward the total that XLSClose reports.
        XLS.records_written += 1
        Return XLS
    End Function

    ''' <summary>
    ''' Closes the workbook connection and reports records_written with the file and sheet name; the
    ''' count goes into {0} of the first translated piece. Without a connection, Close throws and
    ''' the function returns False with no message.
    ''' </summary>
    Private Function XLSClose(ByVal XLS As SXLS) As Boolean
        Try
            XLS.Verbdg.Close()
            MsgBox(String.Format(trans.late(680, "{0} Zeilen in ") + XLS.FileName + ":" + XLS.TableName + trans.late(681, " wurden geschrieben."), XLS.records_written),
                MsgBoxStyle.Information, Path.GetFileName(XLS.FileName) + trans.late(682, " schreiben."))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Create the Connectionstring for the given XLSFileName.
    ' Check for an OLE.DB provider. Throw excetption if there is none.
    Public Function XLSConnectionString(ByVal XLSFileName As String, Optional ByVal withHeader As Boolean = False) As String
        ' Lists the installed OLE DB providers to debug output and picks the ACE 12.0 or Jet 4.0
        ' provider. When both are installed, the one enumerated last wins. If neither is present,
        ' an exception with a translated message is raised.
        Dim enm As OleDb.OleDbDataReader = OleDb.OleDbEnumerator.GetRootEnumerator
        Dim Provider As String = ""
        Dim prov_OK As Boolean = False

        Debug.WriteLine(Now & ": OLE DB - installed Providers")
        Debug.Indent()
        While enm.Read
            Dim s As String = CType(enm(0), String)
            Debug.WriteLine(Now & ": " & s)
            Select Case s
                Case "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0"
                    Provider = s
                    prov_OK = True
            End Select
        End While
        Debug.Unindent()
        Debug.WriteLine(Now & ": Using : " & Provider)

        If Not prov_OK Then Throw New Exception(trans.late(683, "Es steht kein Excel OLE DB zur Verfügung!"))

        ' Excel 8.0 selects the .xls format. With a header row, the extended properties are quoted
        ' because they contain a semicolon, giving Extended Properties="Excel 8.0;HDR=YES".
        Dim ExcelVersion As String = "Excel 8.0"
        If withHeader Then
            Return "Provider=" & Provider & ";Data Source=" & XLSFileName & ";Extended Properties=""" & ExcelVersion & ";HDR=YES"""
        Else
            Return "Provider=" & Provider & ";Data Source=" & XLSFileName & ";Extended Properties=" & ExcelVersion & ";"
        End If
    End Function

    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' Whatever name is in the box is stored for the next start, even if connecting to it
        ' failed.
        Configuration.SQLServerNameOfRegistry = Me.TextBoxServer.Text
    End Sub

    Private Sub ButtonSchliessen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSchliessen.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Picks a workbook and runs Aufbereitung on it. Any error that escapes is shown in a box, and
    ''' the cursor is restored.
    ''' </summary>
    Private Sub btnAufbereitung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAufbereitung.Click
        With OpenFileDialog
            .Reset()
            .Filter = trans.late(431, "Alle Excel-Dateien") + " (*.xls)|*.xls"
            .FileName = "Aufbereitung.xls"
            .Multiselect = False
            .Title = "Aufbereitung"
            If .ShowDialog <> DialogResult.OK Then Exit Sub
        End With
        Dim fn As String = OpenFileDialog.FileName
        Me.Cursor = Cursors.WaitCursor
        Try
            Aufbereitung(fn)
        Catch ex As Exception
            Utils.ExceptionBox("Fehler: ", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes status, check date and check comment into the document files listed in the first
    ''' worksheet. For each row: B is the file name, C the date (now if unreadable), D the comment,
    ''' H the status text and AA the subfolder; rows naming a .cfg file are skipped. Each file is
    ''' opened, written and closed through SEProperties, and a failure on one file is only logged to
    ''' debug output.
    ''' </summary>
    Private Sub Aufbereitung(ByVal FileName As String)
        Dim SEP As New SEProperties

        Dim reader As OleDb.OleDbDataReader
        Try
            reader = XLSReadOpen(FileName, "")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, trans.late(15, "Fehler"))
            Return
        End Try

        ' The base folder comes from Utils.Verzeichnis, called with the translator of the
        ' SEProperties configuration.
        Dim DatenVerzeichnis As String = Utils.Verzeichnis(SEP.Config.trans, "Datenverzeichnis", False, Nothing, "")
        ' intcount starts at 1 for the header row, so debug messages carry the sheet row number.
        Dim intcount As Integer = 1
        Dim intCount2 As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        While reader.Read
            Try
                intcount += 1
                Dim IEFilename As String = reader.GetString(1)
                Dim mDat As DateTime
                Try
                    mDat = reader.GetDateTime(2)
                Catch ex As Exception
                    mDat = Now
                End Try
                Dim comment As String
                Try
                    comment = reader.GetString(3)
                Catch ex As Exception
                    comment = ""
                End Try

                If Not IEFilename.EndsWith(".cfg") Then
                    Dim fn As String = ""
                    Try
                        fn = reader.GetString(5)
                    Catch ex As Exception
                    End Try
                    Dim status As String = ""
                    Try
                        status = reader.GetString(7)
                    Catch ex As Exception
                    End Try
                    Dim intstatus As Integer
                    ' Status texts map to numbers, ignoring case: empty or 'verfügbar' 0, 'in
                    ' arbeit' 1, 'wird geprüft' 2, 'freigegeben' 3, 'festgeschrieben' 4,
                    ' 'ungültig' 5. Unknown text gives 0 and a debug line.
                    Select Case status.ToLower
                        Case ""
                            intstatus = 0
                        Case "verfügbar"
                            intstatus = 0
                        Case "in arbeit"
                            intstatus = 1
                        Case "wird geprüft"
                            intstatus = 2
                        Case "freigegeben"
                            intstatus = 3
                        Case "festgeschrieben"
                            intstatus = 4
                        Case "ungültig"
                            intstatus = 5
                        Case Else
                            intstatus = 0
                            Debug.WriteLine("Status " + status + " ist nicht implementiert.")
                    End Select

                    Dim pfad As String
                    Try
                        ' Slashes in the subfolder become backslashes, so the base D:\Daten, the
                        ' subfolder proj/a and the file x.dft give D:\Daten\proj\a\x.dft. A
                        ' missing subfolder cell puts the file directly in the base folder.
                        Dim ord As String = reader.GetString(26)
                        ord = ord.Replace("/"c, "\"c)
                        pfad = DatenVerzeichnis + "\" & ord & "\" & IEFilename
                    Catch ex As Exception
                        pfad = DatenVerzeichnis + "\" & IEFilename
                    End Try

                    Try
                        SEP.open(pfad, False)
                        SEP.write(DLM.FieldIDs.Statusmerkmale, intstatus)
                        SEP.write(DLM.FieldIDs.Prüfdatum, mDat)
                        SEP.write(DLM.FieldIDs.Prüfbemerkung, comment)
                        SEP.close()
                    Catch ex As Exception
                        Debug.WriteLine(pfad + ex.Message)
                    End Try
                    intCount2 += 1
                End If

            Catch ex As Exception
                Debug.WriteLine("Zeile: " + CStr(intcount) + ex.Message)
            End Try
        End While
        reader.Close()
        Me.Cursor = Cursors.Default
        MsgBox("Aufbereitet", MsgBoxStyle.Information, "Aufbereitet")
    End Sub
End Class
