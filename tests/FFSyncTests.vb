Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports Xunit

''' <summary>FFSync's folder sync against a DLM_SE made by FFprep's CreateDatabaseForm.</summary>
Public Class FFSyncTests
    ''' <summary>
    ''' Used by RunFFSync to reach the non-public static counters of FFSyncMain and the instance
    ''' property InternalCommandLine.
    ''' </summary>
    Private Const Bf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance

    <Fact>
    Public Sub SyncAddsUpdatesAndRemovesTheRowsOfTheFolder()
        ' Read before TestDatabase.Verbinden so the Finally block can write it back; a Nothing
        ' value is not restored.
        Dim oldServer As String = GetRegistryValue("SQLServer")
        ' The GUID makes the folder unique to this run; Rows matches paths by this prefix, so rows
        ' of other runs stay out of the expected lists.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ffsync" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub"))
        Try
            Dim dlm As DLM = TestDatabase.Verbinden(True)
            ' The settings as ConfigForm saves them, plus the other document types to take.
            Dim cfg As New ConfigClass
            cfg.Load(Nothing)
            cfg.AsString(ConfigItem.WatchedFolderList, "") = folder
            cfg.AsBoolean(ConfigItem.DoSearchOthers, "") = True
            ' Only "pdf" counts as another document type, so getriebe.cfg gets no row in any of
            ' the expected lists.
            cfg.AsString(ConfigItem.PDFExtensions, "") = "pdf"
            cfg.Save(dlm)
            Dim welle As String = IO.Path.Combine(folder, "welle.par")
            Dim asm As String = IO.Path.Combine(folder, "getriebe.asm")
            ' Title, DLM_Gewicht and CreatedVersion fill the document row as Welle, 1.5 and 105;
            ' Kunde goes to the custom properties table as its only entry under this folder.
            IO.File.WriteAllLines(welle, {"[File]", "CreatedVersion|105", "[PropertySet SummaryInformation]", "Title||String|Welle",
                                          "[PropertySet Custom]", "DLM_Gewicht||Double|1.5", "Kunde||String|Muster"})
            ' Each [Family] member gets its own row, getriebe.asm!Var1 and !Var2, with the
            ' assembly's title and weight; the link with count 2 becomes the row welle.par|2.
            IO.File.WriteAllLines(asm, {"[PropertySet SummaryInformation]", "Title||String|Getriebe", "[PropertySet Custom]", "DLM_Gewicht||Double|2.5", "[Family]", "Var1", "Var2", "[Links]", welle & "|0|2"})
            IO.File.WriteAllText(IO.Path.Combine(folder, "sub", "blatt.pdf"), "%PDF")
            IO.File.WriteAllText(IO.Path.Combine(folder, "getriebe.cfg"), "")
            ' ORDER BY 1 sorts by file name, which fixes the order of the expected arrays.
            Dim docs As String = "SELECT " & String.Join(", ", DFN(FieldIDs.Filename), DFN(FieldIDs.Titel), DFN(FieldIDs.Gewicht), DFN(FieldIDs.SEVersion), DFN(FieldIDs.Level0)) &
                " FROM " & Tables(TableIDs.DMS).Name & " d WHERE d." & DFN(FieldIDs.PathAndName) & " LIKE @PathAndName ORDER BY 1"
            Dim ofDocs As String = " JOIN " & Tables(TableIDs.DMS).Name & " d ON d.Id = x.Id WHERE d." & DFN(FieldIDs.PathAndName) & " LIKE @PathAndName"

            Assert.Equal(0, RunFFSync(folder))
            Assert.Equal({"blatt.pdf||0|-1|sub", "getriebe.asm|Getriebe|2.5|0|", "getriebe.asm!Var1|Getriebe|2.5|0|", "getriebe.asm!Var2|Getriebe|2.5|0|", "welle.par|Welle|1.5|105|"},
                         Rows(dlm, folder, docs))
            Assert.Equal({"Kunde|Muster"}, Rows(dlm, folder, "SELECT x.Name, x.SWert FROM " & Tables(TableIDs.DMSCustomProps).Name & " x" & ofDocs))
            Assert.Equal({"welle.par|2"}, Rows(dlm, folder, "SELECT x.LinkDateiname, x.Anzahl FROM " & Tables(TableIDs.DMSasmLinks).Name & " x" & ofDocs))
            ' Over an unchanged folder a run is expected to return 1 instead of 0.
            Assert.Equal(1, RunFFSync(folder))

            ' Without its custom section the weight turns empty while the count stays at 5, so the
            ' row is updated and not added again.
            IO.File.WriteAllLines(welle, {"[File]", "CreatedVersion|105", "[PropertySet SummaryInformation]", "Title||String|Welle 2"})
            Assert.Equal(0, RunFFSync(folder))
            Assert.Equal("welle.par|Welle 2||105|", Rows(dlm, folder, docs).Last)
            Assert.Equal(5, Rows(dlm, folder, docs).Count)

            ' Without a folder argument the first watched folder is taken; the assembly leaves with its members.
            IO.File.Delete(asm)
            Assert.Equal(0, RunFFSync())
            Assert.Equal({"blatt.pdf||0|-1|sub", "welle.par|Welle 2||105|"}, Rows(dlm, folder, docs))
            Assert.Equal(1, RunFFSync())
        Finally
            IO.Directory.Delete(folder, True)
            If oldServer IsNot Nothing Then SQLServerNameOfRegistry = oldServer
        End Try
    End Sub

    ''' <summary>Main as a new process runs it: its own command line and counts starting at zero.</summary>
    Private Shared Function RunFFSync(ParamArray args As String()) As Integer
        ' Reset as Long before each call so counts of an earlier call in this process do not carry
        ' over into the next.
        For Each counter As String In {"DeleteCount", "AddCount", "UpdateCount"}
            GetType(FFSync.FFSyncMain).GetField(counter, Bf).SetValue(Nothing, 0L)
        Next
        ' Sets the non-public InternalCommandLine so the application reports args as its command
        ' line; an empty array stands for a call without arguments.
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", Bf).SetValue(FFSync.My.MyProject.Application, New ObjectModel.ReadOnlyCollection(Of String)(args))
        Return FFSync.FFSyncMain.Main()
    End Function

    ''' <summary>The rows of sql, fields joined by "|"; @PathAndName stands for the entries under folder.</summary>
    Private Shared Function Rows(ByVal dlm As DLM, ByVal folder As String, ByVal sql As String) As List(Of String)
        ' With folder & "%" the LIKE matches the folder and every path below it, such as
        ' ...\sub\blatt.pdf.
        dlm.SQLParam(Tables(TableIDs.DMS), DFN(FieldIDs.PathAndName), folder & "%")
        Dim r As SqlClient.SqlDataReader = CType(dlm.SQLExecute(sql, DBCmd.Reader, "DLM_SE", Nothing), SqlClient.SqlDataReader)
        Dim list As New List(Of String)
        Try
            While r.Read()
                ' Invariant culture keeps 2.5 as "2.5"; a DBNull field becomes an empty string, so
                ' the changed row reads welle.par|Welle 2||105|.
                list.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))))
            End While
        Finally
            r.Close()
        End Try
        Return list
    End Function
End Class
