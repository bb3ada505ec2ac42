' Stands in for the CAD host's framework type library (SolidEdgeFramework): the add-in interfaces,
' the application with its events, the documents, property sets, variables, units and material
' table. Documents are the plain-text CAD files of stubs/FileComponents/CadFile.vb; this library
' adds the sections listed in SolidEdgeDocument, the other files add theirs.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports CadFileFormat

Namespace SolidEdgeFramework

    Public Enum DocumentTypeConstants
        igPartDocument = 1
        igDraftDocument = 2
        igAssemblyDocument = 3
        igSheetMetalDocument = 4
        igUnknownDocument = 5
        igWeldmentDocument = 6
        igWeldmentAssemblyDocument = 7
        igSyncPartDocument = 8
        igSyncSheetMetalDocument = 9
        igSyncAssemblyDocument = 10
    End Enum

    ''' <summary>0 available, 1 in work, 2 in review; 3 released, 4 baselined, 5 obsolete go unnamed.</summary>
    Public Enum DocumentStatus
        igStatusAvailable = 0
        igStatusInWork = 1
        igStatusInReview = 2
    End Enum

    ''' <summary>33 is the revision delimiter (seTrennzeichen), 51 the add-in/template folder.</summary>
    Public Enum ApplicationGlobalConstants
        seTrennzeichen = 33
    End Enum

    Public Enum SeConnectMode
        seConnectAtStartup = 0
    End Enum

    Public Enum SeDisconnectMode
        seDisconnectAtQuit = 0
    End Enum

    Public Enum SeButtonStyle
        seButtonAutomatic = 0
    End Enum

    ''' <summary>OnConnectToEnvironment is called late-bound: the add-in declares it without Implements.</summary>
    Public Interface ISolidEdgeAddIn
        Sub OnConnection(Application As Object, ConnectMode As SeConnectMode, AddInInstance As AddIn)
        Sub OnDisconnection(DisconnectMode As SeDisconnectMode)
    End Interface

    <Guid("0F539244-4816-11D2-B5AC-080036E8B802")>
    Public Interface ISEAddInEvents
        Sub OnCommand(CommandID As Integer)
        Sub OnCommandHelp(hFrameWnd As Integer, HelpCommandID As Integer, CommandID As Integer)
        Sub OnCommandUpdateUI(CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer)
    End Interface

    Public Interface ISEApplicationEvents_Event
        Event AfterActiveDocumentChange(theDocument As Object)
        Event AfterDocumentOpen(theDocument As Object)
        Event BeforeDocumentClose(theDocument As Object)
        Event BeforeDocumentSave(theDocument As Object)
        Event BeforeQuit()
    End Interface

    Public Interface DISEFileUIEvents_Event
        Event OnCreateInPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String, ByRef Template As String)
    End Interface

    ''' <summary>A 1-based collection; For Each walks a snapshot, so items may be deleted meanwhile.</summary>
    Public Class ItemList(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly Liste As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Liste.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return Liste(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Liste.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Friend Module Zahlen
        Friend Function Zahl(text As String) As Double
            If String.IsNullOrEmpty(text) Then Return 0
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function
        Friend Function Text(wert As Double) As String
            Return wert.ToString("R", CultureInfo.InvariantCulture)
        End Function
        Friend Function Zeilen(datei As CadFile, name As String) As List(Of String)
            Return If(datei.Lines(name), New List(Of String))
        End Function
        ''' <summary>Sets a "Key|Value" line in a section.</summary>
        Friend Sub SetzeWert(datei As CadFile, name As String, key As String, wert As String)
            Dim l = datei.Section(name)
            l.RemoveAll(Function(z) CadFile.Fields(z, 2)(0) = key)
            l.Add(key & "|" & wert)
        End Sub
    End Module

    ''' <summary>
    ''' The CAD host. Host-side members (not called by the add-in): Activate, CreateInPlacePart,
    ''' GlobalParameters, HasQuit. Event handlers that throw are reported on stderr and otherwise
    ''' ignored, as a host ignores a failing event sink.
    ''' </summary>
    Public Class Application
        Implements ISEApplicationEvents_Event, DISEFileUIEvents_Event

        Public Event AfterActiveDocumentChange(theDocument As Object) Implements ISEApplicationEvents_Event.AfterActiveDocumentChange
        Public Event AfterDocumentOpen(theDocument As Object) Implements ISEApplicationEvents_Event.AfterDocumentOpen
        Public Event BeforeDocumentClose(theDocument As Object) Implements ISEApplicationEvents_Event.BeforeDocumentClose
        Public Event BeforeDocumentSave(theDocument As Object) Implements ISEApplicationEvents_Event.BeforeDocumentSave
        Public Event BeforeQuit() Implements ISEApplicationEvents_Event.BeforeQuit
        Public Event OnCreateInPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String, ByRef Template As String) Implements DISEFileUIEvents_Event.OnCreateInPlacePartUI

        Public ReadOnly Property Version As String
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property GlobalParameters As New Dictionary(Of ApplicationGlobalConstants, Object)
        Public ReadOnly Property HasQuit As Boolean
        Private ReadOnly Geladen As New Dictionary(Of String, SolidEdgeDocument)(StringComparer.Ordinal)
        Private ReadOnly Materialien As MatTable
        Private _active As SolidEdgeDocument

        Public Sub New(version As String, templatePath As String)
            Me.Version = version
            Documents = New Documents(Me) With {.TemplatePath = templatePath}
            Materialien = New MatTable(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As SolidEdgeDocument
            Get
                Return _active
            End Get
        End Property

        Public ReadOnly Property ActiveDocumentType As DocumentTypeConstants
            Get
                Return If(_active Is Nothing, DocumentTypeConstants.igUnknownDocument, _active.Type)
            End Get
        End Property

        ''' <summary>"Application" while no document is active, else the active document's environment.</summary>
        Public ReadOnly Property ActiveEnvironment As String
            Get
                If _active Is Nothing Then Return "Application"
                Select Case _active.Type
                    Case DocumentTypeConstants.igDraftDocument : Return "Draft"
                    Case DocumentTypeConstants.igAssemblyDocument, DocumentTypeConstants.igSyncAssemblyDocument, DocumentTypeConstants.igWeldmentAssemblyDocument : Return "Assembly"
                    Case DocumentTypeConstants.igSheetMetalDocument, DocumentTypeConstants.igSyncSheetMetalDocument : Return "SheetMetal"
                    Case DocumentTypeConstants.igWeldmentDocument : Return "Weldment"
                    Case Else : Return "Part"
                End Select
            End Get
        End Property

        Public ReadOnly Property ApplicationEvents As Object
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property FileUIEvents As Object
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Value stays Nothing for a parameter the host has no setting for.</summary>
        Public Sub GetGlobalParameter(Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            Value = Nothing
            GlobalParameters.TryGetValue(Parameter, Value)
        End Sub

        Public Function GetMaterialTable() As MatTable
            Return Materialien
        End Function

        ''' <summary>Runs a host command; the only one called (32876, after a material change) redraws the screen, which has nothing to do here.</summary>
        Public Sub StartCommand(CommandID As Integer)
        End Sub

        ''' <summary>Raises BeforeQuit, then closes every document without saving.</summary>
        Public Sub Quit()
            Melde(BeforeQuitEvent)
            _active = Nothing
            For Each d In Documents.ToList()
                d.Close(False)
            Next
            _HasQuit = True
        End Sub

        ''' <summary>Makes an open document the active one (AfterActiveDocumentChange).</summary>
        Public Sub Activate(doc As SolidEdgeDocument)
            If _active Is doc Then Return
            _active = doc
            If doc IsNot Nothing Then Melde(AfterActiveDocumentChangeEvent, doc)
        End Sub

        ''' <summary>
        ''' The user creates a part in place in the active assembly: the add-in's
        ''' OnCreateInPlacePartUI supplies file name and template; a failing handler (E_NOTIMPL)
        ''' means "not handled" and nothing is created. The new part is copied from the template
        ''' (an empty file when there is none), placed in the assembly and opened.
        ''' </summary>
        Public Function CreateInPlacePart() As SolidEdgeDocument
            Dim args() As Object = {"", "", ""}
            If Not Melde(OnCreateInPlacePartUIEvent, args) OrElse String.IsNullOrEmpty(CStr(args(0))) Then Return Nothing
            Dim filename = CStr(args(0)), template = CStr(args(2))
            Dim teil = If(IO.File.Exists(template), CadFile.Load(template), New CadFile(filename))
            teil.Save(filename)
            Dim asm = TryCast(_active, SolidEdgeAssembly.AssemblyDocument)
            If asm IsNot Nothing Then asm.AddOccurrence(IO.Path.GetFullPath(filename))
            Return Documents.Open(filename)
        End Function

        ''' <summary>The loaded document of a file (the same instance while it is loaded).</summary>
        Friend Function Dokument(Filename As String) As SolidEdgeDocument
            Dim voll = IO.Path.GetFullPath(Filename)
            Dim doc As SolidEdgeDocument = Nothing
            If Geladen.TryGetValue(voll, doc) Then Return doc
            Select Case IO.Path.GetExtension(voll.Split("!"c)(0)).ToLowerInvariant()
                Case ".par" : doc = New SolidEdgePart.PartDocument(Me, voll, DocumentTypeConstants.igPartDocument)
                Case ".psm" : doc = New SolidEdgePart.SheetMetalDocument(Me, voll)
                Case ".pwd" : doc = New SolidEdgePart.WeldmentDocument(Me, voll)
                Case ".asm" : doc = New SolidEdgeAssembly.AssemblyDocument(Me, voll)
                Case ".dft" : doc = New SolidEdgeDraft.DraftDocument(Me, voll)
                Case Else : doc = New SolidEdgeDocument(Me, voll, DocumentTypeConstants.igUnknownDocument)
            End Select
            Geladen(voll) = doc
            Return doc
        End Function

        Friend Sub Umbenannt(doc As SolidEdgeDocument, alt As String)
            Geladen.Remove(alt)
            Geladen(doc.FullName) = doc
        End Sub

        Friend Sub Geoeffnet(doc As SolidEdgeDocument)
            Melde(AfterDocumentOpenEvent, doc)
        End Sub

        Friend Sub VorSpeichern(doc As SolidEdgeDocument)
            Melde(BeforeDocumentSaveEvent, doc)
        End Sub

        Friend Sub Schliessen(doc As SolidEdgeDocument)
            Melde(BeforeDocumentCloseEvent, doc)
            Documents.Liste.Remove(doc)
            doc._windows.Liste.Clear()
            Geladen.Remove(doc.FullName)
            If _active Is doc Then
                _active = Nothing
                If Documents.Count > 0 Then Activate(Documents(Documents.Count))
            End If
        End Sub

        ''' <summary>Calls each handler; returns False when one threw.</summary>
        Private Function Melde(handler As [Delegate], ParamArray args() As Object) As Boolean
            If handler Is Nothing Then Return True
            Dim ok = True
            For Each h In handler.GetInvocationList()
                Try
                    h.DynamicInvoke(args)
                Catch ex As Reflection.TargetInvocationException
                    Console.Error.WriteLine("Ereignis {0}: {1}: {2}", h.GetType().Name.Replace("EventHandler", ""), ex.InnerException.GetType().Name, ex.InnerException.Message)
                    ok = False
                End Try
            Next
            Return ok
        End Function
    End Class

    Public Class Documents
        Inherits ItemList(Of SolidEdgeDocument)
        Private ReadOnly App As Application
        Public Property TemplatePath As String

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        ''' <summary>Opens a CAD file in a window and activates it; an open file is only activated.</summary>
        Public Function Open(Filename As String) As SolidEdgeDocument
            Dim doc = App.Dokument(Filename)
            If Not Liste.Contains(doc) Then
                Liste.Add(doc)
                doc._windows.Liste.Add(If(doc.Type = DocumentTypeConstants.igDraftDocument, New SolidEdgeDraft.SheetWindow, New Window))
                App.Geoeffnet(doc)
            End If
            App.Activate(doc)
            Return doc
        End Function
    End Class

    ''' <summary>
    ''' A document, read from its CAD file. Sections of this library: [File] key Status;
    ''' [PropertySet Name] as in CadFile.vb; [Models] Name|Density|Volume|Area (kg/m³, m³, m²);
    ''' [PhysicalProperties] keys UserMass, UserVolume, UserArea, UpToDate; [Variables] Name|Value;
    ''' [Units] Index|Units|Precision. Assemblies and drafts add theirs.
    ''' </summary>
    Public Class SolidEdgeDocument
        Friend ReadOnly App As Application
        Friend ReadOnly Datei As CadFile
        Friend ReadOnly _windows As New Windows
        Friend ReadOnly Modelle As New ItemList(Of SolidEdgePart.Model)
        Private _fullName As String
        Private _status As DocumentStatus
        Private _readOnly As Boolean
        Friend _dirty As Boolean

        Public ReadOnly Property Type As DocumentTypeConstants
        Public ReadOnly Property Properties As PropertySets
        Public ReadOnly Property Variables As Variables
        Public ReadOnly Property UnitsOfMeasure As UnitsOfMeasure

        Friend Sub New(app As Application, fullName As String, type As DocumentTypeConstants)
            Me.App = app : _fullName = fullName : Me.Type = type
            Datei = CadFile.Load(fullName)
            _readOnly = (IO.File.GetAttributes(Datei.Path) And IO.FileAttributes.ReadOnly) <> 0
            _status = CType(CInt(Val(Datei.Value("File", "Status"))), DocumentStatus)
            Properties = New PropertySets(Me)
            Variables = New Variables(Datei)
            UnitsOfMeasure = New UnitsOfMeasure(Datei)
            For Each z In Zeilen(Datei, "Models")
                Dim f = CadFile.Fields(z, 4)
                Modelle.Liste.Add(New SolidEdgePart.Model(Me, f(0), Zahl(f(1)), Zahl(f(2)), Zahl(f(3))))
            Next
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return App
            End Get
        End Property

        ''' <summary>The file name with its extension (and a family member's "!member").</summary>
        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(_fullName)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public Property Status As DocumentStatus
            Get
                Return _status
            End Get
            Set(value As DocumentStatus)
                _status = value : _dirty = True
            End Set
        End Property

        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
        End Property

        Public ReadOnly Property Dirty As Boolean
            Get
                Return _dirty
            End Get
        End Property

        Public ReadOnly Property CreatedVersion As String
            Get
                Return If(Datei.Value("File", "CreatedVersion"), App.Version)
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return _windows
            End Get
        End Property

        ''' <summary>BeforeDocumentSave, then the file is written.</summary>
        Public Sub Save()
            App.VorSpeichern(Me)
            Schreiben(_fullName)
        End Sub

        Public Sub SaveAs(NewName As String)
            Dim alt = _fullName
            _fullName = IO.Path.GetFullPath(NewName)
            _readOnly = False
            App.Umbenannt(Me, alt)
            App.VorSpeichern(Me)
            Schreiben(_fullName)
        End Sub

        ''' <summary>Writes a copy; the document keeps its name and raises no event.</summary>
        Public Sub SaveCopyAs(NewName As String)
            Dim dirty = _dirty
            Schreiben(NewName)
            _dirty = dirty
        End Sub

        ''' <summary>BeforeDocumentClose; then the document leaves the open documents.</summary>
        Public Sub Close(Optional SaveChanges As Boolean = False)
            If SaveChanges AndAlso _dirty Then Save()
            App.Schliessen(Me)
        End Sub

        Private Sub Schreiben(pfad As String)
            pfad = pfad.Split("!"c)(0)
            If _readOnly AndAlso pfad = _fullName.Split("!"c)(0) Then Throw New UnauthorizedAccessException("Schreibgeschützt geöffnet: " & pfad)
            SetzeWert(Datei, "File", "Status", CStr(CInt(_status)))
            SetzeWert(Datei, "File", "SavedVersion", App.Version.Split("."c)(0))
            If Datei.Value("File", "CreatedVersion") Is Nothing Then SetzeWert(Datei, "File", "CreatedVersion", App.Version.Split("."c)(0))
            Properties.Sichern(Datei)
            If Modelle.Count > 0 Then
                Dim l = Datei.Section("Models")
                l.Clear()
                For Each m In Modelle
                    l.Add(String.Join("|", m.Name, Text(m.Dichte), Text(m.Volumen), Text(m.Flaeche)))
                Next
            End If
            Sichern()
            Datei.Save(pfad)
            _dirty = False
        End Sub

        ''' <summary>Puts the sections of a document kind into the file before it is written.</summary>
        Friend Overridable Sub Sichern()
        End Sub

        Friend Function Benutzerwert(key As String) As Double
            Return Zahl(Datei.Value("PhysicalProperties", key))
        End Function

        ''' <summary>Mass, volume and area: of the first model whose mass is valid, else the user-defined values.</summary>
        Friend Overridable Sub Physik(ByRef masse As Double, ByRef volumen As Double, ByRef flaeche As Double)
            For Each m In Modelle
                If m.Gueltig Then
                    masse = m.Dichte * m.Volumen : volumen = m.Volumen : flaeche = m.Flaeche
                    Return
                End If
            Next
            masse = Benutzerwert("UserMass") : volumen = Benutzerwert("UserVolume") : flaeche = Benutzerwert("UserArea")
        End Sub
    End Class

    ''' <summary>The property sets of a document; a set it lacks is created when asked for.</summary>
    Public Class PropertySets
        Friend ReadOnly Doc As SolidEdgeDocument
        Private ReadOnly Saetze As New List(Of Properties)

        Friend Sub New(doc As SolidEdgeDocument)
            Me.Doc = doc
            For Each sName In doc.Datei.SectionNames().Where(Function(s) s.StartsWith("PropertySet "))
                Dim ps = Item(sName.Substring(12))
                For Each z In doc.Datei.Lines(sName)
                    Dim f = CadFile.Fields(z, 4)
                    Dim wert = CadFile.ParseValue(f(2), f(3))
                    If f(1) = "" Then ps.Add(f(0), wert) Else ps.Liste.Add(New [Property](ps, f(0), CInt(f(1)), wert))
                Next
            Next
            doc._dirty = False
        End Sub

        Public Function Item(SetName As String) As Properties
            Dim ps = Saetze.FirstOrDefault(Function(s) s.Name = SetName)
            If ps Is Nothing Then
                ps = New Properties(Me, SetName)
                Saetze.Add(ps)
            End If
            Return ps
        End Function

        Friend Sub Sichern(datei As CadFile)
            For Each ps In Saetze
                Dim l = datei.Section("PropertySet " & ps.Name)
                l.Clear()
                For Each p In ps.Liste
                    Dim typName As String = Nothing
                    Dim wert = CadFile.FormatValue(p.Value, typName)
                    l.Add(String.Join("|", p.Name, p.ID, typName, wert))
                Next
            Next
        End Sub
    End Class

    ''' <summary>One property set; Item takes a 1-based index or a name (any letter case).</summary>
    Public Class Properties
        Friend ReadOnly Saetze As PropertySets
        Friend ReadOnly Liste As New List(Of [Property])
        Public ReadOnly Property Name As String

        Friend Sub New(saetze As PropertySets, name As String)
            Me.Saetze = saetze : Me.Name = name
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Liste.Count
            End Get
        End Property

        Public Function Item(Index As Object) As [Property]
            If TypeOf Index Is String Then
                Dim p = Liste.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then Throw New ArgumentException("Keine Eigenschaft " & CStr(Index) & " in " & Name)
                Return p
            End If
            Return Liste(CInt(Index) - 1)
        End Function

        ''' <summary>
        ''' The property with this ID (a number, or else a name). Every ID has a property: one the
        ''' document lacks has the value Nothing and joins the set when a value is set.
        ''' </summary>
        Public Function PropertyByID(ID As Object) As [Property]
            Dim n As Integer
            Dim istZahl = Integer.TryParse(CStr(ID), n)
            Dim p = Liste.FirstOrDefault(Function(x) If(istZahl, x.ID = n, String.Equals(x.Name, CStr(ID), StringComparison.OrdinalIgnoreCase)))
            Return If(p, New [Property](Me, CStr(ID), If(istZahl, n, NaechsteID()), Nothing))
        End Function

        Public Function Add(Name As String, Value As Object) As [Property]
            If Liste.Any(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("Eigenschaft gibt es schon: " & Name)
            Dim p As New [Property](Me, Name, NaechsteID(), Nothing)
            p.Value = Value
            Return p
        End Function

        Private Function NaechsteID() As Integer
            Return If(Liste.Count = 0, 2, Liste.Max(Function(x) x.ID) + 1)
        End Function
    End Class

    Public Class [Property]
        Private ReadOnly Satz As Properties
        Private _value As Object
        Public ReadOnly Property Name As String
        Public ReadOnly Property ID As Integer

        Friend Sub New(satz As Properties, name As String, id As Integer, value As Object)
            Me.Satz = satz : Me.Name = name : Me.ID = id : _value = value
        End Sub

        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                _value = value
                If Not Satz.Liste.Contains(Me) Then Satz.Liste.Add(Me)
                Satz.Saetze.Doc._dirty = True
            End Set
        End Property

        ''' <summary>Type code of the value: 3 number, 11 boolean, 64 date, 30 text.</summary>
        Public ReadOnly Property Type As Integer
            Get
                Select Case System.Type.GetTypeCode(If(_value Is Nothing, Nothing, _value.GetType()))
                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return 3
                    Case TypeCode.Boolean : Return 11
                    Case TypeCode.DateTime : Return 64
                    Case Else : Return 30
                End Select
            End Get
        End Property

        Public Sub Delete()
            Satz.Liste.Remove(Me)
            Satz.Saetze.Doc._dirty = True
        End Sub
    End Class

    Public Class Windows
        Inherits ItemList(Of Window)
    End Class

    ''' <summary>A document window; there is no screen, so fitting the view changes nothing.</summary>
    Public Class Window
        Public ReadOnly Property View As New View
    End Class

    Public Class View
        Public Sub Fit()
        End Sub
    End Class

    Public Class Variables
        Private ReadOnly Werte As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(datei As CadFile)
            For Each z In Zeilen(datei, "Variables")
                Dim f = CadFile.Fields(z, 2)
                Werte(f(0)) = Zahl(f(1))
            Next
        End Sub

        ''' <summary>The variable of this name (its Value in model units, metres); throws when there is none.</summary>
        Public Function Translate(Name As String) As Variable
            If Not Werte.ContainsKey(Name) Then Throw New ArgumentException("Keine Variable " & Name)
            Return New Variable With {.Name = Name, .Value = Werte(Name)}
        End Function
    End Class

    Public Class Variable
        Public Property Name As String
        Public Property Value As Double
    End Class

    ''' <summary>Unit settings by index (5 = mass); an index the file lacks is kg with 3 decimals, as in a metric template.</summary>
    Public Class UnitsOfMeasure
        Private ReadOnly Datei As CadFile

        Friend Sub New(datei As CadFile)
            Me.Datei = datei
        End Sub

        Public Function Item(Index As Integer) As UnitOfMeasure
            For Each z In Zeilen(Datei, "Units")
                Dim f = CadFile.Fields(z, 3)
                If CInt(f(0)) = Index Then Return New UnitOfMeasure With {.Units = CInt(f(1)), .Precision = CInt(f(2))}
            Next
            Return New UnitOfMeasure With {.Units = 5, .Precision = 3}
        End Function
    End Class

    Public Class UnitOfMeasure
        Public Property Units As Integer
        Public Property Precision As Integer
    End Class

    ''' <summary>
    ''' The material library: lines "Name|Density" (kg/m³) in materials.txt in the template folder.
    ''' Applying a material sets the document's MechanicalModeling property "Material" and its
    ''' models' density; the recently used list holds the materials applied in this session.
    ''' </summary>
    Public Class MatTable
        Private ReadOnly App As Application
        Private ReadOnly Zuletzt As New List(Of String)

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Private Function Bibliothek() As Dictionary(Of String, Double)
            Dim d As New Dictionary(Of String, Double)
            Dim pfad = IO.Path.Combine(App.Documents.TemplatePath, "materials.txt")
            If IO.File.Exists(pfad) Then
                For Each z In IO.File.ReadAllLines(pfad).Where(Function(x) x.Trim() <> "")
                    Dim f = CadFile.Fields(z, 2)
                    d(f(0)) = Zahl(f(1))
                Next
            End If
            Return d
        End Function

        Public Sub ApplyMaterial(Document As Object, MaterialName As String)
            Dim dichte As Double
            If Not Bibliothek().TryGetValue(MaterialName, dichte) Then Throw New ArgumentException("Material nicht in der Bibliothek: " & MaterialName)
            Dim doc As SolidEdgeDocument = Document
            doc.Properties.Item("MechanicalModeling").PropertyByID("Material").Value = MaterialName
            For Each m In doc.Modelle
                m.Dichte = dichte
            Next
            Zuletzt.Remove(MaterialName)
            Zuletzt.Insert(0, MaterialName)
        End Sub

        Public Sub GetMRUMaterialList(ByRef Materials As Object, ByRef MaterialParams As Object, ByRef Count As Integer)
            Materials = Zuletzt.ToArray()
            Count = Zuletzt.Count
        End Sub

        Public Sub GetMaterialList(ByRef Count As Integer, ByRef Materials As Object)
            Dim namen = Bibliothek().Keys.ToArray()
            Materials = namen
            Count = namen.Length
        End Sub
    End Class

    ''' <summary>
    ''' The add-in's entry in the host. Host-side members: Commands (from SetAddInInfo: command ID
    ''' to title, short and long text), Buttons and ConnectionPoint (the advised command sinks).
    ''' </summary>
    Public Class AddIn
        Implements ComTypes.IConnectionPointContainer
        Public Property GuiVersion As Integer
        Public Property Description As String
        Public ReadOnly Property Commands As New Dictionary(Of Integer, String())
        Public ReadOnly Property Buttons As New List(Of CommandBarButton)
        Public ReadOnly Property ConnectionPoint As New AddInEventsConnectionPoint(Me)

        ''' <summary>Each CommandNames entry is "name LF title LF short text LF long text"; a leading "\" of the title starts a group.</summary>
        Public Sub SetAddInInfo(hModule As Integer, EnvCatID As String, CategoryName As String, ResourceId1 As Integer, ResourceId2 As Integer, ResourceId3 As Integer, ResourceId4 As Integer, NumberOfCommands As Integer, CommandNames As Object, ByRef CommandIDs As Object)
            For i = 0 To NumberOfCommands - 1
                Dim teile = CStr(CommandNames(i)).Split(ChrW(10))
                Commands(CInt(CommandIDs(i))) = teile.Skip(1).Select(Function(t) t.TrimStart("\"c)).ToArray()
            Next
        End Sub

        Public Function AddCommandBarButton(EnvCatID As String, CommandBarName As String, CommandID As Integer) As CommandBarButton
            Dim b As New CommandBarButton With {.EnvCatID = EnvCatID, .CommandBarName = CommandBarName, .CommandID = CommandID}
            Buttons.Add(b)
            Return b
        End Function

        Public Sub EnumConnectionPoints(ByRef ppEnum As ComTypes.IEnumConnectionPoints) Implements ComTypes.IConnectionPointContainer.EnumConnectionPoints
            Throw New NotImplementedException()
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As ComTypes.IConnectionPoint) Implements ComTypes.IConnectionPointContainer.FindConnectionPoint
            ppCP = If(riid = GetType(ISEAddInEvents).GUID, ConnectionPoint, Nothing)
        End Sub
    End Class

    Public Class CommandBarButton
        Public Property EnvCatID As String
        Public Property CommandBarName As String
        Public Property CommandID As Integer
        Public Property Style As SeButtonStyle
    End Class

    ''' <summary>The connection point of ISEAddInEvents; Sinks are the advised command handlers.</summary>
    Public Class AddInEventsConnectionPoint
        Implements ComTypes.IConnectionPoint
        Private ReadOnly Container As AddIn
        Private ReadOnly Verbunden As New Dictionary(Of Integer, ISEAddInEvents)
        Private Zaehler As Integer

        Friend Sub New(container As AddIn)
            Me.Container = container
        End Sub

        Public ReadOnly Property Sinks As List(Of ISEAddInEvents)
            Get
                Return Verbunden.Values.ToList()
            End Get
        End Property

        Public Sub Advise(pUnkSink As Object, ByRef pdwCookie As Integer) Implements ComTypes.IConnectionPoint.Advise
            Zaehler += 1
            Verbunden(Zaehler) = CType(pUnkSink, ISEAddInEvents)
            pdwCookie = Zaehler
        End Sub

        Public Sub Unadvise(dwCookie As Integer) Implements ComTypes.IConnectionPoint.Unadvise
            Verbunden.Remove(dwCookie)
        End Sub

        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements ComTypes.IConnectionPoint.GetConnectionInterface
            pIID = GetType(ISEAddInEvents).GUID
        End Sub

        Public Sub GetConnectionPointContainer(ByRef ppCPC As ComTypes.IConnectionPointContainer) Implements ComTypes.IConnectionPoint.GetConnectionPointContainer
            ppCPC = Container
        End Sub

        Public Sub EnumConnections(ByRef ppEnum As ComTypes.IEnumConnections) Implements ComTypes.IConnectionPoint.EnumConnections
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
