Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports FFprep
Imports Xunit

''' <summary>
''' The jobs of FFprep's main window, one test each, clicked in the shown window on the SQL Server
''' stand-in. A timer answers the dialogs a job opens (see Mit). The licence is refused, so what lies
''' behind it is tried from behind it.
''' </summary>
Public Class FFprepTests
    Implements IDisposable

    ''' <summary>
    ''' DeclaredOnly limits each lookup to one type. Teil walks the base types itself, so a private
    ''' member of a base class is still found.
    ''' </summary>
    Private Const Bf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
    ''' <summary>
    ''' The registry values are read when the instance is constructed and written back in Dispose.
    ''' </summary>
    Private ReadOnly _OldServer As String = GetRegistryValue("SQLServer")
    Private ReadOnly _OldLanguage As String = GetRegistryValue("Language")
    Private ReadOnly _Server As String
    Private ReadOnly _Dlm As DLM
    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, which Dispose deletes.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "ffprep-" & Guid.NewGuid.ToString("N"))
    ''' <summary>Texts of the message boxes and other dialogs the job showed.</summary>
    Private ReadOnly _Boxen As New List(Of String)

    Public Sub New()
        ' German texts are forced, so the German button and box texts the tests compare against
        ' appear.
        SetRegistryValue("Language", "de")
        _Dlm = TestDatabase.Verbinden()
        ' This machine's name: only such a server name lets the program create DLM_SE.
        _Server = SQLServerNameOfRegistry
        ' The configuration table is emptied, so no setting of an earlier test, such as a watched
        ' folder, carries over.
        _Dlm.SQLExecute("DELETE FROM DLM_Konfiguration")
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The next test starts with a new main window (its Load runs again).
        FFprep.My.MyProject.Forms.FFPrepMain = Nothing
        ' The connection pools are emptied, so no pooled connection to a dropped or recreated
        ' DLM_SE is reused before connecting again.
        SqlConnection.ClearAllPools()
        TestDatabase.Verbinden()
        Directory.Delete(_Dir, True)
        SetRegistryValue("SQLServer", _OldServer)
        SetRegistryValue("Language", _OldLanguage)
    End Sub

    ''' <summary>A member (control, field) of o or of its base classes, private ones included.</summary>
    Private Shared Function Teil(Of T)(ByVal o As Object, ByVal name As String) As T
        ' The search walks from the object's own type upward and checks a property before a field
        ' at each level. With no match anywhere, ty becomes Nothing past Object and the next
        ' GetProperty throws NullReferenceException.
        Dim ty As Type = o.GetType
        Do
            ' A WithEvents field is a property of that name.
            Dim p As PropertyInfo = ty.GetProperty(name, Bf)
            ' CType throws InvalidCastException when the member is not a T.
            If p IsNot Nothing Then Return CType(p.GetValue(o), T)
            Dim f As FieldInfo = ty.GetField(name, Bf)
            If f IsNot Nothing Then Return CType(f.GetValue(o), T)
            ty = ty.BaseType
        Loop
    End Function

    Private Shared Sub Klick(ByVal o As Object, ByVal name As String)
        Dim c As Object = Teil(Of Object)(o, name)
        ' Only menu items and buttons can be clicked. Any other member fails in the Button cast.
        If TypeOf c Is MenuItem Then CType(c, MenuItem).PerformClick() Else CType(c, Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Knopf clicks and returns True, so a formular lambda can click inside an AndAlso expression
    ''' and report the form as handled.
    ''' </summary>
    Private Shared Function Knopf(ByVal o As Object, ByVal name As String) As Boolean
        Klick(o, name)
        Return True
    End Function

    ''' <summary>
    ''' Runs aktion while a timer answers each modal dialog it opens, as a user does: a file or
    ''' folder dialog takes the next of pfade (none left: Cancel), a message box is answered Yes and
    ''' its text kept; any other form goes to formular, or is noted and closed when that returns False.
    ''' </summary>
    Private Sub Mit(ByVal aktion As Action, ByVal formular As Func(Of Form, Boolean), ByVal ParamArray pfade As String())
        ' Paths are taken in the order given, one per file or folder dialog, across every dialog
        ' the action opens.
        Dim offen As New Queue(Of String)(pfade)
        ' A form in the set is skipped on later ticks, so each showing is answered once and not
        ' once every 50 ms.
        Dim gesehen As New HashSet(Of Form)
        ' The WinForms timer ticks on the UI thread. It keeps running inside the modal message
        ' loop of a dialog that aktion opens.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick,
                Sub()
                    ' A common dialog shown again reuses its form.
                    gesehen.RemoveWhere(Function(x) Not x.Visible)
                    ' gesehen.Add inside the filter is true only the first time a form is seen.
                    ' ToList snapshots the forms before any is answered.
                    For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible AndAlso gesehen.Add(x)).ToList
                        ' The form of a common dialog keeps its dialog object in a private owner
                        ' field. For other forms the field is absent and ?. gives Nothing.
                        Dim dlg As Object = f.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
                        ' A file or folder dialog with no paths left is cancelled, which is how a
                        ' test declines a further choice.
                        If (TypeOf dlg Is FileDialog OrElse TypeOf dlg Is FolderBrowserDialog) AndAlso offen.Count = 0 Then
                            f.DialogResult = DialogResult.Cancel
                        ElseIf TypeOf dlg Is FileDialog Then
                            Teil(Of ComboBox)(dlg, "fileNameComboBox").Text = offen.Dequeue
                            ' The click is posted with BeginInvoke, so it runs from the dialog's
                            ' own message loop after this tick returns, with the name already in
                            ' the box.
                            f.BeginInvoke(New Action(AddressOf Teil(Of Button)(dlg, "openSaveButton").PerformClick))
                        ElseIf TypeOf dlg Is FolderBrowserDialog Then
                            CType(dlg, FolderBrowserDialog).SelectedPath = offen.Dequeue
                            f.BeginInvoke(New Action(AddressOf Teil(Of Button)(dlg, "okButton").PerformClick))
                        ElseIf f.GetType.Name = "MessageBoxForm" Then
                            ' The message box text is read from the private field of the message
                            ' box form and kept in _Boxen for the asserts. The box is then
                            ' answered Yes.
                            _Boxen.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                            f.DialogResult = DialogResult.Yes
                        Else
                            ' Posted, so formular works on the dialog from its message loop. When
                            ' formular is missing or returns False, the form's type and control
                            ' texts are recorded and the form is cancelled.
                            f.BeginInvoke(New Action(Sub()
                                                         If formular Is Nothing OrElse Not formular(f) Then
                                                             _Boxen.Add(f.GetType.Name & ": " & String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                                             f.DialogResult = DialogResult.Cancel
                                                         End If
                                                     End Sub))
                        End If
                    Next
                End Sub
            t.Start()
            ' aktion runs on the calling thread. While it blocks in a modal dialog, the timer
            ' answers that dialog. The timer is disposed only after aktion returns.
            aktion()
        End Using
    End Sub

    ''' <summary>The main window the other forms reach through My.Forms, shown (its Load runs).</summary>
    Private Function Hauptfenster(Optional ByVal formular As Func(Of Form, Boolean) = Nothing) As FFPrepMain
        ' The default instance is created on first access. Dispose sets it to Nothing, so each
        ' test gets a new window.
        Dim main As FFPrepMain = FFprep.My.MyProject.Forms.FFPrepMain
        ' The window is shown through Mit, so dialogs raised by its Load, such as the language
        ' question, are answered.
        Mit(AddressOf main.Show, formular)
        Return main
    End Function

    Private Function Wert(ByVal sql As String, Optional ByVal db As String = "DLM_SE") As Object
        ' Scalar gives the first column of the first row, or Nothing when no row matches, as the
        ' Entfernen test relies on.
        Return _Dlm.SQLExecute(sql, DBCmd.Scalar, db, Nothing)
    End Function

    Private Function Konfiguration() As ConfigClass
        ' Its own translation keeps the language of the registry (Load would set it from the table).
        Dim c As New ConfigClass With {.trans = New TranslationClass}
        c.Load("")
        Return c
    End Function

    Private Function Datei(ByVal name As String, ByVal ParamArray zeilen As String()) As String
        Dim p As String = Path.Combine(_Dir, name)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllLines(p, zeilen)
        Return p
    End Function

    <Fact>
    Public Sub StartConnectsAsksTheLanguageAndEnablesTheTasksWithAWatchedFolder()
        ' The program offers the files beside FFprep.exe, the texts are read beside FastFinderCommons.dll
        ' (two folders when the runner copies the assemblies).
        Dim sprachen As String() = {GetType(FFPrepMain), GetType(DLM)}.Select(Function(t) Path.Combine(Path.GetDirectoryName(t.Assembly.Location), "zz.txt")).Distinct.ToArray
        For Each sprache As String In sprachen
            ' The file's one line supplies the text "Umschalten" that the assert below expects on
            ' ButtonDBWechseln.
            File.WriteAllLines(sprache, {"423=Umschalten"})
        Next
        Try
            ' With no language in the registry, starting asks for one. The formular picks zz, the
            ' language of the files just written.
            SetRegistryValue("Language", "")
            Dim main As FFPrepMain = Hauptfenster(Function(f)
                                                      Dim cb As ComboBox = f.Controls.OfType(Of ComboBox).Single
                                                      cb.SelectedItem = "zz"
                                                      f.AcceptButton.PerformClick()
                                                      Return True
                                                  End Function)
            Assert.Equal({_Server, "Umschalten", "Entfernen"}, {Teil(Of TextBox)(main, "TextBoxServer").Text, Teil(Of Button)(main, "ButtonDBWechseln").Text, Teil(Of Button)(main, "ButtonCreateDelete").Text})
            Assert.True(Teil(Of Button)(main, "ButtonConfigure").Enabled)
            ' Without a watched folder in the configuration the tasks stay disabled.
            Assert.False(Teil(Of GroupBox)(main, "GroupBoxTasks").Enabled)
            Dim c As ConfigClass = Konfiguration()
            c.AsString(ConfigItem.WatchedFolderList, "") = _Dir
            c.Save(_Dlm)
            ' The private UseNewServer is invoked again, so the window reloads the configuration
            ' that now names a watched folder.
            GetType(FFPrepMain).GetMethod("UseNewServer", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {_Server})
            Assert.True(Teil(Of GroupBox)(main, "GroupBoxTasks").Enabled)
        Finally
            ' Deleted in Finally, so no other test sees the zz language.
            Array.ForEach(sprachen, AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub WechselnConnectsToTheNameGivenAndClosingKeepsIt()
        SQLServerNameOfRegistry = "127.0.0.1" & _Server.Substring(Environment.MachineName.Length)
        Dim main As FFPrepMain = Hauptfenster()
        Assert.Equal(SQLServerNameOfRegistry, Teil(Of TextBox)(main, "TextBoxServer").Text)
        Mit(Sub() Klick(main, "ButtonDBWechseln"), Function(f)
                                                        f.Controls.OfType(Of TextBox).Single.Text = _Server
                                                        f.AcceptButton.PerformClick()
                                                        Return True
                                                    End Function)
        Assert.Equal(_Server, Teil(Of TextBox)(main, "TextBoxServer").Text)
        ' The registry entry is cleared, so the assert after closing shows that closing wrote the
        ' current server back.
        SetRegistryValue("SQLServer", "")
        Klick(main, "ButtonSchliessen")
        Assert.True(main.IsDisposed)
        Assert.Equal(_Server, SQLServerNameOfRegistry)
    End Sub

    <Fact>
    Public Sub ErstellenCreatesDLM_SEWithItsTablesIndexesRolesAndSchemaVersion()
        ' SINGLE_USER with ROLLBACK IMMEDIATE ends other sessions on DLM_SE, so the DROP is not
        ' blocked by open connections.
        _Dlm.SQLExecute("ALTER DATABASE DLM_SE SET SINGLE_USER WITH ROLLBACK IMMEDIATE", DBCmd.NonQuery, "master", Nothing)
        _Dlm.SQLExecute("DROP DATABASE DLM_SE", DBCmd.NonQuery, "master", Nothing)
        SqlConnection.ClearAllPools()
        ' The database files stay where they are made: the other tests go on using DLM_SE.
        Dim ordner As String = Path.Combine(Path.GetTempPath(), "ffprep-db-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(ordner)
        Dim main As FFPrepMain = Hauptfenster()
        Assert.Equal("Erstellen", Teil(Of Button)(main, "ButtonCreateDelete").Text)
        Mit(Sub() Klick(main, "ButtonCreateDelete"),
            Function(f)
                If Not TypeOf f Is CreateDatabaseForm Then Return False
                ' The folder button opens a folder dialog, and Mit answers it with ordner, the one
                ' path given.
                Klick(f, "ButtonSelectFolder")
                Klick(f, "ButtonNext")
                Klick(f, "ButtonCancel")
                Return True
            End Function, ordner)
        ' An empty _Boxen means no message box and no form other than CreateDatabaseForm appeared.
        Assert.Empty(_Boxen)
        Assert.True(File.Exists(Path.Combine(ordner, "DLM_SE_dat.mdf")))
        ' The unique index IPNMD5 refuses a second row with the same checksum.
        Dim zeile As Action = Sub()
                                  _Dlm.SQLParam(Tables(0), "Id", Guid.NewGuid)
                                  _Dlm.SQLExecute("INSERT INTO DLM_Dokumente (Id, Checksum) VALUES (@Id, 'A1')")
                              End Sub
        zeile()
        ' The second insert with the same checksum must fail with SQL Server error 2601, a
        ' duplicate key in a unique index.
        Assert.Equal(2601, Assert.Throws(Of SqlException)(zeile).Number)
        For Each r As String In Roles
            ' CREATE ROLE failing with 15023, already exists, proves that Erstellen made each
            ' role.
            Assert.Equal(15023, Assert.Throws(Of SqlException)(Sub() _Dlm.SQLExecute("CREATE ROLE " & r)).Number)
        Next
        Assert.Equal(4, Konfiguration().AsInteger(VersionSchema, ""))
        Assert.Equal("Entfernen", Teil(Of Button)(main, "ButtonCreateDelete").Text)
    End Sub

    <Fact>
    Public Sub EntfernenDropsDLM_SEAfterTheQuestionAndEndsTheProgram()
        Dim main As FFPrepMain = Hauptfenster()
        ' With no formular, every form other than a message box is cancelled and recorded. The
        ' question is answered Yes by the timer.
        Mit(Sub() Klick(main, "ButtonCreateDelete"), Nothing)
        ' Two boxes are expected, the question and then the notice that the program ends.
        Assert.Equal(2, _Boxen.Count)
        Assert.Contains("beendet", _Boxen(1))
        Assert.True(main.IsDisposed)
        ' SYSDATABASES has no row once DLM_SE is dropped, so the scalar is Nothing.
        Assert.Null(Wert("SELECT name FROM MASTER.DBO.SYSDATABASES WHERE NAME='DLM_SE'", "master"))
    End Sub

    <Fact>
    Public Sub KonfigurierenSavesWhatEachTabEditsOnOK()
        Dim main As FFPrepMain = Hauptfenster()
        Dim gesehen As New List(Of String)
        ' A list file that another program holds open can't be imported: the list stays as it was.
        Dim gesperrt As New FileStream(Datei("liste.txt", "Lager"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        Mit(Sub() Klick(main, "ButtonConfigure"),
            Function(f)
                gesehen.Add(f.GetType.Name)
                ' Any other form is accepted with OK and counted. The assert below expects only
                ' DNbyPropertiesSetup besides the ConfigForm.
                If Not TypeOf f Is ConfigForm Then f.DialogResult = DialogResult.OK : Return True
                Dim reiter As TabControl = Teil(Of TabControl)(f, "tcConfig")
                For Each liste As String In {"gbWatchFolder", "gbKategorieList"}
                    ' Each list's tab is selected before typing, so its controls are in the shown
                    ' tab page when clicked.
                    reiter.SelectedTab = CType(Teil(Of Control)(f, liste).Parent, TabPage)
                    Teil(Of TextBox)(Teil(Of Object)(f, liste), "TextBox1").Text = "Welle"
                    Klick(Teil(Of Object)(f, liste), "btnAdd")
                Next
                ' The import's file dialog takes liste.txt, the second path passed to Mit. The
                ' locked file makes the import report an error box naming it.
                Klick(Teil(Of Object)(f, "gbKategorieList"), "btnImport")
                Teil(Of CheckBox)(f, "cbST1").Checked = True
                Teil(Of TextBox)(f, "tbST1Name").Text = "Normteile"
                Teil(Of TextBox)(f, "TextBoxTitel").Text = "Benennung"
                Teil(Of TextBox)(f, "tbUserFld01").Text = "Kostenstelle"
                Teil(Of TextBox)(f, "smtpServer").Text = "127.0.0.1"
                Teil(Of TextBox)(f, "tbRevTrennZchn").Text = "-"
                Teil(Of NumericUpDown)(f, "NUPDTextLength").Value = 40
                Teil(Of RadioButton)(f, "rbOlderRevisionsShowDimmed").Checked = True
                Teil(Of CheckBox)(f, "cbUseDateinamenAssi").Checked = True
                reiter.SelectedTab = Teil(Of TabPage)(f, "tpAssi")
                ' PerformClick on the radio button opens DNbyPropertiesSetup, which the formular
                ' accepts with OK.
                Teil(Of RadioButton)(f, "rbProperties").PerformClick()
                Klick(f, "BtnOK")
                Return True
            End Function, _Dir, Path.Combine(_Dir, "liste.txt"))
        ' The lock is released only after Mit returns, when the ConfigForm has already closed.
        gesperrt.Close()
        Assert.Equal({"ConfigForm", "DNbyPropertiesSetup"}, gesehen)
        Assert.Contains(_Boxen, Function(b) b.Contains("liste.txt"))
        Dim c As ConfigClass = Konfiguration()
        ' The expected strings pair one by one with the items listed next. For example, "40" is
        ' the NumericUpDown value saved as RevDescMaxCount.
        Assert.Equal({_Dir, "True", "Normteile", "Welle", "Benennung", "Kostenstelle", "127.0.0.1", "-", "40", "1", "3", "True"},
            {ConfigItem.WatchedFolderList, ConfigItem.KI_ST1, ConfigItem.St1Name, ConfigItem.KategorieListe, ConfigItem.KI_Title, ConfigItem.UserFieldName01,
             ConfigItem.smtpServer, ConfigItem.SERevDelim, ConfigItem.RevDescMaxCount, ConfigItem.KI_DraftUseSE, ConfigItem.KI_DruckMitKriterium,
             ConfigItem.EasyDateiName}.Select(Function(i) c.AsString(i, "")))
        ' With a watched folder the tasks of the main window are open.
        Assert.True(Teil(Of GroupBox)(main, "GroupBoxTasks").Enabled)
    End Sub

    <Fact>
    Public Sub KonfigurierenUsersLoginGroupAndRoleBehindTheRefusedLicence()
        Dim name As String = "ffprep" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' AddUserForm makes the SQL login; a second time the existing login (15025) is taken.
        For i As Integer = 1 To 2
            ' Each round makes a new form on the same name. The second round shows that an
            ' existing login still gives OK.
            Dim a As New AddUserForm With {.UserName = name}
            Dim antwort As DialogResult
            ' The formular clicks Button1 only on an AddUserForm. Knopf's True keeps that form
            ' from being cancelled.
            Mit(Sub() antwort = a.Execute(_Dlm, New ConfigClass), Function(f) TypeOf f Is AddUserForm AndAlso Knopf(f, "Button1"))
            Assert.Equal(DialogResult.OK, antwort)
        Next
        Dim k As ConfigClass = Konfiguration()
        k.AsInteger(ConfigItem.UserGroup, name) = UserGroup.Anwender
        k.Save(_Dlm)
        ' The user's group is set in the dialog; the licence refuses, so OK stays off.
        Dim cf As New ConfigForm
        Dim freigegeben As Boolean = True
        Mit(Sub() cf.Execute(_Dlm),
            Function(f)
                If Not TypeOf f Is ConfigForm Then Return False
                Teil(Of TabControl)(f, "tcConfig").SelectedTab = Teil(Of TabPage)(f, "tpBenutzer")
                Teil(Of ListView)(f, "UserList").Items.Cast(Of ListViewItem).First(Function(x) x.Text = name).Selected = True
                Teil(Of ComboBox)(f, "cbGroup").SelectedIndex = UserGroup.Prueferberechtigte
                ' Or evaluates both buttons, so either one enabled would make freigegeben True.
                freigegeben = Teil(Of Button)(f, "BtnOK").Enabled Or Teil(Of Button)(f, "BtnHinzufuegen").Enabled
                Klick(f, "BtnAbbrechen")
                Return True
            End Function)
        Assert.False(freigegeben)
        Assert.Contains("Keine Lizenz", _Boxen)
        ' Choosing a group in the list records the user as one whose database user must be
        ' updated, even though the dialog was cancelled.
        Assert.Equal({name}, cf.UpdateDatabaseUsers.Cast(Of String))
        ' Behind the refused OK: the database user and its role follow the group. A table that only
        ' the role may read shows the membership (the roles as Erstellen makes them).
        For Each r As String In Roles
            ' A role that already exists throws, and that exception is ignored.
            Try : _Dlm.SQLExecute("CREATE ROLE " & r) : Catch ex As SqlException : End Try
        Next
        Dim probe As String = "Probe_" & name
        _Dlm.SQLExecute("CREATE TABLE " & probe & " (a int)")
        ' Only DLM_SldEdgePruefer may read the probe table, so reading it as the user proves the
        ' role membership.
        _Dlm.SQLExecute("GRANT SELECT ON " & probe & " TO DLM_SldEdgePruefer")
        _Boxen.Clear()
        ' The private UpdateDBUser is invoked directly with the reviewer group, which the refused
        ' OK button would otherwise do.
        Mit(Sub() GetType(ConfigForm).GetMethod("UpdateDBUser", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cf, {name, UserGroup.Prueferberechtigte}), Nothing)
        Assert.Empty(_Boxen)
        ' The login made by AddUserForm is used with its name as password.
        Using con As New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = _Server, .InitialCatalog = "DLM_SE", .UserID = name, .Password = name}.ConnectionString)
            con.Open()
            ' Any missing permission would raise a SqlException. An empty table gives 0.
            Assert.Equal(0, CInt(New SqlCommand("SELECT count(*) FROM " & probe, con).ExecuteScalar))
        End Using
    End Sub

    <Fact>
    Public Sub DokumenteHinzufuegenStoresFilesFamiliesLinksAndPlainDocuments()
        Dim watch As String = Path.Combine(_Dir, "watch")
        Dim welle As String = Datei("watch/welle.par", "[File]", "CreatedVersion|110", "SavedVersion|111", "[PropertySet SummaryInformation]", "Title||String|Welle")
        ' The link line refers to welle.par with the count 2, which the last assert reads from
        ' DLM_AsmLinks.
        Datei("watch/A/lager.asm", "[File]", "FOPStatus|1", "[PropertySet Custom]", "Bemerkung||String|Montage", "DLM_Gewicht||Double|2.5", "[Family]", "Var1", "[Links]", welle & "|0|2")
        Datei("watch/handbuch.pdf", "%PDF")
        Dim platte As String = Datei("aussen/platte.par", "[PropertySet SummaryInformation]", "Title||String|Platte")
        Dim c As ConfigClass = Konfiguration()
        c.AsString(ConfigItem.WatchedFolderList, "") = watch
        ' With other files searched and pdf as a PDF extension, handbuch.pdf is stored as a plain
        ' document.
        c.AsBoolean(ConfigItem.DoSearchOthers, "") = True
        c.AsString(ConfigItem.PDFExtensions, "") = "pdf"
        c.Save(_Dlm)
        Dim main As FFPrepMain = Hauptfenster()
        Dim zahlen As New List(Of String)
        Mit(Sub() Klick(main, "ButtonAddToDB"),
            Function(f)
                ' The error list is closed with Button2, and a selected-files list is counted and
                ' closed.
                If TypeOf f Is AddedFilesErrorsForm Then Klick(f, "Button2") : Return True
                If TypeOf f Is SelectedFilesForm Then zahlen.Add(CStr(Teil(Of ListView)(f, "ListView1").Items.Count)) : f.Close() : Return True
                If Not TypeOf f Is AddToDBForm Then Return False
                ' A file from outside is copied into the watched folder, then the whole tree is chosen,
                ' which holds the copy a second time.
                Klick(f, "MI_SelectSubfolders")
                Klick(f, "MI_SelectSubfolders")
                Klick(f, "btnShowSelectedFiles")
                Klick(f, "ButtonNext")
                ' The assert expects "4/1": four files stored and one failed.
                zahlen.Add(Teil(Of Label)(f, "LabelSuccessFiles").Text & "/" & Teil(Of Label)(f, "LabelFailedFiles").Text)
                Klick(f, "ButtonSeeErrors")
                zahlen.Add(Teil(Of Label)(f, "LabelSelectedFiles").Text)
                Klick(f, "ButtonCancel")
                Return True
            End Function, Path.GetDirectoryName(platte), watch, watch)
        Assert.Single(_Boxen)
        ' The asserts expect 5 files in the selection list, 4 stored and 1 failed, and 1 file in
        ' the error view.
        Assert.Equal({"5", "4/1", "1"}, zahlen)
        ' The outside file is copied, not moved, so both exist afterwards.
        Assert.True(File.Exists(platte) AndAlso File.Exists(Path.Combine(watch, "platte.par")))
        Dim asm As String = Path.Combine(watch, "A", "lager.asm")
        Assert.Equal("Welle", Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM DLM_Dokumente WHERE Checksum = '" & Checksum(welle) & "'"))
        ' A family member is stored under the checksum of the assembly path plus "!Var1". Its
        ' Level0 is A, the subfolder of the assembly.
        Assert.Equal("A", Wert("SELECT Level0 FROM DLM_Dokumente WHERE Checksum = '" & Checksum(asm & "!Var1") & "'"))
        Assert.Equal(2.5, Wert("SELECT " & DFN(FieldIDs.Gewicht) & " FROM DLM_Dokumente WHERE Checksum = '" & Checksum(asm & "!Var1") & "'"))
        ' The PDF gets FopStatus -1.
        Assert.Equal(-1, Wert("SELECT FopStatus FROM DLM_Dokumente WHERE Filename = 'handbuch.pdf'"))
        Assert.Equal("Montage", Wert("SELECT SWert FROM DLM_DokuWerteBen b JOIN DLM_Dokumente d ON d.Id = b.Id WHERE d.Checksum = '" & Checksum(asm) & "'"))
        Assert.Equal(2, Wert("SELECT l.Anzahl FROM DLM_AsmLinks l JOIN DLM_Dokumente d ON d.Id = l.Id WHERE d.Checksum = '" & Checksum(asm) & "' AND l.Checksum = '" & Checksum(welle) & "'"))
    End Sub

    <Fact>
    Public Sub DokumenteEntfernenRemovesMissingChosenAndAllEntries()
        ' The table is emptied, so the counts below cover only the four rows inserted here.
        _Dlm.SQLExecute("DELETE FROM DLM_Dokumente")
        Dim da As String = Datei("da.asm", "")
        ' Four rows are inserted. da.asm exists, da.asm!Var1 is its member, weg.par has no file,
        ' and bleibt.par exists.
        For Each p As String In {da, da & "!Var1", Path.Combine(_Dir, "weg.par"), Datei("bleibt.par", "")}
            _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Id), Guid.NewGuid)
            _Dlm.SQLParam(Tables(0), DFN(FieldIDs.PathAndName), p)
            _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Checksum), Checksum(p))
            _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(Tables(0)))
        Next
        Dim c As ConfigClass = Konfiguration()
        c.AsString(ConfigItem.WatchedFolderList, "") = _Dir
        c.Save(_Dlm)
        Dim main As FFPrepMain = Hauptfenster()
        Dim reste As New List(Of Integer)
        Dim rest As Func(Of Integer) = Function() CInt(Wert("SELECT count(*) FROM DLM_Dokumente"))
        Mit(Sub() Klick(main, "ButtonRemoveFromDB"),
            Function(f)
                If Not TypeOf f Is RemoveFromDBForm Then Return False
                ' Clean-up takes the entry whose file is gone; a chosen .asm takes its members along.
                Klick(f, "rbPurifyDB")
                Klick(f, "ButtonNext")
                ' Clean-up removes only the entry for weg.par, so 3 rows remain.
                reste.Add(rest())
                Klick(f, "ButtonPrevious")
                ' The file selection takes da, the path given to Mit. Removing it takes its member
                ' along and leaves bleibt.par, so 1 row remains.
                Klick(f, "MI_SelectFiles")
                Klick(f, "ButtonNext")
                reste.Add(rest())
                Klick(f, "ButtonPrevious")
                ' Choosing rbCleanDB removes every entry once its question is answered Yes, and
                ' the count drops to 0 without ButtonNext.
                Klick(f, "rbCleanDB")
                reste.Add(rest())
                Klick(f, "ButtonCancel")
                Return True
            End Function, da)
        Assert.Equal({3, 1, 0}, reste)
        ' The last box shown reports one file removed.
        Assert.Contains("1 Dateien erfolgreich entfernt", _Boxen.Last)
    End Sub
End Class
