Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports Xunit

''' <summary>
''' Commands 0 to 9 of the add-in, each sent through the connection point as the host does (behind
''' the refused licence), with the user's answers to the dialogs they open.
''' </summary>
Partial Public Class FFedgeTests
    ''' <summary>The file dialog of commands 5, 8 and 9 is answered with this path and OK.</summary>
    Private Sub CmdDateiDialog(ByVal pfadUndName As String)
        ' Sets the path directly on the form and clicks OK, so the command goes on with that path
        ' as if the user had chosen it.
        WfAntwort(Of FFedge.CopyFilenameForm)(Sub(f)
                                                  f.myPathAndName = pfadUndName
                                                  f.ButtonOK.PerformClick()
                                              End Sub)
    End Sub

    ''' <summary>WfSenden, and the command ends without the error box of OnCommand.</summary>
    Private Function CmdSenden(ByVal id As Integer) As String
        ' The result is assigned to the function name so WfSenden's return value is still returned
        ' after the check below.
        CmdSenden = WfSenden(id)
        ' Any dialog titled "Menü FFedge", the error box of OnCommand as Uhr_Tick records it in
        ' Dialoge, fails the test; a command expected to fail is sent with WfSenden directly.
        Assert.DoesNotContain(Dialoge, Function(d) d.StartsWith("Menü FFedge"))
    End Function

    <Fact>
    Public Sub MassstabKommtInDieZwischenablage()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        ' A view scale of 0.5 is expected on the clipboard as "1:2" after command 4.
        Datei("mass.dft", "[Sheets]", "Blatt1|1|", "[DrawingViews]", "Blatt1|Vorne|0.5|True|0")
        App.Documents.Open(Pfad("mass.dft"))
        CmdSenden(4)
        Assert.Equal("1:2", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub DateinamenReservierenOhneDokumentFragtNachDerErweiterung()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        ' The two dialogs are answered in the order they appear: the form with one combo box gets
        ' ".psm", then the file dialog gets only the folder; the reserved name comes out as
        ' neu.psm in that folder.
        WfAntwort(Of Form)(Sub(f)
                               f.Controls.OfType(Of ComboBox).Single().SelectedItem = ".psm"
                               f.AcceptButton.PerformClick()
                           End Sub)
        WfAntwort(Of FFedge.CopyFilenameForm)(Sub(f)
                                                  f.tbOrdner.Text = _Ordner
                                                  f.ButtonOK.PerformClick()
                                              End Sub)
        CmdSenden(9)
        Assert.Equal(Pfad("neu.psm"), Clipboard.GetText())
        ' The row for the reserved path must carry the DLM user's name as Bearbeiter, so command 9
        ' writes a database row and not only the clipboard text.
        _Dlm.SQLParam(Tables(6), "Name", Pfad("neu.psm"))
        Assert.Equal(_Dlm.UserName, _Dlm.SQLExecute("SELECT " & DFN(FieldIDs.Bearbeiter) & " FROM " & Tables(6).Name &
                                                    " WHERE " & DFN(FieldIDs.PathAndName) & " = @Name", DBCmd.Scalar, "DLM_SE", Nothing))
    End Sub

    <Fact>
    Public Sub DateinamenReservierenMitDokument()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        Datei("res.par", "[PropertySet SummaryInformation]", "Title|2|String|Res")
        App.Documents.Open(Pfad("res.par"))
        ' With a document open the first form is accepted as it stands, and the file dialog then
        ' supplies the name.
        WfAntwort(Of Form)(Sub(f) f.AcceptButton.PerformClick())
        CmdDateiDialog(Pfad("reserviert.par"))
        CmdSenden(9)
        Assert.Equal(Pfad("reserviert.par"), Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub KopieSpeichernUnterSchreibtDieKopieUndIhreZeile()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        Datei("orig.par", "[PropertySet SummaryInformation]", "Title|2|String|Orig")
        Dim doc = App.Documents.Open(Pfad("orig.par"))
        CmdDateiDialog(Pfad("kopie.par"))
        CmdSenden(8)
        ' Command 8 leaves the open document at its own path; the copy holds the same title line
        ' and gets its own row with the title Orig.
        Assert.Equal(Pfad("orig.par"), doc.FullName)
        Assert.Contains("Title|2|String|Orig", IO.File.ReadAllText(Pfad("kopie.par")))
        Assert.Equal("Orig", Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM " & Tables(0).Name, Pfad("kopie.par")))
        ' A copy that cannot be written into a missing folder gets no row.
        CmdDateiDialog(Pfad("fehlt/kopie.par"))
        ' WfSenden rather than CmdSenden, since writing into the missing folder fehlt is expected
        ' to raise the error box.
        WfSenden(8)
        Assert.Contains("Menü FFedge : Save or Copy!", Dialoge)
        ' Wert returns Nothing when no row has the copy's checksum, so the failed copy left no
        ' row.
        Assert.Null(Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM " & Tables(0).Name, Pfad("fehlt/kopie.par")))
    End Sub

    <Fact>
    Public Sub SpeichernUnterSpeichertUnterNeuemNamenMitZeile()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        Datei("vorher.par", "[PropertySet SummaryInformation]", "Title|2|String|Vorher")
        Dim doc = App.Documents.Open(Pfad("vorher.par"))
        CmdDateiDialog(Pfad("nachher.par"))
        CmdSenden(5)
        ' Unlike command 8, command 5 renames the open document: its FullName changes, and the
        ' open record moves from vorher.par to nachher.par.
        Assert.Equal(Pfad("nachher.par"), doc.FullName)
        Assert.True(IO.File.Exists(Pfad("nachher.par")))
        Assert.Equal("Vorher", Wert("SELECT " & DFN(FieldIDs.Titel) & " FROM " & Tables(0).Name, Pfad("nachher.par")))
        Assert.True(Offen(Pfad("nachher.par")))
        Assert.False(Offen(Pfad("vorher.par")))
    End Sub

    <Fact>
    Public Sub ZugehoerigeZeichnungWirdGeoeffnet()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        Datei("modell.par", "[Models]", "Modell|7850|0.0001|0.05")
        Datei("modell.dft", "[Links]", Pfad("modell.par") & "|0|1", "[Sheets]", "Blatt1|1|", "[DrawingViews]", "Blatt1|Vorne|1|True|1")
        Dim dft = App.Documents.Open(Pfad("modell.dft"))
        ' The drawing gets its database row and is closed before the model is opened, so command 7
        ' has to open it again and make it the active document.
        FFedge.DB.SaveDocToDB(New FFedge.FFDocument(dft), False)
        dft.Close(False)
        App.Documents.Open(Pfad("modell.par"))
        CmdSenden(7)
        Assert.Equal(Pfad("modell.dft"), App.ActiveDocument.FullName)
    End Sub

    <Fact>
    Public Sub KategorisierungSchreibtEbenenUndCode()
        Dim t = Tables(TableName.KategorieBauteile)
        ' The table is emptied so the two rows below are the only categories.
        _Dlm.SQLExecute("DELETE FROM " & t.Name, DBCmd.NonQuery, "DLM_SE", Nothing)
        ' Each entry is level 0|level 1|name; levels 2 to 4 get -1, so "4|7|Hohlwellen" is written
        ' as 4, 7, -1, -1, -1.
        For Each z In {"4|-1|Wellen", "4|7|Hohlwellen"}
            Dim w = z.Split("|"c)
            For k = 0 To 4
                _Dlm.SQLParam(t, KategorieColumn(CType(k, Kategorie)), If(k < 2, CInt(w(k)), -1))
            Next
            _Dlm.SQLParam(t, "Bezeichnung", w(2))
            ' Both rows get "Länge" as alias A, the value the metadata form is expected to show at
            ' the end.
            _Dlm.SQLParam(t, HauptwertDescrColumn(Hauptwert.A), "Länge")
            _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(t), DBCmd.NonQuery, "DLM_SE", Nothing)
        Next
        FFedge.DB.isDataAvailable(True)
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 3
        Datei("kat.par", "[PropertySet SummaryInformation]", "Title|2|String|Kat")
        Dim doc = App.Documents.Open(Pfad("kat.par"))
        WfAntwort(Of FFedge.KategorisierungForm)(Sub(f)
                                                     Dim listen = f.Controls.OfType(Of ComboBox).ToList()
                                                     ' Index 1 in the first two lists is expected to give
                                                     ' Wellen and Hohlwellen; the code 4.7 joins the
                                                     ' level numbers 4 and 7 of Hohlwellen with a dot.
                                                     listen(0).SelectedIndex = 1
                                                     listen(1).SelectedIndex = 1
                                                     f.AcceptButton.PerformClick()
                                                 End Sub)
        CmdSenden(2)
        Dim ff As New FFedge.FFDocument(doc)
        Assert.Equal("Wellen", ff(FieldIDs.Hauptgruppe_Nummer).asString)
        Assert.Equal("Hohlwellen", ff(FieldIDs.Warengruppe_Nummer).asString)
        Assert.Equal("4.7", ff(FieldIDs.KategorisierungsCode).asString)
        ' Without aliases of its own the document takes them from its row of the category table.
        FFedge.DB.MetaDaten = New FFedge.MetadatenForm
        Dim aliasA As String = Nothing
        WfAntwort(Of FFedge.MetadatenForm)(Sub(f)
                                               ' Only reads the alias shown and closes the form
                                               ' without accepting it.
                                               aliasA = f.Controls.Find("cbAliasA", True)(0).Text
                                               f.Close()
                                           End Sub)
        CmdSenden(0)
        FFedge.DB.MetaDaten = Nothing
        Assert.Equal("Länge", aliasA)
    End Sub

    ''' <summary>A row of DLM_Schriftkopf (title blocks, import and export lists): name|ID_Nr|Bezeichnung[|x|y].</summary>
    Private Sub CmdSchriftkopfZeile(ByVal zeile As String)
        ' Every field is first set to Nothing so values of the previous row cannot carry over into
        ' this one.
        Dim w = zeile.Split("|"c), t = Tables(TableIDs.DLM_Schriftkopf)
        For Each f In t.Fields
            _Dlm.SQLParam(t, f.Name, Nothing)
        Next
        ' The row's parts map to Name, ID_Nr, Bezeichnung and the two origin values; parts beyond
        ' the row's end are skipped, so a three-part row such as Export|Index|<column> leaves
        ' UrsprungX and UrsprungY at Nothing.
        For Each p In {"Name|0", "ID_Nr|1", "Bezeichnung|2", "UrsprungX|3", "UrsprungY|4"}
            Dim i = CInt(p.Split("|"c)(1))
            ' Parts 0 to 2 stay text; the origins are converted to Double, e.g. "100" and "20" for
            ' SK1's first row.
            If i < w.Length Then _Dlm.SQLParam(t, p.Split("|"c)(0), If(i < 3, CObj(w(i)), CDbl(w(i))))
        Next
        For Each p In {"Ja_Nein|True", "Breite|50", "Hoehe|5", "MaxZeichen|0", "L_Z_R|L", "Schriftart|Arial", "Schriftgrad|3.5", "Fett|False", "Kursiv|False", "Unterstrichen|False", "Farbe|0"}
            Dim v = p.Split("|"c)(1)
            ' "True" and "False" become Boolean, numbers become Double, and anything else such as
            ' "L" or "Arial" stays text.
            _Dlm.SQLParam(t, p.Split("|"c)(0), If(v = "True" OrElse v = "False", CObj(CBool(v)), If(IsNumeric(v), CObj(CDbl(v)), v)))
        Next
        _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(t), DBCmd.NonQuery, "DLM_SE", Nothing)
    End Sub

    <Fact>
    Public Sub MetadatenBearbeitenSchreibtDieFelderInsDokument()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        FFedge.DB.MetaDaten = New FFedge.MetadatenForm
        ' Only Farbe is expected in LVBenDef next to the title Alt, so DLM_Kategorie is not listed
        ' among the user's own properties.
        Datei("meta.par", "[PropertySet SummaryInformation]", "Title|2|String|Alt", "[PropertySet Custom]", "Farbe||String|rot", "DLM_Kategorie||String|Welle; Lager")
        Dim doc = App.Documents.Open(Pfad("meta.par"))
        Dim felder As New List(Of String)
        WfAntwort(Of FFedge.MetadatenForm)(Sub(f)
                                               felder.Add(f.Controls.Find("Titel", True)(0).Text)
                                               felder.AddRange(CType(f.Controls.Find("LVBenDef", True)(0), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                               f.Controls.Find("Titel", True)(0).Text = "Neu"
                                               f.Controls.Find("Projekt", True)(0).Text = "P1"
                                               ' Both category boxes get "Flansch", which is
                                               ' expected to replace "Welle; Lager" in
                                               ' DLM_Kategorie.
                                               For Each k In {"Kategories", "KategorieOldStyle"}
                                                   f.Controls.Find(k, True)(0).Text = "Flansch"
                                               Next
                                               ' A property of the user's own is added on the Benutzerdef. tab.
                                               Dim seite = CType(f.Controls.Find("TabBenDef", True)(0), TabPage)
                                               CType(seite.Parent, TabControl).SelectedTab = seite
                                               f.Controls.Find("tbBenDefName", True)(0).Text = "Härte"
                                               f.Controls.Find("cbBenDefValue", True)(0).Text = "60"
                                               ' The new property Härte with value 60 is added
                                               ' beside Farbe, which keeps its value rot.
                                               CType(f.Controls.Find("bBenDefCommit", True)(0), Button).PerformClick()
                                               f.AcceptButton.PerformClick()
                                           End Sub)
        CmdSenden(0)
        FFedge.DB.MetaDaten = Nothing
        Assert.Equal({"Alt", "Farbe"}, felder)
        Assert.Equal("Neu", doc.Properties.Item("SummaryInformation").Item("Title").Value)
        Assert.Equal("P1", doc.Properties.Item("ProjectInformation").Item("Project Name").Value)
        Dim props = doc.Properties.Item("Custom")
        Assert.Equal({"Flansch", "60", "rot"}, {props.Item("DLM_Kategorie").Value, props.Item("Härte").Value, props.Item("Farbe").Value})
        ' The database row is checked only after saving and closing, and then carries the new
        ' category Flansch.
        doc.Save()
        doc.Close(False)
        Assert.Equal("Flansch", Wert("SELECT " & DFN(FieldIDs.Kategorie) & " FROM " & Tables(0).Name, Pfad("meta.par")))
        ' A drawing takes over its model's revision; the model's revision date leaves it as it is.
        Datei("modell.par", "[PropertySet ProjectInformation]", "Revision||String|B", "[PropertySet Custom]", CustomPropertyName(FieldIDs.RevDatum) & "||Date|2026-01-02")
        Datei("blatt.dft", "[Links]", Pfad("modell.par"), "[Sheets]", "Blatt1|1|")
        Dim dft = App.Documents.Open(Pfad("blatt.dft"))
        FFedge.DB.MetaDaten = New FFedge.MetadatenForm
        Dim uebernommen As Boolean = False
        ' The model-to-drawing form is accepted as it stands.
        WfAntwort(Of FFedge.ModelToDraftForm)(Sub(f) f.AcceptButton.PerformClick())
        WfAntwort(Of FFedge.MetadatenForm)(Sub(f)
                                               ' The flag makes the answer act on the first
                                               ' metadata form only.
                                               If uebernommen Then Return
                                               uebernommen = True
                                               ' Later, as the answering timer is not called again while it runs.
                                               f.BeginInvoke(New Action(Sub()
                                                                            CType(f.Controls.Find("ButtonModelToDraft", True)(0), Button).PerformClick()
                                                                            f.AcceptButton.PerformClick()
                                                                        End Sub))
                                           End Sub)
        CmdSenden(0)
        FFedge.DB.MetaDaten = Nothing
        Assert.Equal("B", dft.Properties.Item("ProjectInformation").Item("Revision").Value)
    End Sub

    <Fact>
    Public Sub ExcelExportUndImportTauschenFelderUeberDieIndexspalte()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        _Dlm.SQLExecute("DELETE FROM " & Tables(TableIDs.DLM_Schriftkopf).Name & " WHERE Name = 'Export' OR Name = 'Import'", DBCmd.NonQuery, "DLM_SE", Nothing)
        ' Per list, the row with ID_Nr "Index" names the Titel column and the other names Thema,
        ' so documents are matched by title: the Subject "Stahl" of aus.par is expected to reach
        ' ein.par, which shares the title Welle.
        For Each z In {"Export|Index|", "Export||", "Import|Index|", "Import||"}
            CmdSchriftkopfZeile(z & DFN(If(z.Contains("Index"), FieldIDs.Titel, FieldIDs.Thema)))
        Next
        ' Export and import use the same file, so what command 1 exports from aus.par is what it
        ' later imports into ein.par.
        FFedge.DB.Config(ConfigItem.ExportFile) = Pfad("tausch.xls")
        FFedge.DB.Config(ConfigItem.ImportFile) = Pfad("tausch.xls")
        Datei("aus.par", "[PropertySet SummaryInformation]", "Title|2|String|Welle", "Subject|3|String|Stahl")
        App.Documents.Open(Pfad("aus.par"))
        WfAntwort(Of FFedge.ImportExportForm)(Sub(f)
                                                  CType(f.Controls.Find("Export", True)(0), Button).PerformClick()
                                                  f.Close()
                                              End Sub)
        CmdSenden(1)
        Datei("ein.par", "[PropertySet SummaryInformation]", "Title|2|String|Welle")
        Dim doc = App.Documents.Open(Pfad("ein.par"))
        WfAntwort(Of FFedge.ImportExportForm)(Sub(f)
                                                  CType(f.Controls.Find("Import", True)(0), Button).PerformClick()
                                                  f.Close()
                                              End Sub)
        CmdSenden(1)
        Assert.Equal("Stahl", doc.Properties.Item("SummaryInformation").Item("Subject").Value)
    End Sub

    <Fact>
    Public Sub SchriftkopfSchreibtTextboxenUndExportiertDasLayout()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        _Dlm.SQLExecute("DELETE FROM " & Tables(TableIDs.DLM_Schriftkopf).Name & " WHERE Name = 'SK1'", DBCmd.NonQuery, "DLM_SE", Nothing)
        ' Three rows at x 100 and y 20, 30 and 40: the Titel field, the fixed text Maschinenbau
        ' (ID_Nr "Text") and the Masstab field; they come out as Kopf, Maschinenbau and 1:1.
        CmdSchriftkopfZeile("SK1||" & DFN(FieldIDs.Titel) & "|100|20")
        CmdSchriftkopfZeile("SK1|Text|Maschinenbau|100|30")
        CmdSchriftkopfZeile("SK1||" & DFN(FieldIDs.Masstab) & "|100|40")
        Datei("kopf.dft", "[PropertySet SummaryInformation]", "Title|2|String|Kopf", "[Sheets]", "Kopfblatt|1|", "[DrawingViews]", "Kopfblatt|Vorne|1|True|0")
        Dim dft As SolidEdgeDraft.DraftDocument = App.Documents.Open(Pfad("kopf.dft"))
        WfAntwort(Of FFedge.SchriftkopfForm)(Sub(f)
                                                 Dim tabellen = CType(f.Controls.Find("cbTabelle", True)(0), ComboBox)
                                                 ' Picks SK1 by its text; FindIndex gives -1 when no
                                                 ' entry matches.
                                                 tabellen.SelectedIndex = tabellen.Items.Cast(Of Object).ToList().FindIndex(Function(t) t.ToString() = "SK1")
                                                 CType(f.Controls.Find("ButtonOK", True)(0), Button).PerformClick()
                                             End Sub)
        CmdSenden(3)
        Dim texte = dft.ActiveSheet.TextBoxes.Cast(Of SolidEdgeFrameworkSupport.TextBox).Select(Function(t) t.Text).ToList()
        Assert.Equal({"Kopf", "Maschinenbau", "1:1"}, texte)
        ' The two files beside the add-in assembly are deleted first, so their presence afterwards
        ' shows that the export wrote them.
        Dim ordner = IO.Path.GetDirectoryName(GetType(FFedge.Addin).Assembly.Location)
        For Each x In {"Blattformat.xls", "Properties.xls"}
            IO.File.Delete(IO.Path.Combine(ordner, x))
        Next
        ' A double click on the form exports the sheet's text boxes as a title-block layout.
        WfAntwort(Of FFedge.SchriftkopfForm)(Sub(f) f.GetType().GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty}))
        ' Sent again with the double-click answer, which calls the non-public OnDoubleClick by
        ' reflection with empty event data.
        CmdSenden(3)
        Assert.True(IO.File.Exists(IO.Path.Combine(ordner, "Blattformat.xls")))
        Assert.True(IO.File.Exists(IO.Path.Combine(ordner, "Properties.xls")))
    End Sub

    <Fact>
    Public Sub VerwendeteTeileWerdenDurchEineAndereRevisionErsetzt()
        FFedge.DB.Config.AsInteger(ConfigItem.UserGroup) = 1
        IO.Directory.CreateDirectory(Pfad("rev"))
        ' Two files of the same name with revisions A and B, one of them in rev; both get database
        ' rows before the assembly is built.
        Datei("welle6.par", "[PropertySet ProjectInformation]", "Revision|2|String|A")
        Datei(IO.Path.Combine("rev", "welle6.par"), "[PropertySet ProjectInformation]", "Revision|2|String|B")
        For Each p In {Pfad("welle6.par"), Pfad(IO.Path.Combine("rev", "welle6.par"))}
            Dim teil = App.Documents.Open(p)
            FFedge.DB.SaveDocToDB(New FFedge.FFDocument(teil), False)
            teil.Close(False)
        Next
        ' The assembly uses the revision A part; after Button1 on the revisions form, occurrence 1
        ' is expected to point at the rev copy.
        Datei("bg6.asm", "[Links]", Pfad("welle6.par") & "|0|1")
        Dim asm As SolidEdgeAssembly.AssemblyDocument = App.Documents.Open(Pfad("bg6.asm"))
        WfAntwort(Of FFedge.SelRevisionsForm)(Sub(f) CType(f.Controls.Find("Button1", True)(0), Button).PerformClick())
        ' CmdSenden hands back WfSenden's value, here the text "Verwendete Teile austauschen...".
        Assert.Equal("Verwendete Teile austauschen...", CmdSenden(6))
        Assert.Equal(Pfad(IO.Path.Combine("rev", "welle6.par")), asm.Occurrences.Item(1).OccurrenceFileName)
    End Sub
End Class
