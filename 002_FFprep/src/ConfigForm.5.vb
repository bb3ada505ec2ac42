' A settings-dialog partial class that edits per-user and per-group configuration held in
' TempConfig: selecting a row in UserList loads that user's or group's values into the editor
' controls, and change handlers write edits back into TempConfig. A shared DuringSet flag is
' raised while controls are being filled, so the write-back routines ignore the change events that
' filling causes. Each selection also re-checks the licence and compares its limits with the row
' counts, enabling or disabling BtnHinzufuegen and BtnOK. addUser checks the licence quota, asks
' for a name through AddUserForm, and can copy the selected user's or group's settings to the new
' entry.
Imports FastFinderCommons

Partial Public Class ConfigForm
    Inherits Form

    ''' <summary>
    ''' Each header click flips the whole list between descending and ascending order; the clicked
    ''' column is not used, and any order other than Descending switches to Descending.
    ''' </summary>
    Private Sub ColumnClick(ByVal o As Object, ByVal e As ColumnClickEventArgs) _
        Handles UserList.ColumnClick
        If UserList.Sorting = SortOrder.Descending Then
            UserList.Sorting = SortOrder.Ascending
        Else : UserList.Sorting = SortOrder.Descending
        End If
    End Sub

    ''' <summary>
    ''' Fills the editor panel from the selected row, picks which permission group box is shown on
    ''' top, then recounts rows and re-validates the licence. It is also called directly, with a
    ''' Nothing argument, by other handlers after they change TempConfig, so it serves as the
    ''' general refresh.
    ''' </summary>
    Private Sub UserList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles UserList.SelectedIndexChanged
        ' Stays True until the end of the method so that the CheckedChanged and TextChanged
        ' handlers fired by the assignments below do not write the half-loaded values back into
        ' TempConfig.
        DuringSet = True
        If UserList.SelectedItems.Count > 0 Then
            Dim lvi = UserList.SelectedItems(0)
            Dim username As String
            Dim grp As Configuration.UserGroup
            ' A Tag of -1 marks a row for a concrete user; any other Tag is read as a UserGroup
            ' value, and that row edits the group defaults stored under the empty username.
            If CInt(lvi.Tag) = -1 Then
                username = lvi.Text
                tbUsername.Text = username
                If cbSprache.Tag Is Nothing Then AssignComboBox(cbSprache, Configuration.ConfigItem.Language, False)
                grp = CType(TempConfig.AsInteger(Configuration.ConfigItem.UserGroup, username), Configuration.UserGroup)
                ' The combo index is taken directly as the enum value, so cbGroup's items must be
                ' in UserGroup order. Setting it raises ComboBoxGroup_SelectedIndexChanged, which
                ' finds the stored group unchanged and does nothing.
                cbGroup.SelectedIndex = grp
                cbGroup.Enabled = True
                Dim email = TempConfig.AsString(Configuration.ConfigItem.EMail, username)
                tbEMail.Text = email
                tbEMail.Enabled = True
                cbSprache.SelectedItem = TempConfig.AsString(Configuration.ConfigItem.Language, username)
                Dim Alias0 = TempConfig.AsString(Configuration.ConfigItem.UserAlias, username)
                tbAlias.Text = Alias0
                tbAlias.Enabled = True
                BtnEntfernen.Enabled = True
                BtnHinzufuegen.Text = trans.late(39, "Kopieren")
                SetUserItem(lvi, username)
            Else
                ' Group rows have no name, e-mail or alias, so those boxes are cleared and locked,
                ' and the group combo is fixed to the row's group.
                username = ""
                tbUsername.Text = username
                If cbSprache.Tag Is Nothing Then AssignComboBox(cbSprache, Configuration.ConfigItem.Language, False)
                grp = CType(lvi.Tag, Configuration.UserGroup)
                cbGroup.SelectedIndex = grp
                cbGroup.Enabled = False
                tbEMail.Enabled = False
                Dim email = ""
                tbEMail.Text = email
                tbAlias.Enabled = False
                Dim Alias0 = ""
                tbAlias.Text = Alias0
                cbSprache.SelectedItem = TempConfig.AsString(Configuration.ConfigItem.Language, "")
                BtnEntfernen.Enabled = False
                BtnHinzufuegen.Text = trans.late(39, "Kopieren")
            End If
            ' Numbered cases: 1 loads AnwenderPermissions, 2 PrueferPermissions, 3 has no record,
            ' 0 ViewerPermissions. A group value outside 0 to 3 matches no case, and no group box
            ' is brought to the front.
            Select Case grp
                Case 1
                    Dim Permissions As Configuration.AnwenderPermissions
                    ' When this user has its own record, the box is editable and the default
                    ' checkbox is cleared; otherwise the defaults stored under "" are shown
                    ' read-only. CBStandardBeibehalten is therefore always set to the opposite of
                    ' IsSet, and its handler treats that as "no change".
                    If TempConfig.IsSet(Configuration.ConfigItem.AnwenderPermissions, username) Then
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.AnwenderPermissions, username)
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.AnwenderPermissions))
                        CBStandardBeibehalten.Checked = False
                        gbAnwenderOptions.Enabled = True
                    Else
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.AnwenderPermissions, "")
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.AnwenderPermissions))
                        CBStandardBeibehalten.Checked = True
                        gbAnwenderOptions.Enabled = False
                    End If
                    AnwenderStatus0Perm.Permission = Permissions.MayDeleteStatus(0)
                    AnwenderStatus1Perm.Permission = Permissions.MayDeleteStatus(1)
                    AnwenderStatus2Perm.Permission = Permissions.MayDeleteStatus(2)
                    AnwenderStatus3Perm.Permission = Permissions.MayDeleteStatus(3)
                    AnwenderStatus4Perm.Permission = Permissions.MayDeleteStatus(4)
                    AnwenderStatus5Perm.Permission = Permissions.MayDeleteStatus(5)
                    ' Order matters because of the coupling handlers below: setting CBAnwKatALL
                    ' True forces CBAnwMayKat True. For example, a record with MayKat False and
                    ' MayKatAll True is shown with both boxes ticked.
                    CBAnwMayKat.Checked = Permissions.MayKat
                    CBAnwMayUndoFreigabe.Checked = Permissions.UndoFreigabe
                    CBAnwKatALL.Checked = Permissions.MayKatAll
                    CBAnwMayUndoFreigabeAll.Checked = Permissions.UndoFreigabeAll
                    gbAnwenderOptions.BringToFront()
                Case 2
                    Dim Permissions As Configuration.PrueferPermissions
                    If TempConfig.IsSet(Configuration.ConfigItem.PrueferPermissions, username) Then
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.PrueferPermissions, username)
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.PrueferPermissions))
                        CBStandardBeibehalten.Checked = False
                        gbPrueferOptions.Enabled = True
                    Else
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.PrueferPermissions, "")
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.PrueferPermissions))
                        CBStandardBeibehalten.Checked = True
                        gbPrueferOptions.Enabled = False
                    End If
                    ' Indices 0 to 5 map one to one to the six PrueferStatusNPerm controls, in the
                    ' same order that SetPrueferPermissions writes them back.
                    PrueferStatus0Perm.Permission = Permissions.MayDeleteStatus(0)
                    PrueferStatus1Perm.Permission = Permissions.MayDeleteStatus(1)
                    PrueferStatus2Perm.Permission = Permissions.MayDeleteStatus(2)
                    PrueferStatus3Perm.Permission = Permissions.MayDeleteStatus(3)
                    PrueferStatus4Perm.Permission = Permissions.MayDeleteStatus(4)
                    PrueferStatus5Perm.Permission = Permissions.MayDeleteStatus(5)
                    CBPruefMayKat.Checked = Permissions.MayKat
                    CBPruefMayUndoFreigabe.Checked = Permissions.MayUndoFreigabe
                    gbPrueferOptions.BringToFront()
                Case 3
                    ' no permissions to set for admin! - but CBStandardBeibehalten_CheckedChanged needs getting state variable set
                    CBStandardBeibehalten.Checked = True
                    gbAdminOptions.BringToFront()
                Case 0
                    Dim Permissions As Configuration.ViewerPermissions
                    If TempConfig.IsSet(Configuration.ConfigItem.ViewerPermissions, username) Then
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.ViewerPermissions, username)
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.ViewerPermissions))
                        CBStandardBeibehalten.Checked = False
                        gbViewerOptions.Enabled = True
                    Else
                        Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.ViewerPermissions, "")
                        Permissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.ViewerPermissions))
                        CBStandardBeibehalten.Checked = True
                        gbViewerOptions.Enabled = False
                    End If
                    ' The viewer checkboxes are numbered from 1, so CheckBoxViewerStatus1 holds
                    ' index 0 and CheckBoxViewerStatus6 holds index 5.
                    CheckBoxViewerStatus1.Checked = Permissions.MayViewStatus(0)
                    CheckBoxViewerStatus2.Checked = Permissions.MayViewStatus(1)
                    CheckBoxViewerStatus3.Checked = Permissions.MayViewStatus(2)
                    CheckBoxViewerStatus4.Checked = Permissions.MayViewStatus(3)
                    CheckBoxViewerStatus5.Checked = Permissions.MayViewStatus(4)
                    CheckBoxViewerStatus6.Checked = Permissions.MayViewStatus(5)
                    gbViewerOptions.BringToFront()
            End Select
            LabelNoSelection.Visible = False
            PanelSelection.Visible = True
        Else
            BtnEntfernen.Enabled = False
            BtnHinzufuegen.Text = trans.late(335, "Hinzufügen")
            PanelSelection.Visible = False
            LabelNoSelection.Visible = True
        End If
        ' Rows whose second column shows the translated viewer label count toward vgeben2 and all
        ' others toward vgeben, starting from -1 and -3. For example, five rows with two labelled
        ' as viewers leave vgeben2 at 1 and vgeben at 0.
        Dim vgeben = -3
        Dim vgeben2 = -1
        For i = 0 To UserList.Items.Count - 1
            If UserList.Items(i).SubItems(1).Text = trans.late(542, "Betrachter") Then vgeben2 += 1 Else vgeben += 1
        Next
        BtnHinzufuegen.Enabled = True
        ' A licence already stored in TempConfig is parsed from its string. Only when none is
        ' stored is the file named by LicenceLocation tried, and then a file picker.
        Dim sLic = CStr(TempConfig.AsObject(Configuration.ConfigItem.Licence, ""))
        Dim LicOK As Boolean = False
        Dim Impl As Licence = Nothing
        If sLic.Length > 0 Then
            Impl = New Licence(sLic, True)
            LicOK = Not Impl.isInValid
        Else
            If TempConfig.AsString(Configuration.ConfigItem.LicenceLocation).Length > 0 Then
                Try
                    Impl = New Licence(TempConfig.AsString(Configuration.ConfigItem.LicenceLocation))
                    LicOK = Not Impl.isInValid
                Catch ex As Exception
                    LicOK = False
                End Try
            Else
                LicOK = False
            End If
            ' The picker opens on every selection change for as long as no valid licence is
            ' stored, because a successful load is what stores the licence in TempConfig.
            If Not LicOK Then
                Dim ofd = New OpenFileDialog()
                ofd.Reset()
                ofd.Filter = trans.late(60, "Lizenz") + " (*.xml;*.lic)|*.xml;*.lic"
                ofd.FileName = "FFlic.xml"
                ofd.Multiselect = False
                ofd.Title = trans.late(1112, "Bitte die Lizenzdatei auswählen")
                If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Try
                        Impl = New Licence(ofd.FileName)
                        LicOK = Not Impl.isInValid
                    Catch ex As Exception
                        LicOK = False
                    End Try
                Else
                    LicOK = False
                End If
            End If
            ' The licence is stored as its XML text in TempConfig, so later selections and addUser
            ' take the stored-string branch instead of reading a file.
            If LicOK Then
                Dim sLic1 = Impl.GetXMLRepresentation
                TempConfig.AsObject(Configuration.ConfigItem.Licence) = sLic1
                BtnOK.Enabled = True
            End If
        End If
        If LicOK Then
            ' A limit is enforced only when it is above zero. With getAnzahlUser = 3 and vgeben =
            ' 4, adding and OK are disabled; with a limit of 0 or less, no check is made.
            If Impl.getAnzahlUser < vgeben Then
                If Impl.getAnzahlUser > 0 Then
                    BtnHinzufuegen.Enabled = False
                    BtnOK.Enabled = False
                    MsgBox(trans.late(543, "Anzahl Benutzer überschritten. (Lizenz)"), MsgBoxStyle.Information, trans.late(544, "Lizenzprüfung"))
                End If
            End If
            If Impl.getAnzahlViewer < vgeben2 Then
                If Impl.getAnzahlViewer > 0 Then
                    BtnHinzufuegen.Enabled = False
                    BtnOK.Enabled = False
                    MsgBox(trans.late(545, "Anzahl Betrachter überschritten. (Lizenz)"), MsgBoxStyle.Information, trans.late(544, "Lizenzprüfung"))
                End If
            End If
        Else
            ' With no valid licence, adding users and confirming the dialog are both blocked until
            ' a licence is loaded.
            BtnHinzufuegen.Enabled = False
            BtnOK.Enabled = False
            MsgBox(trans.late(20, "Keine Lizenz"), MsgBoxStyle.Information, trans.late(544, "Lizenzprüfung"))
        End If
        ' Only from here on do edits in the editor controls reach TempConfig again.
        DuringSet = False
    End Sub

    ''' <summary>
    ''' Applies a group change to user rows only; group rows keep their fixed group because the
    ''' combo is disabled for them.
    ''' </summary>
    Private Sub ComboBoxGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cbGroup.SelectedIndexChanged
        If UserList.SelectedItems.Count > 0 Then
            Dim lvi = UserList.SelectedItems(0)
            If CInt(lvi.Tag) = -1 Then
                Dim username = lvi.Text
                Dim grp = CType(cbGroup.SelectedIndex, Configuration.UserGroup)
                ' Writing and refreshing only on a real change stops a loop: the refresh sets
                ' SelectedIndex again, the stored and selected values then match, and nothing more
                ' happens.
                If Not (CType(TempConfig.AsInteger(Configuration.ConfigItem.UserGroup, username), Configuration.UserGroup) = grp) Then
                    TempConfig.AsInteger(Configuration.ConfigItem.UserGroup, username) = grp
                    UserList_SelectedIndexChanged(UserList, Nothing)
                End If
            Else
                '' already selected
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the shown user or group between using the defaults stored under "" and having its
    ''' own permission record for the current group.
    ''' </summary>
    Private Sub CBStandardBeibehalten_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBStandardBeibehalten.CheckedChanged

        Dim ci As Configuration.ConfigItem
        Dim username = tbUsername.Text
        Select Case CType(cbGroup.SelectedIndex, Configuration.UserGroup)
            Case Configuration.UserGroup.Anwender
                ci = Configuration.ConfigItem.AnwenderPermissions
                ' The edits currently in the controls are pushed into the existing record first,
                ' so unticking the box does not lose them. Nothing is pushed when no record exists
                ' or when DuringSet is True.
                SetAnwenderPermissions()
            Case Configuration.UserGroup.Prueferberechtigte
                ci = Configuration.ConfigItem.PrueferPermissions
                SetPrueferPermissions()
            Case Configuration.UserGroup.Betrachter
                ci = Configuration.ConfigItem.ViewerPermissions
                SetViewerPermissions()
            ' Nothing here gives ci the ConfigItem enum's zero value, and the test below skips the
            ' work whenever ci equals that value.
            Case Configuration.UserGroup.Administrator : ci = Nothing
        End Select
        If Not ci = Nothing Then
            ' only checking if state was actually changed
            If TempConfig.IsSet(ci, username) = CBStandardBeibehalten.Checked Then
                ' For example, a user with its own record (IsSet True) whose box has just been
                ' ticked (Checked True) has its record removed. A user with no record whose box
                ' has been unticked gets one created.
                If CBStandardBeibehalten.Checked Then
                    TempConfig.Unset(ci, username)
                Else
                    ' A named user starts from a copy of the group defaults if they exist. A group
                    ' row, or a user when no defaults exist, starts from the built-in
                    ' DefaultValue.
                    If Not (username = "") AndAlso TempConfig.IsSet(ci, "") Then
                        TempConfig.AsObject(ci, username) = TempConfig.AsObject(ci, "")
                    Else
                        TempConfig.AsObject(ci, username) = TempConfig.DefaultValue(ci)
                    End If
                End If
                ' The refresh re-reads TempConfig, so the group box is enabled or disabled to
                ' match the new state.
                UserList_SelectedIndexChanged(UserList, Nothing)
            Else
                ' oldState = newState; Nothing to do
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies all Anwender controls into the current user's or group's record in TempConfig. It
    ''' runs only outside DuringSet and only when a record already exists, so using the defaults
    ''' never creates a record here.
    ''' </summary>
    Private Sub SetAnwenderPermissions()
        If Not DuringSet Then
            Dim username = tbUsername.Text
            If TempConfig.IsSet(Configuration.ConfigItem.AnwenderPermissions, username) Then
                Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.AnwenderPermissions, username)
                Dim Permissions As Configuration.AnwenderPermissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.AnwenderPermissions))
                Permissions.MayDeleteStatus(0) = AnwenderStatus0Perm.Permission
                Permissions.MayDeleteStatus(1) = AnwenderStatus1Perm.Permission
                Permissions.MayDeleteStatus(2) = AnwenderStatus2Perm.Permission
                Permissions.MayDeleteStatus(3) = AnwenderStatus3Perm.Permission
                Permissions.MayDeleteStatus(4) = AnwenderStatus4Perm.Permission
                Permissions.MayDeleteStatus(5) = AnwenderStatus5Perm.Permission
                Permissions.MayKatAll = CBAnwKatALL.Checked
                Permissions.MayKat = CBAnwMayKat.Checked
                Permissions.UndoFreigabeAll = CBAnwMayUndoFreigabeAll.Checked
                Permissions.UndoFreigabe = CBAnwMayUndoFreigabe.Checked
                ' The edited record is stored back into TempConfig after its fields have been
                ' changed.
                TempConfig.AsObject(Configuration.ConfigItem.AnwenderPermissions, username) = Permissions
            Else
                '!!!no Permission record currently corresponding to selected user-grp
            End If
        End If
    End Sub

    ''' <summary>
    ''' All six AnwenderStatusNPerm events rewrite the whole record rather than just their own
    ''' index.
    ''' </summary>
    Private Sub AnwenderStatus0Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus0Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub AnwenderStatus1Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus1Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub AnwenderStatus2Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus2Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub AnwenderStatus3Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus3Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub AnwenderStatus4Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus4Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub AnwenderStatus5Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles AnwenderStatus5Perm.PermissionChanged
        SetAnwenderPermissions()
    End Sub

    Private Sub CBAnwMayKat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBAnwMayKat.CheckedChanged
        ' Together with the next handler, this keeps the rule that MayKatAll implies MayKat. Each
        ' forced change raises a further CheckedChanged, so SetAnwenderPermissions may run twice
        ' for one click.
        If Not CBAnwMayKat.Checked Then CBAnwKatALL.Checked = False
        SetAnwenderPermissions()
    End Sub

    Private Sub CBAnwKatALL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBAnwKatALL.CheckedChanged
        If CBAnwKatALL.Checked Then CBAnwMayKat.Checked = True
        SetAnwenderPermissions()
    End Sub

    Private Sub CBAnwMayUndoFreigabe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBAnwMayUndoFreigabe.CheckedChanged
        ' This and the next handler keep the same rule for UndoFreigabeAll, which implies
        ' UndoFreigabe.
        If Not CBAnwMayUndoFreigabe.Checked Then CBAnwMayUndoFreigabeAll.Checked = False
        SetAnwenderPermissions()
    End Sub

    Private Sub CBAnwMayUndoFreigabeAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBAnwMayUndoFreigabeAll.CheckedChanged
        If CBAnwMayUndoFreigabeAll.Checked Then CBAnwMayUndoFreigabe.Checked = True
        SetAnwenderPermissions()
    End Sub

    ''' <summary>
    ''' Works like SetAnwenderPermissions, but for the Pruefer controls. These have no "All" flags,
    ''' so no checkbox coupling exists for them.
    ''' </summary>
    Private Sub SetPrueferPermissions()
        If Not DuringSet Then
            Dim username = tbUsername.Text
            If TempConfig.IsSet(Configuration.ConfigItem.PrueferPermissions, username) Then
                Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.PrueferPermissions, username)
                Dim Permissions As Configuration.PrueferPermissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.PrueferPermissions))
                Permissions.MayDeleteStatus(0) = PrueferStatus0Perm.Permission
                Permissions.MayDeleteStatus(1) = PrueferStatus1Perm.Permission
                Permissions.MayDeleteStatus(2) = PrueferStatus2Perm.Permission
                Permissions.MayDeleteStatus(3) = PrueferStatus3Perm.Permission
                Permissions.MayDeleteStatus(4) = PrueferStatus4Perm.Permission
                Permissions.MayDeleteStatus(5) = PrueferStatus5Perm.Permission
                Permissions.MayKat = CBPruefMayKat.Checked
                Permissions.MayUndoFreigabe = CBPruefMayUndoFreigabe.Checked
                TempConfig.AsObject(Configuration.ConfigItem.PrueferPermissions, username) = Permissions
            Else
                '!!!no Permission record currently corresponding to selected user-grp
            End If
        End If
    End Sub

    Private Sub PrueferStatus5Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus5Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    Private Sub PrueferStatus4Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus4Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    Private Sub PrueferStatus3Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus3Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    Private Sub PrueferStatus2Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus2Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    Private Sub PrueferStatus1Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus1Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    Private Sub PrueferStatus0Perm_PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions) _
        Handles PrueferStatus0Perm.PermissionChanged
        SetPrueferPermissions()
    End Sub

    ''' <summary>
    ''' CBPruefMayKat and CBPruefMayUndoFreigabe are independent; each change just rewrites the
    ''' record.
    ''' </summary>
    Private Sub CBPruefMayKat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBPruefMayKat.CheckedChanged
        SetPrueferPermissions()
    End Sub

    Private Sub CBPruefMayUndoFreigabe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CBPruefMayUndoFreigabe.CheckedChanged
        SetPrueferPermissions()
    End Sub

    ''' <summary>
    ''' Works like SetAnwenderPermissions for the six viewer checkboxes, which map to MayViewStatus
    ''' indices 0 to 5.
    ''' </summary>
    Private Sub SetViewerPermissions()
        If Not DuringSet Then
            Dim username = tbUsername.Text
            If TempConfig.IsSet(Configuration.ConfigItem.ViewerPermissions, username) Then
                Dim PermissionsO = TempConfig.AsObject(Configuration.ConfigItem.ViewerPermissions, username)
                Dim Permissions As Configuration.ViewerPermissions = If(PermissionsO Is Nothing, Nothing, CType(PermissionsO, Configuration.ViewerPermissions))
                Permissions.MayViewStatus(0) = CheckBoxViewerStatus1.Checked
                Permissions.MayViewStatus(1) = CheckBoxViewerStatus2.Checked
                Permissions.MayViewStatus(2) = CheckBoxViewerStatus3.Checked
                Permissions.MayViewStatus(3) = CheckBoxViewerStatus4.Checked
                Permissions.MayViewStatus(4) = CheckBoxViewerStatus5.Checked
                Permissions.MayViewStatus(5) = CheckBoxViewerStatus6.Checked
                TempConfig.AsObject(Configuration.ConfigItem.ViewerPermissions, username) = Permissions
            Else
                '!!!no Permission record currently corresponding to selected user-grp
            End If
        End If
    End Sub

    Private Sub CheckBoxViewerStatus1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus1.CheckedChanged
        SetViewerPermissions()
    End Sub

    Private Sub CheckBoxViewerStatus2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus2.CheckedChanged
        SetViewerPermissions()
    End Sub

    Private Sub CheckBoxViewerStatus3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus3.CheckedChanged
        SetViewerPermissions()
    End Sub

    Private Sub CheckBoxViewerStatus4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus4.CheckedChanged
        SetViewerPermissions()
    End Sub

    Private Sub CheckBoxViewerStatus5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus5.CheckedChanged
        SetViewerPermissions()
    End Sub

    Private Sub CheckBoxViewerStatus6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxViewerStatus6.CheckedChanged
        SetViewerPermissions()
    End Sub

    ''' <summary>
    ''' The alias is saved as each character is typed, but only for named users; group rows have an
    ''' empty username, and their input is ignored.
    ''' </summary>
    Private Sub TextBoxAlias_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tbAlias.TextChanged
        If Not DuringSet Then
            Dim username = tbUsername.Text
            If username.Length > 0 Then
                TempConfig.AsString(Configuration.ConfigItem.UserAlias, username) = tbAlias.Text
            Else
                '!!!no Permission record currently corresponding to selected user-grp
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the alias: the e-mail is saved on every change, for named users only and only
    ''' outside DuringSet.
    ''' </summary>
    Private Sub TBEMail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tbEMail.TextChanged
        If Not DuringSet Then
            Dim username = tbUsername.Text
            If username.Length > 0 Then
                TempConfig.AsString(Configuration.ConfigItem.EMail, username) = tbEMail.Text
            Else
                '!!!no Permission record currently corresponding to selected user-grp
            End If
        End If
    End Sub

    Private Sub BtnHinzufuegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHinzufuegen.Click
        addUser()
    End Sub

    ''' <summary>
    ''' Adds a user after checking the licence quota. If a row is selected, the button reads
    ''' "Kopieren" and the new user also inherits that row's settings.
    ''' </summary>
    Private Sub addUser()
        ' Only the licence string already stored in TempConfig is checked here; no file or dialog
        ' is tried, unlike the selection handler.
        Dim lic = New Licence(TempConfig.AsString(Configuration.ConfigItem.Licence, ""), True)
        If lic.isInValid Then
            MsgBox(trans.late(496, "Überprüfen Sie die Lizenzdatei!"), MsgBoxStyle.Exclamation, trans.late(544, "Lizenzprüfung"))
            Return
        End If
        ' The names are copied before the dialog runs, so the duplicate check later compares
        ' against the users that existed before this add.
        Dim NameBefore = New ArrayList(TempConfig.LoadedUsers) ' current count of loaded users !including server defaults! - to detect upper user limit
        Dim AnzahlUser As Integer = Nothing ' Anzahl Benutzer Lizenz - for price scenario
        Dim AnzahlViewer As Integer = Nothing ' Anzahl Viewer Lizenz - for price scenario
        ' A licence whose counts cannot be read is treated as allowing 0 of that kind.
        Try : AnzahlUser = lic.getAnzahlUser : Catch ex As Exception : AnzahlUser = 0 : End Try
        Try : AnzahlViewer = lic.getAnzahlViewer : Catch ex As Exception : AnzahlViewer = 0 : End Try
        ' The first part of the server name before any backslash is the starting domain
        ' suggestion. It is replaced by the domain of the last loaded name that contains a
        ' backslash.
        Dim vgObj = _dlm.ServerName.Split(New Char() {"\"c})
        Dim firstvorgabe As String = vgObj(0)
        Dim countDef As Integer = 0
        Dim lstDomains = New ArrayList
        Dim vorgabe = firstvorgabe
        '!!! builds list of domains - watch nameing so dont assume idx0 is valid ever
        For Each s As String In NameBefore
            '!!! only if custom user, not server default ? 
            If s.Length > 2 Then
                ' Only names longer than two characters count toward the quota used below.
                countDef += 1
            End If
            ' The domain is the text before the last backslash. For example, "SRV\Team\Max" gives
            ' "SRV\Team"; names without a backslash add no domain.
            Dim idx = s.LastIndexOf("\")
            If idx >= 0 Then ' this is a user SERVERNAME\USER
                Dim s1 = s.Substring(0, idx)
                If Not lstDomains.Contains(s1) Then lstDomains.Add(s1)
                vorgabe = s1
            End If
        Next
        '!!! other check if max allowed users per group were exceeded
        If AnzahlUser >= 0 And AnzahlViewer >= 0 Then
            ' Negative licence counts are raised to 0. If either count is Integer.MaxValue, no
            ' quota is checked at all.
            Dim maxS As Integer = Math.Max(0, AnzahlUser)
            Dim maxV As Integer = Math.Max(0, AnzahlViewer)
            If maxS = Integer.MaxValue Or maxV = Integer.MaxValue Then
            Else
                ' licensed user overrun
                If countDef >= maxS + maxV Then
                    ' For example, a licence for 5 users and 2 viewers with 7 counted names gives
                    ' 7 >= 5 + 2, so the add is refused before the dialog opens.
                    MsgBox(trans.late(546, "Es können keine weiteren Benutzer angelegt werden. Bitte die Lizenz erweitern."), MsgBoxStyle.Exclamation, trans.late(544, "Lizenzprüfung"))
                    Return
                End If
            End If
        End If

        ' The dialog is pre-filled with the known domains and the suggested "domain\" prefix. Only
        ' an OK result leads to a user being created.
        Dim cfgForm = New AddUserForm()
        cfgForm.Domains = lstDomains
        cfgForm.UserName = vorgabe + "\"
        If cfgForm.Execute(_dlm, TempConfig) = Windows.Forms.DialogResult.OK Then
            Dim username = cfgForm.UserName
            ' A name counts as a duplicate only if it was loaded before and still has a group set.
            ' Otherwise the existing or new entry is overwritten with the default group.
            If NameBefore.Contains(username) AndAlso TempConfig.IsSet(Configuration.ConfigItem.UserGroup, username) Then
                MsgBox(String.Format(trans.late(547, "Es existiert bereits ein Benutzer mit dem Name '{0}'."), username), MsgBoxStyle.Critical, trans.late(548, "Benutzer bereits vorhanden"))
            Else
                TempConfig.AsInteger(Configuration.ConfigItem.UserGroup, username) = TempConfig.DefaultValue(Configuration.ConfigItem.UserGroup)
                Dim lvi As ListViewItem
                ' The button text is set from the same translation call by the selection handler
                ' whenever a row is selected. In that case SelectedItems(0) exists, and the new
                ' user is built from it.
                If BtnHinzufuegen.Text.Equals(trans.late(39, "Kopieren")) Then
                    lvi = UserList.SelectedItems(0)
                    If CInt(lvi.Tag) = -1 Then

                        ' find currently selected user and add this rights to new user
                        Dim username_srce = lvi.Text
                        ' All ConfigItem values are walked, and only the items explicitly set for
                        ' the source user are copied. Personal data (e-mail, alias, password) is
                        ' left out, so the copy shares only settings.
                        Dim allCFGitems As Configuration.ConfigItem() = CType([Enum].GetValues(GetType(Configuration.ConfigItem)), Configuration.ConfigItem())
                        For z = 0 To allCFGitems.Length - 1
                            If TempConfig.IsSet(allCFGitems(z), username_srce) Then
                                If Not (allCFGitems(z) = Configuration.ConfigItem.EMail) And Not (allCFGitems(z) = Configuration.ConfigItem.UserAlias) And Not (allCFGitems(z) = Configuration.ConfigItem.Password) Then
                                    TempConfig.AsObject(allCFGitems(z), username) = TempConfig.AsObject(allCFGitems(z), username_srce)
                                End If
                            End If
                        Next z
                    Else
                        ' Copying from a group row just puts the new user in that group; its
                        ' permissions keep following the group defaults.
                        TempConfig.AsInteger(Configuration.ConfigItem.UserGroup, username) = CType(lvi.Tag, Configuration.UserGroup)
                    End If
                End If

                ' Adding the row and selecting it raises the selection handler, which loads the
                ' new user into the editor and re-runs the licence counts.
                lvi = UserList.Items.Add(username)
                SetUserItem(lvi, username)
                lvi.Selected = True
            End If
        End If
    End Sub


End Class
