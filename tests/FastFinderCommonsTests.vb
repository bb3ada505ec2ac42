Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM
Imports Xunit

''' <summary>Rules of FastFinderCommons that need no database.</summary>
Public Class FastFinderCommonsTests

    <Fact>
    Public Sub ChecksumOfMemberStartsWithChecksumOfItsFile()
        ' The part after "!" names a member of the file.
        Dim baseSum As String = Checksum("\\srv\p\a.asm")
        ' A member's checksum begins with the checksum of its file, and different members or files
        ' give different sums.
        Assert.StartsWith(baseSum, Checksum("\\srv\p\a.asm!Var1"))
        Assert.NotEqual(Checksum("\\srv\p\a.asm!Var1"), Checksum("\\srv\p\a.asm!Var2"))
        Assert.NotEqual(baseSum, Checksum("\\srv\p\b.asm"))
        ' The sum never contains an apostrophe, at least for this path.
        Assert.DoesNotContain("'", baseSum)
        Assert.Equal("\\srv\p\a.asm", RemoveMemberName("\\srv\p\a.asm!Var1"))
        Assert.Equal("Var1", GetMemberName("\\srv\p\a.asm!Var1"))
        ' A path without "!" has an empty member name.
        Assert.Equal("", GetMemberName("\\srv\p\a.asm"))
    End Sub

    <Fact>
    Public Sub InsertTextNamesEveryCreatedColumnAsParameter()
        Dim t As TableSpec = Tables(TableIDs.DMSCustomProps)
        ' A new DLM is built here without a server name, since only text is created and nothing is
        ' executed.
        Dim text As String = New DLM().CreateInsertCommandText(t)
        Assert.StartsWith("INSERT INTO " & t.Name & " (", text)
        For Each f As FieldSpec In t.Fields
            ' Each field appears both as a bracketed column and as an @ parameter of the same
            ' name.
            Assert.Contains("[" & f.Name & "]", text)
            Assert.Contains("@" & f.Name, text)
        Next
    End Sub

    <Fact>
    Public Sub TranslationComesFromTheLanguageFileElseTheDefault()
        ' The language is read from a fresh instance and restored the same way, so the setting is
        ' expected to outlive an instance.
        Dim before As String = New TranslationClass().Language
        Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(TranslationClass).Assembly.Location), "zz.txt")
        ' The language file lies beside the assembly and is named after the language. Its lines
        ' are number=text, and "\n" in a text becomes a line feed.
        IO.File.WriteAllText(file, "677=Document is not in the database" & vbLf & "7=Two\nlines" & vbLf)
        Try
            Dim tr As New TranslationClass With {.Language = "zz"}
            Assert.Equal("Document is not in the database", tr.late(677, "Dokument ist nicht in der Datenbank enthalten"))
            Assert.Equal("Two" & vbLf & "lines", tr.late(7, "x"))
            ' Number 192 is not in the file, so the default passed in is returned.
            Assert.Equal("Abbrechen", tr.late(192, "Abbrechen"))
        Finally
            ' The file is deleted and the former language restored even when an assertion fails.
            IO.File.Delete(file)
            Dim restore As New TranslationClass With {.Language = before}
        End Try
    End Sub
End Class

''' <summary>Rules that need the SQL Server stand-in with the tables of DLM_SE.</summary>
Public Class FastFinderCommonsDbTests
    Implements IDisposable

    Private ReadOnly _OldServer As String = GetRegistryValue("SQLServer")
    Private ReadOnly _Dlm As DLM

    Public Sub New()
        _Dlm = TestDatabase.Verbinden()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetRegistryValue("SQLServer", _OldServer)
    End Sub

    <Fact>
    Public Sub ValuesGoAsParametersAndScalarGivesNothingWithoutRow()
        Dim t As TableSpec = Tables(TableIDs.DMSCustomProps)
        ' The apostrophe in the name and in "it's" is stored and matched exactly, because both go
        ' as parameters rather than into the SQL text.
        Dim name As String = "O'Brien " & Guid.NewGuid.ToString
        _Dlm.SQLParam(t, DFN(FieldIDs.Id), Guid.NewGuid)
        _Dlm.SQLParam(t, "Name", name)
        _Dlm.SQLParam(t, "SWert", "it's")
        _Dlm.SQLParam(t, "Type", 31)
        ' The insert reports one affected row.
        Assert.Equal(1, CInt(_Dlm.SQLExecute(_Dlm.CreateInsertCommandText(t))))
        ' Name is set again before each query that uses @Name.
        _Dlm.SQLParam(t, "Name", name)
        Assert.Equal("it's", _Dlm.SQLExecute("SELECT SWert FROM " & t.Name & " WHERE Name = @Name", DBCmd.Scalar, "DLM_SE", Nothing))
        _Dlm.SQLParam(t, "Name", name & "x")
        ' When no row matches, the scalar query gives Nothing.
        Assert.Null(_Dlm.SQLExecute("SELECT SWert FROM " & t.Name & " WHERE Name = @Name", DBCmd.Scalar, "DLM_SE", Nothing))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndLoadedBackPerUser()
        Dim anna As String = "anna" & Guid.NewGuid.ToString("N")
        Dim c As New ConfigClass
        c.Load(Nothing)
        ' An empty user name addresses the record shared by all users.
        c.AsString(ConfigItem.EMail, anna) = "anna@example.org"
        c.AsString(ConfigItem.EMail, "") = "all@example.org"
        c.AsInteger(ConfigItem.UserGroup, anna) = UserGroup.Prueferberechtigte
        Dim perm As New AnwenderPermissions With {.MayKat = True}
        perm.MayDeleteStatus(2) = DeletePermission.SEApprove
        c.AsObject(ConfigItem.AnwenderPermissions, anna) = perm
        c.AsObject(ConfigItem.SchlagwortListe, anna) = New String() {"Welle", "Lager"}
        c.Save(_Dlm)

        Dim d As New ConfigClass
        d.Load(anna)
        ' Anna has entries of her own because Save wrote some under her name.
        Assert.True(d.hasOwnEntries)
        Assert.Equal("anna@example.org", d.AsString(ConfigItem.EMail))
        Assert.Equal(UserGroup.Prueferberechtigte, CType(d.AsInteger(ConfigItem.UserGroup), UserGroup))
        Dim back As AnwenderPermissions = CType(d.AsObject(ConfigItem.AnwenderPermissions), AnwenderPermissions)
        Assert.True(back.MayKat)
        Assert.Equal(DeletePermission.SEApprove, back.MayDeleteStatus(2))
        Assert.Equal({"Welle", "Lager"}, CType(d.AsObject(ConfigItem.SchlagwortListe), String()))

        ' Another user gets the "" record; an unset item falls back to it after saving.
        Dim e As New ConfigClass
        e.Load("bert" & Guid.NewGuid.ToString("N"))
        Assert.False(e.hasOwnEntries)
        ' A user without entries of his own reads the shared record.
        Assert.Equal("all@example.org", e.AsString(ConfigItem.EMail))
        ' Removing Anna's own mail and saving makes her read the shared value again, and IsSet
        ' then reports it unset.
        d.Unset(ConfigItem.EMail, anna)
        d.Save(_Dlm)
        Dim f As New ConfigClass
        f.Load(anna)
        Assert.Equal("all@example.org", f.AsString(ConfigItem.EMail))
        Assert.False(f.IsSet(ConfigItem.EMail, anna))
    End Sub
End Class
