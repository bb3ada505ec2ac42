Imports System.Globalization

Partial Public Module Configuration

    ''' <summary>
    ''' Settings of the users, kept in DLM_SE table Tables(10) (Benutzer, Eintrag, Wert). A value is
    ''' looked up in the user's own record, then in the record of user "" (defaults for everyone),
    ''' then in DefaultValue. A user argument Nothing means the user given to Load.
    ''' </summary>
    Public Class ConfigClass
        ''' <summary>
        ''' Maps user name to that user's entries, with names compared ignoring case. Key "" holds
        ''' the defaults for everyone and is always present after New and Load.
        ''' </summary>
        Private ReadOnly _Values As New Dictionary(Of String, Dictionary(Of ConfigItem, Object))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Users whose records were changed since they were loaded or saved.</summary>
        Private ReadOnly _Changed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Empty when Load got Nothing. Then Value's own lookup and its "" fallback read the same
        ''' record.
        ''' </summary>
        Private _User As String = ""
        Private _trans As TranslationClass
        Private _EventsOff As Boolean

        Public Event ValueChanged(ByVal Sender As ConfigClass, ByVal which As ConfigItem)
        Public Event ValueChangedEx(ByVal Sender As ConfigClass, ByVal which As ConfigItem, ByVal UserName As String, ByVal NewValue As Object)

        ''' <summary>
        ''' The "" record exists from the start, so Value can look up defaults before any Load.
        ''' </summary>
        Public Sub New()
            _Values("") = New Dictionary(Of ConfigItem, Object)
        End Sub

        ''' <summary>Loads the records of userName and of "" (all records when userName is Nothing or
        ''' allUsers is set) from the server of SQLServerNameOfRegistry.</summary>
        Public Sub Load(ByVal userName As String, Optional ByVal allUsers As Boolean = False)
            ' Clearing _Changed with the values keeps Save from rewriting records that were only
            ' read. Rows are stored directly through Own, not through SetValue, so loading raises
            ' no events and marks no user.
            _Values.Clear()
            _Changed.Clear()
            _Values("") = New Dictionary(Of ConfigItem, Object)
            _User = If(userName, "")
            Dim dlm As New DLM(SQLServerNameOfRegistry)
            Dim t As DLM.TableSpec = DLM.Tables(10)
            Dim sql As String = "SELECT Benutzer, Eintrag, Wert FROM " & t.Name
            ' Without the WHERE every user's rows are read, so LoadedUsers then lists all of them.
            If userName IsNot Nothing AndAlso Not allUsers Then
                sql &= " WHERE Benutzer = @Benutzer OR Benutzer = ''"
                dlm.SQLParam(t, "Benutzer", userName)
            End If
            Dim dr As SqlClient.SqlDataReader = CType(dlm.SQLExecute(sql, DLM.DBCmd.Reader, "DLM_SE", Nothing), SqlClient.SqlDataReader)
            Try
                While dr.Read()
                    ' Own creates a user's dictionary on the first row met for that user. A NULL
                    ' Wert becomes "", which Decode turns into Nothing, so such an entry counts as
                    ' set but has no value.
                    Own(dr.GetString(0))(CType(dr.GetInt32(1), ConfigItem)) = Decode(If(dr.IsDBNull(2), "", dr.GetString(2)))
                End While
            Finally
                dr.Close()
            End Try
            ' The translator is created only once. A later Load keeps the existing one and its
            ' language.
            If _trans Is Nothing Then
                _trans = New TranslationClass
                ' Without a language of its own the one kept in the registry stays.
                If AsString(ConfigItem.Language).Length > 0 Then _trans.Language = AsString(ConfigItem.Language)
            End If
        End Sub

        ''' <summary>Replaces the stored records of every user whose records were changed by the current
        ''' ones; the records of the other users stay as they are stored.</summary>
        Public Sub Save(ByVal dlm As DLM)
            Dim t As DLM.TableSpec = DLM.Tables(10)
            ' Each marked user's stored rows are deleted first, then every entry now held is
            ' inserted again. A user whose entries were all removed with Unset ends up with no
            ' rows.
            For Each u As String In _Changed
                dlm.clearSQLParams()
                dlm.SQLParam(t, "Benutzer", u)
                dlm.SQLExecute("DELETE FROM " & t.Name & " WHERE Benutzer = @Benutzer", DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
                If _Values.ContainsKey(u) Then
                    For Each kv As KeyValuePair(Of ConfigItem, Object) In _Values(u)
                        dlm.SQLParam(t, "Benutzer", u)
                        dlm.SQLParam(t, "Eintrag", CInt(kv.Key))
                        dlm.SQLParam(t, "Wert", Encode(kv.Value))
                        dlm.SQLExecute(dlm.CreateInsertCommandText(t), DLM.DBCmd.NonQuery, "DLM_SE", Nothing)
                    Next
                End If
            Next
            ' After writing, no user counts as changed until the next SetValue or Unset.
            _Changed.Clear()
        End Sub

        Public Property trans As TranslationClass
            Get
                ' The translator is created on first use, so UserGroupDescription and
                ' UserFriendlyName work even before Load.
                If _trans Is Nothing Then _trans = New TranslationClass
                Return _trans
            End Get
            Set(ByVal value As TranslationClass)
                _trans = value
            End Set
        End Property

        Public ReadOnly Property hasOwnEntries As Boolean
            Get
                ' False when Load got no user name, even if the "" record has entries.
                Return _User.Length > 0 AndAlso _Values.ContainsKey(_User) AndAlso _Values(_User).Count > 0
            End Get
        End Property

        ''' <summary>User names of the loaded records, "" included.</summary>
        Public Function LoadedUsers() As ICollection
            ' The copy lets callers walk the names while entries for new users are still being
            ' added.
            Return New List(Of String)(_Values.Keys)
        End Function

        ''' <summary>
        ''' Creates an empty record on demand, so writing an entry for a user who has none yet needs
        ''' no separate step.
        ''' </summary>
        Private Function Own(ByVal user As String) As Dictionary(Of ConfigItem, Object)
            If Not _Values.ContainsKey(user) Then _Values(user) = New Dictionary(Of ConfigItem, Object)
            Return _Values(user)
        End Function

        ''' <summary>
        ''' Checks only the given user's own record, with no fallback to "" or DefaultValue; Nothing
        ''' means the loaded user.
        ''' </summary>
        Public Function IsSet(ByVal item As ConfigItem, ByVal user As String) As Boolean
            user = If(user, _User)
            Return _Values.ContainsKey(user) AndAlso _Values(user).ContainsKey(item)
        End Function

        Public Sub Unset(ByVal item As ConfigItem, ByVal user As String)
            user = If(user, _User)
            ' Removing an entry that is not there changes nothing and raises no event.
            If IsSet(item, user) Then
                _Values(user).Remove(item)
                Changed(item, user, Nothing)
            End If
        End Sub

        Public Sub disableConfigChangedEvent()
            _EventsOff = True
        End Sub
        Public Sub enableConfigChangedEvent()
            _EventsOff = False
        End Sub

        ''' <summary>
        ''' The user is marked for Save even while events are switched off, so disabling events
        ''' never keeps a change from being written.
        ''' </summary>
        Private Sub Changed(ByVal item As ConfigItem, ByVal user As String, ByVal value As Object)
            _Changed.Add(user)
            If _EventsOff Then Return
            RaiseEvent ValueChanged(Me, item)
            RaiseEvent ValueChangedEx(Me, item, user, value)
        End Sub

        Public Function DefaultValue(ByVal item As ConfigItem) As Object
            Select Case item
                Case ConfigItem.AnwenderPermissions : Return New AnwenderPermissions
                Case ConfigItem.PrueferPermissions : Return New PrueferPermissions
                Case ConfigItem.ViewerPermissions : Return New ViewerPermissions
                Case ConfigItem.ModifiedColumns
                    Dim cols As New List(Of ColumnConfig)
                    ' One default column per DFN entry from index 1 onward; index 0 gets no
                    ' column.
                    For i As Integer = 1 To DLM.DFN.Length - 1
                        cols.Add(DefaultColumn(CType(i, DLM.FieldIDs)))
                    Next
                    Return cols.ToArray
                Case ConfigItem.DateinamenSpalten : Return New DNColumnConfig() {}
                Case ConfigItem.Kategorien, ConfigItem.Stichwoerter : Return New String() {}
                Case ConfigItem.ADOMaxVerzoegerungDokW : Return 5
                ' Every item from LfdNr to LfdNrPwd in enum order defaults to a Long 0, which
                ' Encode writes as "L0".
                Case ConfigItem.LfdNr To ConfigItem.LfdNrPwd : Return 0L
                Case ConfigItem.UserGroup : Return UserGroup.Betrachter
                ' Items not listed default to "". AsInteger and AsBoolean read that as 0 and
                ' False.
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Lookup order is the user's own entry, then the "" record, then DefaultValue. For
        ''' example, an item the user has not set but "" holds as "B1" yields True.
        ''' </summary>
        Private Function Value(ByVal item As ConfigItem, ByVal user As String) As Object
            user = If(user, _User)
            If IsSet(item, user) Then Return _Values(user)(item)
            If IsSet(item, "") Then Return _Values("")(item)
            Return DefaultValue(item)
        End Function

        Private Sub SetValue(ByVal item As ConfigItem, ByVal user As String, ByVal v As Object)
            user = If(user, _User)
            Dim old As Object = Nothing
            Dim had As Boolean = Own(user).TryGetValue(item, old)
            Own(user)(item) = v
            ' Old and new values are compared in their Encode form, so setting the same value
            ' again marks nothing and raises no event. An Integer 5 ("I5") replacing a Long 5
            ' ("L5") does count as a change.
            If Not had OrElse Encode(old) <> Encode(v) Then Changed(item, user, v)
        End Sub

        Public Property AsObject(ByVal item As ConfigItem, Optional ByVal user As String = Nothing) As Object
            Get
                Return Value(item, user)
            End Get
            Set(ByVal v As Object)
                SetValue(item, user, v)
            End Set
        End Property

        ''' <summary>"" when unset; a list is given joined with ";".</summary>
        Public Property AsString(ByVal item As ConfigItem, Optional ByVal user As String = Nothing) As String
            Get
                Dim v As Object = Value(item, user)
                If v Is Nothing Then Return ""
                ' For example, the list {"A","B"} reads as "A;B".
                If TypeOf v Is String() Then Return String.Join(";", CType(v, String()))
                Return CStr(v)
            End Get
            Set(ByVal v As String)
                SetValue(item, user, v)
            End Set
        End Property

        Public Property AsInteger(ByVal item As ConfigItem, Optional ByVal user As String = Nothing) As Integer
            Get
                Dim v As Object = Value(item, user)
                ' An empty string, as from DefaultValue, gives 0 instead of going to CInt.
                If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Length = 0) Then Return 0
                Return CInt(v)
            End Get
            Set(ByVal v As Integer)
                SetValue(item, user, v)
            End Set
        End Property

        Public Property AsBoolean(ByVal item As ConfigItem, Optional ByVal user As String = Nothing) As Boolean
            Get
                Dim v As Object = Value(item, user)
                If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Length = 0) Then Return False
                Return CBool(v)
            End Get
            Set(ByVal v As Boolean)
                SetValue(item, user, v)
            End Set
        End Property

        Default Public Property Item(ByVal which As ConfigItem) As String
            Get
                Return AsString(which)
            End Get
            Set(ByVal v As String)
                AsString(which) = v
            End Set
        End Property

        ''' <summary>First entry of the ";"-separated list of watched folders.</summary>
        Public Function firstWatchFolder() As String
            ' Blank parts are skipped. For example, " ;X;Y" gives "X".
            For Each s As String In AsString(ConfigItem.WatchFolder).Split(";"c)
                If s.Trim.Length > 0 Then Return s.Trim
            Next
            Return ""
        End Function

        Public Function UserGroupDescription(ByVal g As UserGroup) As String
            Select Case g
                Case UserGroup.Betrachter : Return trans.late(542, "Betrachter")
                Case UserGroup.Anwender : Return trans.late(1120, "Anwender")
                Case UserGroup.Prueferberechtigte : Return trans.late(1121, "Prüfer")
                ' Every group not listed in the cases above, whatever its value, is described as
                ' Administrator.
                Case Else : Return trans.late(1122, "Administrator")
            End Select
        End Function

        Private Shared Function DefaultColumn(ByVal fid As DLM.FieldIDs) As ColumnConfig
            Dim cc As New ColumnConfig With {.DBFieldID = fid}
            ' Fields found in the document table take its SQL type. Those read from a Solid Edge
            ' property get a new SEProperty with the same set and ID.
            Dim fs As DLM.FieldSpec = DLM.DoksTableFields(fid)
            If fs IsNot Nothing Then
                cc.Type = fs.SqlDBType
                If TypeOf fs Is DLM.SEPropertyField Then
                    Dim p As DLM.SEProperty = CType(fs, DLM.SEPropertyField).SEProperty
                    cc.SEProperty = New DLM.SEProperty(p.SetNameId, p.ID)
                End If
            ElseIf fid <> DLM.FieldIDs.ErstelltMitVersion AndAlso fid <> DLM.FieldIDs.Status Then
                ' Fields outside the document table are kept as custom properties of the add-in.
                cc.SEProperty = New DLM.SEProperty(DLM.SEPropertySetNameIds.Custom, DLM.CustomPropertyName(fid))
            End If
            Return cc
        End Function

        ''' <summary>The column of the loaded user's ModifiedColumns for fid, or its default.</summary>
        Public Function DokColumnByFieldID(ByVal fid As DLM.FieldIDs) As ColumnConfig
            ' Reads the loaded user's ModifiedColumns with the usual fallback. Nothing entries are
            ' skipped, the first column for fid wins, and a field with no column gets the default.
            For Each cc As ColumnConfig In CType(AsObject(ConfigItem.ModifiedColumns), ColumnConfig())
                If cc IsNot Nothing AndAlso cc.DBFieldID = fid Then Return cc
            Next
            Return DefaultColumn(fid)
        End Function

        ''' <summary>The column whose DFN or caption is name; DBFieldID None when there is none.</summary>
        Public Function DokColumnByName(ByVal name As String) As ColumnConfig
            ' Fields are tried in index order, and a field's DFN name and its caption count alike,
            ' both ignoring case. The first field whose name or caption matches is returned.
            For i As Integer = 1 To DLM.DFN.Length - 1
                Dim cc As ColumnConfig = DokColumnByFieldID(CType(i, DLM.FieldIDs))
                If String.Equals(DLM.DFN(i), name, StringComparison.OrdinalIgnoreCase) OrElse
                   (cc.UserFriendlyName IsNot Nothing AndAlso String.Equals(cc.UserFriendlyName, name, StringComparison.OrdinalIgnoreCase)) Then Return cc
            Next
            Return New ColumnConfig With {.DBFieldID = DLM.FieldIDs.None}
        End Function

        Public Function UserFriendlyName(ByVal fid As DLM.FieldIDs) As String
            Dim n As String = DokColumnByFieldID(fid).UserFriendlyName
            ' Without a configured caption, the translation of the field's text is used, with the
            ' DFN name as its fallback.
            If String.IsNullOrEmpty(n) Then n = trans.late(DLM.tID(fid), DLM.DFN(fid))
            Return n
        End Function

#Region "Text form of the values"
        ' One letter for the kind, then the value. Lists hold one entry per line, fields by tab.
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Friend Shared Function Encode(ByVal v As Object) As String
            If v Is Nothing Then Return ""
            ' The order of the checks matters. A String is caught before the IEnumerable case
            ' below, and an Enum is stored as "I", so it comes back from Decode as an Integer.
            If TypeOf v Is String Then Return "S" & CStr(v)
            If TypeOf v Is Boolean Then Return "B" & If(CBool(v), "1", "0")
            If TypeOf v Is Long Then Return "L" & CLng(v).ToString(Inv)
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return "D" & CDbl(v).ToString("R", Inv)
            If TypeOf v Is Date Then Return "T" & CDate(v).ToString("o", Inv)
            If TypeOf v Is [Enum] OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return "I" & Convert.ToInt32(v).ToString(Inv)
            If TypeOf v Is AnwenderPermissions Then
                Dim p As AnwenderPermissions = CType(v, AnwenderPermissions)
                ' Six digits, one DeletePermission per status 0 to 5, then the four flags. Decode
                ' reads t(0) to t(9) in this same order.
                Return "P" & Deletes(Function(i) p.MayDeleteStatus(i)) & Flags(p.MayKat, p.MayKatAll, p.UndoFreigabe, p.UndoFreigabeAll)
            End If
            If TypeOf v Is PrueferPermissions Then
                Dim p As PrueferPermissions = CType(v, PrueferPermissions)
                Return "Q" & Deletes(Function(i) p.MayDeleteStatus(i)) & Flags(p.MayKat, p.MayUndoFreigabe)
            End If
            If TypeOf v Is ViewerPermissions Then
                Dim p As ViewerPermissions = CType(v, ViewerPermissions)
                Return "V" & Flags(p.MayViewStatus(0), p.MayViewStatus(1), p.MayViewStatus(2), p.MayViewStatus(3), p.MayViewStatus(4), p.MayViewStatus(5))
            End If
            Dim lines As New List(Of String)
            If TypeOf v Is ColumnConfig() Then
                For Each c As ColumnConfig In CType(v, ColumnConfig())
                    If c Is Nothing Then Continue For
                    Dim p As DLM.SEProperty = c.SEProperty
                    ' Each column becomes one line of tab-separated fields. The caption is written
                    ' with a leading "=", so an empty caption ("=") stays apart from no caption
                    ' (an empty field). A property adds two fields: its set and its ID, prefixed S
                    ' or I. For example, field 7, type 12, no format, no caption and property set
                    ' 2 with ID "Foo" give 7, 12, "", "", 2 and SFoo.
                    lines.Add(String.Join(vbTab, CInt(c.DBFieldID), CInt(c.Type), c.CellStyleFormat,
                        If(c.UserFriendlyName Is Nothing, "", "=" & c.UserFriendlyName),
                        If(p Is Nothing, "", CInt(p.SetNameId) & vbTab & If(TypeOf p.ID Is String, "S", "I") & CStr(p.ID))))
                Next
                Return "C" & String.Join(vbLf, lines)
            End If
            If TypeOf v Is DNColumnConfig() Then
                For Each c As DNColumnConfig In CType(v, DNColumnConfig())
                    If c IsNot Nothing Then lines.Add(String.Join(vbTab, CInt(c.DBFieldID), If(c.Visible, "1", "0"), c.Value))
                Next
                Return "N" & String.Join(vbLf, lines)
            End If
            ' Any other list, String() included, is written one entry per line as strings, so
            ' Decode gives it back as a String().
            If TypeOf v Is IEnumerable Then
                For Each s As Object In CType(v, IEnumerable)
                    lines.Add(CStr(s))
                Next
                Return "A" & String.Join(vbLf, lines)
            End If
            Return "S" & v.ToString
        End Function

        Private Shared Function Deletes(ByVal d As Func(Of Integer, DeletePermission)) As String
            Dim s As String = ""
            For i As Integer = 0 To 5
                s &= CInt(d(i)).ToString(Inv)
            Next
            Return s
        End Function

        Private Shared Function Flags(ByVal ParamArray b As Boolean()) As String
            Return String.Concat(b.Select(Function(x) If(x, "1", "0")))
        End Function

        Friend Shared Function Decode(ByVal s As String) As Object
            ' An empty text means no value. This is what Encode writes for Nothing.
            If s.Length = 0 Then Return Nothing
            Dim t As String = s.Substring(1)
            Select Case s(0)
                Case "S"c : Return t
                Case "B"c : Return t = "1"
                Case "I"c : Return Integer.Parse(t, Inv)
                Case "L"c : Return Long.Parse(t, Inv)
                Case "D"c : Return Double.Parse(t, Inv)
                Case "T"c : Return Date.Parse(t, Inv, DateTimeStyles.RoundtripKind)
                ' An empty list reads back as an empty array, not as one empty entry.
                Case "A"c : Return If(t.Length = 0, New String() {}, t.Split(CChar(vbLf)))
                Case "P"c
                    Dim p As New AnwenderPermissions
                    For i As Integer = 0 To 5
                        ' Each status is one character, taken as its character code minus 48. For
                        ' example, '2' gives 2.
                        p.MayDeleteStatus(i) = CType(AscW(t(i)) - 48, DeletePermission)
                    Next
                    p.MayKat = t(6) = "1"c : p.MayKatAll = t(7) = "1"c : p.UndoFreigabe = t(8) = "1"c : p.UndoFreigabeAll = t(9) = "1"c
                    Return p
                Case "Q"c
                    Dim p As New PrueferPermissions
                    For i As Integer = 0 To 5
                        p.MayDeleteStatus(i) = CType(AscW(t(i)) - 48, DeletePermission)
                    Next
                    p.MayKat = t(6) = "1"c : p.MayUndoFreigabe = t(7) = "1"c
                    Return p
                Case "V"c
                    Dim p As New ViewerPermissions
                    For i As Integer = 0 To 5
                        p.MayViewStatus(i) = t(i) = "1"c
                    Next
                    Return p
                Case "C"c
                    Dim cols As New List(Of ColumnConfig)
                    For Each line As String In t.Split(CChar(vbLf))
                        If line.Length = 0 Then Continue For
                        Dim f As String() = line.Split(CChar(vbTab))
                        Dim c As New ColumnConfig With {.DBFieldID = CType(CInt(f(0)), DLM.FieldIDs), .Type = CType(CInt(f(1)), SqlDbType), .CellStyleFormat = f(2)}
                        If f(3).Length > 0 Then c.UserFriendlyName = f(3).Substring(1)
                        If f.Length > 5 Then
                            Dim id As Object = f(5).Substring(1)
                            If f(5)(0) = "I"c Then id = CInt(id)
                            c.SEProperty = New DLM.SEProperty(CType(CInt(f(4)), DLM.SEPropertySetNameIds), id)
                        End If
                        cols.Add(c)
                    Next
                    Return cols.ToArray
                Case "N"c
                    Dim cols As New List(Of DNColumnConfig)
                    For Each line As String In t.Split(CChar(vbLf))
                        If line.Length = 0 Then Continue For
                        Dim f As String() = line.Split(CChar(vbTab))
                        cols.Add(New DNColumnConfig With {.DBFieldID = CType(CInt(f(0)), DLM.FieldIDs), .Visible = f(1) = "1", .Value = f(2)})
                    Next
                    Return cols.ToArray
            End Select
            ' Text with an unknown first letter is returned whole, letter included.
            Return s
        End Function
#End Region
    End Class
End Module
