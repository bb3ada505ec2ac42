Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports SolidEdgeFramework
Imports Xunit

''' <summary>
''' The add-in in the CAD host stand-in, one test per job of its connection and document events
''' (needs the SQL Server stand-in). The licence is refused, so what lies behind it starts there.
''' </summary>
Public Class FFedgeTests
    Implements IDisposable

    ''' <summary>
    ''' Read at construction; Dispose writes it back unconditionally.
    ''' </summary>
    Private ReadOnly _OldServer As String = GetRegistryValue("SQLServer")
    Private ReadOnly _Dlm As DLM
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder, host and
    ''' add-in.
    ''' </summary>
    Private ReadOnly _Ordner As String = IO.Path.Combine(IO.Path.GetTempPath(), "ffedge-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly App As SolidEdgeFramework.Application
    ''' <summary>
    ''' Records the connection point's sinks and the buttons added, checked when connecting and
    ''' disconnecting.
    ''' </summary>
    Private ReadOnly Aufsatz As New AddIn
    Private ReadOnly Addin As New FFedge.Addin
    ''' <summary>Title and text of each dialog the add-in showed (closed like the host's -auto does).</summary>
    Private ReadOnly Dialoge As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread only while messages are pumped, which a modal
    ''' dialog's own loop does; that is how Uhr_Tick reaches dialogs shown in the middle of a call.
    ''' </summary>
    Private WithEvents Uhr As New Timer With {.Interval = 200}

    Public Sub New()
        _Dlm = TestDatabase.Verbinden()
        IO.Directory.CreateDirectory(_Ordner)
        Datei("dummy.par", "")
        ' The only file with the line Vorlage|1000, which later appears in the new in-place part.
        Datei("din part.par", "[Models]", "Vorlage|1000|0.001|0.06")
        App = New SolidEdgeFramework.Application("110.0", _Ordner)
        ' FastFinderCommons.dll does not lie beside the test runner's process image, so the version
        ' check closes the active document: the host has one open.
        App.Documents.Open(Pfad("dummy.par"))
        ' Started before OnConnection, since connecting already opens dialogs.
        Uhr.Start()
        CType(Addin, ISolidEdgeAddIn).OnConnection(App, SeConnectMode.seConnectAtStartup, Aufsatz)
        ' Entering the part environment: the licence is checked (and refused) here.
        Addin.OnConnectToEnvironment("{26618394-09D6-11d1-BA07-080036230602}", App, True)
        ' Set after connecting, and unset again before the settings are saved in the disconnect
        ' test.
        FFedge.DB.Config.AsString(ConfigItem.WatchFolder) = _Ordner
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Uhr.Stop()
        IO.Directory.Delete(_Ordner, True)
        SetRegistryValue("SQLServer", _OldServer)
    End Sub

    Private Function Pfad(ByVal name As String) As String
        Return IO.Path.Combine(_Ordner, name)
    End Function

    Private Sub Datei(ByVal name As String, ByVal ParamArray zeilen As String())
        IO.File.WriteAllLines(Pfad(name), zeilen)
    End Sub

    Private Function Wert(ByVal sql As String, ByVal pfadUndName As String) As Object
        ' Rows are found by the Checksum of the path, not the path itself; a missing row gives
        ' Nothing.
        _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Checksum), Checksum(pfadUndName))
        Return _Dlm.SQLExecute(sql & " WHERE " & DFN(FieldIDs.Checksum) & " = @" & DFN(FieldIDs.Checksum), DBCmd.Scalar, "DLM_SE", Nothing)
    End Function

    Private Function Offen(ByVal pfadUndName As String) As Boolean
        ' A row of Tables(14) for the path counts as the file being open.
        Return Wert("SELECT Benutzer FROM " & Tables(14).Name, pfadUndName) IsNot Nothing
    End Function

    ''' <summary>Closes each modal dialog; the in-place part dialog with OK, all others cancelled.</summary>
    Private Sub Uhr_Tick(sender As Object, e As EventArgs) Handles Uhr.Tick
        ' ToList takes a snapshot, because closing forms changes OpenForms while it would be
        ' enumerated.
        For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            ' Forms with a non-public msgbox_text field have their message recorded after the
            ' title; the others only their title.
            Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dialoge.Add(f.Text & If(text Is Nothing, "", ": " & CStr(text.GetValue(f))))
            If TypeOf f Is FFedge.CreateInPlacePartForm Then
                CType(f, FFedge.CreateInPlacePartForm).ButtonOK.PerformClick()
            Else
                f.DialogResult = DialogResult.Cancel
                f.Close()
            End If
        Next
    End Sub

    <Fact>
    Public Sub ConnectingChecksVersionRefusesLicenceAndDisconnectingSavesTheSettings()
        Assert.Contains(Dialoge, Function(d) d.StartsWith("FFCommons Fehler"))
        Assert.Equal(0, App.Documents.Count)
        ' The sink stays registered although the licence is refused; only OnDisconnection below
        ' removes it.
        Assert.Single(Aufsatz.ConnectionPoint.Sinks)
        Assert.Contains(Dialoge, Function(d) d.StartsWith("Keine Lizenz"))
        Assert.Empty(Aufsatz.Buttons)
        ' The settings these tests make stay out of the saved ones.
        For Each i In {ConfigItem.WatchFolder, ConfigItem.AutoUpdateDWG, ConfigItem.Pflichtfelder, ConfigItem.SevollerSchutz}
            FFedge.DB.Config.Unset(i, Nothing)
        Next
        CType(Addin, ISolidEdgeAddIn).OnDisconnection(SeDisconnectMode.seDisconnectAtQuit)
        Dim c As New ConfigClass
        c.Load(_Dlm.LoginName)
        Assert.Equal("Keine Lizenz", c.AsString(ConfigItem.LizenzUserDatum))
        Assert.Empty(Aufsatz.ConnectionPoint.Sinks)
    End Sub

    <Fact>
    Public Sub OpeningRecordsTheFileAsOpen()
        Datei("offen.par", "[PropertySet SummaryInformation]", "Title|2|String|Offen")
        App.Documents.Open(Pfad("offen.par"))
        Assert.True(Offen(Pfad("offen.par")))
    End Sub

    <Fact>
    Public Sub SavingStampsFieldsTakesTheDatabaseStatusAndAsksForMandatoryFields()
        ' Inserted only when no row of that name exists; the row names Titel as a mandatory field,
        ' and ohne.par has no title, so saving asks for it.
        _Dlm.SQLParam(Tables(12), "Name", "Pflichtfeld")
        If _Dlm.SQLExecute("SELECT Name FROM " & Tables(12).Name & " WHERE Name = @Name", DBCmd.Scalar, "DLM_SE", Nothing) Is Nothing Then
            For Each p In {"Name|Pflichtfeld", "ID_Nr|", "Bezeichnung|" & DFN(FieldIDs.Titel), "Ja_Nein|True"}
                _Dlm.SQLParam(Tables(12), p.Split("|"c)(0), If(p.EndsWith("True"), CObj(True), p.Split("|"c)(1)))
            Next
            _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(Tables(12)))
        End If
        FFedge.DB.Config.AsBoolean(ConfigItem.Pflichtfelder) = True
        FFedge.DB.Config.AsBoolean(ConfigItem.SevollerSchutz) = True
        ' What OnConnectToEnvironment does after a valid licence.
        FFedge.DB.MetaDaten = New FFedge.MetadatenForm
        ' Stift's weight is expected as 7850 × 0.0001 = 0.785, and the status 3 comes from
        ' DLM_Statusnummer.
        Datei("ohne.par", "[PropertySet Custom]", "DLM_Statusnummer|2|String|3", "[Models]", "Stift|7850|0.0001|0.05")
        Dim doc = App.Documents.Open(Pfad("ohne.par"))
        doc.Save()
        Dim props = doc.Properties.Item("Custom")
        Assert.Equal(0.785, CDbl(props.Item("DLM_Gewicht").Value), 6)
        Assert.Equal(_Dlm.UserName, props.Item("DLM_ReleaseDate").Value)
        Assert.Equal(3, CInt(doc.Status))
        Assert.Contains(Dialoge, Function(d) d.StartsWith("Pflichtfeldeingabe (ohne.par)"))
        Datei("z.dft", "[PropertySet SummaryInformation]", "Title|2|String|Z", "[Sheets]", "Blatt1|1|", "[DrawingViews]", "Blatt1|Vorne|2|True|0")
        doc = App.Documents.Open(Pfad("z.dft"))
        doc.Save()
        props = doc.Properties.Item("Custom")
        Assert.Equal(_Dlm.UserName, props.Item("DLM_Creator").Value)
        ' The view scale 2 is stamped as "2:1".
        Assert.Equal("2:1", props.Item("DLM_Massstab").Value)
        FFedge.DB.MetaDaten = Nothing
        ' Both are switched off again before the weldment below is saved.
        FFedge.DB.Config.AsBoolean(ConfigItem.Pflichtfelder) = False
        FFedge.DB.Config.AsBoolean(ConfigItem.SevollerSchutz) = False
        ' A weldment gets the weight of its model as a part does.
        Datei("naht.pwd", "[Models]", "Naht|7850|0.001|0.1")
        doc = App.Documents.Open(Pfad("naht.pwd"))
        doc.Save()
        ' 7850 × 0.001 = 7.85, worked out as for a part.
        Assert.Equal(7.85, CDbl(doc.Properties.Item("Custom").Item("DLM_Gewicht").Value), 6)
    End Sub

    <Fact>
    Public Sub ClosingWritesTheSavedDocumentAndReleasedOnesBecomeReadOnlyQuittingClosesAll()
        FFedge.DB.Config.AsBoolean(ConfigItem.SevollerSchutz) = False
        Datei("frei.par", "[PropertySet SummaryInformation]", "Title|2|String|Frei", "[PropertySet Custom]", "DLM_Statusnummer|2|String|3")
        Dim doc = App.Documents.Open(Pfad("frei.par"))
        doc.Save()
        doc.Close(False)
        Assert.False(Offen(Pfad("frei.par")))
        Assert.Equal("Frei", Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM " & Tables(0).Name, Pfad("frei.par")))
        ' Status 3 left the closed file read-only; it is reset to Normal so that the recursive
        ' delete in Dispose can remove it.
        Assert.True((IO.File.GetAttributes(Pfad("frei.par")) And IO.FileAttributes.ReadOnly) <> 0)
        IO.File.SetAttributes(Pfad("frei.par"), IO.FileAttributes.Normal)
        ' A file left open by an earlier session is cleared on quitting.
        FFedge.DB.setFileIsOpened(Pfad("alt.par"))
        App.Quit()
        Assert.False(Offen(Pfad("alt.par")))
    End Sub

    <Fact>
    Public Sub ActivatingADraftUpdatesItsOutOfDateViews()
        FFedge.DB.Config.AsBoolean(ConfigItem.AutoUpdateDWG) = True
        Datei("teil.par", "[Models]", "Teil|7850|0.0001|0.05")
        ' The view is written out of date (False); with AutoUpdateDWG set, opening the drawing is
        ' expected to update it.
        Datei("teil.dft", "[Links]", Pfad("teil.par"), "[Sheets]", "Blatt1|1|", "[DrawingViews]", "Blatt1|Vorne|0.5|False|1")
        Dim dft As SolidEdgeDraft.DraftDocument = App.Documents.Open(Pfad("teil.dft"))
        Assert.True(dft.ActiveSheet.DrawingViews.Item(1).IsUpToDate)
    End Sub

    <Fact>
    Public Sub ANewInPlacePartGetsItsFileNameAndTemplateFromTheDialog()
        Datei("bg.asm", "[PropertySet SummaryInformation]", "Title|2|String|Baugruppe")
        App.Documents.Open(Pfad("bg.asm"))
        ' Uhr_Tick answers CreateInPlacePartForm with OK, which yields neu.par in the folder.
        Dim teil = App.CreateInPlacePart()
        Assert.Contains(Dialoge, Function(d) d.StartsWith("Neues Teil in der Baugruppe"))
        Assert.Equal(Pfad("neu.par"), teil.FullName)
        Assert.Contains("Vorlage|1000", IO.File.ReadAllText(Pfad("neu.par")))
    End Sub
End Class
