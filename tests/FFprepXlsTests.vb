Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports FFprep
Imports NPOI.HSSF.UserModel
Imports Xunit

''' <summary>
''' The .xls jobs of FFprep's main window, each run through its click handler on the SQL Server
''' stand-in. A timer answers the dialogs the job opens: a file or folder dialog with a path, every
''' message box with Yes (OK).
''' </summary>
Public Class FFprepXlsTests
    Implements IDisposable

    ''' <summary>
    ''' Flags for reaching private instance members by reflection: the injected field and handlers
    ''' of FFPrepMain, and the dialog internals the timer in Klick fills in.
    ''' </summary>
    Private Const Bf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ''' <summary>
    ''' Field initializers run before the constructor body, so this reads the value before Verbinden
    ''' changes the server name, and Dispose writes it back.
    ''' </summary>
    Private ReadOnly _OldServer As String = GetRegistryValue("SQLServer")
    Private ReadOnly _Dlm As DLM
    Private ReadOnly _Main As New FFPrepMain
    ''' <summary>
    ''' Each instance gets a folder of its own under the temp path, so workbooks and exports of
    ''' different tests never meet; Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "ffprepxls-" & Guid.NewGuid.ToString("N"))
    ''' <summary>Title and texts of each message box the job showed.</summary>
    Private ReadOnly _Boxen As New List(Of String)

    Public Sub New()
        ' Verbinden builds DLM_SE only when the database is missing; otherwise the tests share it
        ' and clear the tables they check themselves.
        _Dlm = TestDatabase.Verbinden()
        ' Mono's file dialogs start in the user's desktop folder and refuse to save while it is missing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        ' The handlers use the main window's private DLM, so the one connected above is set into
        ' it before any click.
        GetType(FFPrepMain).GetField("theDLM", Bf).SetValue(_Main, _Dlm)
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The window is disposed before its folder is deleted and before the server name is
        ' written back.
        _Main.Dispose()
        Directory.Delete(_Dir, True)
        SetRegistryValue("SQLServer", _OldServer)
    End Sub

    ''' <summary>Runs a click handler of the main window; its file dialog gets datei, a folder dialog ordner.</summary>
    Private Sub Klick(ByVal handler As String, ByVal datei As String, Optional ByVal ordner As String = Nothing)
        ' Counts, per modal form, the ticks that have seen it: the first tick answers the form,
        ' and later ticks only count.
        Dim gesehen As New Dictionary(Of Form, Integer)
        ' At 50 ms a tick, 40 ticks make the 2 s after which a form is cancelled. The handler
        ' below blocks in its dialogs, and these ticks are what answer them.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' The list is copied first because answering a form closes it
                                   ' and changes Application.OpenForms during the loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       Dim n As Integer = 0
                                       ' A form not seen before leaves n at 0, so it is answered
                                       ' on this tick and stored as seen once.
                                       gesehen.TryGetValue(f, n)
                                       gesehen(f) = n + 1
                                       ' A dialog still open after 2 s refused the answer (a missing file, say): Cancel ends the job.
                                       If n = 40 Then f.DialogResult = DialogResult.Cancel
                                       ' Each form is answered once only; typing the answer again
                                       ' on every tick would repeat the click.
                                       If n > 0 Then Continue For
                                       ' Under Mono a common dialog shows a form whose field "owner" is the dialog: the answer
                                       ' is typed in and its OK button pressed, as a user does.
                                       Dim dlg As Object = f.GetType.GetField("owner", Bf)?.GetValue(f)
                                       If TypeOf dlg Is FileDialog Then
                                           CType(GetType(FileDialog).GetField("fileNameComboBox", Bf).GetValue(dlg), ComboBox).Text = datei
                                           ' The click is posted to the form rather than made
                                           ' inside the tick, so it runs after this handler
                                           ' returns.
                                           f.BeginInvoke(New Action(AddressOf CType(GetType(FileDialog).GetField("openSaveButton", Bf).GetValue(dlg), Button).PerformClick))
                                       ElseIf TypeOf dlg Is FolderBrowserDialog Then
                                           ' For a job that needs no folder, ordner stays Nothing
                                           ' and the dialog gets that.
                                           CType(dlg, FolderBrowserDialog).SelectedPath = ordner
                                           f.BeginInvoke(New Action(AddressOf CType(GetType(FolderBrowserDialog).GetField("okButton", Bf).GetValue(dlg), Button).PerformClick))
                                       Else
                                           ' The title, the text field of the box (empty when the
                                           ' form has none) and the texts of its controls are
                                           ' joined, so tests can match any words the box showed.
                                           _Boxen.Add(f.Text & ": " & CStr(f.GetType.GetField("msgbox_text", Bf)?.GetValue(f)) & " " &
                                               String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           f.DialogResult = DialogResult.Yes
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The timer starts first because Invoke returns only once the job and all its dialogs
            ' are done. The handler gets Nothing as sender, and the timer is disposed only after
            ' it returns.
            GetType(FFPrepMain).GetMethod(handler, Bf).Invoke(_Main, {Nothing, EventArgs.Empty})
        End Using
    End Sub

    ''' <summary>A workbook made by hand: one sheet, a header row, then the rows (Nothing leaves a cell empty).</summary>
    Private Function Mappe(ByVal name As String, ByVal kopf As String(), ByVal ParamArray zeilen As Object()()) As String
        ' Builds an .xls workbook with NPOI in memory and writes it once, at the end.
        Dim wb As New HSSFWorkbook
        Dim sh = wb.CreateSheet("Tabelle1")
        Dim datum = wb.CreateCellStyle()
        ' Date cells get this format; without it a date would show in the sheet as a plain number.
        datum.DataFormat = wb.CreateDataFormat().GetFormat("dd.mm.yyyy")
        ' Row 0 holds the header and row r holds zeilen(r - 1), so three data rows give sheet rows
        ' 0 to 3.
        For r As Integer = 0 To zeilen.Length
            Dim werte As Object() = If(r = 0, kopf, zeilen(r - 1))
            Dim z = sh.CreateRow(r)
            For c As Integer = 0 To werte.Length - 1
                ' Strings become text cells, and dates become date cells with the style above. Any
                ' other value goes through CDbl, so 20 is stored as 20.0. Nothing creates no cell,
                ' and a row shorter than the header simply ends early.
                If TypeOf werte(c) Is String Then
                    z.CreateCell(c).SetCellValue(CStr(werte(c)))
                ElseIf TypeOf werte(c) Is Date Then
                    z.CreateCell(c).SetCellValue(CDate(werte(c)))
                    z.GetCell(c).CellStyle = datum
                ElseIf werte(c) IsNot Nothing Then
                    z.CreateCell(c).SetCellValue(CDbl(werte(c)))
                End If
            Next
        Next
        Dim datei As String = Path.Combine(_Dir, name)
        ' FileMode.Create overwrites a workbook of the same name left by an earlier call.
        Using fs As New FileStream(datei, FileMode.Create)
            wb.Write(fs)
        End Using
        Return datei
    End Function

    ''' <summary>The rows of a query, each as its values joined by "|" (numbers invariant, NULL empty).</summary>
    Private Function Zeilen(ByVal sql As String) As List(Of String)
        Dim liste As New List(Of String)
        ' The reader is closed by Using before the list is returned, so no rows remain open for
        ' the next query.
        Using dr As SqlClient.SqlDataReader = CType(_Dlm.SQLExecute(sql, DBCmd.Reader, "DLM_SE", Nothing), SqlClient.SqlDataReader)
            While dr.Read
                ' Invariant culture writes 10.5 rather than 10,5. DBNull converts to "", so a row
                ' reads like "A4.dft|A4|10.5|20|SK_A4", and bits read True or False.
                liste.Add(String.Join("|", Enumerable.Range(0, dr.FieldCount).Select(Function(i) Convert.ToString(dr.GetValue(i), CultureInfo.InvariantCulture))))
            End While
        End Using
        Return liste
    End Function

    ''' <summary>
    ''' Values go by position: the i-th value becomes the parameter of t.Fields(i). Fields after the
    ''' last value are given no value here.
    ''' </summary>
    Private Sub Einfuegen(ByVal t As TableSpec, ByVal ParamArray werte As Object())
        For i As Integer = 0 To werte.Length - 1
            ' Each value is set as a parameter, which the insert text built below refers to.
            _Dlm.SQLParam(t, t.Fields(i).Name, werte(i))
        Next
        _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(t))
    End Sub

    <Fact>
    Public Sub BlattformateEinlesenStoresGoodRowsAndCountsTheOthers()
        ' The A3 row carries a word in the numeric X column; A2 carries a negative Y and still
        ' counts as good.
        Dim datei As String = Mappe("Blattformat.xls", {"Vorlage", "Format", "X", "Y", "Schriftkopf"},
            {"A4.dft", "A4", 10.5, 20, "SK_A4"}, {"A3.dft", "A3", "zehn", 0, "SK_A3"}, {"A2.dft", "A2", 1, -2, "SK_A2"})
        Klick("ButtonBlattformate_Click", datei)
        ' Only A2 and A4 are stored, ordered by template. The integer 20 comes back as "20" and
        ' 10.5 as "10.5".
        Assert.Equal({"A2.dft|A2|1|-2|SK_A2", "A4.dft|A4|10.5|20|SK_A4"}, Zeilen("SELECT * FROM DLM_Blattformat ORDER BY Template"))
        ' The single box reports two stored rows and one rejected row.
        Assert.Contains("2 Daten zum Blattformat", _Boxen.Single)
        Assert.Contains("1 Zeilen", _Boxen.Single)
    End Sub

    <Fact>
    Public Sub BlattformatExportReadsBackToTheSameRows()
        ' The table is emptied so that only the two inserted rows are exported.
        _Dlm.SQLExecute("DELETE FROM DLM_Blattformat")
        Einfuegen(Tables(TableName.Blattformat), "A4.dft", "A4", 10.5, 20.0, "SK_A4")
        Einfuegen(Tables(TableName.Blattformat), "A3.dft", "A3", 0.0, -7.25, "SK_A3")
        Dim vorher As List(Of String) = Zeilen("SELECT * FROM DLM_Blattformat ORDER BY Template")
        Dim datei As String = Path.Combine(_Dir, "Blattformat.xls")
        Klick("ButtonBlattformatExport_Click", datei)
        Assert.Contains("2 Zeilen in", _Boxen.Single)
        ' The header plus two rows make LastRowNum 2, hence a count of 3.
        Assert.Equal(3, New HSSFWorkbook(File.OpenRead(datei)).GetSheet("Blattformat").LastRowNum + 1)
        Klick("ButtonBlattformate_Click", datei)
        ' Re-importing the exported file must give back exactly the earlier rows, with none
        ' doubled.
        Assert.Equal(vorher, Zeilen("SELECT * FROM DLM_Blattformat ORDER BY Template"))
    End Sub

    <Fact>
    Public Sub BlattformatExportKeepsTheLastRowOfATemplateAndFormat()
        _Dlm.SQLExecute("DELETE FROM DLM_Blattformat")
        ' Two rows share template and format, and the later insert is the one that must survive
        ' the round trip.
        Einfuegen(Tables(TableName.Blattformat), "A4.dft", "A4", 1.0, 2.0, "SK_alt")
        Einfuegen(Tables(TableName.Blattformat), "A4.dft", "A4", 3.0, 4.0, "SK_neu")
        Dim datei As String = Path.Combine(_Dir, "Blattformat.xls")
        Klick("ButtonBlattformatExport_Click", datei)
        Klick("ButtonBlattformate_Click", datei)
        ' Only the row with 3, 4 and SK_neu comes back after the export and re-import.
        Assert.Equal({"A4.dft|A4|3|4|SK_neu"}, Zeilen("SELECT * FROM DLM_Blattformat"))
    End Sub

    <Fact>
    Public Sub EigenschaftenEinlesenSwapsTheColourAndRebuildsTheImportTable()
        ' A former Import table goes; only the displayed "import..." rows make the new one.
        Try : _Dlm.SQLExecute("CREATE TABLE Import ([Alt] nvarchar(255) NULL)") : Catch ex As SqlClient.SqlException : End Try
        ' Sixteen columns; the sixteenth, Farbe, holds the colour.
        Dim kopf As String() = {"Name", "Art", "Meta", "Anzeigen", "X", "Y", "B", "H", "Z", "LZR", "Schrift", "Grad", "Fett", "Kursiv", "Unter", "Farbe"}
        ' The display column mixes WAHR, true and FALSCH, and the flags mix wahr, falsch, t and f:
        ' all must read as booleans. importNein is an import row that is not displayed, and Titel
        ' is no import row.
        Dim datei As String = Mappe("Properties.xls", kopf,
            {"import_Kunde", Nothing, "Kunde", "WAHR", 1, 2, 30, 5, 20, "L", "Arial", 3.5, "falsch", "wahr", "FALSCH", 1193046},
            {"ImportProjekt", "7", "Projekt", "true", 1, 8, 30, 5, 20, "Z", "Arial", 3.5, "f", "f", "t", 255},
            {"importNein", Nothing, "Nein", "FALSCH", 1, 14, 30, 5, 20, "R", "Arial", 3.5, "f", "f", "f", 0},
            {"Titel", Nothing, "Titel", "WAHR", 1, 20, 30, 5, 20, "L", "Arial", 3.5, "f", "f", "f", 0})
        Klick("ButtonSchriftkopfvorlagen_Click", datei)
        ' The colour has its low and high bytes swapped: 1193046 is 0x123456 and is stored as
        ' 0x563412 = 5649426, and 255 becomes 16711680. The empty Art cell is stored empty.
        Assert.Equal({"import_Kunde||Kunde|True|1|2|30|5|20|L|Arial|3.5|False|True|False|5649426", "ImportProjekt|7|Projekt|True|1|8|30|5|20|Z|Arial|3.5|False|False|True|16711680"},
            Zeilen("SELECT * FROM DLM_Schriftkopf WHERE Farbe > 0 ORDER BY UrsprungY"))
        ' All four rows are stored, whether displayed or not.
        Assert.Equal(4, CInt(_Dlm.SQLExecute("SELECT count(*) FROM DLM_Schriftkopf", DBCmd.Scalar, "DLM_SE", Nothing)))
        Using dr As SqlClient.SqlDataReader = CType(_Dlm.SQLExecute("SELECT * FROM Import", DBCmd.Reader, "DLM_SE", Nothing), SqlClient.SqlDataReader)
            ' The new Import table has one column per displayed row whose name begins with
            ' "import" in any case, named by its Meta value; the former Alt column is gone.
            Assert.Equal({"Kunde", "Projekt"}, Enumerable.Range(0, dr.FieldCount).Select(Function(i) dr.GetName(i)))
        End Using
        Assert.Contains("4 Zeilen", _Boxen.Single)
    End Sub

    <Fact>
    Public Sub EigenschaftenExportReadBackRestoresTheStoredColours()
        Dim t As TableSpec = Tables(TableName.AttributeConfig)
        _Dlm.SQLExecute("DELETE FROM " & t.Name)
        ' The stored colour 5649426 must reach the sheet swapped back.
        Einfuegen(t, "Benennung", "", "Titel", True, 10.0, 20.0, 100.0, 5.0, 40.0, "L", "Arial", 3.5, True, False, False, 5649426)
        Einfuegen(t, "Zeichner", "3", "Autor", False, 1.5, 2.0, 30.0, 4.0, 12.0, "R", "Courier", 2.5, False, True, True, 255)
        Dim vorher As List(Of String) = Zeilen("SELECT * FROM " & t.Name & " ORDER BY Name")
        Dim datei As String = Path.Combine(_Dir, "Properties.xls")
        Klick("ButtonEigenschaftenExport_Click", datei)
        ' Row 1 is the first data row under the header, and column 15 is the colour column.
        Dim farbe = New HSSFWorkbook(File.OpenRead(datei)).GetSheet("Properties").GetRow(1).GetCell(15)
        Assert.Equal(1193046, farbe.NumericCellValue)
        _Dlm.SQLExecute("DELETE FROM " & t.Name)
        Klick("ButtonSchriftkopfvorlagen_Click", datei)
        ' Importing the export swaps the colour again, so the table comes back unchanged.
        Assert.Equal(vorher, Zeilen("SELECT * FROM " & t.Name & " ORDER BY Name"))
    End Sub

    <Fact>
    Public Sub KategorisierungEinlesenCountsEachChangedLevel()
        ' Five level columns, then seven alias columns.
        Dim kopf As String() = {"Kat_A", "Kat_B", "Kat_C", "Kat_D", "Kat_E", "Alias_a", "Alias_b", "Alias_c", "Alias_d", "Alias_e", "Alias_f", "Alias_g"}
        Dim datei As String = Mappe("Kategorien_Bauteile.xls", kopf,
            {"Motor", "Welle", Nothing, Nothing, Nothing, "Länge", Nothing, Nothing, Nothing, Nothing, Nothing, "Typ"},
            {"Motor", "Lager"}, {"Pumpe"})
        ' With this flag set, the menu handler imports the workbook instead of exporting it.
        GetType(FFPrepMain).GetField("_einlesenKat", Bf).SetValue(_Main, True)
        Klick("MenuItemBauteile_Click", datei)
        ' Numbers count from 0 under each parent, and a level that is not used is -1. The repeated
        ' Motor makes no new row, and Lager becomes 0|1. The aliases of the first sheet row go to
        ' both levels it adds, Motor and Welle.
        Assert.Equal({"0|-1|-1|-1|-1|Motor|Länge||||||Typ", "0|0|-1|-1|-1|Welle|Länge||||||Typ", "0|1|-1|-1|-1|Lager|||||||", "1|-1|-1|-1|-1|Pumpe|||||||"},
            Zeilen("SELECT * FROM DLM_KategorieBauteile ORDER BY Hauptgruppe_Nummer, Warengruppe_Nummer"))
        ' The report is the last box the job showed.
        Assert.Contains("für Bauteile wurde in die Tabelle eingelesen", _Boxen.Last)
    End Sub

    <Fact>
    Public Sub KategorisierungExportReadsBackToTheSameRows()
        Dim menues As String() = {"MenuItemBaugruppen_Click", "MenuItemBauteile_Click", "MenuItemZeichnungen_Click"}
        For i As Integer = 0 To 2
            ' Adding i to the enum value steps through the three category tables in the same order
            ' as the menu handlers above.
            Dim t As TableSpec = Tables(TableName.KategorieBaugruppen + i)
            _Dlm.SQLExecute("DELETE FROM " & t.Name)
            ' Seven rows fill all five levels; rows with fewer values leave their alias fields
            ' without a value.
            Einfuegen(t, 0, -1, -1, -1, -1, "Antrieb", "a", Nothing, Nothing, Nothing, Nothing, Nothing, "g")
            Einfuegen(t, 0, 0, -1, -1, -1, "Motor", "a")
            Einfuegen(t, 0, 0, 0, -1, -1, "Läufer")
            Einfuegen(t, 0, 0, 0, 0, -1, "Blech")
            Einfuegen(t, 0, 0, 0, 0, 0, "Variante " & t.Name)
            Einfuegen(t, 0, 1, -1, -1, -1, "Getriebe")
            Einfuegen(t, 1, -1, -1, -1, -1, "Gehäuse")
            Dim sql As String = "SELECT * FROM " & t.Name & " ORDER BY Hauptgruppe_Nummer, Warengruppe_Nummer, Familie_Nummer"
            Dim vorher As List(Of String) = Zeilen(sql)
            ' Sheet names are cut to 31 characters, and the export and the import agree on that.
            Dim datei As String = Path.Combine(_Dir, "Kategorien_" & t.Name & ".xls")
            ' False makes the click export; True at the next click makes it import the same file.
            GetType(FFPrepMain).GetField("_einlesenKat", Bf).SetValue(_Main, False)
            Klick(menues(i), datei)
            ' The table is emptied between export and import, so every row compared afterwards
            ' comes from the workbook.
            _Dlm.SQLExecute("DELETE FROM " & t.Name)
            GetType(FFPrepMain).GetField("_einlesenKat", Bf).SetValue(_Main, True)
            Klick(menues(i), datei)
            Assert.Equal(vorher, Zeilen(sql))
        Next
    End Sub

    <Fact>
    Public Sub AufbereitungWritesStatusCheckDateAndCommentIntoTheFiles()
        ' The files to update lie in Daten and in its subfolder Teile; the folder dialog gets
        ' Daten.
        Dim daten As String = Path.Combine(_Dir, "Daten")
        Directory.CreateDirectory(Path.Combine(daten, "Teile"))
        For Each f As String In {Path.Combine(daten, "Teile", "welle.par"), Path.Combine(daten, "plan.dft")}
            ' Each file starts with an existing comment "alt", which the job must overwrite.
            File.WriteAllText(f, "[PropertySet Custom]" & vbLf & "DLM_Prüfbemerkung|2|String|alt" & vbLf)
        Next
        ' Builds a 27-column row: 1 file name, 2 check date, 3 comment, 7 status, 26 subfolder;
        ' all other cells stay empty.
        Dim zeile = Function(name As String, datum As Object, bemerkung As String, status As String, ordner As String)
                        Dim z(26) As Object
                        z(1) = name : z(2) = datum : z(3) = bemerkung : z(7) = status : z(26) = ordner
                        Return z
                    End Function
        Dim datei As String = Mappe("Aufbereitung.xls", Enumerable.Range(1, 27).Select(Function(i) "S" & i).ToArray,
            zeile("welle.par", #3/1/2024#, "geprüft", "Freigegeben", "Teile"), zeile("plan.dft", Nothing, Nothing, "in Arbeit", Nothing))
        ' One second back gives slack for a stored check time that carries no fractions of a
        ' second.
        Dim vorher As Date = Now.AddSeconds(-1)
        Klick("btnAufbereitung_Click", datei, daten)
        Dim ps As New SolidEdgeFileProperties.PropertySets
        ps.Open(Path.Combine(daten, "Teile", "welle.par"), True)
        ' Freigegeben is stored as status 3, with the date and comment taken from the sheet.
        Assert.Equal({3, #3/1/2024#, "geprüft"}, {ps("Custom")("DLM_Statusmerkmale").Value, ps("Custom")("DLM_GeprueftAm").Value, ps("Custom")("DLM_Prüfbemerkung").Value})
        ps.Open(Path.Combine(daten, "plan.dft"), True)
        ' For in Arbeit the status is 1, and the missing comment replaces "alt" with an empty
        ' string.
        Assert.Equal({1, ""}, {ps("Custom")("DLM_Statusmerkmale").Value, ps("Custom")("DLM_Prüfbemerkung").Value})
        ' Without a date in the sheet, the check date is the time of the run.
        Assert.True(CDate(ps("Custom")("DLM_GeprueftAm").Value) >= vorher)
        Assert.StartsWith("Aufbereitet: Aufbereitet", _Boxen.Single)
    End Sub
End Class
