' Event handlers and helpers for a settings window. Most of them read and write the TempConfig
' object, whose change events switch on the OK button and record which users need a database
' update. When a mapped property changes, the new name is copied into the matching column entry of
' every loaded user's ModifiedColumns list. Other handlers pick a licence file and three folder
' paths, open the file-name setup dialogs, and issue GRANT statements through _dlm for every role
' and table. Texts come from trans.late, with the German string as the fallback.
Imports System.IO
Imports FastFinderCommons
Imports FastFinderCommons.Configuration

Partial Public Class ConfigForm
    Inherits System.Windows.Forms.Form

#Region "Lokale Variablen"
    'Language for this window (is tricky to realize, since languagefile for this window may not exist as configuration!)
#End Region

#Region "Subs"

    ''' <summary>
    ''' Does nothing when no user is selected. Only the first selected item is handled.
    ''' </summary>
    Private Sub BtnEntfernen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEntfernen.Click
        If UserList.SelectedItems.Count > 0 Then

            Dim LI As ListViewItem = UserList.SelectedItems(0)

            ' Only users whose Tag is -1 can be removed here. For any other Tag value the click
            ' has no effect.
            If CType(LI.Tag, Integer) = -1 Then
                ' added in this session => can be dropped completely
                Dim res As MsgBoxResult
                res = MsgBox(String.Format(trans.late(549, "Benutzer '{0}' unwiederruflich löschen?"), LI.Text), MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo, trans.late(550, "Bestätigen"))
                If res = MsgBoxResult.Yes Then
                    ' Walks every value of the ConfigItem enum and clears each one this user has
                    ' set. After this, no per-user value for the name is left in TempConfig.
                    Dim ConfigItems As ConfigItem() = CType([Enum].GetValues(GetType(ConfigItem)), ConfigItem())
                    For idx As Integer = 0 To ConfigItems.Length - 1
                        If TempConfig.IsSet(ConfigItems(idx), LI.Text) Then
                            TempConfig.Unset(ConfigItems(idx), LI.Text)
                        End If
                    Next
                    ' The list entry is removed only after the user confirms and all of the user's
                    ' settings are cleared.
                    UserList.Items.Remove(LI)
                End If

            End If

        End If


    End Sub
    ''' <summary>
    ''' Any change to TempConfig enables OK, including changes made by the handlers in this window.
    ''' </summary>
    Private Sub TempConfig_ValueChanged(ByVal Sender As ConfigClass, ByVal which As ConfigItem) Handles TempConfig.ValueChanged
        BtnOK.Enabled = True
    End Sub
    ''' <summary>
    ''' Two tables map the changed item: property items to a column group ID, and custom name or
    ''' code items to a single field ID. Any other item leaves both IDs at their default and changes
    ''' no columns.
    ''' </summary>
    Private Sub TempConfig_ValueChangedEx(ByVal Sender As ConfigClass, ByVal which As ConfigItem, ByVal UserName As String, ByVal NewValue As Object) Handles TempConfig.ValueChangedEx
        ' A user whose group was set or removed gets the database user and role update on OK; the
        ' column renaming below does not depend on this.
        If which = ConfigItem.UserGroup Then
            If Not UpdateDatabaseUsers.Contains(UserName) Then
                UpdateDatabaseUsers.Add(UserName)
            End If
        End If

        Dim GroupID, FieldID As DLM.FieldIDs
        Dim CC As ColumnConfig
        Dim BasicConfig As String
        If which = ConfigItem.SEPropertyFiName Then
            GroupID = DLM.FieldIDs.fiNameGroup
        ElseIf which = ConfigItem.SEPropertyFiDescription Then
            GroupID = DLM.FieldIDs.fiDescriptionGroup
        ElseIf which = ConfigItem.SEPropertyFiSheet Then
            GroupID = DLM.FieldIDs.fiSheetGroup
        ElseIf which = ConfigItem.SEPropertyFiPartsCount Then
            GroupID = DLM.FieldIDs.fiPartsCountGroup
        ElseIf which = ConfigItem.SEPropertyFiState Then
            GroupID = DLM.FieldIDs.fiStateGroup
        ElseIf which = ConfigItem.SEPropertyFiMapping Then
            GroupID = DLM.FieldIDs.fiMappingGroup
        ElseIf which = ConfigItem.SEPropertyFiPartCode Then
            GroupID = DLM.FieldIDs.fiPartCodeGroup
        ElseIf which = ConfigItem.SEPropertyFiRawmaterial Then
            GroupID = DLM.FieldIDs.fiDensityGroup
        ElseIf which = ConfigItem.SEPropertyFiDrawing Then
            GroupID = DLM.FieldIDs.fiDocumentDownload
        ElseIf which = ConfigItem.ConstructionUsage Then
            GroupID = DLM.FieldIDs.ConstructionUsage
        ElseIf which = ConfigItem.SECustomFiName1 Then
            FieldID = DLM.FieldIDs.fiCustomName1
        ElseIf which = ConfigItem.SECustomFiCode1 Then
            FieldID = DLM.FieldIDs.fiCustomCode1
        ElseIf which = ConfigItem.SECustomFiName2 Then
            FieldID = DLM.FieldIDs.fiCustomName2
        ElseIf which = ConfigItem.SECustomFiCode2 Then
            FieldID = DLM.FieldIDs.fiCustomCode2
        ElseIf which = ConfigItem.SECustomFiName3 Then
            FieldID = DLM.FieldIDs.fiCustomName3
        ElseIf which = ConfigItem.SECustomFiCode3 Then
            FieldID = DLM.FieldIDs.fiCustomCode3
        ElseIf which = ConfigItem.SECustomFiName4 Then
            FieldID = DLM.FieldIDs.fiCustomName4
        ElseIf which = ConfigItem.SECustomFiCode4 Then
            FieldID = DLM.FieldIDs.fiCustomCode4
        ElseIf which = ConfigItem.SECustomFiName5 Then
            FieldID = DLM.FieldIDs.fiCustomName5
        ElseIf which = ConfigItem.SECustomFiCode5 Then
            FieldID = DLM.FieldIDs.fiCustomCode5
        End If
        ' Both IDs start at their enum default, Nothing, so this test passes only when one of the
        ' branches above set an ID.
        If GroupID <> Nothing Or FieldID <> Nothing Then
            Dim colConfig() As ColumnConfig
            ' Users with an empty name are skipped. Every other loaded user's ModifiedColumns
            ' array is searched separately.
            For Each user As String In TempConfig.LoadedUsers
                If user.Length > 0 Then
                    colConfig = CType(TempConfig.AsObject(ConfigItem.ModifiedColumns, user), ColumnConfig())
                    For i As Integer = 0 To colConfig.Length - 1
                        CC = colConfig(i)
                        ' The group test runs before the field test. When only FieldID was set,
                        ' GroupID is still the enum default, and this comparison uses that
                        ' default.
                        If CC.DBFieldID = GroupID Then
                            ' retrieval of the friendlyname translation with this language 
                            If NewValue IsNot Nothing AndAlso CType(NewValue, String).Length > 0 Then
                                ' A non-empty new value becomes the display name directly. An
                                ' empty or Nothing value instead restores the translated default
                                ' name for the group.
                                CC.UserFriendlyName = CType(NewValue, String)
                            Else
                                ' get configured language
                                BasicConfig = trans.Language
                                ' set translationclass to this user language
                                trans.Language = TempConfig.AsString(ConfigItem.Language, user)
                                ' The ID that DLM.tID returns for the group is the translation
                                ' key. "can not happen" is only the fallback text passed to
                                ' trans.late.
                                Dim ID As Integer = DLM.tID(GroupID)
                                CC.UserFriendlyName = trans.late(ID, "can not happen")
                                ' get translationclass back to previous language
                                trans.Language = BasicConfig
                            End If
                            ' CC is assigned back into the array element so the changed copy is
                            ' what gets stored.
                            colConfig(i) = CC

                            ' The write of ModifiedColumns is bracketed by
                            ' disableConfigChangedEvent and enableConfigChangedEvent. The two
                            ' calls must stay paired so the event is switched on again after every
                            ' write.
                            TempConfig.disableConfigChangedEvent()
                            TempConfig.AsObject(ConfigItem.ModifiedColumns, user) = colConfig
                            TempConfig.enableConfigChangedEvent()

                            ' Only the first matching column of each user is updated.
                            Exit For
                        ElseIf CC.DBFieldID = FieldID Then
                            If NewValue IsNot Nothing AndAlso CType(NewValue, String).Length > 0 Then
                                CC.UserFriendlyName = CType(NewValue, String)
                                ' For custom fields the new value sets both the display name and
                                ' the property ID.
                                CC.SEProperty.ID = CType(NewValue, String)
                            Else
                                ' An empty new value makes both fall back to the item's value read
                                ' with Nothing as the user name.
                                CC.UserFriendlyName = TempConfig.AsString(which, Nothing)
                                CC.SEProperty.ID = TempConfig.AsString(which, Nothing)
                            End If
                            colConfig(i) = CC

                            TempConfig.disableConfigChangedEvent()
                            TempConfig.AsObject(ConfigItem.ModifiedColumns, user) = colConfig
                            TempConfig.enableConfigChangedEvent()

                            Exit For
                        End If
                    Next
                End If
            Next
        End If
    End Sub


    Private Sub BtnLizenzpfad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLizenzpfad.Click
        Dim Successfull As Boolean = False
        Dim ofd As New OpenFileDialog
        With ofd
            .Reset()
            .Filter = trans.late(60, "Lizenz") & " (*.xml;*.lic)" & "|" & "*.xml;*.lic"
            ' The dialog starts at the folder shown in the text box, with FFlic.xml as the
            ' suggested file name.
            .FileName = TBLizenzpfad.Text & "\FFlic.xml"
            .Multiselect = False
            .Title = trans.late(1112, "Bitte die Lizenzdatei auswählen")
            If .ShowDialog() = DialogResult.OK Then
                Try
                    ' A file that cannot be loaded throws an exception. The catch below handles it
                    ' the same way as an invalid licence.
                    Dim NewLic As New Licence(.FileName)
                    Successfull = Not NewLic.isInValid
                    If Successfull Then
                        Dim XmlData As String = NewLic.GetXMLRepresentation()
                        ' The licence's XML text, not its path, is stored under the Licence item
                        ' with no user. The text box then shows only the folder of the chosen
                        ' file.
                        TempConfig.AsObject(ConfigItem.Licence, Nothing) = XmlData
                        TBLizenzpfad.Text = Path.GetDirectoryName(ofd.FileName)
                        BtnOK.Enabled = True
                    Else
                        TBLizenzpfad.Text = trans.late(20, "Keine Lizenz")
                    End If
                Catch Ex As Exception
                    TBLizenzpfad.Text = trans.late(20, "Keine Lizenz")
                    Successfull = False
                End Try
            Else
                ' Cancelling the dialog also shows the no-licence text, but the stored licence is
                ' left as it was.
                TBLizenzpfad.Text = trans.late(20, "Keine Lizenz")
                Successfull = False
            End If
        End With
    End Sub

    Private Sub ShowPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowPassword.CheckedChanged
        ' Ticking the check box shows the SMTP password in clear text. Clearing it masks the
        ' password again.
        smtpPasswort.UseSystemPasswordChar = Not ShowPassword.Checked
    End Sub

    Private Sub BtnSondertabelle1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnST1.Click
        ' The folder browser opens at the path already in the text box, or at
        ' TempConfig.firstWatchFolder when the box is empty. The text box changes only when the
        ' user confirms with OK.
        If tbST1Path.Text.Length > 0 Then
            FolderBrowserDialog.SelectedPath = tbST1Path.Text
        Else
            FolderBrowserDialog.SelectedPath = TempConfig.firstWatchFolder
        End If
        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            Me.tbST1Path.Text = FolderBrowserDialog.SelectedPath

        End If
    End Sub
    Private Sub BtnSondertabelle2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnST2.Click
        ' Same pattern as the first special-table button, for the second path box.
        If tbST2Path.Text.Length > 0 Then
            FolderBrowserDialog.SelectedPath = tbST2Path.Text
        Else
            FolderBrowserDialog.SelectedPath = TempConfig.firstWatchFolder
        End If
        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            Me.tbST2Path.Text = FolderBrowserDialog.SelectedPath

        End If
    End Sub
    Private Sub BtnSondertabelle3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnST3.Click
        ' Same pattern as the first special-table button, for the third path box.
        If tbST3Path.Text.Length > 0 Then
            FolderBrowserDialog.SelectedPath = tbST3Path.Text
        Else
            FolderBrowserDialog.SelectedPath = TempConfig.firstWatchFolder
        End If
        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            Me.tbST3Path.Text = FolderBrowserDialog.SelectedPath

        End If
    End Sub

    ''' <summary>
    ''' Calls CreateRole for every combination of a role in DLM.Roles and a table in DLM.Tables. For
    ''' example, 3 roles and 14 tables give 42 calls.
    ''' </summary>
    Private Sub CreateRoles()

        For Each RoleName As String In DLM.Roles
            For Each TS As DLM.TableSpec In DLM.Tables.Values
                CreateRole(TS, RoleName)
            Next
        Next

    End Sub
    ''' <summary>
    ''' SELECT is always granted first. Further rights depend on which entry of DLM.Tables the table
    ''' name matches. For example, DLM_SldEdgeViewers gets only SELECT and UPDATE on Tables(0),
    ''' while other roles also get INSERT and DELETE there. Tables 7, 8 and 9 stop after SELECT. Any
    ''' table not listed gets ALL.
    ''' </summary>
    Private Sub CreateRole(ByVal TS As FastFinderCommons.DLM.TableSpec, ByVal RoleName As String)
        Grant("SELECT", TS.Name, RoleName)
        Select Case TS.Name
            Case DLM.Tables(13).Name
                Grant("UPDATE", TS.Name, RoleName)
            Case DLM.Tables(0).Name
                If Not RoleName = "DLM_SldEdgeViewers" Then
                    Grant("INSERT", TS.Name, RoleName)
                    Grant("DELETE", TS.Name, RoleName)
                End If
                Grant("UPDATE", TS.Name, RoleName)
            Case DLM.Tables(1).Name, DLM.Tables(4).Name, DLM.Tables(2).Name, DLM.Tables(3).Name
                If Not RoleName = "DLM_SldEdgeViewers" Then
                    Grant("INSERT", TS.Name, RoleName)
                    Grant("DELETE", TS.Name, RoleName)
                    Grant("UPDATE", TS.Name, RoleName)
                End If
            Case DLM.Tables(6).Name
                Grant("INSERT", TS.Name, RoleName)
                Grant("UPDATE", TS.Name, RoleName)
                Grant("DELETE", TS.Name, RoleName)
            Case DLM.Tables(9).Name, DLM.Tables(7).Name, DLM.Tables(8).Name
                Return
            Case DLM.Tables(10).Name
                Grant("UPDATE", TS.Name, RoleName)
                Grant("DELETE", TS.Name, RoleName)
                Grant("INSERT", TS.Name, RoleName)
            Case Else
                Grant("ALL", TS.Name, RoleName)
        End Select
    End Sub
    Private Sub Grant(ByVal PRIVILEGE_TYPE As String, ByVal Table As String, ByVal RoleName As String)
        ' The statement is built by string concatenation. For example, Grant("UPDATE", "T", "R")
        ' runs "GRANT UPDATE ON T TO R".
        _dlm.SQLExecute("GRANT " & PRIVILEGE_TYPE & " ON " & Table & " TO " & RoleName, 1, "DLM_SE", Nothing)
    End Sub

#End Region

    Private Sub rbLfdNr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLfdNr.Click
        ' The file-name settings are read from TempConfig with TypeValue set to 0 and handed to
        ' the setup dialog. After OK, the dialog's settings are assigned only to the local
        ' variable Temp.
        Dim Ass As New DNbyLfdeNrSetup(TempConfig, _dlm, Nothing)
        Dim Temp As New DateinamenAssiConfigClass()
        Temp.GetFromConfig(TempConfig)
        Temp.TypeValue = 0
        Ass.DateinamenAssiConfig = Temp
        If Ass.ShowDialog() = DialogResult.OK Then
            Temp = Ass.DateinamenAssiConfig
        End If
    End Sub

    Private Sub rbProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbProperties.Click
        Dim Ass As New DNbyPropertiesSetup(TempConfig, _dlm, Nothing)
        Dim Temp As New DateinamenAssiConfigClass()
        Temp.GetFromConfig(TempConfig)
        ' Same as the handler above, but with TypeValue 3. On OK, the running-number group boxes
        ' are refreshed as well.
        Temp.TypeValue = 3
        Ass.DateinamenAssiConfig = Temp
        If Ass.ShowDialog() = DialogResult.OK Then
            Temp = Ass.DateinamenAssiConfig
            ZeigeLfdNr()
        End If
    End Sub

    Private Sub ZeigeLfdNr()
        ' Both group boxes are hidden unless KI_DruckMitKriterium is 3 and DocMgmtAdapter is on.
        ' In that case ProEdition decides which of the two boxes is shown, so at most one is ever
        ' visible.
        If TempConfig.AsInteger(ConfigItem.KI_DruckMitKriterium, Nothing) = 3 Then
            If TempConfig.AsBoolean(ConfigItem.DocMgmtAdapter, Nothing) Then
                If TempConfig.AsBoolean(ConfigItem.ProEdition, Nothing) Then
                    gpLfdNrnProErweiterung.Visible = False
                    gpLfdNrnUeberAlles.Visible = True
                Else
                    gpLfdNrnProErweiterung.Visible = True
                    gpLfdNrnUeberAlles.Visible = False
                End If
            Else
                gpLfdNrnProErweiterung.Visible = False
                gpLfdNrnUeberAlles.Visible = False
            End If
        Else
            gpLfdNrnProErweiterung.Visible = False
            gpLfdNrnUeberAlles.Visible = False
        End If
    End Sub
End Class
