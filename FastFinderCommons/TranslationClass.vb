Partial Public Module Configuration

    ''' <summary>
    ''' Texts in the user's language: file &lt;Language&gt;.txt beside the program, one text a line
    ''' in the form "id=text" (UTF-8; "\n" in a text stands for a line break). A text that is not
    ''' there is given in the German default.
    ''' </summary>
    Public Class TranslationClass
        Private _Language As String
        Private ReadOnly _Texts As New Dictionary(Of Integer, String)

        ''' <summary>Starts with the language stored in the registry ("" when none).</summary>
        Public Sub New()
            Language = If(GetRegistryValue("Language"), "")
        End Sub

        ''' <summary>Two-letter code; setting it reads its file and keeps it in the registry.</summary>
        Public Property Language As String
            Get
                Return _Language
            End Get
            Set(ByVal value As String)
                _Language = If(value, "")
                _Texts.Clear()
                Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(TranslationClass).Assembly.Location), _Language & ".txt")
                If _Language.Length > 0 AndAlso IO.File.Exists(file) Then
                    For Each line As String In IO.File.ReadAllLines(file, Text.Encoding.UTF8)
                        Dim i As Integer = line.IndexOf("="c)
                        Dim id As Integer
                        If i > 0 AndAlso Integer.TryParse(line.Substring(0, i).Trim, id) Then
                            _Texts(id) = line.Substring(i + 1).Replace("\n", vbLf)
                        End If
                    Next
                End If
                If GetRegistryValue("Language") <> _Language Then SetRegistryValue("Language", _Language)
            End Set
        End Property

        Public Function late(ByVal id As Integer, ByVal germanDefault As String) As String
            Dim t As String = Nothing
            If _Texts.TryGetValue(id, t) Then Return t
            Return germanDefault
        End Function
    End Class
End Module
