Imports System.ComponentModel

''' <summary>
''' Shows a document status: the image ImageIndex of ImageList and, TextDistance pixels after it,
''' the status name and number, e.g. "Verfügbar (0)". Setting Status sets ImageIndex too.
''' </summary>
Public Class StatusLabel
    Inherits Label

    Private Shared ReadOnly Namen As String() = {"Verfügbar", "In Arbeit", "Wird geprüft", "Freigegeben", "Festgeschrieben", "Ungültig"}
    Private _Status As Integer
    Private _Config As Configuration.ConfigClass
    Private _UseDescription As Boolean = True

    ''' <summary>Gap in pixels between image and text.</summary>
    Public Property TextDistance As Integer = 7

    Public Property Status As Integer
        Get
            Return _Status
        End Get
        Set(ByVal value As Integer)
            _Status = value
            ImageIndex = value
            ZeigeText()
        End Set
    End Property

    ''' <summary>Its translation gives the status name (German when Nothing).</summary>
    Public Property Config As Configuration.ConfigClass
        Get
            Return _Config
        End Get
        Set(ByVal value As Configuration.ConfigClass)
            _Config = value
            ZeigeText()
        End Set
    End Property

    ''' <summary>True: the text follows Status; False: the text stays as set.</summary>
    <DefaultValue(True)>
    Public Property UseDescription As Boolean
        Get
            Return _UseDescription
        End Get
        Set(ByVal value As Boolean)
            _UseDescription = value
            ZeigeText()
        End Set
    End Property

    Private Sub ZeigeText()
        If Not _UseDescription OrElse _Status < 0 OrElse _Status >= Namen.Length Then Return
        Dim name As String = Namen(_Status)
        If _Config IsNot Nothing Then name = _Config.trans.late(1130 + _Status, name)
        Text = name & " (" & _Status & ")"
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim x As Integer = 0
        If ImageList IsNot Nothing AndAlso ImageIndex >= 0 AndAlso ImageIndex < ImageList.Images.Count Then
            Dim img As Image = ImageList.Images(ImageIndex)
            e.Graphics.DrawImage(img, 0, (Height - img.Height) \ 2)
            x = img.Width + TextDistance
        End If
        TextRenderer.DrawText(e.Graphics, Text.TrimStart, Font, New Rectangle(x, 0, Width - x, Height), ForeColor,
            TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
    End Sub
End Class
