Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports Xunit

''' <summary>The rules of the file-name generation, one test per method (needs the SQL Server stand-in).</summary>
Public Class GenerateFileNameTests
    Implements IDisposable

    Private ReadOnly _OldServer As String = GetRegistryValue("SQLServer")
    Private ReadOnly _Dlm As DLM
    ''' <summary>
    ''' Settings written through _Cfg for user "" are what each generator in Name reads.
    ''' </summary>
    Private ReadOnly _Cfg As New ConfigClass
    ' A separator of its own keeps the date names of each run apart.
    Private ReadOnly _Sep As String = "-" & Guid.NewGuid.ToString("N").Substring(0, 6) & "-"

    Public Sub New()
        _Dlm = TestDatabase.Verbinden()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetRegistryValue("SQLServer", _OldServer)
    End Sub

    Private Sub Dokument(ByVal name As String)
        ' Each document row stores its name, its full path and the checksum of that path, which
        ' makes the name count as taken.
        Dim p As String = "\\srv\p\" & name
        _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Id), Guid.NewGuid)
        _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Filename), name)
        _Dlm.SQLParam(Tables(0), DFN(FieldIDs.PathAndName), p)
        _Dlm.SQLParam(Tables(0), DFN(FieldIDs.Checksum), Checksum(p))
        _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(Tables(0)))
    End Sub

    Private Function Name(ByVal typ As Integer, ByVal ext As String) As String
        ' TypeValue picks the rule: 0 running number, 1 date number, 2 date and time, 3
        ' properties.
        Dim g As New GenerateFileName(_Cfg, _Dlm) With {.Erweiterung = ext, .DateinamenAssiConfig = New DateinamenAssiConfigClass With {.TypeValue = typ}}
        Return g.Filename
    End Function

    <Fact>
    Public Sub RunningNumberPassesTakenNamesAndStoresTheCounter()
        ' A random multiple of ten keeps the numbers of different runs apart.
        Dim b As Long = New Random().Next(1, 1000000000) * 10L
        _Cfg.AsObject(ConfigItem.LfdNrPar, "") = b
        Dokument((b + 1) & ".par")
        Dokument((b + 2) & ".asm")
        ' The counter b is passed over b + 1, which a .par holds, to b + 2. That number is taken
        ' only as .asm, so b + 2 .par is still free.
        Assert.Equal((b + 2) & ".par", Name(0, ".par"))
        Dim back As New ConfigClass
        back.Load("")
        ' The new counter is saved under "" and reloads as b + 2.
        Assert.Equal(b + 2, CLng(back.AsObject(ConfigItem.LfdNrPar)))
        ' Over all types one counter serves every extension, and a name taken by any type is passed over.
        _Cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln, "") = True
        _Cfg.AsObject(ConfigItem.LfdNr, "") = b + 1
        ' Starting from b + 1, b + 2 is now taken by the .asm, so b + 3 follows.
        Assert.Equal((b + 3) & ".par", Name(0, ".par"))
    End Sub

    <Fact>
    Public Sub DateNumberIsTheFirstFreeOfTheDay()
        _Cfg.AsString(ConfigItem.Trennzeichen, "") = _Sep
        Dim tag As String = Now.ToString("yyyyMMdd") & _Sep
        Dokument(tag & "001.dft")
        Dokument(tag & "002.par")
        ' 001 is taken as .dft, and 002 only as .par, so 002.dft is the first free name.
        Assert.Equal(tag & "002.dft", Name(1, ".dft"))
        ' Reserved files count when the special tables are switched on.
        _Cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleSondertabellenRegeln, "") = True
        ' A reserved path in Tables(6) takes 002.dft too, once the special tables count.
        _Dlm.SQLParam(Tables(6), DFN(FieldIDs.PathAndName), "\\srv\p\" & tag & "002.dft")
        _Dlm.SQLExecute(_Dlm.CreateInsertCommandText(Tables(6)))
        Assert.Equal(tag & "003.dft", Name(1, ".dft"))
    End Sub

    <Fact>
    Public Sub DateAndTimePassesATakenSecond()
        _Cfg.AsString(ConfigItem.Trennzeichen, "") = _Sep
        ' The names of this second and the next five are taken: the first free second follows them.
        Dim t As Date = Now
        For i As Integer = 0 To 6
            ' i from 0 to 5 registers six taken names, and at i = 6 the generated name must equal
            ' that seventh second.
            Dim n As String = t.AddSeconds(i).ToString("yyyyMMdd") & _Sep & t.AddSeconds(i).ToString("HHmmss") & ".psm"
            If i < 6 Then Dokument(n) Else Assert.Equal(n, Name(2, ".psm"))
        Next
    End Sub

    <Fact>
    Public Sub PropertiesJoinTheVisibleColumnsAndReportAMissingField()
        ' Visible columns join with "-": a field value, or a fixed Value for column None. Material
        ' is hidden and left out.
        Dim cols As New List(Of DNColumnConfig) From {
            New DNColumnConfig With {.DBFieldID = FieldIDs.Projekt, .Visible = True},
            New DNColumnConfig With {.DBFieldID = FieldIDs.None, .Visible = True, .Value = "ZB"},
            New DNColumnConfig With {.DBFieldID = FieldIDs.Material, .Visible = False},
            New DNColumnConfig With {.DBFieldID = FieldIDs.DokuBez, .Visible = True, .Value = "%"}}
        Dim g As New GenerateFileName(_Cfg, _Dlm) With {.Erweiterung = ".par",
            .DateinamenAssiConfig = New DateinamenAssiConfigClass With {.TypeValue = 3, .TheColumns = cols},
            .DoksRow = New Dictionary(Of FieldIDs, String) From {{FieldIDs.Projekt, "P/1"}, {FieldIDs.Material, "St"}, {FieldIDs.DokuBez, "4711"}}}
        ' The slash in P/1 becomes an underscore, and the % column takes its field's value, 4711.
        Assert.Equal("P_1-ZB-4711.par", g.Filename)
        Dim missing As FieldIDs = FieldIDs.None
        AddHandler g.GenerationError, Sub(item) missing = item
        g.DoksRow.Remove(FieldIDs.DokuBez)
        ' A visible field without a value gives an empty name and raises GenerationError with that
        ' field.
        Assert.Equal("", g.Filename)
        Assert.Equal(FieldIDs.DokuBez, missing)
    End Sub
End Class
