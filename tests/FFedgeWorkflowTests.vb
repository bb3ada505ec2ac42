Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports SolidEdgeFramework
Imports Xunit

''' <summary>
''' Commands 10 to 18 of the add-in, each asked for its state and sent through the connection point
''' as the host does. The licence is refused, so the add-in registers no buttons: the commands are
''' sent without them, behind the check.
''' </summary>
Partial Public Class FFedgeTests
    ''' <summary>How the user answers a dialog, by its type; other dialogs are cancelled.</summary>
    Private ReadOnly WfAntworten As New Dictionary(Of Type, Action(Of Form))
    ''' <summary>
    ''' WfAntwort stops the harness timer Uhr and starts this one, and WfSenden swaps them back
    ''' after the command. A dialog therefore gets the registered answers only while the one
    ''' following command runs.
    ''' </summary>
    Private WithEvents WfUhr As New Timer With {.Interval = 200}

    ''' <summary>Sends a command as the host does: OnCommandUpdateUI, then OnCommand; gives the menu text.
    ''' The answers given with WfAntwort end with it.</summary>
    Private Function WfSenden(ByVal id As Integer) As String
        ' The sinks fill these three in OnCommandUpdateUI. The flags are tested for the enabled
        ' bit, and the text is returned as the menu text, read before OnCommand runs.
        Dim flags = 0, text = "", bild = 0
        For Each s In Aufsatz.ConnectionPoint.Sinks
            s.OnCommandUpdateUI(id, flags, text, bild)
        Next
        ' Bit 1 of the flags must be set. Otherwise the command counts as inactive and the test
        ' fails here without sending it.
        Assert.True((flags And 1) <> 0, "Befehl " & id & " ist inaktiv")
        For Each s In Aufsatz.ConnectionPoint.Sinks
            s.OnCommand(id)
        Next
        ' Both statements belong to the single-line If. Uhr is restarted only when WfAntwort had
        ' switched timers, so a send without answers leaves the harness timer untouched.
        If WfUhr.Enabled Then WfUhr.Stop() : Uhr.Start()
        Return text
    End Function

    ''' <summary>The answer of the user to dialogs of type T (instead of the harness's cancelling).</summary>
    Private Sub WfAntwort(Of T As Form)(ByVal aktion As Action(Of T))
        ' The answer is keyed by the exact type T, and a later answer for the same T replaces the
        ' earlier one. The tick looks up f.GetType, so a form derived from T is not matched and
        ' gets closed.
        WfAntworten(GetType(T)) = Sub(f) aktion(CType(f, T))
        ' Uhr is stopped first, so the harness cannot cancel the dialog before WfUhr answers it.
        Uhr.Stop()
        WfUhr.Start()
    End Sub

    Private Sub WfUhr_Tick(sender As Object, e As EventArgs) Handles WfUhr.Tick
        ' ToList snapshots the open forms because answering or closing one changes OpenForms. A
        ' dialog still open at the next tick is handled again and its title added again.
        For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            Dialoge.Add(f.Text)
            ' Registered answers stay for every later dialog of that type. Any other modal form is
            ' simply closed.
            If WfAntworten.ContainsKey(f.GetType) Then WfAntworten(f.GetType)(f) Else f.Close()
        Next
    End Sub

    ''' <summary>A program that writes the name it was started under into the file marke.</summary>
    Private Sub WfProgramm(ByVal pfad As String, ByVal marke As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pfad))
        ' The script writes $0, the path it was invoked under, into marke. A test can then compare
        ' that path with what the command was told to start.
        IO.File.WriteAllText(pfad, "#!/bin/sh" & vbLf & "echo ""$0"" > '" & marke & "'" & vbLf)
        ' Waiting for chmod makes the script executable before the command tries to run it.
        Process.Start(New ProcessStartInfo("chmod", "+x """ & pfad & """") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Private Function WfGestartet(ByVal marke As String) As String
        For i = 1 To 50
            ' The file is polled up to 50 times, 100 ms apart, so about 5 seconds. Empty content
            ' counts as not yet written. On timeout Nothing is returned, which fails the caller's
            ' Assert.Equal.
            If IO.File.Exists(marke) AndAlso IO.File.ReadAllText(marke).Length > 0 Then Return IO.File.ReadAllText(marke).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ZurPruefungGebenSetztPrueferUndDatumUndSchicktDieMail()
        ' The in-process SMTP server listens on loopback at a random port and is disposed when the
        ' test ends. The add-in is pointed at its port below.
        Using smtp = netDumbster.smtp.Configuration.Configure().WithAddress(Net.IPAddress.Loopback).WithRandomPort().Build()
            ' Another user is a reviewer, as FFprep's configuration stores it.
            Dim c As New ConfigClass
            c.Load(Nothing)
            ' This value is keyed by the other user's name, not the current user, so the
            ' PrueferForm lists pruefer1 as a reviewer.
            c.AsInteger(ConfigItem.UserGroup, "pruefer1") = UserGroup.Prueferberechtigte
            c.AsString(ConfigItem.EMail, "pruefer1") = "pruefer1@example.org"
            ' Saving through _Dlm puts the values into the database, where the add-in's own
            ' configuration can find them.
            c.Save(_Dlm)
            FFedge.DB.isDataAvailable(True)
            FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
            FFedge.DB.Config.AsString(ConfigItem.EmailAbsender) = "ffedge@vm.example"
            ' The server is given as host:port, with the random port the SMTP server picked.
            FFedge.DB.Config.AsString(ConfigItem.smtpServer) = "127.0.0.1:" & smtp.Configuration.Port
            Datei("pruef.par", "[PropertySet SummaryInformation]", "Title|2|String|Pruef")
            Dim doc = App.Documents.Open(Pfad("pruef.par"))
            WfAntwort(Of FFedge.PrueferForm)(Sub(f)
                                                 ' Find searches nested controls too. Single fails if
                                                 ' there is not exactly one combo box of that name.
                                                 Dim liste = f.Controls.Find("ComboboxName", True).OfType(Of ComboBox).Single()
                                                 liste.SelectedIndex = liste.Items.IndexOf("pruefer1")
                                                 f.AcceptButton.PerformClick()
                                             End Sub)
            WfAntwort(Of FFedge.E_Mail)(Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = "Senden").PerformClick())
            ' The returned text comes from OnCommandUpdateUI. Both answers were registered before
            ' the send, because the dialogs open inside OnCommand.
            Assert.Equal("Zur Prüfung geben an...", WfSenden(10))
            Assert.Equal(DocumentStatus.igStatusInReview, doc.Status)
            Assert.Equal("pruefer1", doc.Properties.Item("Custom").Item("DLM_geprueftvon").Value)
            ' Only the date is compared, so the time of day stored with the property does not
            ' matter.
            Assert.Equal(Today, CDate(doc.Properties.Item("Custom").Item("DLM_GeprueftAm").Value).Date)
            ' Single also proves that exactly one mail was sent.
            Dim mail = smtp.ReceivedEmail.Single()
            Assert.Equal("pruefer1@example.org", mail.ToAddresses.Single().Address)
            Assert.Equal("Zur Prüfung: pruef.par", mail.Subject)
            ' Disconnecting keeps what another program stored meanwhile for another user.
            c.AsString(ConfigItem.EMail, "pruefer1") = "pruefer1@example.com"
            c.Save(_Dlm)
            ' These items set by this test for the current user are unset in the add-in's
            ' configuration before it disconnects.
            For Each i In {ConfigItem.UserGroup, ConfigItem.EmailAbsender, ConfigItem.smtpServer, ConfigItem.WatchFolder}
                FFedge.DB.Config.Unset(i, Nothing)
            Next
            CType(Addin, ISolidEdgeAddIn).OnDisconnection(SeDisconnectMode.seDisconnectAtQuit)
            ' Reloading reads what the disconnect left in the database.
            c.Load(Nothing)
            Assert.Equal("pruefer1@example.com", c.AsString(ConfigItem.EMail, "pruefer1"))
        End Using
    End Sub

    <Fact>
    Public Sub FreigabeSchreibtStatusPrueferUndDatumInsDokumentUndInDieDatenbank()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 2
        Datei("frei11.par", "[PropertySet SummaryInformation]", "Title|2|String|Frei")
        Dim doc = App.Documents.Open(Pfad("frei11.par"))
        WfAntwort(Of FFedge.FreigabeForm)(Sub(f)
                                              ' Status is set on the form directly, and 3 comes
                                              ' back below as the string "3", both in the document
                                              ' and in the table.
                                              f.Status = 3
                                              f.AcceptButton.PerformClick()
                                          End Sub)
        WfSenden(11)
        Dim props = doc.Properties.Item("Custom")
        Assert.Equal("3", props.Item("DLM_Statusnummer").Value)
        ' The reviewer stored is the current database user, not a name chosen in the dialog.
        Assert.Equal(_Dlm.UserName, props.Item("DLM_geprueftvon").Value)
        Assert.Equal("3", Wert("SELECT Statusnummer FROM " & Tables(0).Name, Pfad("frei11.par")))
        Assert.Equal(Today, CDate(Wert("SELECT GeprueftAm FROM " & Tables(0).Name, Pfad("frei11.par"))).Date)
    End Sub

    <Fact>
    Public Sub RevisionierungSpeichertUnterDemNamenDerNeuenRevisionMitIhrenEigenschaften()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        ' The configured first revision text is A, and the file name below is built from it.
        FFedge.DB.Config.AsString(ConfigItem.TextDerRevision) = "A"
        Datei("rev.par", "[PropertySet SummaryInformation]", "Title|2|String|Rev")
        App.Documents.Open(Pfad("rev.par"))
        WfAntwort(Of FFedge.NewRevisionForm)(Sub(f)
                                                 ' Find searches nested controls, and the first match
                                                 ' gets the revision description.
                                                 f.Controls.Find("tbRevText", True)(0).Text = "Bohrung neu"
                                                 f.ButtonOK.PerformClick()
                                             End Sub)
        WfSenden(12)
        Dim doc = App.ActiveDocument
        ' rev.par with the new revision A is saved as rev-A.par and becomes the active document.
        Assert.Equal(Pfad("rev-A.par"), doc.FullName)
        Assert.Equal("A", doc.Properties.Item("ProjectInformation").Item("Revision").Value)
        Assert.Equal("Bohrung neu", doc.Properties.Item("Custom").Item("DLM_REVISIONSBESCHREIBUNG").Value)
        ' The file on disk, not only the open document, carries the new revision property.
        Assert.Contains("Revision|2|String|A", IO.File.ReadAllText(Pfad("rev-A.par")))
        Assert.Equal("A", Wert("SELECT " & DFN(FieldIDs.RevBez) & " FROM " & Tables(0).Name, Pfad("rev-A.par")))
        Assert.True(Offen(Pfad("rev-A.par")))
        ' A file named only by its revision gets the new revision appended.
        Datei("B.par", "[PropertySet ProjectInformation]", "Revision|2|String|B")
        App.Documents.Open(Pfad("B.par"))
        WfAntwort(Of FFedge.NewRevisionForm)(Sub(f) f.ButtonOK.PerformClick())
        WfSenden(12)
        ' B.par already at revision B gets revision C, and the name becomes B-C.par rather than
        ' C.par.
        Assert.Equal(Pfad("B-C.par"), App.ActiveDocument.FullName)
        ' A released document whose new revision cannot be written is closed; later saves are still stamped.
        Datei("frei.par", "[PropertySet Custom]", "DLM_Statusnummer|2|String|3")
        App.Documents.Open(Pfad("frei.par"))
        WfAntwort(Of FFedge.NewRevisionForm)(Sub(f)
                                                 ' The folder "fehlt" is never created, so writing
                                                 ' the new revision fails.
                                                 f.myPathAndName = Pfad("fehlt/frei-A.par")
                                                 f.ButtonOK.PerformClick()
                                             End Sub)
        WfSenden(12)
        ' Dialoge holds the titles of all dialogs the WfUhr tick saw, including the error shown
        ' for the failed save.
        Assert.Contains("Revisionierung", Dialoge)
        Datei("danach.par", "[Models]", "Stift|7850|0.0001|0.05")
        Dim danach = App.Documents.Open(Pfad("danach.par"))
        danach.Save()
        ' The expected 0.785 is 7850 × 0.0001 from the model line, compared to 6 decimal places.
        ' It shows the add-in still stamps the weight on save.
        Assert.Equal(0.785, CDbl(danach.Properties.Item("Custom").Item("DLM_Gewicht").Value), 6)
    End Sub

    <Fact>
    Public Sub InDbEintragenSchreibtDasDokument()
        Datei("indb.par", "[PropertySet SummaryInformation]", "Title|2|String|InDB")
        App.Documents.Open(Pfad("indb.par"))
        WfSenden(13)
        Assert.Equal("InDB", Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM " & Tables(0).Name, Pfad("indb.par")))
    End Sub

    <Fact>
    Public Sub FFViewerStartetDasKonfigurierteProgramm()
        ' The space in the program path checks that the configured path reaches process start as
        ' one argument.
        WfProgramm(Pfad("mein viewer"), Pfad("viewer.txt"))
        FFedge.DB.Config.AsString(ConfigItem.AppPfadFFviewer) = Pfad("mein viewer")
        WfSenden(14)
        Assert.Equal(Pfad("mein viewer"), WfGestartet(Pfad("viewer.txt")))
    End Sub

    <Fact>
    Public Sub FehlersuchmodusSchaltetDasProtokollEinUndAus()
        ' The first send switches the mode on, and the Trace line below is written while logging.
        WfSenden(15)
        Trace.WriteLine("Probe")
        ' The menu text is read before OnCommand, so it reflects the on state ("ausschalten").
        ' This send then switches logging off and closes the log file.
        Assert.Equal("Fehlersuchmodus ausschalten", WfSenden(15))
        Assert.False(FFEdgeLogFile.CanWrite)
        ' The log file must contain the line traced while the mode was on.
        Assert.Contains("Probe", IO.File.ReadAllText(IO.Path.Combine(System.Windows.Forms.Application.LocalUserAppDataPath, "FFEdgeLog.txt")))
    End Sub

    <Fact>
    Public Sub UeberZeigtBerechtigungDokumenttypUndUeberwachung()
        ' The assert below expects group 3 to be shown as "Benutzergruppe: Administrator".
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 3
        Datei("ueber.par", "[PropertySet SummaryInformation]", "Title|2|String|Ueber")
        App.Documents.Open(Pfad("ueber.par"))
        WfSenden(16)
        ' The About text goes through the dialog title collection. One entry must start with the
        ' title and carry all four facts.
        Assert.Contains(Dialoge, Function(d) d.StartsWith("Über FFedge") AndAlso d.Contains("Benutzergruppe: Administrator") AndAlso
                            d.Contains("darf Kategorisieren!") AndAlso d.Contains("SE - Dokument") AndAlso d.Contains("wird vom Fastfinder überwacht."))
    End Sub

    ''' <summary>
    ''' Mono hands an address to process creation before any URL handler (and here starts none): a
    ''' program under that relative path in the working directory shows what was asked for.
    ''' </summary>
    <Fact>
    Public Sub HilfeOeffnetDieHilfeAdresse()
        Dim alt = Environment.CurrentDirectory
        Try
            ' The relative path resolves against the working directory. It is set to the test
            ' folder, where the script is placed.
            Environment.CurrentDirectory = _Ordner
            ' The script lies at the path the URL names relative to the test folder. Starting the
            ' URL therefore runs it and records the path.
            WfProgramm(Pfad("http:/bralevo.example/index.php/FFEdge?userlang=" & FFedge.DB.trans.Language), Pfad("hilfe.txt"))
            WfSenden(17)
            Assert.Equal(Pfad("http://bralevo.example/index.php/FFEdge?userlang=" & FFedge.DB.trans.Language), WfGestartet(Pfad("hilfe.txt")))
        Finally
            ' Restored in Finally so later tests do not run in the test folder even when this one
            ' fails.
            Environment.CurrentDirectory = alt
        End Try
    End Sub

    <Fact>
    Public Sub AnsichtEinpassenSchaltetDieEinstellungUm()
        ' Starting from False makes the first send switch the setting on. The menu text it returns
        ' still describes the state before that switch.
        FFedge.DB.Config.AsBoolean(ConfigItem.FfEdgeSchriftfeldAutoScale) = False
        Assert.Equal("Ansicht einpassen", WfSenden(18))
        Assert.True(FFedge.DB.Config.AsBoolean(ConfigItem.FfEdgeSchriftfeldAutoScale))
        Assert.Equal("Ansicht nicht einpassen", WfSenden(18))
        Assert.False(FFedge.DB.Config.AsBoolean(ConfigItem.FfEdgeSchriftfeldAutoScale))
    End Sub
End Class
