' Reads, writes and deletes Solid Edge document properties through one
' SolidEdgeFileProperties.PropertySets COM object held in AllProperties. Each DLM field definition
' is mapped to a property set name plus a property name or numeric ID. The set at
' DLM.SEPropertySetNames(0) is addressed by property name, all other sets by numeric ID. Call open
' before read, write, delete or the public GetProp, since they index AllProperties directly, and
' call close afterwards to save and release it. The public GetProp caches the properties of set 0
' in _CustomProperties once per open, removes each entry as it is handed out, and converts every
' result to fit the field's SqlDbType, using DBNull when there is no value.
Imports FastFinderCommons

Public Class SEProperties

    ''' <summary>
    ''' One entry of the custom-property cache, built by the public GetProp: the property name, its
    ''' value converted to a .NET type, and the code taken from DLM.cBenType for the matching value
    ''' type.
    ''' </summary>
    Public Class SEFileProperty
        Public Name As String = ""
        Public Value As Object = Nothing
        ''' <summary>
        ''' Keeps -1 when the value's type matches no entry of DLM.cBenTypes, but such entries are
        ''' never added to the cache.
        ''' </summary>
        Public ID As Integer = -1
    End Class

    ''' <summary>
    ''' Supplies the translated error caption used by SetProp and DelProp, and the configured
    ''' custom-property names that the public GetProp substitutes for DLM.DFN(47) to DLM.DFN(56).
    ''' </summary>
    Friend Config As New Configuration.ConfigClass
    Sub New()
        Config.Load("")
    End Sub

    ''' <summary>
    ''' The file currently opened by open, or an unopened instance created by getFilenames; Nothing
    ''' before the first open and after close.
    ''' </summary>
    Private AllProperties As SolidEdgeFileProperties.PropertySets = Nothing
    ''' <summary>
    ''' Opens the file at value, read-only when ro is True, replacing any previously held COM
    ''' object.
    ''' </summary>
    Public Sub open(ByVal value As String, Optional ByVal ro As Boolean = False)
        If AllProperties IsNot Nothing Then
            ' ReleaseComObject returns the remaining reference count, so the loop runs until the
            ' count reaches zero and the old file's COM wrapper is fully released before a new one
            ' is created.
            While System.Runtime.InteropServices.Marshal.IsComObject(AllProperties) AndAlso System.Runtime.InteropServices.Marshal.ReleaseComObject(AllProperties) > 0
            End While
            AllProperties = Nothing
        End If
        Try
            AllProperties = New SolidEdgeFileProperties.PropertySets
        Catch ex As Exception
            ExceptionBox("", ex)
        End Try
        ' If creation failed, the error has already been shown and AllProperties stays Nothing, so
        ' later reads fall back to their defaults and writes only show an error.
        If AllProperties IsNot Nothing Then AllProperties.Open(value, ro)
        ' Clearing the cache makes the next custom-property read in the public GetProp rebuild it
        ' from the newly opened file.
        _CustomProperties = Nothing
    End Sub

    ''' <summary>
    ''' Saves and closes the open file and releases the COM object; every failure here is swallowed,
    ''' so calling close twice or without open does nothing.
    ''' </summary>
    Public Sub close()
        Try
            If AllProperties IsNot Nothing Then
                Try
                    ' Save can fail, for example on a file opened read-only; that failure is
                    ' ignored so that Close and the release still run.
                    AllProperties.Save()
                Catch ex As Exception
                End Try
                AllProperties.Close()
                While System.Runtime.InteropServices.Marshal.IsComObject(AllProperties) AndAlso System.Runtime.InteropServices.Marshal.ReleaseComObject(AllProperties) > 0
                End While
                AllProperties = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' If BaseFileName is a reference of a Virtual compinent (in Assemblies) then get the File-Name list of all members of the family.
    ''' The returned string will be like: AssemblyFileFullName.asm!Bauteilname
    ''' If the BaseFileName is NOT Assembly document then only BaseFileName is added to result list.
    ''' </summary>
    ''' <param name="BaseFileName">full path of file</param>
    ''' <returns></returns>
    '''
    Public ReadOnly Property [getFilenames](ByVal BaseFileName As String) As List(Of String)
        Get
            Dim result As New List(Of String)
            ' The extension test ignores case, so "C:\A.ASM" is treated the same as "c:\a.asm".
            If BaseFileName.ToLower.EndsWith(".asm") Then
                ' only in .asm files can exist many members in familys
                If AllProperties Is Nothing Then
                    Try
                        ' A new instance is kept in AllProperties without opening a file; the
                        ' family calls below take the file name directly.
                        AllProperties = New SolidEdgeFileProperties.PropertySets
                    Catch ex As Exception
                        ExceptionBox("", ex)
                        result.Add(BaseFileName)
                        Return result
                    End Try
                End If
                Dim isf As Boolean
                AllProperties.IsFileFamilyOfAssembly(BaseFileName, isf)
                Dim names As Array = Nothing
                If isf Then
                    Dim n As Integer
                    ' For "C:\a.asm" with members "M1" and "M2", the result is "C:\a.asm!M1" and
                    ' "C:\a.asm!M2"; the base name itself is not included.
                    AllProperties.GetFamilyOfAssemblyMemberNames(BaseFileName, n, names)
                    For Each item As String In names
                        result.Add(BaseFileName & "!" & item)
                    Next
                Else
                    result.Add(BaseFileName)
                End If
            Else
                result.Add(BaseFileName)
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, not DefaultValue, when the field is not an SEPropertyField; otherwise the
    ''' private GetProp returns DefaultValue for a missing or unreadable property.
    ''' </summary>
    Public Function read(ByVal fieldID As DLM.FieldIDs, ByVal DefaultValue As Object) As Object
        If GetType(DLM.SEPropertyField).IsInstanceOfType(DLM.DoksTableFields(fieldID)) Then
            Dim srup As DLM.SEProperty = CType(DLM.DoksTableFields(fieldID), DLM.SEPropertyField).SEProperty
            ' Set 0 stores its properties by name, so srup.ID is used as a name there and as a
            ' numeric ID for every other set.
            If srup.SetNameId = 0 Then
                Return GetProp(DLM.SEPropertySetNames(srup.SetNameId), srup.ID, DefaultValue, True)
            Else
                Return GetProp(DLM.SEPropertySetNames(srup.SetNameId), srup.ID, DefaultValue, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing when the field is not an SEPropertyField; the by-name or by-ID choice follows
    ''' the same set-0 rule as read.
    ''' </summary>
    Public Sub write(ByVal fieldID As DLM.FieldIDs, ByVal value As Object)
        If GetType(DLM.SEPropertyField).IsInstanceOfType(DLM.DoksTableFields(fieldID)) Then
            Dim srup As DLM.SEProperty = CType(DLM.DoksTableFields(fieldID), DLM.SEPropertyField).SEProperty
            If srup.SetNameId = 0 Then
                SetProp(DLM.SEPropertySetNames(srup.SetNameId), srup.ID, value, True)
            Else
                SetProp(DLM.SEPropertySetNames(srup.SetNameId), srup.ID, value, False)
            End If
        End If
    End Sub
    Public Sub delete(ByVal fieldID As DLM.FieldIDs)
        If GetType(DLM.SEPropertyField).IsInstanceOfType(DLM.DoksTableFields(fieldID)) Then
            Dim srup As DLM.SEProperty = CType(DLM.DoksTableFields(fieldID), DLM.SEPropertyField).SEProperty
            ' No by-name flag is passed because DelProp makes the set-0 choice itself.
            DelProp(DLM.SEPropertySetNames(srup.SetNameId), srup.ID)
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as the field-based read, but with the set named directly; IDIndex must be a name
    ''' for set 0 and convertible to Integer for other sets.
    ''' </summary>
    Public Function read(ByVal SetName As String, ByVal IDIndex As Object, ByVal DefaultValue As Object) As Object
        If SetName.Equals(DLM.SEPropertySetNames(0)) Then
            Return GetProp(SetName, IDIndex, DefaultValue, True)
        Else
            Return GetProp(SetName, IDIndex, DefaultValue, False)
        End If
    End Function

    Public Sub write(ByVal SetName As String, ByVal IDIndex As Object, ByVal value As Object)
        If SetName.Equals(DLM.SEPropertySetNames(0)) Then
            SetProp(SetName, IDIndex, value, True)
        Else
            SetProp(SetName, IDIndex, value, False)
        End If
    End Sub


    Public Sub delete(ByVal SetName As String, ByVal IDIndex As Object)
        DelProp(SetName, IDIndex)
    End Sub

    ''' <summary>
    ''' Any failure, such as an unknown set, a missing property or AllProperties being Nothing, is
    ''' caught and yields DefaultValue.
    ''' </summary>
    Private Function GetProp(ByVal SetName As String, ByVal IDIndex As Object, ByVal DefaultValue As Object, ByVal ByName As Boolean) As Object
        Try
            Dim sp As SolidEdgeFileProperties.Property
            Dim gs As SolidEdgeFileProperties.Properties
            gs = CType(AllProperties(SetName), SolidEdgeFileProperties.Properties)
            If ByName Then
                sp = CType(gs.Item(IDIndex), SolidEdgeFileProperties.Property)
            Else
                sp = CType(gs.PropertyByID(CInt(IDIndex)), SolidEdgeFileProperties.Property)
            End If
            If Not IsNothing(sp) AndAlso Not IsNothing(sp.Value) Then
                Dim value As Object = sp.Value
                ' Only string values are trimmed, so "  A12 " comes back as "A12", while numbers
                ' and dates are returned unchanged.
                If value.GetType Is GetType(String) Then
                    Return Trim(value.ToString)
                Else
                    Return value
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try


    End Function

    ''' <summary>
    ''' Writes Value to the property; a missing named property is created, while a missing
    ''' numeric-ID property is left unwritten without any message.
    ''' </summary>
    Private Sub SetProp(ByVal SetName As String, ByVal IDIndex As Object, ByVal Value As Object, ByVal ByName As Boolean)
        Dim sp As SolidEdgeFileProperties.Property
        Dim Paras As SolidEdgeFileProperties.Properties
        Try
            Paras = CType(AllProperties(SetName), SolidEdgeFileProperties.Properties)
            ' Parameter geht nur noch mit Name

            Try
                If ByName Then
                    sp = CType(Paras.Item(IDIndex), SolidEdgeFileProperties.Property)
                    ' A Date value is written by deleting the property and adding it again under
                    ' the same name instead of assigning Value.
                    If TypeOf Value Is Date Then
                        sp.Delete()
                        Paras.Add(IDIndex.ToString, Value)
                    Else
                        sp.Value = Value
                    End If
                Else
                    sp = CType(Paras.PropertyByID(CInt(IDIndex)), SolidEdgeFileProperties.Property)
                    sp.Value = Value
                End If
            Catch ex As Exception
                ' The lookup throws when the named property does not exist, and this path then
                ' creates it; a failed by-ID write ends here silently.
                If ByName Then
                    Paras.Add(IDIndex.ToString, Value)
                End If
            End Try
        Catch ex As Exception
            ' Reached when the set cannot be fetched or the Add for a missing property fails; the
            ' error is shown with a translated caption.
            ExceptionBox(Config.trans.late(56, "Fehler"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one property; only a failure to fetch the set is reported.
    ''' </summary>
    Private Sub DelProp(ByVal SetName As String, ByVal IDIndex As Object)
        Dim sp As SolidEdgeFileProperties.Property
        Dim Paras As SolidEdgeFileProperties.Properties
        Try
            Paras = CType(AllProperties(SetName), SolidEdgeFileProperties.Properties)
            ' Parameter geht nur noch mit Name
            Try
                ' The custom set is looked up by name through Item, all other sets by numeric ID.
                ' A property that is not there is ignored.
                If SetName.Equals(DLM.SEPropertySetNames(0)) Then
                    sp = CType(Paras.Item(IDIndex), SolidEdgeFileProperties.Property)
                Else
                    sp = CType(Paras.PropertyByID(CInt(IDIndex)), SolidEdgeFileProperties.Property)
                End If
                sp.Delete()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ExceptionBox(Config.trans.late(56, "Fehler"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing after open until the public GetProp first reads a set-0 property; afterwards it
    ''' holds the custom properties not yet read.
    ''' </summary>
    Private _CustomProperties As Dictionary(Of String, SEFileProperty)
    ''' <summary>
    ''' returns the dictionary of all custom properties
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CustomProperties() As Dictionary(Of String, SEFileProperty)
        Get
            Return _CustomProperties
        End Get
    End Property


    '
    ' Read solid edge document properties.
    ' Special functions: 
    '   If property is CustomProperty then save all custom properties in a dictionary and remove previously customproperty.
    '
    Public Function GetProp(ByVal FileName As String, ByVal df As DLM.SEPropertyField) As Object
        ' df.SEProperty selects both the set name and the property key, which is a name or a
        ' numeric ID.
        Dim SetName As String = DLM.SEPropertySetNames(df.SEProperty.SetNameId)
        Dim IDIndex As Object = df.SEProperty.ID

        Dim resultValue As Object = Nothing
        Dim SetNamefound As Boolean = False
        ' For an .asm file, the set at DLM.SEPropertySetNames(3) is not searched, so the result
        ' stays Nothing and ends as the type default or DBNull below.
        If SetName.Equals(DLM.SEPropertySetNames(3)) And FileName.ToLower.EndsWith(".asm") Then
        Else
            ' setname check and find
            For Each [Set] As SolidEdgeFileProperties.Properties In AllProperties
                Dim Name As String
                Try
                    Name = [Set].Name
                Catch ex As Exception
                    Name = ""
                End Try
                If Name.Equals(SetName) Then
                    SetNamefound = True
                    Exit For
                End If
            Next
        End If
        If SetNamefound Then
            ' property set found
            If SetName.Equals(DLM.SEPropertySetNames(0)) Then
                ' custom property
                ' erzeugen der Custom Properties wenn noch nicht erfolgt.
                If _CustomProperties Is Nothing Then
                    _CustomProperties = New Dictionary(Of String, SEFileProperty)
                    Dim Paras As SolidEdgeFileProperties.Properties = Nothing
                    ' get Custom properties
                    Paras = CType(AllProperties(SetName), SolidEdgeFileProperties.Properties)
                    ' The properties are read by index from 0 to Count - 1, and any property that
                    ' throws while being read or added is skipped.
                    For I As Integer = 0 To Paras.Count - 1
                        Dim sp As SolidEdgeFileProperties.Property = CType(Paras.Item(I), SolidEdgeFileProperties.Property)
                        Dim p As New SEFileProperty
                        Try
                            p.Value = sp.Value
                            If Not sp.Name Is Nothing Then
                                p.Name = sp.Name
                                ' The value's runtime type is matched against DLM.cBenTypes, and
                                ' the code at the same index of DLM.cBenType chooses the
                                ' conversion: 2 to Integer, 3 to Double, 64 to Date, 11 to
                                ' Boolean, 31 to String. Properties of any other type are not
                                ' cached.
                                For ti As Integer = 0 To DLM.cBenType.Length - 1
                                    If sp.Value.GetType Is DLM.cBenTypes(ti) Then
                                        p.ID = DLM.cBenType(ti)
                                        Select Case p.ID
                                            Case 2
                                                Dim v As Integer = CInt(sp.Value)
                                                p.Value = v
                                            Case 3
                                                Dim v As Double = CDbl(sp.Value)
                                                p.Value = v
                                            Case 64
                                                Dim v As Date
                                                If IsDate(sp.Value) Then
                                                    v = CDate(sp.Value)
                                                    ' Dates before 1753 cannot be stored as SQL Server
                                                    ' datetime, so they become the default Date; the
                                                    ' DateTime case below then turns such a value into
                                                    ' DBNull.
                                                    If v.Year < 1753 Then v = Nothing
                                                Else
                                                    v = Nothing
                                                End If
                                                p.Value = v
                                            Case 11
                                                Dim v As Boolean = CBool(sp.Value)
                                                p.Value = v
                                            Case 31
                                                Dim v As String = sp.Value.ToString
                                                p.Value = v
                                        End Select
                                        ' Add throws on a duplicate name, and the Catch skips it,
                                        ' so only the first property with that name is kept.
                                        _CustomProperties.Add(p.Name, p)
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' get CustomProperty and remove this from list ------------------------
                Dim s As String = IDIndex.ToString
                ' DLM.DFN(47) to DLM.DFN(56) are placeholders, each replaced by the configured
                ' name at Config entries 30 to 39 in the same order; DFN(50), for example, maps to
                ' entry 33.
                If s.Equals(DLM.DFN(47)) Then
                    s = Config.AsString(30, Nothing)
                ElseIf s.Equals(DLM.DFN(48)) Then
                    s = Config.AsString(31, Nothing)
                ElseIf s.Equals(DLM.DFN(49)) Then
                    s = Config.AsString(32, Nothing)
                ElseIf s.Equals(DLM.DFN(50)) Then
                    s = Config.AsString(33, Nothing)
                ElseIf s.Equals(DLM.DFN(51)) Then
                    s = Config.AsString(34, Nothing)
                ElseIf s.Equals(DLM.DFN(52)) Then
                    s = Config.AsString(35, Nothing)
                ElseIf s.Equals(DLM.DFN(53)) Then
                    s = Config.AsString(36, Nothing)
                ElseIf s.Equals(DLM.DFN(54)) Then
                    s = Config.AsString(37, Nothing)
                ElseIf s.Equals(DLM.DFN(55)) Then
                    s = Config.AsString(38, Nothing)
                ElseIf s.Equals(DLM.DFN(56)) Then
                    s = Config.AsString(39, Nothing)
                End If
                If _CustomProperties.ContainsKey(s) Then
                    resultValue = _CustomProperties.Item(s).Value
                    ' The entry is removed once read, so CustomProperties keeps only the
                    ' properties not yet read, and a second read of the same name returns no value
                    ' until open is called again.
                    _CustomProperties.Remove(s)
                End If

            Else
                ' read a standard property
                Dim sp As SolidEdgeFileProperties.Property = Nothing
                Dim Paras As SolidEdgeFileProperties.Properties
                Paras = CType(AllProperties(SetName), SolidEdgeFileProperties.Properties)
                Try
                    ' In standard sets, a String key is looked up by name and any other key as a
                    ' numeric ID; a missing property gives Nothing.
                    If TypeOf IDIndex Is String Then
                        ' is PropertyName
                        sp = CType(Paras.Item(IDIndex), SolidEdgeFileProperties.Property)
                    Else
                        ' is ID
                        sp = CType(Paras.PropertyByID(CInt(IDIndex)), SolidEdgeFileProperties.Property)
                    End If
                Catch ex As Exception
                    sp = Nothing
                End Try
                If Not IsNothing(sp) AndAlso Not IsNothing(sp.Value) Then
                    resultValue = sp.Value
                Else
                    resultValue = Nothing
                End If
            End If
        End If

        ' The value is converted to fit the field's SQL column type; other types pass the value
        ' through unchanged.
        Select Case df.SqlDBType
            Case SqlDbType.NVarChar
                ' A missing text value becomes "" rather than DBNull, and a non-string value is
                ' turned into its string form.
                If Not TypeOf (resultValue) Is String Then
                    If resultValue Is Nothing Then
                        resultValue = ""
                    Else
                        resultValue = resultValue.ToString
                    End If
                End If
            Case SqlDbType.Int
                If Not resultValue Is Nothing Then resultValue = CInt(resultValue)
            Case SqlDbType.DateTime
                If IsDate(resultValue) Then
                    Dim v As Date = CDate(resultValue)
                    ' A date such as year 1601 is before the SQL Server datetime range, so it
                    ' becomes DBNull; a non-date value also becomes DBNull.
                    If v.Year < 1753 Then resultValue = Nothing
                Else
                    resultValue = Nothing
                End If
            Case SqlDbType.Float
                If Not resultValue Is Nothing Then resultValue = CDbl(resultValue)
            Case SqlDbType.Bit
                ' A missing Bit value is returned as False, never as DBNull.
                If resultValue Is Nothing Then
                    resultValue = False
                Else
                    resultValue = CBool(resultValue)
                End If
        End Select

        ' DBNull marks a database NULL for the Int, Float and DateTime cases and for any type not
        ' handled above.
        If resultValue Is Nothing Then
            resultValue = DBNull.Value
        End If

        Return resultValue
    End Function


End Class
