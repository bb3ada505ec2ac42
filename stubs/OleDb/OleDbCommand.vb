' Stands in for the OLE DB Excel provider's commands. It runs the SQL the callers send to a sheet
' ([Name$]) with positional "?" parameters: SELECT * FROM [t] [WHERE [a] = ? AND ...],
' INSERT INTO [t] ([a], ...) VALUES(?, ...), UPDATE [t] SET [a] = ?, ... [WHERE ...] and
' CREATE TABLE [t]([a] char(255), [b] Double, ...), which adds a sheet with a header row.
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel

Namespace Global.System.Data.OleDb

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Liste As New List(Of OleDbParameter)

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Liste.Add(p)
            Return p
        End Function

        Public Sub Clear()
            Liste.Clear()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Private Const Nm As String = "\[([^\]]+)\]"
        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private Shared ReadOnly ReSelect As New Regex("^\s*SELECT\s+\*\s+FROM\s*" & Nm & "\s*(?:WHERE\s+(.+?))?\s*$", Opt)
        Private Shared ReadOnly ReInsert As New Regex("^\s*INSERT\s+INTO\s*" & Nm & "\s*\((.*)\)\s*VALUES\s*\((.*)\)\s*$", Opt)
        Private Shared ReadOnly ReUpdate As New Regex("^\s*UPDATE\s*" & Nm & "\s*SET\s+(.+?)\s*(?:WHERE\s+(.+?))?\s*$", Opt)
        Private Shared ReadOnly ReCreate As New Regex("^\s*CREATE\s+TABLE\s*" & Nm & "\s*\((.*)\)\s*$", Opt)
        Private Shared ReadOnly ReGleich As New Regex("^\s*" & Nm & "\s*=\s*\?\s*$")
        Private Shared ReadOnly ReSpalte As New Regex("^\s*" & Nm & "\s*(\w*)")

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        ''' <summary>
        ''' This stub understands only SELECT * FROM [sheet], with an optional WHERE made of
        ''' [column] = ? terms joined by AND. Column lists, literal values, OR and other operators
        ''' throw a syntax error here, although the real provider runs them. Of the behavior flags,
        ''' only CloseConnection has an effect; the stub ignores the others.
        ''' </summary>
        Public Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim m As Match = ReSelect.Match(CommandText)
            If Not m.Success Then Throw Syntaxfehler()
            Dim t As New Tabelle(Connection, m.Groups(1).Value)
            Dim k As Integer = 0
            Dim bed As List(Of KeyValuePair(Of Integer, Object)) = Bedingungen(t, m.Groups(2), k)
            Dim zeilen As New List(Of Object())
            For Each r As Integer In t.Zeilen
                Dim werte As Object() = t.Werte(r)
                If Passt(werte, bed) Then zeilen.Add(werte)
            Next
            Return New OleDbDataReader(t.Namen.ToArray, zeilen, If(behavior = CommandBehavior.CloseConnection, Connection, Nothing))
        End Function

        ' The first column of the first row found, or Nothing when no row is found.
        Public Function ExecuteScalar() As Object
            Dim rd As OleDbDataReader = ExecuteReader()
            Return If(rd.Read, rd.GetValue(0), Nothing)
        End Function

        ' Returns the number of rows written (-1 for CREATE TABLE).
        Public Function ExecuteNonQuery() As Integer
            Dim m As Match = ReCreate.Match(CommandText)
            If m.Success Then Return Anlegen(m)
            Dim k As Integer = 0
            ' Every INSERT or UPDATE value must be a ? placeholder. A literal value in the SQL
            ' throws a syntax error in this stub, although the real provider accepts it.
            m = ReInsert.Match(CommandText)
            If m.Success Then
                Dim t As New Tabelle(Connection, m.Groups(1).Value)
                Dim felder As String() = m.Groups(2).Value.Split(","c)
                Dim platz As String() = m.Groups(3).Value.Split(","c)
                If felder.Length <> platz.Length Then Throw New InvalidOperationException("Number of query values and destination fields are not the same.")
                Dim werte As New Dictionary(Of Integer, Object)
                For i As Integer = 0 To felder.Length - 1
                    Dim f As Match = ReSpalte.Match(felder(i))
                    If Not f.Success OrElse platz(i).Trim <> "?" Then Throw Syntaxfehler()
                    Dim sp As Integer = t.Spalte(f.Groups(1).Value)
                    werte(sp) = t.Typisiert(sp, Param(k))
                Next
                Dim zeile As IRow = t.Blatt.CreateRow(t.Blatt.LastRowNum + 1)
                For Each w As KeyValuePair(Of Integer, Object) In werte
                    Setze(zeile, w.Key, w.Value)
                Next
                Connection.Geaendert = True
                Return 1
            End If
            m = ReUpdate.Match(CommandText)
            If Not m.Success Then Throw Syntaxfehler()
            Dim tu As New Tabelle(Connection, m.Groups(1).Value)
            Dim neu As New Dictionary(Of Integer, Object)
            For Each teil As String In m.Groups(2).Value.Split(","c)
                Dim g As Match = ReGleich.Match(teil)
                If Not g.Success Then Throw Syntaxfehler()
                Dim sp As Integer = tu.Spalte(g.Groups(1).Value)
                neu(sp) = tu.Typisiert(sp, Param(k))
            Next
            Dim bed As List(Of KeyValuePair(Of Integer, Object)) = Bedingungen(tu, m.Groups(3), k)
            Dim n As Integer = 0
            For Each r As Integer In tu.Zeilen
                If Passt(tu.Werte(r), bed) Then
                    Dim zeile As IRow = If(tu.Blatt.GetRow(r), tu.Blatt.CreateRow(r))
                    For Each w As KeyValuePair(Of Integer, Object) In neu
                        Setze(zeile, w.Key, w.Value)
                    Next
                    n += 1
                End If
            Next
            If n > 0 Then Connection.Geaendert = True
            Return n
        End Function

        ''' <summary>
        ''' Of the declared column types, only Double is remembered. Every other declared type is
        ''' treated as text by later INSERT and UPDATE, whereas the real provider keeps types such
        ''' as dates.
        ''' </summary>
        Private Function Anlegen(m As Match) As Integer
            Dim name As String = OleDbConnection.BlattName(m.Groups(1).Value)
            If Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
            If Connection.Workbook.GetSheet(name) IsNot Nothing Then Throw New InvalidOperationException(String.Format("Table '{0}' already exists.", name))
            Dim kopf As IRow = Connection.Workbook.CreateSheet(name).CreateRow(0)
            Dim teile As String() = m.Groups(2).Value.Split(","c)
            For i As Integer = 0 To teile.Length - 1
                Dim s As Match = ReSpalte.Match(teile(i))
                If Not s.Success Then Throw Syntaxfehler()
                kopf.CreateCell(i).SetCellValue(s.Groups(1).Value)
                Connection.SpaltenTyp(name & "|" & s.Groups(1).Value) = s.Groups(2).Value.Equals("Double", StringComparison.OrdinalIgnoreCase)
            Next
            Connection.Geaendert = True
            Return -1
        End Function

        ' "[a] = ? AND [b] = ?" as pairs of column index and parameter value.
        Private Function Bedingungen(t As Tabelle, wo As Group, ByRef k As Integer) As List(Of KeyValuePair(Of Integer, Object))
            Dim bed As New List(Of KeyValuePair(Of Integer, Object))
            If Not wo.Success Then Return bed
            For Each teil As String In Regex.Split(wo.Value, "\s+AND\s+", RegexOptions.IgnoreCase)
                Dim g As Match = ReGleich.Match(teil)
                If Not g.Success Then Throw Syntaxfehler()
                bed.Add(New KeyValuePair(Of Integer, Object)(t.Spalte(g.Groups(1).Value), Param(k)))
            Next
            Return bed
        End Function

        ' An empty cell equals nothing. Numbers compare as numbers, text without regard to case.
        Private Shared Function Passt(werte As Object(), bed As List(Of KeyValuePair(Of Integer, Object))) As Boolean
            For Each b As KeyValuePair(Of Integer, Object) In bed
                Dim w As Object = werte(b.Key)
                If w Is DBNull.Value OrElse b.Value Is Nothing OrElse b.Value Is DBNull.Value Then Return False
                If TypeOf w Is Double Then
                    If Not IsNumeric(b.Value) OrElse CDbl(b.Value) <> CDbl(w) Then Return False
                ElseIf String.Compare(Convert.ToString(w), Convert.ToString(b.Value), StringComparison.CurrentCultureIgnoreCase) <> 0 Then
                    Return False
                End If
            Next
            Return True
        End Function

        Private Function Param(ByRef k As Integer) As Object
            If k >= Parameters.Liste.Count Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            k += 1
            Return Parameters.Liste(k - 1).Value
        End Function

        Private Shared Sub Setze(zeile As IRow, spalte As Integer, wert As Object)
            Dim c As ICell = zeile.GetCell(spalte)
            If wert Is DBNull.Value Then
                If c IsNot Nothing Then zeile.RemoveCell(c)
                Return
            End If
            If c Is Nothing Then c = zeile.CreateCell(spalte)
            If TypeOf wert Is Double Then c.SetCellValue(CDbl(wert)) Else c.SetCellValue(CStr(wert))
        End Sub

        Private Function Syntaxfehler() As Exception
            Return New InvalidOperationException("Syntax error in SQL statement: " & CommandText)
        End Function

        ' A sheet seen as a table: the first row holds the column names (blank: F1, F2, ...), every
        ' later row up to the last one is a data row, as wide as the widest row.
        Private Class Tabelle
            Public ReadOnly Blatt As ISheet
            Public ReadOnly Namen As New List(Of String)
            Public ReadOnly Zeilen As New List(Of Integer)
            Private ReadOnly _con As OleDbConnection

            Public Sub New(con As OleDbConnection, name As String)
                _con = con
                Blatt = con.Blatt(name)
                If Blatt.PhysicalNumberOfRows = 0 Then Return
                Dim breite As Integer = 0
                For r As Integer = Blatt.FirstRowNum To Blatt.LastRowNum
                    Dim z As IRow = Blatt.GetRow(r)
                    If z IsNot Nothing Then breite = Math.Max(breite, CInt(z.LastCellNum))
                    If r > Blatt.FirstRowNum Then Zeilen.Add(r)
                Next
                Dim kopf As IRow = Blatt.GetRow(Blatt.FirstRowNum)
                For c As Integer = 0 To breite - 1
                    Dim v As Object = Wert(kopf.GetCell(c))
                    Namen.Add(If(v Is DBNull.Value, "F" & (c + 1), Convert.ToString(v)))
                Next
            End Sub

            Public Function Spalte(name As String) As Integer
                Dim i As Integer = Namen.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New InvalidOperationException(String.Format("Unknown field name: '{0}'.", name))
                Return i
            End Function

            Public Function Werte(r As Integer) As Object()
                Dim z As IRow = Blatt.GetRow(r)
                Dim w(Namen.Count - 1) As Object
                For c As Integer = 0 To Namen.Count - 1
                    w(c) = If(z Is Nothing, DBNull.Value, Wert(z.GetCell(c)))
                Next
                Return w
            End Function

            ' A value as the column stores it: Double when CREATE TABLE declared it Double (without a
            ' declaration: when its first filled data cell is a number), else text; empty is DBNull.
            ' Text converts to Double in the current culture, and text that is no number throws.
            Public Function Typisiert(spalte As Integer, v As Object) As Object
                If v Is Nothing OrElse v Is DBNull.Value OrElse "".Equals(v) Then Return DBNull.Value
                Dim zahl As Boolean
                If Not _con.SpaltenTyp.TryGetValue(Blatt.SheetName & "|" & Namen(spalte), zahl) Then
                    For Each r As Integer In Zeilen
                        Dim w As Object = Werte(r)(spalte)
                        If w IsNot DBNull.Value Then
                            zahl = TypeOf w Is Double
                            Exit For
                        End If
                    Next
                End If
                Return If(zahl, CObj(CDbl(v)), Convert.ToString(v))
            End Function

            Private Shared Function Wert(c As ICell) As Object
                If c Is Nothing Then Return DBNull.Value
                Dim typ As CellType = If(c.CellType = CellType.Formula, c.CachedFormulaResultType, c.CellType)
                Select Case typ
                    Case CellType.Numeric
                        If DateUtil.IsCellDateFormatted(c) Then Return c.DateCellValue
                        Return c.NumericCellValue
                    Case CellType.String
                        Return c.StringCellValue
                    Case CellType.Boolean
                        Return c.BooleanCellValue
                End Select
                Return DBNull.Value
            End Function
        End Class
    End Class

End Namespace
