' Stands in for the CAD host's drawing-support type library (SolidEdgeFrameworkSupport): the text
' boxes of a draft sheet, kept in the "[TextBoxes]" section of the draft's CAD file.
Imports CadFileFormat
Imports SolidEdgeFramework

Namespace SolidEdgeFrameworkSupport

    Public Enum TextHorizontalAlignmentConstants
        igTextHzAlignLeft = 0
        igTextHzAlignCenter = 1
        igTextHzAlignRight = 2
    End Enum

    ''' <summary>
    ''' Only the top alignment is defined in this stub, unlike the Solid Edge library, which also
    ''' has other vertical alignments such as centre and bottom.
    ''' </summary>
    Public Enum TextVerticalAlignmentConstants
        igTextVtAlignTop = 1
    End Enum

    Public Enum TextPlacementTypeConstants
        igTextFixed = 1
    End Enum

    Public Class TextBoxes
        Inherits ItemList(Of TextBox)
        Friend Doc As SolidEdgeDocument

        ''' <summary>A new empty box between two corners (metres); its origin is the top-left corner.</summary>
        Public Function AddByTwoPoints(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As TextBox
            Dim tb As New TextBox(Doc, Me, String.Join("|", Text(Math.Min(x1, x2)), Text(Math.Max(y1, y2)), Text(z1), Text(Math.Abs(x2 - x1)), Text(Math.Abs(y2 - y1))))
            Liste.Add(tb)
            Doc._dirty = True
            Return tb
        End Function
    End Class

    ''' <summary>
    ''' A text box; a line of [TextBoxes] is Sheet|X|Y|Z|Width|Height|Font|TextSize|Bold|Italic|
    ''' UnderLine|Color|HorizontalAlignment|VerticalAlignment|PlacementType|TextScale|Text.
    ''' </summary>
    Public Class TextBox
        Private ReadOnly Doc As SolidEdgeDocument
        Private ReadOnly Boxen As TextBoxes
        Private ReadOnly X, Y, Z As Double
        Private _text As String
        Public ReadOnly Property Width As Double
        Public ReadOnly Property Height As Double
        Public ReadOnly Property Edit As New TextEdit
        Public Property PlacementType As TextPlacementTypeConstants
        Public Property VerticalAlignment As TextVerticalAlignmentConstants
        Public Property TextScale As Double

        Friend Sub New(doc As SolidEdgeDocument, boxen As TextBoxes, zeile As String)
            Me.Doc = doc : Me.Boxen = boxen
            Dim f = CadFile.Fields(zeile, 16)
            X = Zahl(f(0)) : Y = Zahl(f(1)) : Z = Zahl(f(2)) : _Width = Zahl(f(3)) : _Height = Zahl(f(4))
            Edit.Font = f(5) : Edit.TextSize = Zahl(f(6)) : Edit.Bold = f(7) = "True" : Edit.Italic = f(8) = "True"
            Edit.UnderLine = f(9) = "True" : Edit.Color = CInt(Val(f(10)))
            Edit.HorizontalAlignment = CType(CInt(Val(f(11))), TextHorizontalAlignmentConstants)
            VerticalAlignment = CType(CInt(Val(f(12))), TextVerticalAlignmentConstants)
            PlacementType = CType(CInt(Val(f(13))), TextPlacementTypeConstants)
            TextScale = If(f(14) = "", 1, Zahl(f(14)))
            _text = f(15)
        End Sub

        Friend Function Zeile() As String
            Return String.Join("|", Zahlen.Text(X), Zahlen.Text(Y), Zahlen.Text(Z), Zahlen.Text(Width), Zahlen.Text(Height), Edit.Font, Zahlen.Text(Edit.TextSize), Edit.Bold, Edit.Italic, Edit.UnderLine,
                               Edit.Color, CInt(Edit.HorizontalAlignment), CInt(VerticalAlignment), CInt(PlacementType), Zahlen.Text(TextScale), _text)
        End Function

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                Doc._dirty = True
            End Set
        End Property

        Public Sub GetOrigin(ByRef x As Double, ByRef y As Double, ByRef z As Double)
            x = Me.X : y = Me.Y : z = Me.Z
        End Sub

        Public Sub Delete()
            Boxen.Liste.Remove(Me)
            Doc._dirty = True
        End Sub
    End Class

    Public Class TextEdit
        Public Property Font As String
        Public Property TextSize As Double
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property UnderLine As Boolean
        Public Property Color As Integer
        Public Property HorizontalAlignment As TextHorizontalAlignmentConstants
    End Class
End Namespace
