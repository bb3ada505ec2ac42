' Stands in for the CAD host's file-properties component (SolidEdgeFileProperties): reads and
' writes the property sets and assembly family members of a CAD file without the CAD host.
' The files are the plain-text CAD files of CadFile.vb: "[PropertySet <Name>]" sections and the
' "[Family]" section. An empty ID field in a property line gets the next free ID.
Imports CadFileFormat

Namespace SolidEdgeFileProperties
    Public Class PropertySets
        Implements IEnumerable(Of Properties)
        Private File As CadFile
        Private ReadOnly Sets As New List(Of Properties)
        Private IsReadOnly As Boolean

        Public Sub Open(Filename As String, [ReadOnly] As Boolean)
            File = CadFile.Load(Filename)
            IsReadOnly = [ReadOnly]
            Sets.Clear()
            For Each sName In File.SectionNames().Where(Function(s) s.StartsWith("PropertySet "))
                Dim ps As New Properties(sName.Substring(12))
                For Each line In File.Lines(sName)
                    Dim f = CadFile.Fields(line, 4)
                    Dim v = CadFile.ParseValue(f(2), f(3))
                    If f(1) = "" Then ps.Add(f(0), v) Else ps.Items.Add(New [Property](ps, f(0), CInt(f(1)), v))
                Next
                Sets.Add(ps)
            Next
        End Sub

        ''' <summary>Writes the property sets back to the file; other sections stay as they are.</summary>
        Public Sub Save()
            If IsReadOnly Then Throw New InvalidOperationException("Die Datei ist schreibgeschützt geöffnet: " & File.Path)
            For Each ps In Sets
                Dim lines = File.Section("PropertySet " & ps.Name)
                lines.Clear()
                For Each p In ps.Items
                    Dim typeName As String = Nothing
                    Dim text = CadFile.FormatValue(p.Value, typeName)
                    lines.Add(String.Join("|", p.Name, p.ID, typeName, text))
                Next
            Next
            File.Save()
        End Sub

        Public Sub Close()
            File = Nothing
            Sets.Clear()
        End Sub

        Default Public ReadOnly Property Item(SetName As String) As Properties
            Get
                Dim ps = Sets.FirstOrDefault(Function(s) s.Name = SetName)
                If ps Is Nothing Then Throw New ArgumentException("Kein Eigenschaftensatz " & SetName)
                Return ps
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Properties) Implements IEnumerable(Of Properties).GetEnumerator
            Return Sets.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>True when the file lists family members (needs no Open).</summary>
        Public Sub IsFileFamilyOfAssembly(Filename As String, ByRef IsFamily As Boolean)
            Dim members = CadFile.Load(Filename).Lines("Family")
            IsFamily = members IsNot Nothing AndAlso members.Count > 0
        End Sub

        Public Sub GetFamilyOfAssemblyMemberNames(Filename As String, ByRef Count As Integer, ByRef Names As Array)
            Dim members = CadFile.Load(Filename).Lines("Family")
            If members Is Nothing OrElse members.Count = 0 Then Throw New ArgumentException("Keine Baugruppenfamilie: " & Filename)
            Names = members.Select(Function(m) m.Trim()).ToArray()
            Count = Names.Length
        End Sub
    End Class

    ''' <summary>One property set.</summary>
    Public Class Properties
        Implements IEnumerable(Of [Property])
        Friend ReadOnly Items As New List(Of [Property])
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>A property by 0-based index or by name; throws when there is none.</summary>
        Default Public ReadOnly Property Item(Index As Object) As [Property]
            Get
                If TypeOf Index Is String Then
                    Dim p = Items.FirstOrDefault(Function(x) x.Name = CStr(Index))
                    If p Is Nothing Then Throw New ArgumentException("Keine Eigenschaft " & CStr(Index))
                    Return p
                End If
                Return Items(CInt(Index))
            End Get
        End Property

        Public Function PropertyByID(ID As Integer) As [Property]
            Dim p = Items.FirstOrDefault(Function(x) x.ID = ID)
            If p Is Nothing Then Throw New ArgumentException("Keine Eigenschaft mit ID " & ID)
            Return p
        End Function

        ''' <summary>Adds a property with the next free ID.</summary>
        Public Function Add(Name As String, Value As Object) As [Property]
            Dim p As New [Property](Me, Name, If(Items.Count = 0, 2, Items.Max(Function(x) x.ID) + 1), Value)
            Items.Add(p)
            Return p
        End Function

        Public Function GetEnumerator() As IEnumerator(Of [Property]) Implements IEnumerable(Of [Property]).GetEnumerator
            Return Items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class [Property]
        Private ReadOnly Parent As Properties
        Public ReadOnly Property Name As String
        Public ReadOnly Property ID As Integer
        Public Property Value As Object

        Friend Sub New(parent As Properties, name As String, id As Integer, value As Object)
            Me.Parent = parent : Me.Name = name : Me.ID = id : Me.Value = value
        End Sub

        Public Sub Delete()
            Parent.Items.Remove(Me)
        End Sub
    End Class
End Namespace
