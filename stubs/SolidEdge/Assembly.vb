' Stands in for the CAD host's assembly type library (SolidEdgeAssembly): an assembly's occurrences
' are the "[Links]" lines of its CAD file (FullName|FOPStatus|Occurrences, as the revision-manager
' stand-in reads them); its physical properties sum those of the placed documents.
Imports CadFileFormat
Imports SolidEdgeFramework

Namespace SolidEdgeAssembly

    Public Class AssemblyDocument
        Inherits SolidEdgeDocument
        Public ReadOnly Property Occurrences As New ItemList(Of Occurrence)
        Public ReadOnly Property PhysicalProperties As PhysicalProperties

        Friend Sub New(app As Application, fullName As String)
            MyBase.New(app, fullName, DocumentTypeConstants.igAssemblyDocument)
            For Each z In Zeilen(Datei, "Links")
                Dim f = CadFile.Fields(z, 3)
                For i = 1 To If(f(2) = "", 1, CInt(f(2)))
                    Occurrences.Liste.Add(New Occurrence(Me, f(0), f(1)))
                Next
            Next
            PhysicalProperties = New PhysicalProperties(Me) With {.Aktuell = Datei.Value("PhysicalProperties", "UpToDate") <> "False"}
        End Sub

        ''' <summary>Places a part (in-place creation); the physical properties are then out of date.</summary>
        Friend Sub AddOccurrence(datei As String)
            Occurrences.Liste.Add(New Occurrence(Me, datei, ""))
            PhysicalProperties.Aktuell = False
            _dirty = True
        End Sub

        Friend Overrides Sub Sichern()
            Dim l = Datei.Section("Links")
            l.Clear()
            For Each g In Occurrences.GroupBy(Function(o) o.OccurrenceFileName & "|" & o.Fop)
                l.Add(g.Key & "|" & g.Count())
            Next
            SetzeWert(Datei, "PhysicalProperties", "UpToDate", PhysicalProperties.Aktuell.ToString())
        End Sub

        Friend Overrides Sub Physik(ByRef masse As Double, ByRef volumen As Double, ByRef flaeche As Double)
            masse = 0 : volumen = 0 : flaeche = 0
            For Each o In Occurrences
                Dim m, v, a As Double
                o.OccurrenceDocument.Physik(m, v, a)
                masse += m : volumen += v : flaeche += a
            Next
        End Sub
    End Class

    Public Class Occurrence
        Private ReadOnly Baugruppe As AssemblyDocument
        Friend ReadOnly Fop As String
        Public ReadOnly Property OccurrenceFileName As String

        Friend Sub New(baugruppe As AssemblyDocument, datei As String, fop As String)
            Me.Baugruppe = baugruppe : OccurrenceFileName = datei : Me.Fop = fop
        End Sub

        ''' <summary>The placed document, loaded on first use; throws when its file is missing.</summary>
        Public ReadOnly Property OccurrenceDocument As SolidEdgeDocument
            Get
                Return Baugruppe.App.Dokument(OccurrenceFileName)
            End Get
        End Property

        ''' <summary>Places another file here (ReplaceAll: in every occurrence of the same file).</summary>
        Public Sub Replace(NewFileName As String, ReplaceAll As Boolean)
            Dim liste = Baugruppe.Occurrences.Liste
            For i = 0 To liste.Count - 1
                If liste(i) Is Me OrElse (ReplaceAll AndAlso liste(i).OccurrenceFileName = OccurrenceFileName) Then liste(i) = New Occurrence(Baugruppe, NewFileName, "")
            Next
            Baugruppe.PhysicalProperties.Aktuell = False
            Baugruppe._dirty = True
        End Sub
    End Class

    ''' <summary>UpToDate is kept in the file ([PhysicalProperties] UpToDate, default True) and is cleared by changed occurrences.</summary>
    Public Class PhysicalProperties
        Private ReadOnly Baugruppe As AssemblyDocument
        Friend Aktuell As Boolean

        Friend Sub New(baugruppe As AssemblyDocument)
            Me.Baugruppe = baugruppe
        End Sub

        Public ReadOnly Property IsUpToDate As Boolean
            Get
                Return Aktuell
            End Get
        End Property

        ''' <summary>Sums over the occurrences; Flags is True when every occurrence has a mass. Centres, moments and axes are not computed.</summary>
        Public Sub GetAssemblyPhysicalProperties(ByRef Mass As Double, ByRef Volume As Double, ByRef Area As Double, ByRef CenterOfGravity() As Double, ByRef CenterOfVolume() As Double, ByRef GlobalMomentsOfInertia() As Double, ByRef PrincipalMomentsOfInertia() As Double, ByRef PrincipalAxis1() As Double, ByRef PrincipalAxis2() As Double, ByRef PrincipalAxis3() As Double, ByRef RadiiOfGyration() As Double, ByRef AccuracyFlag As Boolean, ByRef Flags As Boolean)
            Baugruppe.Physik(Mass, Volume, Area)
            Flags = Baugruppe.Occurrences.Count > 0
            For Each o In Baugruppe.Occurrences
                Dim m, v, a As Double
                o.OccurrenceDocument.Physik(m, v, a)
                If m <= 0 Then Flags = False
            Next
            AccuracyFlag = Flags
        End Sub
    End Class
End Namespace
