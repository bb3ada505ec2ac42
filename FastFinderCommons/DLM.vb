Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Data layer of the database DLM_SE: the schema (Shared) and one connection context per instance.
''' Connections use SQL authentication; login and password are the login name.
''' </summary>
Partial Public Class DLM

#Region "Schema"
    Public Class FieldSpec
        Public Name As String
        Public FieldID As FieldIDs
        Public SqlDBType As SqlDbType
        Public Size As Integer
        Public Nullable As Boolean = True
        Public Sub New(ByVal name As String, ByVal fid As FieldIDs, ByVal type As SqlDbType, Optional ByVal size As Integer = 0)
            Me.Name = name : FieldID = fid : SqlDBType = type : Me.Size = size
        End Sub
        ''' <summary>SQL type text for CREATE TABLE.</summary>
        Public ReadOnly Property TypeSpec As String
            Get
                Dim s As String
                Select Case SqlDBType
                    Case SqlDbType.NVarChar : s = "nvarchar(" & If(Size > 0, Size.ToString, If(Size < 0, "max", "255")) & ")"
                    Case SqlDbType.UniqueIdentifier : s = "uniqueidentifier"
                    Case SqlDbType.DateTime : s = "datetime"
                    Case SqlDbType.Float : s = "float"
                    Case SqlDbType.Bit : s = "bit"
                    Case Else : s = "int"
                End Select
                Return s & If(Nullable, " NULL", " NOT NULL")
            End Get
        End Property
    End Class

    ''' <summary>A column filled from a file property of the CAD document.</summary>
    Public Class SEPropertyField
        Inherits FieldSpec
        Public SEProperty As SEProperty
        Public Sub New(ByVal name As String, ByVal fid As FieldIDs, ByVal type As SqlDbType, ByVal setId As SEPropertySetNameIds, ByVal id As Object)
            MyBase.New(name, fid, type)
            SEProperty = New SEProperty(setId, id)
        End Sub
    End Class

    ''' <summary>A column of a table made at run time; Extra is appended to the type text.</summary>
    Public Class TableField
        Inherits FieldSpec
        Public Extra As String
        Public Sub New(ByVal name As String, ByVal extra As String, ByVal type As SqlDbType, ByVal size As Integer)
            MyBase.New(name, FieldIDs.None, type, size)
            Me.Extra = extra
        End Sub
    End Class

    ''' <summary>A field that belongs to a table's description but is not created as a column.</summary>
    Public Class AdditionalField
        Inherits FieldSpec
        Public Sub New(ByVal name As String, ByVal fid As FieldIDs, ByVal type As SqlDbType)
            MyBase.New(name, fid, type)
        End Sub
    End Class

    Public Class SEProperty
        Public SetNameId As SEPropertySetNameIds
        ''' <summary>Property name (String) or numeric property ID.</summary>
        Public ID As Object
        Public Sub New(ByVal setId As SEPropertySetNameIds, ByVal id As Object)
            SetNameId = setId : Me.ID = id
        End Sub
    End Class

    Public Class TableSpec
        Public Name As String
        Public Fields As List(Of FieldSpec)
        ''' <summary>Text placed inside the parentheses of CREATE TABLE, or Nothing.</summary>
        Public MoreArgs As String
        ''' <summary>Text of a separate ALTER TABLE name ADD statement, or Nothing.</summary>
        Public AlterAdd As String
        Public Sub New(ByVal name As String, ByVal fields As List(Of FieldSpec), ByVal moreArgs As String, ByVal alterAdd As String, ByVal isPublic As Boolean, ByVal isUserTable As Boolean)
            Me.Name = name : Me.Fields = fields : Me.MoreArgs = moreArgs : Me.AlterAdd = alterAdd
        End Sub
    End Class

    ''' <summary>Column name of each FieldIDs value (index 0 = no field).</summary>
    Public Shared DFN As String()
    Public Shared Tables As New Dictionary(Of Integer, TableSpec)
    Public Shared SEPropertySetNames As String() = {"Custom", "SummaryInformation", "DocumentSummaryInformation", "MechanicalModeling", "ProjectInformation"}
    ''' <summary>Custom property type codes, their value types and their value columns in Tables(1).</summary>
    Public Shared cBenType As Integer() = {2, 3, 64, 11, 31}
    Public Shared cBenTypes As Type() = {GetType(Integer), GetType(Double), GetType(Date), GetType(Boolean), GetType(String)}
    Public Shared cBenWert As String() = {"IWert", "DWert", "DatWert", "BWert", "SWert"}
    Public Shared Roles As String() = {"DLM_SldEdgeUsers", "DLM_SldEdgePruefer", "DLM_SldEdgeViewers"}

    Shared Sub New()
        Dim max As Integer = 0
        For Each v As Integer In [Enum].GetValues(GetType(FieldIDs))
            max = Math.Max(max, v)
        Next
        DFN = New String(max) {}
        ' The first name declared for a value is its column name.
        For Each f As Reflection.FieldInfo In GetType(FieldIDs).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            Dim v As Integer = CInt(f.GetValue(Nothing))
            If DFN(v) Is Nothing Then DFN(v) = f.Name
        Next
        DFN(0) = ""

        Dim nv As SqlDbType = SqlDbType.NVarChar
        Dim docs As New List(Of FieldSpec) From {
            Key(FieldIDs.Id, SqlDbType.UniqueIdentifier), F(FieldIDs.SEDateiart, nv), F(FieldIDs.Filename, nv),
            F(FieldIDs.Filetype, nv, 32), F(FieldIDs.PathAndName, nv, 1024), F(FieldIDs.Checksum, nv, 128),
            F(FieldIDs.LastStatuschange, SqlDbType.DateTime), F(FieldIDs.ChangedBy, nv),
            F(FieldIDs.SEVersion, SqlDbType.Int), F(FieldIDs.SEVersionSaved, SqlDbType.Int), F(FieldIDs.FopStatus, SqlDbType.Int),
            F(FieldIDs.Level0, nv), F(FieldIDs.Level1, nv), F(FieldIDs.Level2, nv), F(FieldIDs.Level3, nv), F(FieldIDs.Level4, nv),
            SE(FieldIDs.Titel, nv, SEPropertySetNameIds.SummaryInformation, "Title"),
            SE(FieldIDs.Thema, nv, SEPropertySetNameIds.SummaryInformation, "Subject"),
            SE(FieldIDs.Autor, nv, SEPropertySetNameIds.SummaryInformation, "Author"),
            SE(FieldIDs.Stichwoerter, nv, SEPropertySetNameIds.SummaryInformation, "Keywords"),
            SE(FieldIDs.Anmerkungen, nv, SEPropertySetNameIds.SummaryInformation, "Comments"),
            SE(FieldIDs.CreationDate, SqlDbType.DateTime, SEPropertySetNameIds.SummaryInformation, "Creation Date"),
            SE(FieldIDs.LastSaveDate, SqlDbType.DateTime, SEPropertySetNameIds.SummaryInformation, "Last Save Date"),
            SE(FieldIDs.Manager, nv, SEPropertySetNameIds.DocumentSummaryInformation, "Manager"),
            SE(FieldIDs.Firma, nv, SEPropertySetNameIds.DocumentSummaryInformation, "Company"),
            SE(FieldIDs.DokuBez, nv, SEPropertySetNameIds.ProjectInformation, "Document Number"),
            SE(FieldIDs.RevBez, nv, SEPropertySetNameIds.ProjectInformation, "Revision"),
            SE(FieldIDs.Projekt, nv, SEPropertySetNameIds.ProjectInformation, "Project Name"),
            SE(FieldIDs.Material, nv, SEPropertySetNameIds.MechanicalModeling, "Material"),
            SE(FieldIDs.Gewicht, SqlDbType.Float, SEPropertySetNameIds.Custom, "DLM_Gewicht")}
        For Each fid As FieldIDs In New FieldIDs() {FieldIDs.ANr, FieldIDs.RevText, FieldIDs.RevisionVon, FieldIDs.ErstelltVon, FieldIDs.geprueftvon, FieldIDs.Statusnummer, FieldIDs.Prüfbemerkung}
            docs.Add(SE(fid, nv, SEPropertySetNameIds.Custom, CustomPropertyName(fid)))
        Next
        docs.Add(SE(FieldIDs.Statusmerkmale, SqlDbType.Int, SEPropertySetNameIds.Custom, CustomPropertyName(FieldIDs.Statusmerkmale)))
        For Each fid As FieldIDs In New FieldIDs() {FieldIDs.RevDatum, FieldIDs.ErstelltAm, FieldIDs.GeprueftAm}
            docs.Add(SE(fid, SqlDbType.DateTime, SEPropertySetNameIds.Custom, CustomPropertyName(fid)))
        Next
        For i As Integer = FieldIDs.SummaryDocStatus To FieldIDs.OK
            docs.Add(SE(CType(i, FieldIDs), nv, SEPropertySetNameIds.Custom, CustomPropertyName(CType(i, FieldIDs))))
        Next
        For i As Integer = FieldIDs.AliasA To FieldIDs.AliasG
            docs.Add(SE(CType(i, FieldIDs), nv, SEPropertySetNameIds.Custom, CustomPropertyName(CType(i, FieldIDs))))
        Next
        For i As Integer = FieldIDs.Benutz1Wert To FieldIDs.Benutz10Wert
            docs.Add(SE(CType(i, FieldIDs), nv, SEPropertySetNameIds.Custom, CustomPropertyName(CType(i, FieldIDs))))
        Next
        AddTable(0, "DLM_Dokumente", docs)
        AddTable(1, "DLM_DokuWerteBen", New List(Of FieldSpec) From {
            Key(FieldIDs.Id, SqlDbType.UniqueIdentifier), N("Name", nv), N(cBenWert(0), SqlDbType.Int), N(cBenWert(1), SqlDbType.Float),
            N(cBenWert(2), SqlDbType.DateTime), N(cBenWert(3), SqlDbType.Bit), N(cBenWert(4), nv, 4000), N("Type", SqlDbType.Int),
            F(FieldIDs.LastStatuschange, SqlDbType.DateTime)})
        Dim linkNames As String() = {"DLM_AsmLinks", "DLM_DraftLinks", "DLM_Links"}
        For i As Integer = 0 To 2
            ' The key makes a repeated link row fail with error 2627.
            AddTable(2 + i, linkNames(i), New List(Of FieldSpec) From {
                Key(FieldIDs.Id, SqlDbType.UniqueIdentifier), N("LinkDateiname", nv), N("LinkPathAndName", nv, 1024),
                Key(FieldIDs.Checksum, nv, 128), N("Anzahl", SqlDbType.Int), N("LinkTyp", SqlDbType.Int),
                F(FieldIDs.LastStatuschange, SqlDbType.DateTime)}, "PRIMARY KEY ([" & DFN(1) & "], [" & DFN(10) & "])")
        Next
        AddTable(5, "DLM_Geloescht", New List(Of FieldSpec) From {F(FieldIDs.PathAndName, nv, 1024), N("Date", SqlDbType.DateTime)})
        AddTable(6, "DLM_Reservierungen", New List(Of FieldSpec) From {
            F(FieldIDs.PathAndName, nv, 1024), F(FieldIDs.Bearbeiter, nv), N("Date", SqlDbType.DateTime)})
        Dim katNames As String() = {"DLM_KategorieBaugruppen", "DLM_KategorieBauteile", "DLM_KategorieZeichnungen"}
        For i As Integer = 0 To 2
            Dim kat As New List(Of FieldSpec)
            For Each k As Kategorie In New Kategorie() {Kategorie.KatA, Kategorie.KatB, Kategorie.KatC, Kategorie.KatD, Kategorie.KatE}
                kat.Add(N(KategorieColumn(k), SqlDbType.Int))
            Next
            kat.Add(N("Bezeichnung", nv, 63))
            For Each hw As Hauptwert In [Enum].GetValues(GetType(Hauptwert))
                kat.Add(N(HauptwertDescrColumn(hw), nv, 123))
            Next
            AddTable(7 + i, katNames(i), kat)
        Next
        ' Settings: one row per user ("" = defaults for everyone) and ConfigItem.
        AddTable(10, "DLM_Konfiguration", New List(Of FieldSpec) From {
            NK("Benutzer", nv), NK("Eintrag", SqlDbType.Int), N("Wert", nv, -1)}, "PRIMARY KEY ([Benutzer], [Eintrag])")
        AddTable(11, "DLM_Blattformat", New List(Of FieldSpec) From {
            N("Template", nv), N("Blattformat", nv), N("VersatzX", SqlDbType.Float), N("VersatzY", SqlDbType.Float), N("Schriftkopftabelle", nv, 63)})
        AddTable(12, "DLM_Schriftkopf", New List(Of FieldSpec) From {
            N("Name", nv), N("ID_Nr", nv), N("Bezeichnung", nv), N("Ja_Nein", SqlDbType.Bit), N("UrsprungX", SqlDbType.Float),
            N("UrsprungY", SqlDbType.Float), N("Breite", SqlDbType.Float), N("Hoehe", SqlDbType.Float), N("MaxZeichen", SqlDbType.Float),
            N("L_Z_R", nv, 1), N("Schriftart", nv), N("Schriftgrad", SqlDbType.Float), N("Fett", SqlDbType.Bit),
            N("Kursiv", SqlDbType.Bit), N("Unterstrichen", SqlDbType.Bit), N("Farbe", SqlDbType.Int)})
        AddTable(13, "DLM_Info", New List(Of FieldSpec) From {N("LetzteDBAktualisierung", SqlDbType.DateTime)})
        ' Files open in the CAD host (FFedge): one row per file and user who has it open.
        AddTable(14, "DLM_Verwendung", New List(Of FieldSpec) From {
            F(FieldIDs.PathAndName, nv, 1024), F(FieldIDs.Checksum, nv, 128), N("Benutzer", nv), N("Date", SqlDbType.DateTime)})
    End Sub

    Private Shared Function F(ByVal fid As FieldIDs, ByVal type As SqlDbType, Optional ByVal size As Integer = 0) As FieldSpec
        Return New FieldSpec(DFN(fid), fid, type, size)
    End Function
    Private Shared Function Key(ByVal fid As FieldIDs, ByVal type As SqlDbType, Optional ByVal size As Integer = 0) As FieldSpec
        Dim fs As FieldSpec = F(fid, type, size)
        fs.Nullable = False
        Return fs
    End Function
    Private Shared Function N(ByVal name As String, ByVal type As SqlDbType, Optional ByVal size As Integer = 0) As FieldSpec
        Return New FieldSpec(name, FieldIDs.None, type, size)
    End Function
    Private Shared Function NK(ByVal name As String, ByVal type As SqlDbType) As FieldSpec
        Dim fs As FieldSpec = N(name, type)
        fs.Nullable = False
        Return fs
    End Function
    Private Shared Function SE(ByVal fid As FieldIDs, ByVal type As SqlDbType, ByVal setId As SEPropertySetNameIds, ByVal id As Object) As FieldSpec
        Return New SEPropertyField(DFN(fid), fid, type, setId, id)
    End Function
    Private Shared Sub AddTable(ByVal key As Integer, ByVal name As String, ByVal fields As List(Of FieldSpec), Optional ByVal moreArgs As String = Nothing)
        Tables(key) = New TableSpec(name, fields, If(moreArgs Is Nothing, Nothing, ", " & moreArgs), Nothing, True, True)
    End Sub

    ''' <summary>The field of the document table for a FieldID, or Nothing.</summary>
    Public Shared ReadOnly Property DoksTableFields(ByVal fid As FieldIDs) As FieldSpec
        Get
            Return Tables(0).Fields.Find(Function(fs) fs.FieldID = fid)
        End Get
    End Property

    ''' <summary>Translation id of a field's default caption.</summary>
    Public Shared Function tID(ByVal fid As FieldIDs) As Integer
        Return 3000 + CInt(fid)
    End Function

    ''' <summary>Name of the CAD variable that holds the main value.</summary>
    Public Shared Function HauptwertColumn(ByVal hw As Hauptwert) As String
        Return "HW_" & hw.ToString
    End Function
    ''' <summary>Name of the custom property that holds the main value when there is no variable.</summary>
    Public Shared Function HauptwertPropertyName(ByVal hw As Hauptwert) As String
        Return "DLM_HW_" & hw.ToString
    End Function
    ''' <summary>Name of the custom property that holds a field kept in the Custom set: "DLM_" and its
    ''' column name; the scale and the main values have the names that setMassstab and getHauptwert use.</summary>
    Public Shared Function CustomPropertyName(ByVal fid As FieldIDs) As String
        Select Case fid
            Case FieldIDs.Masstab : Return "DLM_Massstab"
            Case FieldIDs.num_HW_A To FieldIDs.num_HW_G : Return HauptwertPropertyName(CType(fid - FieldIDs.num_HW_A, Hauptwert))
            Case Else : Return "DLM_" & DFN(fid)
        End Select
    End Function
    ''' <summary>Alias column of the category tables (= DFN of AliasA to AliasG).</summary>
    Public Shared Function HauptwertDescrColumn(ByVal hw As Hauptwert) As String
        Return DFN(FieldIDs.AliasA + CInt(hw))
    End Function
    ''' <summary>Level column of the category tables (= DFN of Hauptgruppe_Nummer to Variante_Nummer).</summary>
    Public Shared Function KategorieColumn(ByVal k As Kategorie) As String
        Return DFN(FieldIDs.Hauptgruppe_Nummer + CInt(k))
    End Function
    Public Shared Function KategorieLetter(ByVal k As Kategorie) As String
        Return ChrW(AscW("A"c) + CInt(k))
    End Function
#End Region

#Region "Names and checksums"
    ''' <summary>"a.asm!Var1" gives "a.asm"; a name without member is returned unchanged.</summary>
    Public Shared Function RemoveMemberName(ByVal path As String) As String
        Dim i As Integer = path.IndexOf("!"c)
        Return If(i < 0, path, path.Substring(0, i))
    End Function

    ''' <summary>"a.asm!Var1" gives "Var1"; "" when there is no member.</summary>
    Public Shared Function GetMemberName(ByVal path As String) As String
        Dim i As Integer = path.IndexOf("!"c)
        Return If(i < 0, "", path.Substring(i + 1))
    End Function

    ''' <summary>
    ''' MD5 in hex of the name without member (lower case), followed by the MD5 of the member part
    ''' when there is one, so the value of "a.asm!m" starts with the value of "a.asm".
    ''' </summary>
    Public Shared Function Checksum(ByVal pathAndName As String) As String
        Dim member As String = GetMemberName(pathAndName)
        Dim result As String = Md5Hex(RemoveMemberName(pathAndName).ToLowerInvariant)
        If pathAndName.Contains("!") Then result &= Md5Hex(member)
        Return result
    End Function

    Private Shared Function Md5Hex(ByVal s As String) As String
        Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(s))).Replace("-", "")
        End Using
    End Function
#End Region

#Region "Connection and commands"
    Private _ServerName As String
    Private ReadOnly _Params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
    End Sub

    ''' <summary>Throws when no connection to the server can be made.</summary>
    Public Sub New(ByVal serverName As String)
        Me.ServerName = serverName
    End Sub

    ''' <summary>Setting it tries a connection first and throws, keeping the old name, when that fails.</summary>
    Public Property ServerName As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then Throw New ArgumentException("no server name")
            Using con As New SqlConnection(ConnectionString(value, "master"))
                con.Open()
            End Using
            _ServerName = value
        End Set
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return Environment.UserName
        End Get
    End Property

    ''' <summary>SQL logins have no domain part.</summary>
    Public ReadOnly Property DomainName As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>The SQL login (its password is the login name, as AddUserForm creates them).</summary>
    Public ReadOnly Property LoginName As String
        Get
            Return DomainName & UserName
        End Get
    End Property

    Public ReadOnly Property IsSysAdmin As Boolean
        Get
            Try
                Return CInt(SQLExecute("SELECT IS_SRVROLEMEMBER('sysadmin')", DBCmd.Scalar, "master", Nothing)) = 1
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>Time of the last change of the index, kept in the row of Tables(13).</summary>
    Public Property LastDBChange As Date
        Get
            Return CDate(SQLExecute("SELECT LetzteDBAktualisierung FROM " & Tables(13).Name, DBCmd.Scalar, "DLM_SE", Nothing))
        End Get
        Set(ByVal value As Date)
            clearSQLParams()
            SQLParam(Tables(13), "LetzteDBAktualisierung", value)
            SQLExecute("UPDATE " & Tables(13).Name & " SET LetzteDBAktualisierung = @LetzteDBAktualisierung", DBCmd.NonQuery, "DLM_SE", Nothing)
        End Set
    End Property

    Private Function ConnectionString(ByVal server As String, ByVal database As String) As String
        Dim b As New SqlConnectionStringBuilder
        b.DataSource = server
        b.InitialCatalog = database
        b.UserID = LoginName
        b.Password = LoginName
        Return b.ConnectionString
    End Function

    Private Shared Function ParamName(ByVal fieldName As String) As String
        Return "@" & Regex.Replace(fieldName, "\W", "_")
    End Function

    ''' <summary>Sets the value of parameter @fieldName for the next statement that names it.</summary>
    Public Sub SQLParam(ByVal table As TableSpec, ByVal fieldName As String, ByVal value As Object)
        If value Is Nothing Then value = DBNull.Value
        If TypeOf value Is [Enum] Then value = Convert.ToInt32(value)
        _Params(ParamName(fieldName)) = value
    End Sub

    Public Sub clearSQLParams()
        _Params.Clear()
    End Sub

    ''' <summary>INSERT of every created column of the table, each value as parameter @column.</summary>
    Public Function CreateInsertCommandText(ByVal table As TableSpec) As String
        Dim cols As New List(Of String)
        Dim pars As New List(Of String)
        For Each fs As FieldSpec In table.Fields
            If Not TypeOf fs Is AdditionalField Then
                cols.Add("[" & fs.Name.Replace("]", "]]") & "]")
                pars.Add(ParamName(fs.Name))
            End If
        Next
        Return "INSERT INTO " & table.Name & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", pars) & ")"
    End Function

    ''' <summary>NonQuery on DLM_SE; returns the number of rows affected.</summary>
    Public Function SQLExecute(ByVal cmdText As String) As Object
        Return SQLExecute(cmdText, DBCmd.NonQuery, "DLM_SE", Nothing)
    End Function

    ''' <summary>Text gives a reader; TableDirect closes the connections (end of run).</summary>
    Public Function SQLExecute(ByVal cmdText As String, ByVal cmdType As CommandType, ByVal database As String) As Object
        If cmdType = CommandType.Text Then Return SQLExecute(cmdText, DBCmd.Reader, database, Nothing)
        Return SQLExecute(cmdText, DBCmd.cClose, database, Nothing)
    End Function

    ''' <summary>
    ''' task: 1 NonQuery (rows affected), 2 Scalar (Nothing when no row), 3 and 4 SqlDataReader (its
    ''' connection closes with it), 6 close (nothing to do). server Nothing = ServerName.
    ''' Parameters named in the text take the values given by SQLParam (DBNull when none); they are
    ''' cleared after such a statement.
    ''' </summary>
    Public Function SQLExecute(ByVal cmdText As String, ByVal task As Integer, ByVal database As String, ByVal server As String) As Object
        ' Every statement has its own connection (a reader's closes with the reader), so there is
        ' nothing left to close.
        If task = DBCmd.cClose Then Return Nothing
        If server Is Nothing Then server = _ServerName
        Dim con As New SqlConnection(ConnectionString(server, database))
        Dim cmd As New SqlCommand(cmdText, con)
        Dim names As New List(Of String)
        For Each m As Match In Regex.Matches(cmdText, "@\w+")
            If Not names.Contains(m.Value, StringComparer.OrdinalIgnoreCase) Then
                names.Add(m.Value)
                Dim v As Object = Nothing
                If Not _Params.TryGetValue(m.Value, v) Then v = DBNull.Value
                cmd.Parameters.AddWithValue(m.Value, v)
            End If
        Next
        If names.Count > 0 Then _Params.Clear()
        con.Open()
        Select Case task
            Case DBCmd.Reader, DBCmd.ReaderWithConnection
                Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Case DBCmd.Scalar
                Using con
                    Dim o As Object = cmd.ExecuteScalar()
                    Return If(o Is DBNull.Value, Nothing, o)
                End Using
            Case Else
                Using con
                    Return cmd.ExecuteNonQuery()
                End Using
        End Select
    End Function
#End Region
End Class
