''' <summary>Image lists of the programs. The pictures are blank 16 x 16 placeholders.</summary>
Public Class Images
    ''' <summary>One image per document status, index = status 0 to 5.</summary>
    Public imgsSEStatus As New ImageList
    ''' <summary>Keyed by lower-case extension; index 0 = .par, 1 = .asm, 2 = .dft, then .psm and .pwd.</summary>
    Public imgsFileTypes As New ImageList

    Public Sub New()
        For i As Integer = 0 To 5
            imgsSEStatus.Images.Add(New Bitmap(16, 16))
        Next
        For Each ext As String In {".par", ".asm", ".dft", ".psm", ".pwd"}
            imgsFileTypes.Images.Add(ext, New Bitmap(16, 16))
        Next
    End Sub
End Class
