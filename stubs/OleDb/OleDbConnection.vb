' Stands in for the OLE DB Excel provider (Microsoft.ACE.OLEDB.12.0, "Excel 8.0"), which Mono lacks:
' a connection holds an .xls workbook in memory (read and written with NPOI) and writes it back on
' Close when a command changed it. The first row of a sheet names its columns (HDR=YES).
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Public ReadOnly Property State As ConnectionState = ConnectionState.Closed
        Friend Workbook As HSSFWorkbook
        Friend Geaendert As Boolean
        ' Column types declared by CREATE TABLE on this connection: "sheet|column" -> True for Double.
        Friend ReadOnly SpaltenTyp As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Private _datei As String

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' A missing file opens as an empty workbook; it is created when a command writes into it.
        Public Sub Open()
            Dim csb As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            _datei = CStr(csb("Data Source"))
            If File.Exists(_datei) Then
                Using fs As New FileStream(_datei, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Workbook = New HSSFWorkbook(fs)
                End Using
            Else
                Workbook = New HSSFWorkbook()
            End If
            Geaendert = False
            _State = ConnectionState.Open
        End Sub

        Public Sub Close()
            If _State = ConnectionState.Open AndAlso Geaendert Then
                Using fs As New FileStream(_datei, FileMode.Create, FileAccess.Write)
                    Workbook.Write(fs)
                End Using
            End If
            Workbook = Nothing
            _State = ConnectionState.Closed
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Lists the sheets as "Name$" ('Name$' when the name holds a space), sorted by name as the
        ' provider does. Restriction 4 is the table type; every sheet is of type TABLE.
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            If schema <> OleDbSchemaGuid.Tables Then Throw New ArgumentException("Nur OleDbSchemaGuid.Tables wird unterstützt.")
            If _State <> ConnectionState.Open Then Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
            Dim dt As New DataTable("Tables")
            For Each c As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                dt.Columns.Add(c, GetType(String))
            Next
            Dim typ As Object = If(restrictions IsNot Nothing AndAlso restrictions.Length > 3, restrictions(3), Nothing)
            If typ IsNot Nothing AndAlso Not "TABLE".Equals(typ) Then Return dt
            Dim namen As New List(Of String)
            For i As Integer = 0 To Workbook.NumberOfSheets - 1
                namen.Add(Workbook.GetSheetName(i) & "$")
            Next
            namen.Sort(StringComparer.OrdinalIgnoreCase)
            For Each n As String In namen
                dt.Rows.Add(DBNull.Value, DBNull.Value, If(n.Contains(" "), "'" & n & "'", n), "TABLE")
            Next
            Return dt
        End Function

        ' "[Sheet1$]", "Sheet1$" and "'My Sheet$'" all name a sheet of the workbook. A sheet name
        ' holds at most 31 characters: a longer table name means the sheet named by its start.
        Friend Function Blatt(name As String) As ISheet
            If _State <> ConnectionState.Open Then Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
            Dim sh As ISheet = Workbook.GetSheet(BlattName(name))
            If sh Is Nothing Then Throw New InvalidOperationException(String.Format("The Microsoft Access database engine could not find the object '{0}'.", name))
            Return sh
        End Function

        Friend Shared Function BlattName(name As String) As String
            Return Strings.Left(name.Trim.Trim("'"c).TrimEnd("$"c), 31)
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public NotInheritable Class OleDbEnumerator
        ' This stand-in is the one provider installed.
        Public Shared Function GetRootEnumerator() As OleDbDataReader
            Return New OleDbDataReader({"SOURCES_NAME", "SOURCES_DESCRIPTION"},
                New List(Of Object()) From {New Object() {"Microsoft.ACE.OLEDB.12.0", "Microsoft Office 12.0 Access Database Engine OLE DB Provider"}}, Nothing)
        End Function
    End Class

End Namespace
