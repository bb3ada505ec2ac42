' Shows a configuration dialog whose controls are bound to a temporary configuration object, and
' on OK saves that object and syncs user permissions to SQL Server. Execute loads TempConfig, then
' calls the Assign* helpers while DuringInit is set. Each helper copies the current value into a
' control, stores the ConfigItem (or item and value) in the control's Tag, and attaches a change
' handler. The handlers read the Tag back and write into TempConfig, but return early while
' DuringInit is True. Global values use "" as the user key. After OK, UpdateDBUser or RemoveDBUser
' runs for each name in UpdateDatabaseUsers, and then TempConfig.Save runs.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports FastFinderCommons
Imports FastFinderCommons.Utils
Imports FastFinderCommons.Configuration

Imports System.Data.SqlClient
Partial Public Class ConfigForm
    Inherits System.Windows.Forms.Form


#Region "initialize propties"

    ''' <summary>
    ''' Fills and shows the dialog modally, then applies the changes only if the dialog returns OK.
    ''' Nothing is written to the database or saved on Cancel.
    ''' </summary>
    Public Sub Execute(ByVal pdlm As FastFinderCommons.DLM)
        _dlm = pdlm
        Me.Height = 574

        ' Laden der internen Konfigurationsdaten aus Registry  
        TempConfig.Load(Nothing)

        Dim labels() As StatusLabel = {AnwenderStatus0Perm.StatusLabel2, AnwenderStatus1Perm.StatusLabel2, AnwenderStatus2Perm.StatusLabel2, AnwenderStatus3Perm.StatusLabel2, AnwenderStatus4Perm.StatusLabel2, _
        AnwenderStatus5Perm.StatusLabel2, PrueferStatus0Perm.StatusLabel2, PrueferStatus1Perm.StatusLabel2, PrueferStatus2Perm.StatusLabel2, PrueferStatus3Perm.StatusLabel2, PrueferStatus4Perm.StatusLabel2, _
        PrueferStatus5Perm.StatusLabel2, lbb1, lbb2, lbb3, lbb4, lbb5, lbb6}
        ' All these labels get the same TempConfig instance, so they read and change the same
        ' unsaved settings as the rest of the form.
        For Each lb As StatusLabel In labels
            lb.Config = TempConfig
        Next

        BtnOK.Enabled = False

        ' Assigning values to controls raises their change events. With this flag set, every
        ' handler exits early, so filling the form does not write back into TempConfig. Without
        ' it, for example, TextBox_Changed would Unset each value that equals its default.
        DuringInit = True

        '   Initialise UI to show internal configuration data in form 

        ' user
        With UserList
            .BeginUpdate()
            .Items.Clear()
            ' The four default rows come first and carry their UserGroup in Tag. User rows follow
            ' and carry -1 (see SetDefaultUserItem and SetUserItem).
            SetDefaultUserItem(.Items.Add(""), UserGroup.Anwender)
            SetDefaultUserItem(.Items.Add(""), UserGroup.Prueferberechtigte)
            SetDefaultUserItem(.Items.Add(""), UserGroup.Betrachter)
            SetDefaultUserItem(.Items.Add(""), UserGroup.Administrator)

            ' The loop runs over a copy of the loaded names. Entries with an empty name, or with
            ' no UserGroup set, get no row.
            For Each UserName As String In New ArrayList(TempConfig.LoadedUsers())
                If UserName <> "" Then
                    If TempConfig.IsSet(ConfigItem.UserGroup, UserName) Then
                        SetUserItem(.Items.Add(""), UserName)
                    End If
                End If
            Next

            ' A width of -1 sizes a column to its longest item, so this must come after the rows
            ' are added.
            ColumnHeader1.Width = -1
            ColumnHeader2.Width = -1
            .EndUpdate()
        End With

        cbSprache.Items.Clear()
        ' The "??.txt" pattern matches two-character base names in the assembly's folder. For
        ' example, "DE.txt" becomes the entry "de".
        For Each LocFile As String In System.IO.Directory.GetFiles(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "??.txt")
            cbSprache.Items.Add(IO.Path.GetFileNameWithoutExtension(LocFile).ToLower)
        Next

        AssignTextBox(TextBoxDokuBez, ConfigItem.KI_DocumentationDesignation)
        AssignTextBox(TextBoxArtikelNr, ConfigItem.KI_ArticleNr)
        AssignTextBox(tbUserFld01, ConfigItem.UserFieldName01)
        AssignTextBox(tbUserFld02, ConfigItem.UserFieldName02)
        AssignTextBox(tbUserFld03, ConfigItem.UserFieldName03)
        AssignTextBox(tbUserFld04, ConfigItem.UserFieldName04)
        AssignTextBox(tbUserFld05, ConfigItem.UserFieldName05)
        AssignTextBox(tbUserFld06, ConfigItem.UserFieldName06)
        AssignTextBox(tbUserFld07, ConfigItem.UserFieldName07)
        AssignTextBox(tbUserFld08, ConfigItem.UserFieldName08)
        AssignTextBox(tbUserFld09, ConfigItem.UserFieldName09)
        AssignTextBox(tbUserFld10, ConfigItem.UserFieldName10)
        AssignTextBox(TextBoxProjekt, ConfigItem.KI_Project)
        AssignTextBox(TextBoxThema, ConfigItem.KI_Subject)
        AssignTextBox(TextBoxTitel, ConfigItem.KI_Title)
        AssignTextBox(TextBoxManager, ConfigItem.KI_Manager)
        AssignTextBox(TextBoxFirma, ConfigItem.KI_Company)
        AssignTextBox(TextBoxKommentar, ConfigItem.KI_Comment)
        AssignTextBox(TextBoxKategorie, ConfigItem.KI_Category)
        AssignTextBox(TextBoxMaterial, ConfigItem.KI_Material)
        AssignTextBox(TextBoxAuthor, ConfigItem.KI_Author)

        AssignCheckBox(cbST1, ConfigItem.KI_ST1)
        AssignTextBox(tbST1Name, ConfigItem.St1Name)
        AssignTextBox(tbST1Path, ConfigItem.SchlagwortTabelle1)
        AssignCheckBox(cbST2, ConfigItem.KI_ST2)
        AssignTextBox(tbST2Name, ConfigItem.St2Name)
        AssignTextBox(tbST2Path, ConfigItem.SchlagwortTabelle2)
        AssignCheckBox(cbST3, ConfigItem.KI_ST3)
        AssignTextBox(tbST3Name, ConfigItem.St3Name)
        AssignTextBox(tbST3Path, ConfigItem.SchlagwortTabelle3)

        ' The title is the translated prefix followed by the configured friendly field name.
        AssignStringList(gbSchluesselwoerterList, ConfigItem.SchlagwortListe, trans.late(495, "Liste der ") & TempConfig.UserFriendlyName(DLM.FieldIDs.KeywordList))
        AssignStringList(gbKategorieList, ConfigItem.KategorieListe, trans.late(495, "Liste der ") & TempConfig.UserFriendlyName(DLM.FieldIDs.CategoryList))
        ' Passing True selects the semicolon-joined path storage in AssignStringList and
        ' StringList_Changed.
        AssignStringList(gbWatchFolder, ConfigItem.WatchedFolderList, trans.late(500, "Überwachte Verzeichnisse"), True)

        AssignTextBox(TBLizenzpfad, ConfigItem.LicenceLocation)

        AssignCheckBox(cbDraftAutomatischAktualisieren, ConfigItem.AutoUpdateDWG)
        AssignCheckBox(cbAuchSEStatiSetzen, ConfigItem.SevollerSchutz)
        AssignCheckBox(cbPflichtfeld, ConfigItem.Pflichtfelder)

        AssignCheckBox(cbDateinamenAssiUeberAlleTypen, ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln)
        AssignCheckBox(cbDateinamenAssiUeberSondertabellen, ConfigItem.KI_DateinamenAssistentUeberAlleSondertabellenRegeln)

        AssignCheckBox(cbUseDateinamenAssi, ConfigItem.EasyDateiName)

        AssignCheckBox(cbUseSSL, ConfigItem.UseSSL)
        AssignTextBox(EmailAbsender, ConfigItem.EmailAbsender)
        AssignTextBox(smtpServer, ConfigItem.smtpServer)
        AssignTextBox(smtpUser, ConfigItem.smtpUser)
        AssignTextBox(smtpPasswort, ConfigItem.smtpPasswort)

        AssignTextBox(tbRevBaseIndex, ConfigItem.TextDerRevision)
        AssignTextBox(tbRevTrennZchn, ConfigItem.SERevDelim)
        AssignCheckBox(cbNeueRevision, ConfigItem.FreigabeVorRevision)
        AssignCheckBox(cbAssiForName, ConfigItem.RevAutoNeueDatei)
        AssignCheckBox(cbUseBenRev, ConfigItem.SyncRevision)
        AssignTextBox(tbRevBezPrefix, ConfigItem.RevBezPrefix)
        AssignTextBox(tbRevBezPostfix, ConfigItem.RevBezSuffix)
        AssignTextBox(tbRevDatumPrefix, ConfigItem.RevDateFormat1Prefix)
        AssignTextBox(tbRevDatumPostfix, ConfigItem.RevDateFormat1Suffix)
        AssignTextBox(tbRevNamePrefix, ConfigItem.RevisionvonPrefix)
        AssignTextBox(tbRevNamePostfix, ConfigItem.RevisionvonSuffix)
        AssignTextBox(tbRevTextPrefix, ConfigItem.RevDescPrefix)
        AssignTextBox(tbRevTextPostfix, ConfigItem.RevDescSuffix)

        AssignNumericalUpDown(NUPDTextLength, ConfigItem.RevDescMaxCount)
        ' All three buttons share one item, each with its own value. A stored value of 1 checks
        ' only rbOlderRevisionsShowDimmed.
        AssignRadioButton(rbOlderRevisionsHide, ConfigItem.KI_DraftUseSE, 0)
        AssignRadioButton(rbOlderRevisionsShowDimmed, ConfigItem.KI_DraftUseSE, 1)
        AssignRadioButton(rbOlderRevisionsShowNormal, ConfigItem.KI_DraftUseSE, 2)

        AssignRadioButton(rbLfdNr, ConfigItem.KI_DruckMitKriterium, 0)
        AssignRadioButton(rbDatum, ConfigItem.KI_DruckMitKriterium, 1)
        AssignRadioButton(rbTime, ConfigItem.KI_DruckMitKriterium, 2)
        AssignRadioButton(rbProperties, ConfigItem.KI_DruckMitKriterium, 3)

        ' LfdNr
        LfdNr.Maximum = Int64.MaxValue
        AssignLong(LfdNr, ConfigItem.LfdNr)

        LfdNrAsm.Maximum = Int64.MaxValue
        AssignLong(LfdNrAsm, ConfigItem.LfdNrAsm)

        LfdNrDft.Maximum = Int64.MaxValue
        AssignLong(LfdNrDft, ConfigItem.LfdNrDft)

        LfdNrPar.Maximum = Int64.MaxValue
        AssignLong(LfdNrPar, ConfigItem.LfdNrPar)

        LfdNrPsm.Maximum = Int64.MaxValue
        AssignLong(LfdNrPsm, ConfigItem.LfdNrPsm)

        LfdNrPwd.Maximum = Int64.MaxValue
        AssignLong(LfdNrPwd, ConfigItem.LfdNrPwd)

        ' From here on, user edits go into TempConfig through the handlers.
        DuringInit = False

        ' Anzeigen der Config-Maske
        UpdateDatabaseUsers.Clear()
        ' ShowDialog blocks until the dialog closes.
        If ShowDialog() = Windows.Forms.DialogResult.OK Then
            If UpdateDatabaseUsers.Count > 0 Then
                Me.Cursor = Cursors.WaitCursor
                Try
                    For Each UserName As String In UpdateDatabaseUsers
                        Dim DBUser As String = Environment.UserDomainName
                        ' A name that still has a UserGroup is created or updated; otherwise its
                        ' database user and login are removed. CByte throws OverflowException for
                        ' values outside 0–255. Any exception lands in the Catch and skips the
                        ' remaining names.
                        If TempConfig.IsSet(ConfigItem.UserGroup, UserName) Then
                            UpdateDBUser(UserName, CType(CByte(TempConfig.AsInteger(ConfigItem.UserGroup, UserName)), UserGroup))
                        Else
                            RemoveDBUser(UserName)
                        End If
                    Next
                Catch ex As Exception
                    ExceptionBox(trans.late(537, "Fehler beim Anpassen der Benutzerberechtigungen."), ex)
                Finally
                    Me.Cursor = Cursors.Default
                End Try
            End If
            ' Übernehmen der Einstellungen aus dem Temporären Config-Object zu globalem Config-Object
            TempConfig.Save(_dlm)
        End If
    End Sub

    ''' <summary>
    ''' Ensures a database user exists for the login, then sets its memberships. Each of the three
    ''' database roles is added for the chosen group and dropped for the others. Any other group
    ''' value is handled through the sysadmin server role.
    ''' </summary>
    Private Sub UpdateDBUser(ByVal UserName As String, ByVal Group As UserGroup)
        Dim Login As String = UserName
        Dim DBUser As String = UserName

        Try
            ' Doubling "]" keeps a name that contains "]" inside one bracketed identifier.
            Dim Cmd As String = "CREATE USER [" & DBUser.Replace("]", "]]") & "] FOR LOGIN [" & Login.Replace("]", "]]") & "]"
            _dlm.SQLExecute(Cmd, 1, "DLM_SE", Nothing)
        Catch ex As SqlException
            ' On 15063 the code switches DBUser to "dbo", which skips all database role changes
            ' below. On 15023 the name is kept. Any other error is shown, and the role step still
            ' runs.
            If ex.Number = 15063 Or ex.Number = 15023 Then ' user/login already exists
                If ex.Number = 15063 Then ' login already exists
                    DBUser = "dbo"
                End If
            Else
                ExceptionBox("DB.User.Add", ex)
            End If
        End Try

        Try

            ' Every enum value is visited, so memberships for groups other than Group are actively
            ' dropped, not just left unchanged.
            For Each G As UserGroup In System.Enum.GetValues(GetType(UserGroup))
                Dim DBRole As String = Nothing

                Select Case G
                    Case UserGroup.Anwender
                        DBRole = "DLM_SldEdgeUsers"
                    Case UserGroup.Prueferberechtigte
                        DBRole = "DLM_SldEdgePruefer"
                    Case UserGroup.Betrachter
                        DBRole = "DLM_SldEdgeViewers"
                    ' Groups without a database role leave DBRole as Nothing and are handled
                    ' through sysadmin only.
                    Case Else
                        If G = Group Then
                            _dlm.SQLExecute("sp_addsrvrolemember '" & Login.Replace("'", "''") & "', 'sysadmin'", 1, "DLM_SE", Nothing)
                        ElseIf Login.ToLower.EndsWith(_dlm.UserName.ToLower) Then
                            Dim Frage As String = trans.late(538, "Wollen Sie sich selber aus der Gruppe der Administratoren entfernen ?")
                            If MsgBox(Frage, MsgBoxStyle.YesNo, trans.late(539, "Achtung Vorsicht")) = MsgBoxResult.Yes Then
                                _dlm.SQLExecute("sp_dropsrvrolemember '" & Login.Replace("'", "''") & "', 'sysadmin'", 1, "DLM_SE", Nothing)
                            End If
                        Else
                            _dlm.SQLExecute("sp_dropsrvrolemember '" & Login.Replace("'", "''") & "', 'sysadmin'", 1, "DLM_SE", Nothing)
                        End If
                End Select
                ' When DBUser is "dbo", only the sysadmin step above has any effect for this user.
                If Not DBUser.Equals("dbo") Then
                    If DBRole IsNot Nothing Then
                        If G = Group Then
                            _dlm.SQLExecute("sp_addrolemember '" & DBRole & "', '" & DBUser.Replace("'", "''") & "'", 1, "DLM_SE", Nothing)
                        Else
                            _dlm.SQLExecute("sp_droprolemember '" & DBRole & "', '" & DBUser.Replace("'", "''") & "'", 1, "DLM_SE", Nothing)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' A failing statement aborts the remaining groups for this user only. Execute then
            ' continues with the next name.
            ExceptionBox("DB.rolemember.add " & UserName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the database user first and then the login, after the current user confirms a
    ''' self-removal.
    ''' </summary>
    Private Sub RemoveDBUser(ByVal UserName As String)
        If UserName.ToLower.EndsWith(_dlm.UserName.ToLower) Then
            ' Answering No skips both drops, so the user and login stay and TempConfig no longer
            ' lists them.
            If MsgBox(trans.late(540, "Wollen Sie sich selber entfernen ?"), MsgBoxStyle.YesNo, trans.late(539, "Achtung Vorsicht")) <> MsgBoxResult.Yes Then
                Exit Sub
            End If
        End If
        Dim Login As String = UserName
        Dim DBUser As String = UserName

        ' If DROP USER fails, the method returns and the login is not dropped.
        Try
            Dim Cmd As String = "DROP USER [" & DBUser.Replace("]", "]]") & "]"
            _dlm.SQLExecute(Cmd, 1, "DLM_SE", Nothing)
        Catch ex As SqlException
            ExceptionBox("DB.User.DROP", ex)
            Exit Sub
        End Try
        Try
            Dim Cmd As String = "DROP LOGIN [" & Login.Replace("]", "]]") & "]"
            _dlm.SQLExecute(Cmd, 1, "DLM_SE", Nothing)
        Catch ex As SqlException
            ExceptionBox("DB.LOGIN.DROP", ex)
        End Try
    End Sub


#End Region


#Region "Assign UI Contrls to Config data and register events to get notified when attributes change"

#Region "TextBoxes"

    ''' <summary>
    ''' For directory lists, the value is a semicolon-joined string split into items. Other lists
    ''' take the stored object as an enumerable. The ConfigItem goes into Tag for
    ''' StringList_Changed.
    ''' </summary>
    Private Sub AssignStringList(ByVal List As StringListEditControl, ByVal CI As ConfigItem, ByVal Title As String, Optional ByVal DirDialog As Boolean = False)
        If DirDialog Then
            Dim Paths As String = TempConfig.AsString(CI, "")
            ' An empty stored string leaves List.Items unassigned, so the control keeps whatever
            ' it already held.
            If Paths.Length > 0 Then
                Dim Path() As String = Paths.Split(";")
                List.Items = Path
            End If
        Else
            List.Items = CType(TempConfig.AsObject(CI, ""), IEnumerable)
        End If
        List.Tag = CI

        List.setup(TempConfig, trans, Title, DirDialog)

        AddHandler List.ItemsChanged, AddressOf StringList_Changed
    End Sub

    ''' <summary>
    ''' Copies the control's items back into TempConfig under the ConfigItem held in Tag.
    ''' </summary>
    Private Sub StringList_Changed(ByVal Sender As StringListEditControl)
        If DuringInit Then Exit Sub

        Dim List As StringListEditControl = CType(Sender, StringListEditControl)

        Dim CI As ConfigItem = CType(List.Tag, ConfigItem)
        Dim Items As New ArrayList(List.Items)

        ' Items are trimmed, and blanks are dropped before joining. {" C:\a ", "", "D:\b"} becomes
        ' "C:\a;D:\b", which is the form AssignStringList splits on load.
        If CI = ConfigItem.WatchedFolderList Then
            Dim Path As String = ""
            For Each str As String In Items
                Dim item As String = str
                item = item.Trim
                If item.Length > 0 Then
                    If Path.Length > 0 Then Path &= ";"
                    Path &= item
                End If
            Next
            TempConfig.AsString(CI, "") = Path
            Return
        End If
        ' Other lists are stored as a String array, not as the ArrayList itself.
        TempConfig.AsObject(CI, "") = Items.ToArray(GetType(String))
    End Sub

    ''' <summary>
    ''' Loads the global value ("" user key) and tags the box with its item.
    ''' </summary>
    Private Sub AssignTextBox(ByVal TextBox As TextBox, ByVal CI As ConfigItem)
        TextBox.Text = TempConfig.AsString(CI, "")
        TextBox.Tag = CI
        AddHandler TextBox.TextChanged, AddressOf TextBox_Changed
    End Sub

    Private Sub TextBox_Changed(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub

        Dim TextBox As TextBox = CType(Sender, TextBox)
        ' Text that equals the item's default removes the entry instead of storing it, so
        ' TempConfig keeps only values that differ from the defaults.
        If TextBox.Text = CStr(TempConfig.DefaultValue(CType(TextBox.Tag, ConfigItem))) Then
            TempConfig.Unset(CType(TextBox.Tag, ConfigItem), "")
        Else
            TempConfig.AsString(CType(TextBox.Tag, ConfigItem), "") = TextBox.Text
        End If
    End Sub

#End Region

#Region "CheckBoxes"

    Private Sub AssignCheckBox(ByVal CheckBox As CheckBox, ByVal CI As ConfigItem)
        CheckBox.Checked = TempConfig.AsBoolean(CI, "")
        CheckBox.Tag = CI
        AddHandler CheckBox.CheckedChanged, AddressOf CheckBox_Changed
    End Sub

    ''' <summary>
    ''' Writes the checked state under the item in Tag.
    ''' </summary>
    Private Sub CheckBox_Changed(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub

        Dim CheckBox As CheckBox = CType(Sender, CheckBox)
        Dim CI As ConfigItem = CType(CheckBox.Tag, ConfigItem)
        TempConfig.AsBoolean(CI, "") = CheckBox.Checked

        ' Only this one item triggers ZeigeLfdNr.
        If CI = ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln Then
            ZeigeLfdNr()
        End If
    End Sub

#End Region

#Region "ComboBoxes"

    ''' <summary>
    ''' _global selects the "" key or the name in tbUsername.Text. The handlers read tbUsername.Text
    ''' when the event fires, not at assignment time.
    ''' </summary>
    Private Sub AssignComboBox(ByVal ComboBox As ComboBox, ByVal CI As ConfigItem, ByVal _global As Boolean)
        Dim s As String
        If _global Then
            s = TempConfig.AsString(CI, "")
        Else
            s = TempConfig.AsString(CI, tbUsername.Text)
        End If

        If ComboBox.Items.Contains(s) Then
            ComboBox.SelectedIndex = ComboBox.Items.IndexOf(s)
        Else
            ' A DropDownList cannot show text that is not among its items, so the stored value is
            ' added as a new item and selected. Other styles just take the text.
            If ComboBox.DropDownStyle = ComboBoxStyle.DropDownList Then
                ComboBox.SelectedIndex = ComboBox.Items.Add(s)
            Else
                ComboBox.Text = s
            End If
        End If
        ComboBox.Tag = CI
        If _global Then
            AddHandler ComboBox.SelectedIndexChanged, AddressOf ComboBoxG_SelectedIndexChanged
            AddHandler ComboBox.TextChanged, AddressOf ComboBoxG_TextChanged
        Else
            AddHandler ComboBox.SelectedIndexChanged, AddressOf ComboBoxU_SelectedIndexChanged
            AddHandler ComboBox.TextChanged, AddressOf ComboBoxU_TextChanged
        End If
    End Sub

    ''' <summary>
    ''' For global combos, both this handler and the one below write the same item, so whichever
    ''' fires last determines the stored value.
    ''' </summary>
    Private Sub ComboBoxG_TextChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim ComboBox As ComboBox = CType(Sender, ComboBox)
        TempConfig.AsString(CType(ComboBox.Tag, ConfigItem), "") = ComboBox.Text
    End Sub

    Private Sub ComboBoxG_SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim ComboBox As ComboBox = CType(Sender, ComboBox)
        TempConfig.AsString(CType(ComboBox.Tag, ConfigItem), "") = CStr(ComboBox.Items(ComboBox.SelectedIndex))
    End Sub

    ''' <summary>
    ''' Per-user variant: the value is stored under the user currently named in tbUsername.
    ''' </summary>
    Private Sub ComboBoxU_TextChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim ComboBox As ComboBox = CType(Sender, ComboBox)
        TempConfig.AsString(CType(ComboBox.Tag, ConfigItem), tbUsername.Text) = ComboBox.Text
    End Sub

    Private Sub ComboBoxU_SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim ComboBox As ComboBox = CType(Sender, ComboBox)
        TempConfig.AsString(CType(ComboBox.Tag, ConfigItem), tbUsername.Text) = CStr(ComboBox.Items(ComboBox.SelectedIndex))
    End Sub
#End Region

#Region "radio buttons"
    ''' <summary>
    ''' The Tag pairs the item with the value this button stands for. A stored KI_DruckMitKriterium
    ''' of 2 checks rbTime and leaves rbLfdNr, rbDatum and rbProperties unchecked.
    ''' </summary>
    Private Sub AssignRadioButton(ByVal RadioButton As RadioButton, ByVal CI As ConfigItem, ByVal value As Integer)
        RadioButton.Checked = (TempConfig.AsInteger(CI, "") = value)
        RadioButton.Tag = New DictionaryEntry(CI, value)
        AddHandler RadioButton.CheckedChanged, AddressOf RadioButton_Changed
    End Sub

    ''' <summary>
    ''' Stores the value carried in this button's Tag under its item.
    ''' </summary>
    Private Sub RadioButton_Changed(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim RadioButton As RadioButton = CType(Sender, RadioButton)
        Dim Tupel As DictionaryEntry = CType(RadioButton.Tag, DictionaryEntry)
        Dim CI As ConfigItem = CType(Tupel.Key, ConfigItem)
        Dim value As Integer = CInt(Tupel.Value)
        TempConfig.AsInteger(CI, "") = value
    End Sub

#End Region

#Region "NumericUpDown"
#Region "Long könnte es auch gehen"
    ''' <summary>
    ''' The stored object is converted with CLng. The control's Maximum must already cover it (see
    ''' Execute).
    ''' </summary>
    Private Sub AssignLong(ByVal NumericUpDown As NumericUpDown, ByVal CI As ConfigItem)
        NumericUpDown.Value = CLng(TempConfig.AsObject(CI, ""))
        NumericUpDown.Tag = CI
        AddHandler NumericUpDown.ValueChanged, AddressOf Long_Changed
    End Sub


    Private Sub Long_Changed(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim NumericUpDown As NumericUpDown = CType(Sender, NumericUpDown)
        ' Saved as a boxed Int64 through AsObject, matching how AssignLong reads it.
        TempConfig.AsObject(CType(NumericUpDown.Tag, ConfigItem), "") = Convert.ToInt64(NumericUpDown.Value)
    End Sub
#End Region

#Region "integer mit 32-bit reicht noch aus"

    Private Sub AssignNumericalUpDown(ByVal NumericUpDown As NumericUpDown, ByVal CI As ConfigItem)
        ' Setting Value outside the control's Minimum/Maximum throws, so the control's range must
        ' cover the stored integer.
        NumericUpDown.Value = TempConfig.AsInteger(CI, "")
        NumericUpDown.Tag = CI
        AddHandler NumericUpDown.ValueChanged, AddressOf NumericalUpDown_Changed
    End Sub

    Private Sub NumericalUpDown_Changed(ByVal Sender As Object, ByVal e As EventArgs)
        If DuringInit Then Exit Sub
        Dim NumericUpDown As NumericUpDown = CType(Sender, NumericUpDown)
        ' Convert.ToInt32 throws OverflowException for values beyond the Int32 range.
        TempConfig.AsInteger(CType(NumericUpDown.Tag, ConfigItem), "") = Convert.ToInt32(NumericUpDown.Value)
    End Sub
#End Region
#End Region
#End Region

#Region "Functions that deal with user specific settigs"
    ''' <summary>
    ''' Fills a row for an explicit user: the name, then the group description. Tag -1 marks it as a
    ''' user row, unlike the group-tagged default rows.
    ''' </summary>
    Private Sub SetUserItem(ByVal Item As ListViewItem, ByVal UserName As String)
        Dim Group As UserGroup = CByte(TempConfig.AsInteger(ConfigItem.UserGroup, UserName))
        Item.SubItems.Clear()
        Item.Text = UserName
        Item.SubItems.Add(TempConfig.UserGroupDescription(Group))
        Item.Tag = -1
    End Sub

    ''' <summary>
    ''' With UseItemStyleForSubItems False, DefaultUserFont applies only to the first column, and
    ''' the group description keeps the list's normal style.
    ''' </summary>
    Private Sub SetDefaultUserItem(ByVal Item As ListViewItem, ByVal Group As UserGroup)
        Dim s As String = TempConfig.UserGroupDescription(Group)
        Item.UseItemStyleForSubItems = False
        Item.SubItems.Clear()
        Item.Text = String.Format(trans.late(541, "Standard {0}"), s)
        Item.SubItems.Add(s)
        Item.Font = DefaultUserFont
        Item.Tag = Group
    End Sub

#End Region

End Class
