' Stands in for the file-thumbnail library (namespace Thumbnail) that FFedge's metadata form uses
' for the preview picture of a CAD file. It gives a blank white picture of the size asked for.
Namespace Global.Thumbnail
    Public NotInheritable Class FileThumbnail
        Private Sub New()
        End Sub

        Public Shared Function ExtractThumbNail(ByVal fi As System.IO.FileInfo, ByVal size As System.Drawing.Size) As System.Drawing.Bitmap
            If Not fi.Exists Then Throw New System.IO.FileNotFoundException(fi.FullName)
            Dim bmp As New System.Drawing.Bitmap(size.Width, size.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                g.Clear(System.Drawing.Color.White)
            End Using
            Return bmp
        End Function
    End Class
End Namespace
