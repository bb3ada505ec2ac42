''' <summary>
''' A licence read from a file or from its stored XML text. No key to verify one is made here, so
''' every licence is refused: isInValid is always True.
''' </summary>
Public Class Licence
    Public Enum eKind
        Standart
        BasicKind
    End Enum

    Private ReadOnly _Text As String

    Public Sub New(ByVal content As String, ByVal fromString As Boolean)
        _Text = If(content, "")
    End Sub

    Public Sub New(ByVal filePath As String)
        _Text = IO.File.ReadAllText(filePath)
    End Sub

    Public ReadOnly Property isInValid As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>A leading "-" means the licence is not (or no longer) valid.</summary>
    Public Function VerifyLicence(ByVal seVersion As Integer) As String
        Return "-"
    End Function

    Public Function getAnzahlUser() As Integer
        Return 0
    End Function

    Public Function getAnzahlViewer() As Integer
        Return 0
    End Function

    Public Function getKind() As eKind
        Return eKind.BasicKind
    End Function

    Public Function GetXMLRepresentation() As String
        Return _Text
    End Function
End Class
