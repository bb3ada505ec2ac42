' Stands in for the CAD host's draft type library (SolidEdgeDraft): a draft's model links are the
' "[Links]" lines of its CAD file; [Sheets] Name|SectionType|Background (the first is the active
' sheet), [DrawingViews] Sheet|Name|ScaleFactor|UpToDate|ModelLink (1-based line in [Links]),
' [TextBoxes] see SolidEdgeFrameworkSupport.TextBox.
Imports CadFileFormat
Imports SolidEdgeFramework

Namespace SolidEdgeDraft

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 1
    End Enum

    Public Class DraftDocument
        Inherits SolidEdgeDocument
        Private ReadOnly Blaetter As New List(Of Sheet)
        Public ReadOnly Property ModelLinks As New ItemList(Of ModelLink)

        Friend Sub New(app As Application, fullName As String)
            MyBase.New(app, fullName, DocumentTypeConstants.igDraftDocument)
            For Each z In Zeilen(Datei, "Links")
                Dim f = CadFile.Fields(z, 3)
                ModelLinks.Liste.Add(New ModelLink(Me, f(0), z.Substring(Math.Min(z.Length, f(0).Length + 1))))
            Next
            For Each z In Zeilen(Datei, "Sheets")
                Dim f = CadFile.Fields(z, 3)
                Blaetter.Add(New Sheet(Me, f(0), CType(CInt(Val(f(1))), SheetSectionTypeConstants), New Sheet(Me, f(2), 0, Nothing)))
            Next
            If Blaetter.Count = 0 Then Blaetter.Add(New Sheet(Me, "Blatt1", SheetSectionTypeConstants.igWorkingSection, New Sheet(Me, "", 0, Nothing)))
            For Each z In Zeilen(Datei, "DrawingViews")
                Dim f = CadFile.Fields(z, 5)
                Blatt(f(0)).DrawingViews.Liste.Add(New DrawingView(Me, f(1), Zahl(f(2)), f(3) <> "False", CInt(Val(f(4)))))
            Next
            For Each z In Zeilen(Datei, "TextBoxes")
                Dim blattName = CadFile.Fields(z, 2)(0)
                Dim tb = Blatt(blattName).TextBoxes
                tb.Liste.Add(New SolidEdgeFrameworkSupport.TextBox(Me, tb, z.Substring(blattName.Length + 1)))
            Next
        End Sub

        Private Function Blatt(name As String) As Sheet
            Return If(Blaetter.FirstOrDefault(Function(b) b.Name = name), Blaetter(0))
        End Function

        Public ReadOnly Property ActiveSheet As Sheet
            Get
                Return Blaetter(0)
            End Get
        End Property

        Friend Iterator Function Ansichten() As IEnumerable(Of DrawingView)
            For Each b In Blaetter
                For Each v In b.DrawingViews
                    Yield v
                Next
            Next
        End Function

        Friend Overrides Sub Sichern()
            Dim links = Datei.Section("Links"), views = Datei.Section("DrawingViews"), boxes = Datei.Section("TextBoxes")
            links.Clear() : views.Clear() : boxes.Clear()
            links.AddRange(ModelLinks.Select(Function(m) m.FileName & "|" & m.Rest))
            For Each b In Blaetter
                views.AddRange(b.DrawingViews.Select(Function(v) String.Join("|", b.Name, v.Name, Text(v.ScaleFactor), v.IsUpToDate, v.Link)))
                boxes.AddRange(b.TextBoxes.Select(Function(t) b.Name & "|" & t.Zeile()))
            Next
        End Sub
    End Class

    Public Class Sheet
        Public ReadOnly Property Name As String
        Public ReadOnly Property SectionType As SheetSectionTypeConstants
        ''' <summary>The background sheet (its name is the sheet format).</summary>
        Public ReadOnly Property Background As Sheet
        Public ReadOnly Property DrawingViews As New ItemList(Of DrawingView)
        Public ReadOnly Property TextBoxes As New SolidEdgeFrameworkSupport.TextBoxes

        Friend Sub New(doc As DraftDocument, name As String, sectionType As SheetSectionTypeConstants, background As Sheet)
            Me.Name = name : Me.SectionType = sectionType : Me.Background = background
            TextBoxes.Doc = doc
        End Sub
    End Class

    Public Class DrawingView
        Private ReadOnly Doc As DraftDocument
        Friend ReadOnly Name As String
        Friend ReadOnly Link As Integer
        Public ReadOnly Property ScaleFactor As Double
        Friend Aktuell As Boolean

        Friend Sub New(doc As DraftDocument, name As String, scaleFactor As Double, upToDate As Boolean, link As Integer)
            Me.Doc = doc : Me.Name = name : Me.ScaleFactor = scaleFactor : Aktuell = upToDate : Me.Link = link
        End Sub

        Public ReadOnly Property IsUpToDate As Boolean
            Get
                Return Aktuell
            End Get
        End Property

        ''' <summary>Brings the view up to date with its model.</summary>
        Public Sub Update()
            If Aktuell Then Return
            ' Only flags change here, the view's up-to-date state and the document's dirty state;
            ' no view content is recomputed from the model, unlike the host's DrawingView.Update,
            ' which regenerates the view.
            Aktuell = True
            Doc._dirty = True
        End Sub
    End Class

    Public Class ModelLink
        Private ReadOnly Doc As DraftDocument
        Friend ReadOnly Rest As String
        Public ReadOnly Property FileName As String

        Friend Sub New(doc As DraftDocument, fileName As String, rest As String)
            Me.Doc = doc : Me.FileName = fileName : Me.Rest = rest
        End Sub

        ''' <summary>The linked model, loaded on first use; throws when its file is missing.</summary>
        Public ReadOnly Property ModelDocument As SolidEdgeDocument
            Get
                Return Doc.App.Dokument(FileName)
            End Get
        End Property

        Private Function Ansichten() As IEnumerable(Of DrawingView)
            Dim nr = Doc.ModelLinks.Liste.IndexOf(Me) + 1
            Return Doc.Ansichten().Where(Function(v) v.Link = nr)
        End Function

        ''' <summary>Links another model file; the views of this link are then out of date.</summary>
        Public Sub ChangeSource(NewFileName As String)
            _FileName = NewFileName
            For Each v In Ansichten()
                v.Aktuell = False
            Next
            Doc._dirty = True
        End Sub

        Public Sub UpdateViews()
            For Each v In Ansichten()
                v.Update()
            Next
        End Sub
    End Class

    ''' <summary>The window of a draft; there is no screen, so fitting the sheet changes nothing.</summary>
    Public Class SheetWindow
        Inherits Window

        Public Sub FitEx(FitMode As Integer)
        End Sub
    End Class
End Namespace
