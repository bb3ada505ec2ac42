' Copies the metadata edited in this form back into the shared _FFDocument, and offers buttons
' that prefill those edits from the file name, from a model-to-draft dialog, from the current user
' and time, or from chosen files. The handlers here write only to controls, list items and the
' BenDefChanged flag. OnClosed then moves everything into _FFDocument in one pass, and only when
' the dialog ends with OK. Option Compare Text makes every string "=", "<>" and "<" in this file
' compare by text sort order, without regard to case.
Option Compare Text

Imports TH = Thumbnail

Imports FastFinderCommons
Imports FastFinderCommons.DLM

Partial Friend Class MetadatenForm
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Each field is rebuilt as a new SEPropType that pairs the control's text with the column
  ''' DB.Config maps to that field ID. Closing with any result other than OK leaves _FFDocument
  ''' untouched, which discards all edits and prefills.
  ''' </summary>
  Protected Overrides Sub OnClosed(ByVal e As EventArgs)
    If Me.DialogResult = Windows.Forms.DialogResult.OK Then ' sichern

      ' IDs
      _FFDocument(FieldIDs.num_DokumentenBezeichnung) = New FFDocument.SEPropType(DokuBez.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_DokumentenBezeichnung))
      _FFDocument(FieldIDs.num_ArtikelNummer) = New FFDocument.SEPropType(ANr.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_ArtikelNummer))

      ' Rev
      If RevText.Text <> _FFDocument.RevText Or RevBez.Text <> _FFDocument.RevBez Then
        _FFDocument.RevBez = RevBez.Text
        _FFDocument.RevText = RevText.Text
        ' The revision date and reviser are stamped only when the revision text or designation
        ' actually differs from the stored values. Otherwise the old stamp is kept.
        _FFDocument(FieldIDs.num_DatumDerRevision) = New FFDocument.SEPropType(Now, DB.Config.DokColumnByFieldID(FieldIDs.num_DatumDerRevision))
        _FFDocument.RevisionVon = DB.GlobalDLM.UserName
      End If

      ' Material
      If Material.Text <> _FFDocument.Material Then
        ' As with the revision fields, the value is written only when it differs, again ignoring
        ' case.
        _FFDocument.Material = Material.Text
      End If

      ' Projektkennung
      _FFDocument(FieldIDs.num_Projektname) = New FFDocument.SEPropType(Projekt.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Projektname))

      ' Userdefs
      _FFDocument(FieldIDs.num_Userdef1) = New FFDocument.SEPropType(UserDef1.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef1))
      _FFDocument(FieldIDs.num_Userdef2) = New FFDocument.SEPropType(UserDef2.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef2))
      _FFDocument(FieldIDs.num_Userdef3) = New FFDocument.SEPropType(UserDef3.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef3))
      _FFDocument(FieldIDs.num_Userdef4) = New FFDocument.SEPropType(UserDef4.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef4))
      _FFDocument(FieldIDs.num_Userdef5) = New FFDocument.SEPropType(UserDef5.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef5))
      _FFDocument(FieldIDs.num_Userdef6) = New FFDocument.SEPropType(UserDef6.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef6))
      _FFDocument(FieldIDs.num_Userdef7) = New FFDocument.SEPropType(UserDef7.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef7))
      _FFDocument(FieldIDs.num_Userdef8) = New FFDocument.SEPropType(UserDef8.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef8))
      _FFDocument(FieldIDs.num_Userdef9) = New FFDocument.SEPropType(UserDef9.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef9))
      _FFDocument(FieldIDs.num_Userdef10) = New FFDocument.SEPropType(UserDef10.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Userdef10))

      ' Weitere Informationen
      _FFDocument(FieldIDs.num_Dokumententitel) = New FFDocument.SEPropType(Titel.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Dokumententitel))
      _FFDocument(FieldIDs.num_UrsprungStichwort) = New FFDocument.SEPropType(Thema.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_UrsprungStichwort))
      _FFDocument(FieldIDs.num_Dokumentenverantwortlicher) = New FFDocument.SEPropType(Autor.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Dokumentenverantwortlicher))

      _FFDocument(FieldIDs.num_ReserviertFuer) = New FFDocument.SEPropType(Manager.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_ReserviertFuer))
      _FFDocument(FieldIDs.num_Zweck) = New FFDocument.SEPropType(Firma.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Zweck))
      ' The category goes to the Kategorie field from whichever of the two controls is active.
      If Kategories.Enabled Then
        _FFDocument(FieldIDs.Kategorie) = New FFDocument.SEPropType(Kategories.Text, DB.Config.DokColumnByFieldID(FieldIDs.Kategorie))
      Else
        _FFDocument(FieldIDs.Kategorie) = New FFDocument.SEPropType(KategorieOldStyle.Text, DB.Config.DokColumnByFieldID(FieldIDs.Kategorie))
      End If
      _FFDocument(FieldIDs.num_Stichwoerter) = New FFDocument.SEPropType(Stichwoerter.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Stichwoerter))
      _FFDocument(FieldIDs.num_Kommentare) = New FFDocument.SEPropType(Anmerkungen.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_Kommentare))


      ' The creation date is handed over as the text shown in the form, so the form stores
      ' whatever the user typed or btnErstelltJetztFuellen produced.
      _FFDocument(FieldIDs.num_ErstelltVon) = New FFDocument.SEPropType(ErstelltNameOriginal.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_ErstelltVon))
      _FFDocument(FieldIDs.num_ErstellungsDatum) = New FFDocument.SEPropType(ErstelltDatumOriginal.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_ErstellungsDatum))

      ' Aliase
      _FFDocument(FieldIDs.Dok_alias_A) = New FFDocument.SEPropType(cbAliasA.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_A))
      _FFDocument(FieldIDs.Dok_alias_B) = New FFDocument.SEPropType(cbAliasB.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_B))
      _FFDocument(FieldIDs.Dok_alias_C) = New FFDocument.SEPropType(cbAliasC.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_C))
      _FFDocument(FieldIDs.Dok_alias_D) = New FFDocument.SEPropType(cbAliasD.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_D))
      _FFDocument(FieldIDs.Dok_alias_E) = New FFDocument.SEPropType(cbAliasE.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_E))
      _FFDocument(FieldIDs.Dok_alias_F) = New FFDocument.SEPropType(cbAliasF.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_F))
      _FFDocument(FieldIDs.Dok_alias_G) = New FFDocument.SEPropType(cbAliasG.Text, DB.Config.DokColumnByFieldID(FieldIDs.Dok_alias_G))

      ' A value in the matching tbHW box is kept only while its alias is non-empty, checked
      ' through the alias just stored above. For example, cbAliasA "" and tbHWA "12" store Nothing
      ' for num_HW_A, so the 12 is dropped.
      If _FFDocument(FieldIDs.Dok_alias_A).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_A) = New FFDocument.SEPropType(tbHWA.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_A))
      Else
        _FFDocument(FieldIDs.num_HW_A) = Nothing
      End If
      If _FFDocument(FieldIDs.Dok_alias_B).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_B) = New FFDocument.SEPropType(tbHWB.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_B))
      Else
        _FFDocument(FieldIDs.num_HW_B) = Nothing
      End If
      If _FFDocument(FieldIDs.Dok_alias_C).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_C) = New FFDocument.SEPropType(tbHWC.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_C))
      Else
        _FFDocument(FieldIDs.num_HW_C) = Nothing
      End If

      If _FFDocument(FieldIDs.Dok_alias_D).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_D) = New FFDocument.SEPropType(tbHWD.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_D))
      Else
        _FFDocument(FieldIDs.num_HW_D) = Nothing
      End If
      If _FFDocument(FieldIDs.Dok_alias_E).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_E) = New FFDocument.SEPropType(tbHWE.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_E))
      Else
        _FFDocument(FieldIDs.num_HW_E) = Nothing
      End If
      If _FFDocument(FieldIDs.Dok_alias_F).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_F) = New FFDocument.SEPropType(tbHWF.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_F))
      Else
        _FFDocument(FieldIDs.num_HW_F) = Nothing
      End If
      If _FFDocument(FieldIDs.Dok_alias_G).asString.Length > 0 Then
        _FFDocument(FieldIDs.num_HW_G) = New FFDocument.SEPropType(tbHWG.Text, DB.Config.DokColumnByFieldID(FieldIDs.num_HW_G))
      Else
        _FFDocument(FieldIDs.num_HW_G) = Nothing
      End If

      ' Zusätzliche Dokumente
      Dim ZusDoku As String() = _FFDocument.ZusDoku
      For I As Integer = 0 To ZusDoku.Length - 1
        ZusDoku(I) = Nothing
      Next
      Dim lvi As ListViewItem
      ' Each item's Tag holds its slot index and SubItems(1) its text. A Tag outside the array's
      ' bounds would throw here.
      For Each lvi In lvZusDoku.Items
        ZusDoku(CInt(lvi.Tag)) = lvi.SubItems(1).Text
      Next
      _FFDocument.ZusDoku = ZusDoku

      ' Benutzerdef. Eigenschaften
      If Me.BenDefChanged Then
        Dim NewBD As New ArrayList
        For Each bdlvi As ListViewItem In LVBenDef.Items
          ' The Tags hold the CustomProperty objects themselves, so the new array follows the
          ' list's display order.
          NewBD.Add(DirectCast(bdlvi.Tag, FFDocument.CustomProperty))
        Next
        _FFDocument.BenDef = DirectCast(NewBD.ToArray(GetType(FFDocument.CustomProperty)), FFDocument.CustomProperty())
      End If

    End If
  End Sub

  Private Sub ButtonANrFromFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonANrFromFile.Click
    ANr.Text = _FFDocument.GetFileNameWithoutExtension
  End Sub
  Private Sub ButtonDokuBezFromFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDokuBezFromFile.Click
    DokuBez.Text = GetDokuBezFromFilename()
  End Sub
  ''' <summary>
  ''' ermittelt die Dok-Bez aus dem Dateinamen ohne die angehängte RevBez
  ''' </summary>
  Friend Function GetDokuBezFromFilename() As String
    Try
      Dim res As String
      Dim Filename As String = _FFDocument.GetFileNameWithoutExtension
      Dim Trennzeichen As String = DB.Config.AsString(Configuration.ConfigItem.Trennzeichen, Nothing)
      ' The separator comes from the configuration first, then from the Solid Edge global
      ' parameter, and "-" is used when neither yields one.
      If Trennzeichen.Length = 0 Then
        Try
          Dim tmp As Object = Nothing
          DB.seApp.GetGlobalParameter(SolidEdgeFramework.ApplicationGlobalConstants.seTrennzeichen, tmp)
          If Not tmp Is Nothing Then
            Trennzeichen = CStr(tmp)
          Else
            Trennzeichen = "-"
          End If
        Catch ex As Exception
          Trennzeichen = "-"
        End Try
      End If

      ' jetzt alle möglichen Rev-Zeichen herausfiltern
      If Filename.EndsWith(_FFDocument.RevBez) Then
        If _FFDocument.RevBez.Length > 0 Then
          ' If the file name equals RevBez exactly, the start index is -1 and Substring throws.
          ' The catch below then returns "".
          Dim ch As Char = Filename.Substring(Filename.Length - _FFDocument.RevBez.Length - 1, 1)
          ' These Char-to-String comparisons follow text sort order under Option Compare Text, not
          ' character codes. A separator longer than one character can never equal ch.
          If (ch < "0") Or (ch > "z") Or (ch = Trennzeichen) Then
            res = Filename.Substring(0, Math.Max(0, Filename.Length - 1 - _FFDocument.RevBez.Length))
          Else
            res = Filename
          End If
        Else
          res = Filename
        End If
      Else
        res = Filename
      End If

      Return res
    Catch ex As Exception
      ' Any failure is only logged to debug output, so the button then sets DokuBez to an empty
      ' string.
      Debug.WriteLine(Now & ": " & ex.Message)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Each spec returned on OK is routed by its Kind. Standard and numeric specs are matched against
  ''' the display names DLM.DFN gives the field IDs, case-insensitively, and their values go into
  ''' the controls only. Custom specs update or add list entries, then set BenDefChanged so OnClosed
  ''' rebuilds BenDef.
  ''' </summary>
  Private Sub ButtonModelToDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonModelToDraft.Click
    Dim frm As New ModelToDraftForm
    frm.Document = _FFDocument
    If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
      Dim specs As ArrayList = frm.Results
      For Each spec As ModelToDraftForm.PropertySpec In specs
        Select Case spec.Kind
          Case ModelToDraftForm.SpecKind.standard
            Dim PName, PValue As String
            PValue = spec.Value
            PName = spec.Name
            If PName = DLM.DFN(FieldIDs.num_DokumentenBezeichnung) Then
              DokuBez.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_DokumentenRevision) Then
              ' The document revision name feeds RevBez and the revision index feeds RevText.
              ' Changing either makes OnClosed stamp a new revision date.
              RevBez.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Dokumententitel) Then
              Titel.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_UrsprungStichwort) Then
              Thema.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_ReserviertFuer) Then
              Manager.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Zweck) Then
              Firma.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Kategorie) Then
              ' The category goes to whichever of the two controls is enabled, the same choice
              ' OnClosed makes when reading it back.
              If Kategories.Enabled Then
                Kategories.Text = PValue
              Else
                KategorieOldStyle.Text = PValue
              End If
            ElseIf PName = DLM.DFN(FieldIDs.num_Stichwoerter) Then
              Stichwoerter.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Kommentare) Then
              Anmerkungen.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Projektname) Then
              Projekt.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef1) Then
              UserDef1.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef2) Then
              UserDef2.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef3) Then
              UserDef3.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef4) Then
              UserDef4.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef5) Then
              UserDef5.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef6) Then
              UserDef6.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef7) Then
              UserDef7.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef8) Then
              UserDef8.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef9) Then
              UserDef9.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_Userdef10) Then
              UserDef10.Text = PValue

            ElseIf PName = DLM.DFN(FieldIDs.num_ArtikelNummer) Then
              ANr.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_RevisionsIndex) Then
              RevText.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_DatumDerRevision) Then
              ' The form has no field for the revision date: OnClosed stamps it when the
              ' revision changes.

            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_A) Then
              cbAliasA.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_B) Then
              cbAliasB.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_C) Then
              cbAliasC.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_D) Then
              cbAliasD.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_E) Then
              cbAliasE.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_F) Then
              cbAliasF.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.Dok_alias_G) Then
              cbAliasG.Text = PValue

            Else
              ' An unmatched name aborts the whole loop with an exception. Specs handled before it
              ' stay applied to the controls.
              Throw New NotImplementedException
            End If
          Case ModelToDraftForm.SpecKind.numeric
            Dim PName As String, PValue As String
            PValue = spec.Value
            PName = spec.Name
            If PName = DLM.DFN(FieldIDs.num_HW_A) Then
              tbHWA.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_B) Then
              tbHWB.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_C) Then
              tbHWC.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_D) Then
              tbHWD.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_E) Then
              tbHWE.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_F) Then
              tbHWF.Text = PValue
            ElseIf PName = DLM.DFN(FieldIDs.num_HW_G) Then
              tbHWG.Text = PValue
            Else
              Throw New NotImplementedException
            End If
          Case ModelToDraftForm.SpecKind.custom
            Dim found As Boolean = False
            For Each lvi As ListViewItem In LVBenDef.Items
              ' The first list entry whose property name matches, ignoring case, gets the new
              ' CustomProperty as its Tag and is redrawn. If no entry matches, a new one is added.
              If DirectCast(lvi.Tag, FFDocument.CustomProperty).Name = spec.Custom.Name Then
                lvi.Tag = spec.Custom
                UpdateBenDefItem(lvi)
                found = True
                Exit For
              End If
            Next
            If Not found Then
              AddBenDef(spec.Custom)
            End If
            BenDefChanged = True
        End Select
      Next
    End If
    ' specs ist eine Liste mit PropertySpec (Kind, Name, Value, Custom)
  End Sub
 
  ''' <summary>
  ''' Fills the creation name and date. The name comes from the configured default creator; if that
  ''' is empty, the document's stored responsible person is used, and failing that the current user.
  ''' That stored value is read from _FFDocument, not from the Autor box, so an unsaved edit there
  ''' is ignored.
  ''' </summary>
  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnErstelltJetztFuellen.Click
    ' Erstellt-Name und -Datum füllen
    Dim erstelltName As String = DB.Config.AsString(Configuration.ConfigItem.Default_Ersteller, Nothing)
    If erstelltName.Length = 0 Then
      If _FFDocument(FieldIDs.num_Dokumentenverantwortlicher).isSet Then
        erstelltName = _FFDocument(FieldIDs.num_Dokumentenverantwortlicher).asString
      Else
        erstelltName = DB.GlobalDLM.UserName
      End If
    End If
    ErstelltNameOriginal.Text = erstelltName

    Dim erstelltDatum As Date = Now
    ' The current time is formatted through SEPropType with the creation-date column, so the text
    ' matches how the document renders that field.
    ErstelltDatumOriginal.Text = New FFDocument.SEPropType(erstelltDatum, DB.Config.DokColumnByFieldID(FieldIDs.num_ErstellungsDatum)).asString
  End Sub


  ''' <summary>
  ''' Gives each chosen file the lowest slot from 0 to 99 that no lvZusDoku item's Tag already uses.
  ''' Example: Tags 0, 1 and 3 yield slot 2. Each file rescans the list, so a slot taken by the
  ''' previous file counts as used only once its item appears in lvZusDoku.
  ''' </summary>
  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
    OpenZusDoku.FileName = "*.*"
    If OpenZusDoku.ShowDialog = Windows.Forms.DialogResult.OK Then
      Dim FileName As String
      For Each FileName In OpenZusDoku.FileNames
        Dim freeslot As Integer = -1
        For I As Integer = 0 To 99
          Dim isused As Boolean = False
          For Each lvi As ListViewItem In lvZusDoku.Items
            If lvi.Tag = I Then
              isused = True
              Exit For
            End If
          Next
          If Not isused Then
            freeslot = I
            Exit For
          End If
        Next
        ' When all 100 slots are used, the message appears once for each remaining selected file,
        ' and none of those files is added.
        If freeslot = -1 Then
          MsgBox(DB.trans.late(908, "Die maximale Anzahl an zusätzlichen Dokumenten ist erreicht."), MsgBoxStyle.Exclamation)
        Else
          AddZusDoku(FileName, freeslot)
        End If
      Next
    End If

  End Sub
End Class
