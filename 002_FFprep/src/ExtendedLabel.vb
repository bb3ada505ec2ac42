' Draws a Label's text through one StringFormat so that GDI+ layout options a plain Label lacks
' can be switched on the control. Each Boolean property sets or clears a single flag bit in that
' shared format and then invalidates, so the next OnPaint uses the new setting. Changes to
' RightToLeft and TextAlign are turned into the same format by their change handlers. OnPaint
' draws the text itself with DrawString, using that format.
Imports System.Drawing
Imports System.Windows.Forms

Public Class ExtendedLabel
    Inherits Label
    Sub New()
        ' The copy constructor takes a private copy of GenericDefault, so changing flags here
        ' never alters the shared generic instance.
        StringFormat = New StringFormat(System.Drawing.StringFormat.GenericDefault)
    End Sub

    ''' <summary>
    ''' Read by every property and by OnPaint. OnTextAlignChanged can also create it before this
    ''' constructor runs.
    ''' </summary>
    Private StringFormat As StringFormat

    ''' <summary>
    ''' Or sets only the DirectionVertical bit and And Not clears only that bit, so other flags
    ''' survive. For example, DirectionVertical plus NoWrap, set to False, leaves NoWrap alone.
    ''' </summary>
    Public Property Vertical() As Boolean
        Get
            Return (StringFormat.FormatFlags And StringFormatFlags.DirectionVertical) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                StringFormat.FormatFlags = StringFormat.FormatFlags Or StringFormatFlags.DirectionVertical
            Else
                StringFormat.FormatFlags = StringFormat.FormatFlags And Not StringFormatFlags.DirectionVertical
            End If
            ' The format is only read during painting, so without this the change would not show
            ' until something else repaints.
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Same single-bit pattern as Vertical, applied to LineLimit.
    ''' </summary>
    Public Property LineLimit() As Boolean
        Get
            Return (StringFormat.FormatFlags And StringFormatFlags.LineLimit) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                StringFormat.FormatFlags = StringFormat.FormatFlags Or StringFormatFlags.LineLimit
            Else
                StringFormat.FormatFlags = StringFormat.FormatFlags And Not StringFormatFlags.LineLimit
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Same single-bit pattern, applied to NoClip.
    ''' </summary>
    Public Property NoClip() As Boolean
        Get
            Return (StringFormat.FormatFlags And StringFormatFlags.NoClip) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                StringFormat.FormatFlags = StringFormat.FormatFlags Or StringFormatFlags.NoClip
            Else
                StringFormat.FormatFlags = StringFormat.FormatFlags And Not StringFormatFlags.NoClip
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Same single-bit pattern, applied to NoWrap.
    ''' </summary>
    Public Property NoWrap() As Boolean
        Get
            Return (StringFormat.FormatFlags And StringFormatFlags.NoWrap) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                StringFormat.FormatFlags = StringFormat.FormatFlags Or StringFormatFlags.NoWrap
            Else
                StringFormat.FormatFlags = StringFormat.FormatFlags And Not StringFormatFlags.NoWrap
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' This is a whole value rather than a bit, so the setter replaces it outright. It applies when
    ''' the text overflows the layout rectangle.
    ''' </summary>
    Public Property Trimming() As StringTrimming
        Get
            Return StringFormat.Trimming
        End Get
        Set(ByVal value As StringTrimming)
            StringFormat.Trimming = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The layout rectangle is the full Width by Height from the origin, so alignment is
        ' measured against the whole control.
        Dim rect As New RectangleF(0, 0, Width, Height)
        ' A new brush is made from the current ForeColor on each paint and disposed at the end of
        ' the Using block.
        Using brush As New SolidBrush(ForeColor)
            e.Graphics.DrawString(Text, Font, brush, rect, StringFormat)
        End Using
    End Sub

    Protected Overrides Sub OnRightToLeftChanged(ByVal e As EventArgs)
        ' Only Yes sets the flag. No and Inherit both clear it.
        If RightToLeft = Windows.Forms.RightToLeft.Yes Then
            StringFormat.FormatFlags = StringFormat.FormatFlags Or StringFormatFlags.DirectionRightToLeft
        Else
            StringFormat.FormatFlags = StringFormat.FormatFlags And Not StringFormatFlags.DirectionRightToLeft
        End If
        ' The base call runs after the flag is updated, so RightToLeftChanged handlers see the new
        ' direction.
        MyBase.OnRightToLeftChanged(e)
    End Sub

    Protected Overrides Sub OnTextAlignChanged(ByVal e As EventArgs)
        ' The vertical part of TextAlign sets LineAlignment and the horizontal part sets
        ' Alignment. For example, BottomRight gives Far and Far, and MiddleLeft gives Center and
        ' Near. Mono's Label constructor sets TextAlign already, before Sub New has made the format.
        If StringFormat Is Nothing Then StringFormat = New StringFormat(System.Drawing.StringFormat.GenericDefault)
        Select Case (TextAlign)
            Case Drawing.ContentAlignment.BottomCenter, _
                 Drawing.ContentAlignment.BottomLeft, _
                 Drawing.ContentAlignment.BottomRight
                StringFormat.LineAlignment = StringAlignment.Far
            Case Drawing.ContentAlignment.MiddleCenter, _
                 Drawing.ContentAlignment.MiddleLeft, _
                 Drawing.ContentAlignment.MiddleRight
                StringFormat.LineAlignment = StringAlignment.Center
            Case Drawing.ContentAlignment.TopCenter, _
                 Drawing.ContentAlignment.TopLeft, _
                 Drawing.ContentAlignment.TopRight
                StringFormat.LineAlignment = StringAlignment.Near
        End Select
        ' This second Select is independent of the first. Each of the nine ContentAlignment values
        ' matches exactly one case in each block.
        Select Case (TextAlign)
            Case Drawing.ContentAlignment.BottomLeft, _
                 Drawing.ContentAlignment.MiddleLeft, _
                 Drawing.ContentAlignment.TopLeft
                StringFormat.Alignment = StringAlignment.Near
            Case Drawing.ContentAlignment.BottomCenter, _
                 Drawing.ContentAlignment.MiddleCenter, _
                 Drawing.ContentAlignment.TopCenter
                StringFormat.Alignment = StringAlignment.Center
            Case Drawing.ContentAlignment.BottomRight, _
                 Drawing.ContentAlignment.MiddleRight, _
                 Drawing.ContentAlignment.TopRight
                StringFormat.Alignment = StringAlignment.Far
        End Select
        ' The base call runs after both alignments are set, so TextAlignChanged handlers see the
        ' updated format.
        MyBase.OnTextAlignChanged(e)
    End Sub
End Class
