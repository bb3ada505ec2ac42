' Stands in for the OLE DB Excel provider's data reader: rows of a sheet (or the provider list)
' held as values, Double for numbers, DateTime for date cells, String for text, DBNull when empty.
Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader
        Private ReadOnly _namen As String()
        Private ReadOnly _zeilen As List(Of Object())
        Private ReadOnly _schliessen As OleDbConnection
        Private _pos As Integer = -1

        ' schliessen: the connection closed with the reader (CommandBehavior.CloseConnection).
        Friend Sub New(namen As String(), zeilen As List(Of Object()), schliessen As OleDbConnection)
            _namen = namen
            _zeilen = zeilen
            _schliessen = schliessen
        End Sub

        Public Function Read() As Boolean
            If _pos < _zeilen.Count Then _pos += 1
            Return _pos < _zeilen.Count
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return _zeilen.Count > 0
            End Get
        End Property

        Public Function GetValue(i As Integer) As Object
            If _pos < 0 OrElse _pos >= _zeilen.Count Then Throw New InvalidOperationException("Keine Daten für die Zeile vorhanden.")
            Return _zeilen(_pos)(i)
        End Function

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim i As Integer = Array.FindIndex(_namen, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(name)
                Return GetValue(i)
            End Get
        End Property

        ' Like the provider's reader, these cast without converting: another type throws.
        Public Function GetString(i As Integer) As String
            Return DirectCast(GetValue(i), String)
        End Function

        Public Function GetDouble(i As Integer) As Double
            Return DirectCast(GetValue(i), Double)
        End Function

        Public Function GetDateTime(i As Integer) As DateTime
            Return DirectCast(GetValue(i), DateTime)
        End Function

        Public Sub Close()
            _pos = _zeilen.Count
            If _schliessen IsNot Nothing Then _schliessen.Close()
        End Sub
    End Class

End Namespace
