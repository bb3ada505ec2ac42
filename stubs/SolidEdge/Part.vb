' Stands in for the CAD host's part type library (SolidEdgePart): parts, sheet metal and weldments
' with the physical properties of their models ([Models] and [PhysicalProperties] of the CAD file).
Imports SolidEdgeFramework

Namespace SolidEdgePart

    Public Class PartDocument
        Inherits SolidEdgeDocument

        Friend Sub New(app As Application, fullName As String, type As DocumentTypeConstants)
            MyBase.New(app, fullName, type)
        End Sub

        Public ReadOnly Property Models As ItemList(Of Model)
            Get
                Return Modelle
            End Get
        End Property

        ''' <summary>The user-defined mass, volume and area ([PhysicalProperties] UserMass, UserVolume, UserArea).</summary>
        Public Sub GetUserPhysicalProperties(ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity() As Double, ByRef CenterOfVolume() As Double, ByRef GlobalMomentsOfInertia() As Double, ByRef PrincipalMomentsOfInertia() As Double, ByRef PrincipalAxes() As Double, ByRef RadiiOfGyration() As Double)
            Volume = Benutzerwert("UserVolume") : Area = Benutzerwert("UserArea") : Mass = Benutzerwert("UserMass")
        End Sub
    End Class

    Public Class SheetMetalDocument
        Inherits PartDocument

        Friend Sub New(app As Application, fullName As String)
            MyBase.New(app, fullName, DocumentTypeConstants.igSheetMetalDocument)
        End Sub
    End Class

    Public Class WeldmentDocument
        Inherits PartDocument

        Friend Sub New(app As Application, fullName As String)
            MyBase.New(app, fullName, DocumentTypeConstants.igWeldmentDocument)
        End Sub

        Public ReadOnly Property WeldmentModels As ItemList(Of Model)
            Get
                Return Modelle
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A body with density, volume and area; its mass is density × volume and counts as valid
    ''' when both are above 0. Centre of gravity, moments and axes are not computed here: those
    ''' arguments come back as they went in.
    ''' </summary>
    Public Class Model
        Private ReadOnly Doc As SolidEdgeDocument
        Friend ReadOnly Name As String
        Friend Dichte, Volumen, Flaeche As Double

        Friend Sub New(doc As SolidEdgeDocument, name As String, dichte As Double, volumen As Double, flaeche As Double)
            Me.Doc = doc : Me.Name = name : Me.Dichte = dichte : Me.Volumen = volumen : Me.Flaeche = flaeche
        End Sub

        Friend ReadOnly Property Gueltig As Boolean
            Get
                Return Dichte > 0 AndAlso Volumen > 0
            End Get
        End Property

        ''' <summary>Status 1: the mass is valid.</summary>
        Public Sub GetPhysicalProperties(ByRef Status As Integer, ByRef Density As Double, ByRef Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity() As Double, ByRef CenterOfVolume() As Double, ByRef GlobalMomentsOfInertia() As Double, ByRef PrincipalMomentsOfInertia() As Double, ByRef PrincipalAxes() As Double, ByRef RadiiOfGyration() As Double, ByRef RelativeAccuracyAchieved As Double)
            Status = If(Gueltig, 1, 0)
            Density = Dichte : Volume = Volumen : Area = Flaeche : Mass = Dichte * Volumen
            RelativeAccuracyAchieved = Accuracy
        End Sub

        ''' <summary>Weldment model: ValueType 1 = mass from the material, 0 = the user-defined mass.</summary>
        Public Sub GetPhysicalProperties(ByRef ValueType As Integer, ByRef Volume As Double, ByRef Density As Double, ByRef Mass As Double, ByRef P1() As Double, ByRef P2() As Double, ByRef P3() As Double, ByRef P4() As Double, ByRef P5() As Double, ByRef P6() As Double, ByRef TotalWeight As Double)
            ValueType = If(Gueltig, 1, 0)
            Volume = Volumen : Density = Dichte
            Mass = If(Gueltig, Dichte * Volumen, Doc.Benutzerwert("UserMass"))
            TotalWeight = Mass
        End Sub
    End Class
End Namespace
