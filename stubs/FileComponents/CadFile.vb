' Stands in for the binary document files of the CAD host: a plain-text CAD file that the
' file-component stand-ins (SolidEdgeFileProperties, RevisionManager) and the CAD host stand-in
' read and write, so that test files can be written by hand.
'
' Format: UTF-8 text, one entry per line. A line "[SectionName]" starts a section; the lines after
' it, up to the next header, belong to it. Blank lines are skipped. Fields within a line are
' separated by "|"; the last field of a line may itself contain "|". Save writes sections it does
' not know back unchanged and in their order.
'
'   [File]                 Key|Value lines: CreatedVersion|<n>, SavedVersion|<n>, FOPStatus|<n>
'                          (numbers; missing keys read as 0)
'   [PropertySet <Name>]   one property a line: Name|ID|Type|Value, e.g. "Kunde|2|String|Muster"
'                          (ID: number; left empty, the property gets the next free number)
'                          Type: String, Integer, Double (decimal point "."), Boolean (True/False),
'                          Date (yyyy-MM-dd or yyyy-MM-dd HH:mm:ss)
'   [Family]               one member name a line (family of an assembly: file.asm!member)
'   [Links]                one linked document a line: FullName|FOPStatus|Occurrences
'                          (FOPStatus default 0, Occurrences default 1)
'
' A path "file.asm!member" reads and writes file.asm.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace CadFileFormat
    Public Class CadFile
        Public Property Path As String
        Private ReadOnly Sections As New List(Of KeyValuePair(Of String, List(Of String)))

        Public Sub New(path As String)
            Me.Path = path
        End Sub

        Public Shared Function Load(path As String) As CadFile
            If Not File.Exists(path) AndAlso path.Contains("!") Then path = path.Substring(0, path.LastIndexOf("!"c))
            Dim f As New CadFile(path)
            Dim lines As List(Of String) = Nothing
            For Each line As String In File.ReadAllLines(path, Encoding.UTF8)
                If line.Trim() = "" Then Continue For
                If line.StartsWith("[") AndAlso line.TrimEnd().EndsWith("]") Then
                    lines = f.Section(line.Trim().Substring(1, line.Trim().Length - 2))
                Else
                    If lines Is Nothing Then lines = f.Section("")
                    lines.Add(line)
                End If
            Next
            Return f
        End Function

        Public Sub Save(Optional path As String = Nothing)
            If path IsNot Nothing Then Me.Path = path
            Dim sb As New StringBuilder
            For Each s In Sections
                If s.Key <> "" Then sb.AppendLine("[" & s.Key & "]")
                For Each line As String In s.Value
                    sb.AppendLine(line)
                Next
            Next
            File.WriteAllText(Me.Path, sb.ToString(), New UTF8Encoding(False))
        End Sub

        ''' <summary>Names of the sections in file order.</summary>
        Public Function SectionNames() As List(Of String)
            Return Sections.Select(Function(s) s.Key).ToList()
        End Function

        ''' <summary>Lines of a section, or Nothing when the file has none of that name.</summary>
        Public Function Lines(name As String) As List(Of String)
            For Each s In Sections
                If s.Key = name Then Return s.Value
            Next
            Return Nothing
        End Function

        ''' <summary>Lines of a section; an absent section is added at the end.</summary>
        Public Function Section(name As String) As List(Of String)
            Dim l = Lines(name)
            If l Is Nothing Then
                l = New List(Of String)
                Sections.Add(New KeyValuePair(Of String, List(Of String))(name, l))
            End If
            Return l
        End Function

        ''' <summary>Splits a line into at most count fields; missing fields are "".</summary>
        Public Shared Function Fields(line As String, count As Integer) As String()
            Dim f = line.Split({"|"c}, count)
            If f.Length < count Then ReDim Preserve f(count - 1)
            Return f.Select(Function(x) If(x, "")).ToArray()
        End Function

        ''' <summary>Value of a "Key|Value" line in a section, or Nothing.</summary>
        Public Function Value(sectionName As String, key As String) As String
            For Each line In If(Lines(sectionName), New List(Of String))
                Dim f = Fields(line, 2)
                If f(0) = key Then Return f(1)
            Next
            Return Nothing
        End Function

        ''' <summary>Turns the text of a typed value (Type name as in the file) into its value.</summary>
        Public Shared Function ParseValue(typeName As String, text As String) As Object
            Dim inv = CultureInfo.InvariantCulture
            Select Case typeName
                Case "Integer" : Return Integer.Parse(text, inv)
                Case "Double" : Return Double.Parse(text, inv)
                Case "Boolean" : Return Boolean.Parse(text)
                Case "Date" : Return Date.ParseExact(text, {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"}, inv, DateTimeStyles.None)
                Case Else : Return text
            End Select
        End Function

        ''' <summary>Text of a value for the file; typeName gets its type name.</summary>
        Public Shared Function FormatValue(value As Object, ByRef typeName As String) As String
            Dim inv = CultureInfo.InvariantCulture
            Select Case Type.GetTypeCode(If(value Is Nothing, Nothing, value.GetType()))
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    typeName = "Integer" : Return CInt(value).ToString(inv)
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    typeName = "Double" : Return CDbl(value).ToString("R", inv)
                Case TypeCode.Boolean
                    typeName = "Boolean" : Return CBool(value).ToString()
                Case TypeCode.DateTime
                    typeName = "Date" : Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", inv)
                Case Else
                    typeName = "String" : Return If(value, "").ToString()
            End Select
        End Function
    End Class
End Namespace
