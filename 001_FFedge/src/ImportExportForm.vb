' Moves property values between a Solid Edge document, wrapped in FFDocument, and an external
' file: either an .xls workbook reached through OLE DB or a text template with <Name>
' placeholders. Import and Export each load a configured property table, let GetFields turn it
' into a name/value dictionary plus a one-entry key dictionary, and then dispatch on the file
' extension. Workbook rows are found by matching the key column, then inserted or updated.
' Template export fills a copy and opens it; template import fills a copy, opens it, and reads
' back from an "import" table. Option Compare Text makes the = and Select Case string tests
' case-insensitive.
Option Compare Text
Imports System.Data.OleDb
Friend Class ImportExportForm
    ''' <summary>
    ''' Created once in the constructor; every handler reads from or writes to this wrapper.
    ''' </summary>
    Dim doc As FFDocument

#Region "Constructor"
    Public Sub New(theDocument As SolidEdgeFramework.SolidEdgeDocument)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        doc = New FFDocument(theDocument)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

    Private Sub ImportExportForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Restores the paths that the file selection handlers saved in DB.Config.
        ImportDatei.Text = DB.Config(FastFinderCommons.Configuration.ConfigItem.ImportFile)
        Exportdatei.Text = DB.Config(FastFinderCommons.Configuration.ConfigItem.ExportFile)
    End Sub

#Region "Import"
    Private Sub Import_Click(sender As Object, e As EventArgs) Handles Import.Click

        ' GetFields fills this ByRef as a side effect. It ends up with at most one entry: the key
        ' column that identifies the matching workbook or table row.
        Dim Index As New Dictionary(Of [String], [String])()
        Try
            ' Looks for a table specific to the document type first ("Import" plus a type suffix)
            ' and falls back to the generic "Import" table.
            Dim TableImport As DataTable = DB.fuellenEigenschaftsTabelle("Import" & DB.getExtensionFromDocumentTypeConstants(doc.SEDocument.Type))
            If TableImport.Rows.Count = 0 Then
                TableImport = DB.fuellenEigenschaftsTabelle("Import")
            End If
            If TableImport.Rows.Count = 0 Then
                ' Returns silently, with no message, when neither table has rows.
                Exit Sub
            End If


            Dim Daten As Dictionary(Of String, String)
            ' Only a name ending in .xls, matched case-insensitively through ToLower, takes the
            ' workbook path; ".xlsx" and every other name go to the template reader.
            If ImportDatei.Text.ToLower.EndsWith(".xls") Then
                ' From the GetFields result, XLSRead uses only the keys, as the columns to fetch;
                ' the key dictionary supplies the row filter.
                Daten = XLSRead(GetFields(doc, TableImport, Index), Index, ImportDatei.Text)
            Else
                Daten = TPLRead(GetFields(doc, TableImport, Index), Index, ImportDatei.Text)
            End If

            ' An empty result covers several cases: no matching row, an unreadable file, or any
            ' failure in TPLRead.
            If Daten.Count > 0 Then
                SetFields(doc, Daten)
            Else
                MsgBox(DB.trans.late(881, "Keine Daten für den Import gefunden."), MsgBoxStyle.Exclamation, DB.trans.late(882, " Fehler Import."))
            End If
        Catch ex As Exception
            MsgBox(ex.Message + DB.trans.late(882, " Fehler Import."))
        End Try

    End Sub

#End Region

#Region "Export"
    Private Sub Export_Click(sender As Object, e As EventArgs) Handles Export.Click

        Dim Index As New Dictionary(Of [String], [String])()
        Try
            Dim Fehler As Boolean = False
            Dim TableExport As DataTable = DB.fuellenEigenschaftsTabelle("Export" & DB.getExtensionFromDocumentTypeConstants(doc.SEDocument.Type))
            If TableExport.Rows.Count = 0 Then
                TableExport = DB.fuellenEigenschaftsTabelle("Export")
            End If
            If TableExport.Rows.Count = 0 Then
                Exit Sub
            End If

            If Exportdatei.Text.ToLower.EndsWith(".xls") Then
                ' The two writers report in opposite senses. XLSWrite returns True on success, so
                ' it is negated here, while TPLWrite already returns True on error.
                Fehler = Not XLSWrite(GetFields(doc, TableExport, Index), Index, Exportdatei.Text)
            Else
                ' The template writer needs no row key, so Index is filled but unused here.
                Fehler = TPLWrite(GetFields(doc, TableExport, Index), Exportdatei.Text)
            End If

            If Fehler Then
                MsgBox(DB.trans.late(883, "Fehler Export."))
            End If

        Catch ex As Exception
            MsgBox(ex.Message + DB.trans.late(883, "Fehler Export."))
        End Try

    End Sub
#End Region

#Region "Hilfsfunktionen"
#Region "Get/Set"
    ''' <summary>
    ''' Only rows whose Ja_Nein flag is set are used, and ID_Nr selects the source. "Custom" rows
    ''' read a custom property, and every other row, including "Index", reads the document field
    ''' mapped through DB.Config. An "Index" row also replaces the Index dictionary's content, so
    ''' only the last one counts. A repeated Bezeichnung makes Dictionary.Add throw, which the
    ''' calling handler reports.
    ''' </summary>
    Private Function GetFields(Doc As FFDocument, Table As DataTable, ByRef Index As Dictionary(Of [String], [String])) As Dictionary(Of [String], [String])
        Dim Daten As New Dictionary(Of [String], [String])()
        For Each rw As DataRow In Table.Rows
            Dim wert As Object = "egal"
            If rw.Item("Ja_Nein") Then

                Dim name As String
                Try
                    ' A missing ID_Nr column or a DBNull entry leaves name empty, so the row is
                    ' read as an ordinary document field.
                    If rw.Item("ID_Nr") Is DBNull.Value Then
                        name = ""
                    Else
                        name = rw.Item("ID_Nr")
                    End If
                Catch ex As Exception
                    name = ""
                End Try

                Dim dict_name As String = rw.Item("Bezeichnung")
                Dim spaltenname As String = dict_name

                If name = "Index" Then
                    wert = Doc.getCustomProperty(dict_name)
                    spaltenname = dict_name
                    ' The custom property value stored here is replaced a few lines below by Clear
                    ' and a new Add, because an "Index" row is not "Custom" and falls into the
                    ' Else branch.
                    Index.Add(spaltenname, wert)
                End If

                If name = "Custom" Then

                    wert = Doc.getCustomProperty(dict_name)
                    spaltenname = dict_name
                    Daten.Add(spaltenname, wert)
                Else
                    ' DBFieldID comes from the column whose name matches Bezeichnung, and
                    ' FFDocument's default indexer returns the field that AsString reads.
                    Dim field = Doc(DB.Config.DoKColumnByName(dict_name).DBFieldID)
                    spaltenname = dict_name
                    If name = "Index" Then
                        Index.Clear()
                        Index.Add(spaltenname, field.AsString)
                    End If
                    Daten.Add(spaltenname, field.AsString)
                End If

            End If
        Next
        Return Daten

    End Function

    ''' <summary>
    ''' Routes each imported value to the document. A fixed set of names goes to dedicated
    ''' properties; both the revision designation name and "Revision_Nr" write RevBez. Other names
    ''' go to the mapped document field, or else to a custom property. The Boolean result is never
    ''' assigned, so it is always False, and the caller ignores it.
    ''' </summary>
    Private Function SetFields(ByVal Doc As FFDocument, Values As Dictionary(Of [String], [String])) As Boolean
        For Each sfield In Values

            Select Case sfield.Key
                Case FastFinderCommons.DLM.DFN(FastFinderCommons.DLM.FileDFN.Revision_Bezeichnung)
                    Doc.RevBez = sfield.Value
                Case "Material"
                    Doc.Material = sfield.Value
                Case "Revision_Text"
                    Doc.RevText = sfield.Value
                Case "Revision_Nr"
                    Doc.RevBez = sfield.Value
                Case "Revision_Name"
                    Doc.RevisionVon = sfield.Value
                Case Else
                    Dim spfieldId As FastFinderCommons.DLM.FieldIDs = DB.Config.DoKColumnByName(sfield.Key).DBFieldID
                    ' An enum compared with Nothing is compared with its zero value. A name whose
                    ' column maps to field ID zero is therefore stored as a custom property
                    ' instead.
                    If Not spfieldId = Nothing Then
                        Doc.Item(spfieldId) = New FFDocument.SEPropType(sfield.Value, DB.Config.DokColumnByFieldID(spfieldId))
                    Else
                        Doc.setCustomProperty(sfield.Key, sfield.Value)
                    End If
            End Select
        Next
    End Function

#End Region
#Region "Textmarkenvorlage"
    ''' <summary>
    ''' Returns True on error. An empty name from replaceTemplates, meaning the copy could not be
    ''' written, counts as an error, as does any exception when opening the file.
    ''' </summary>
    Private Function TPLWrite(Values As Dictionary(Of [String], [String]), readerFileName As [String]) As Boolean
        Dim Fehler As Boolean = False


        Try

            Dim fileName As String = replaceTemplates(Values, readerFileName)

            If fileName.Length > 0 Then
                ' The path is quoted so that Process.Start hands the filled copy to the system to
                ' open, even when the path contains spaces.
                Process.Start("""" & fileName & """")
            Else
                Return True
            End If

            Fehler = False
        Catch ex As Exception
            Fehler = True
        End Try
        Return Fehler
    End Function

#End Region
#Region "XLS"
    ''' <summary>
    ''' Writes one row per call. If the workbook has no table, an "Export" sheet is created with a
    ''' char(255) column for each value name. The row whose key column equals the Index value is
    ''' then looked up and updated, or a new row is inserted.
    ''' </summary>
    Private Function XLSWrite(Values As Dictionary(Of [String], [String]), Index As Dictionary(Of [String], [String]), FileName As String, Optional Tablename As String = "") As Boolean
        Dim myExcelCon As String = XLSConnectionString(FileName)

        Dim myConnection As New OleDb.OleDbConnection(myExcelCon)
        myConnection.Open()
        Dim myCmd As System.Data.OleDb.OleDbCommand
        Dim ExecSQL As String


        If myConnection.State <> ConnectionState.Open Then Return False

        myCmd = myConnection.CreateCommand
        If Tablename.Length = 0 Then
            Try
                ' The four restriction slots are catalog, schema, table name and table type. Only
                ' the type is set, so that only real tables, meaning sheets, are listed, and the
                ' first one is used.
                Dim Tables As DataTable = myConnection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                If Tables.Rows.Count > 0 Then
                    Tablename = Tables.Rows(0)("TABLE_NAME")
                    ' OLE DB lists Excel worksheets with a trailing "$", and that form is what the
                    ' queries address.
                    If Not Tablename.EndsWith("$") Then Tablename = Tablename & "$"
                Else
                    Tablename = "Export"
                    Dim SQL_CreateTable As String = "CREATE TABLE [" & Tablename & "]("

                    Dim Frist As Boolean = True
                    For Each e As KeyValuePair(Of [String], [String]) In Values
                        If Frist Then
                            SQL_CreateTable = SQL_CreateTable + "[" & e.Key & "] char(255)"
                            Frist = False
                        Else
                            SQL_CreateTable = SQL_CreateTable + ", [" & e.Key & "] char(255)"
                        End If
                    Next
                    SQL_CreateTable = SQL_CreateTable + ")"
                    myCmd.CommandText = SQL_CreateTable
                    myCmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                myConnection.Close()
                Return False
            End Try

        End If
        ' A table created above as "Export" becomes "Export$" here, while an existing "Sheet1$" is
        ' left as it is.
        If Not Tablename.EndsWith("$") Then Tablename = Tablename & "$"
        ' The padding spaces let plain concatenation produce, for example, "SELECT * FROM
        ' [Export$] WHERE [Nr] = ?".
        Tablename = " [" & Tablename & "] "
        Dim wherexls As String = "WHERE "


        Dim frist2 As Boolean = True
        For Each e As KeyValuePair(Of [String], [String]) In Index
            If frist2 Then
                wherexls = wherexls & "[" & e.Key & "] = ?"
                frist2 = False
            Else
                wherexls = wherexls & " AND [" & e.Key & "] = ?"
            End If
            ' OLE DB placeholders are positional, so parameters must be added in the same order as
            ' the "?" marks. Nothing becomes "" so that the parameter always has a value.
            myCmd.Parameters.AddWithValue("?", If(e.Value, ""))
        Next

        ExecSQL = "SELECT * FROM" & Tablename & wherexls
        myCmd.CommandText = ExecSQL

        Dim result As Object
        ' ExecuteScalar returns Nothing when no row matches, which selects the insert branch.
        result = myCmd.ExecuteScalar()
        If result Is Nothing Then
            '  EINFÜGEN
            Dim sqlfelder As String = "("
            Dim sqlwerte As String = " VALUES("
            Dim Frist As Boolean = True
            ' The parameters for the key lookup are dropped, because the INSERT needs only one
            ' value per column, in Values order.
            myCmd.Parameters.Clear()
            For Each e As KeyValuePair(Of [String], [String]) In Values
                If Frist Then
                    sqlfelder = sqlfelder + "[" & e.Key & "]"
                    sqlwerte = sqlwerte + "?"
                    Frist = False
                Else
                    sqlfelder = sqlfelder + ", [" & e.Key & "]"
                    sqlwerte = sqlwerte + ", ?"
                End If
                myCmd.Parameters.AddWithValue("?", If(e.Value, ""))
            Next
            sqlfelder = sqlfelder + ")"
            sqlwerte = sqlwerte + ")"
            ExecSQL = "INSERT INTO" & Tablename & sqlfelder & sqlwerte
            myCmd.CommandText = ExecSQL

        Else
            '  UPDATE
            Dim sqlsets As String = "SET "
            Dim Frist As Boolean = True
            ' For the UPDATE, the SET values come first and the key values are added again after
            ' them, matching the order of the "?" marks in "SET ... WHERE ...".
            myCmd.Parameters.Clear()
            For Each e As KeyValuePair(Of [String], [String]) In Values
                If Frist Then
                    sqlsets = sqlsets + "[" & e.Key & "] = ? "
                    Frist = False
                Else
                    sqlsets = sqlsets + ", [" & e.Key & "] = ? "
                End If
                myCmd.Parameters.AddWithValue("?", If(e.Value, ""))
            Next
            For Each e As KeyValuePair(Of [String], [String]) In Index
                myCmd.Parameters.AddWithValue("?", If(e.Value, ""))
            Next
            ExecSQL = "UPDATE" & Tablename & sqlsets & wherexls
            myCmd.CommandText = ExecSQL

        End If
        ' Runs whichever INSERT or UPDATE was built. An exception here propagates to Export_Click,
        ' which shows it.
        myCmd.ExecuteNonQuery()

        Try
            myConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Mirrors XLSWrite for reading. It locates the first sheet, selects the rows whose key column
    ''' matches, and copies the named columns of the first such row into a new dictionary. Every
    ''' early exit returns that dictionary empty.
    ''' </summary>
    Private Function XLSRead(Values As Dictionary(Of [String], [String]), Index As Dictionary(Of [String], [String]), FileName As String, Optional Tablename As String = "") As Dictionary(Of [String], [String])
        Dim Data As New Dictionary(Of [String], [String])()
        Dim myExcelCon As String = XLSConnectionString(FileName)

        Dim myConnection As New OleDb.OleDbConnection(myExcelCon)
        myConnection.Open()
        Dim myCmd As System.Data.OleDb.OleDbCommand
        Dim ExecSQL As String


        If myConnection.State <> ConnectionState.Open Then Return Data

        myCmd = myConnection.CreateCommand
        If Tablename.Length = 0 Then
            Try
                Dim Tables As DataTable = myConnection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                If Tables.Rows.Count > 0 Then
                    Tablename = Tables.Rows(0)("TABLE_NAME")
                    If Not Tablename.EndsWith("$") Then Tablename = Tablename & "$"
                Else
                    MsgBox(DB.trans.late(884, "Keine Daten vorhanden"), MsgBoxStyle.Exclamation)
                    myConnection.Close()
                    Return Data
                End If
            Catch ex As Exception
                myConnection.Close()
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Return Data
            End Try

        End If
        If Not Tablename.EndsWith("$") Then Tablename = Tablename & "$"

        Tablename = " [" & Tablename & "] "
        Dim wherexls As String = "WHERE "

        ' GetFields leaves at most one key entry, so the clause holds a single comparison.
        For Each feld As KeyValuePair(Of [String], [String]) In Index
            wherexls = wherexls & "[" & feld.Key & "] = ?"
            myCmd.Parameters.AddWithValue("?", If(feld.Value, ""))
        Next

        ExecSQL = "SELECT * FROM" & Tablename & wherexls
        myCmd.CommandText = ExecSQL


        Dim userReader As System.Data.OleDb.OleDbDataReader
        userReader = myCmd.ExecuteReader



        ' Only the first matching row is read; any further matches are ignored.
        If userReader.HasRows Then
            userReader.Read()
            For Each feld As KeyValuePair(Of [String], [String]) In Values
                Try
                    Dim Wert

                    Try
                        ' Asking the reader for an unknown column name throws, so a column missing
                        ' from the sheet yields "" instead of stopping the import.
                        Wert = userReader(feld.Key).ToString
                    Catch ex As Exception
                        Wert = ""
                    End Try

                    Data.Add(feld.Key, Wert)
                Catch ex As Exception
                    MsgBox(ex.Message & "", MsgBoxStyle.Exclamation, DB.trans.late(882, " Fehler Import."))
                End Try
            Next

        End If

        Try
            myConnection.Close()
        Catch ex As Exception

        End Try

        Return Data

    End Function

#End Region
#Region "TPL"
    Private Function TPLRead(Values As Dictionary(Of [String], [String]), Index As Dictionary(Of [String], [String]), readerFileName As [String]) As Dictionary(Of [String], [String])
        Dim Data As New Dictionary(Of [String], [String])()
        ' Any exception results in an empty dictionary, which Import_Click reports as "no data
        ' found". Only the rows whose index column holds the document's index value are read.
        Try
            ' The template is filled with the document's current values first, so the opened copy
            ' shows them before the database query runs.
            Dim fileName As String = replaceTemplates(Values, readerFileName)

            If fileName.Length > 0 Then
                Process.Start("""" & fileName & """")
                Dim SelectStm3 As String = "Select * FROM import "
                Dim SQLWhere As String = ""
                For Each feld As KeyValuePair(Of [String], [String]) In Index
                    SQLWhere = SQLWhere + String.Format("WHERE [{0}] = @Index", feld.Key)
                    ' The key value is bound as @Index instead of being written into the SQL text;
                    ' Nothing is sent as "".
                    DB.GlobalDLM.SQLParam(Nothing, "Index", If(feld.Value, ""))
                Next

                Dim userReader As System.Data.SqlClient.SqlDataReader
                userReader = DB.GlobalDLM.SQLExecute(SelectStm3 & SQLWhere, 3, "DLM_SE", Nothing)

                While userReader.Read()
                    For Each feld As [String] In Values.Keys
                        ' A second matching row repeats the same keys and makes Data.Add throw,
                        ' and CStr also throws on a DBNull column. Either case ends in the empty
                        ' result described above.
                        Data.Add(feld, CStr(userReader(feld)))
                    Next
                End While


            End If

        Catch ex As Exception
            Data.Clear()
        End Try

        Return Data

    End Function

#End Region
#Region "Connection Strings"
    ''' <summary>
    ''' Picks an Excel-capable OLE DB provider by scanning the installed ones. If both ACE 12.0 and
    ''' Jet 4.0 are present, the one listed last wins. If neither is present, it throws with a
    ''' translated message, which the Import and Export handlers show.
    ''' </summary>
    Public Function XLSConnectionString(ByVal XLSFileName As String, Optional ByVal withHeader As Boolean = False) As String
        Dim rootEnumerator As OleDbDataReader = OleDbEnumerator.GetRootEnumerator()
        Dim Provider As String = ""
        Dim ExcelOnTBD As Boolean = False
        Debug.WriteLine(Now & ": OLE DB - installed Providers")
        Debug.Indent()
        While rootEnumerator.Read
            ' Column 0 of the root enumerator holds the provider's registered name, which is
            ' compared exactly.
            Dim SourcesName As String = rootEnumerator(0)
            Debug.WriteLine(Now & ": " & SourcesName)
            If SourcesName.Equals("Microsoft.ACE.OLEDB.12.0") OrElse SourcesName.Equals("Microsoft.Jet.OLEDB.4.0") Then
                Provider = SourcesName
                ExcelOnTBD = True
            End If
        End While
        Debug.Unindent()
        Debug.WriteLine(Now & ": Using : " & Provider)
        If ExcelOnTBD = False Then Throw New Exception(DB.trans.late(683, "Es steht kein Excel OLE DB zur Verfügung!"))
        Dim ExcelVersion As String = "Excel 8.0"

        If withHeader Then
            ' With a header, the extended properties must be quoted because they contain two
            ' settings separated by a semicolon.
            Return "Provider=" & Provider & ";Data Source=" & XLSFileName & ";Extended Properties=""" & ExcelVersion & ";HDR=YES"""
        Else
            Return "Provider=" & Provider & ";Data Source=" & XLSFileName & ";Extended Properties=" & ExcelVersion & ";"
        End If
    End Function
#End Region
#End Region

#Region "Dateiauswahl"
    Private Sub SelectImportDatei_Click(sender As Object, e As EventArgs) Handles SelectImportDatei.Click
        With OpenFileDialog1
            .InitialDirectory = System.IO.Path.GetDirectoryName(ImportDatei.Text)
            .FileName = System.IO.Path.GetFileName(ImportDatei.Text)
            .Filter = "Importvorlage (*.*)|*.*|Exceldatei (*.xls)|*.xls"
            .Multiselect = False
            .Title = DB.trans.late(885, "Importdatei auswählen")
            If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ImportDatei.Text = .FileName
                ' Saving the choice here is what lets the Load handler restore it the next time
                ' the form opens.
                DB.Config(FastFinderCommons.Configuration.ConfigItem.ImportFile) = ImportDatei.Text
            End If
        End With
    End Sub

    Private Sub SelectExportDatei_Click(sender As Object, e As EventArgs) Handles SelectExportDatei.Click
        ' OpenFileDialog checks by default that the chosen file exists, so an export target must
        ' already exist before it can be picked.
        With OpenFileDialog1
            .InitialDirectory = System.IO.Path.GetDirectoryName(Exportdatei.Text)
            .FileName = System.IO.Path.GetFileName(Exportdatei.Text)
            .Filter = "Exportvorlage (*.*)|*.*|Exceldatei (*.xls)|*.xls"
            .Multiselect = False
            .Title = DB.trans.late(886, "Exportdatei auswählen")
            If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Exportdatei.Text = .FileName
                DB.Config(FastFinderCommons.Configuration.ConfigItem.ExportFile) = Exportdatei.Text
            End If
        End With

    End Sub
#End Region

    ''' <summary>
    ''' Copies the template line by line, replacing each "&lt;Key&gt;" with its value. For example,
    ''' "Material: &lt;Material&gt;" with Material = "S235" becomes "Material: S235". String.Replace
    ''' is case-sensitive regardless of Option Compare Text. Any exception turns the result into "",
    ''' which both template callers treat as failure.
    ''' </summary>
    Private Function replaceTemplates(Values As Dictionary(Of [String], [String]), readerFileName As [String]) As String
        ' The copy always goes to "ff" plus the template's extension in the application's folder,
        ' so each call overwrites the previous copy; for "form.doc" that is "ff.doc".
        Dim writerFileName As String = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName) + "\ff" + System.IO.Path.GetExtension(readerFileName)

        Try
            Dim line As String = ""
            Dim reader As New System.IO.StreamReader(readerFileName)
            Dim writer As New System.IO.StreamWriter(writerFileName)

            Do
                line = reader.ReadLine()

                ' ReadLine returns Nothing at the end of the file, which also ends the loop, so
                ' this check keeps a Nothing line from being written.
                If Not line Is Nothing Then
                    For Each sfield In Values
                        line = line.Replace("<" & sfield.Key & ">", sfield.Value)
                    Next
                    writer.WriteLine(line)
                End If
            Loop Until line Is Nothing

            writer.Close()
            reader.Close()

        Catch ex As Exception
            writerFileName = ""
        End Try

        Return writerFileName
    End Function
End Class
