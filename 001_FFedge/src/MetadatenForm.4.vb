' Backs the metadata dialog's lists of attached documents and custom properties, and fills the
' seven alias boxes from the categorization table. Custom-property editing is modal. Selecting a
' row calls ShowCustomProperty, which stores that property in the commit button's Tag. With no
' selection, the Tag is cleared for adding a new one. bBenDefCommit_Click reads the Tag to decide
' between update and add. getAliase resolves the document's five category levels to table numbers
' and then reads the description columns of the matching row. Button4_Click uses it after a
' confirmation, and BtnKategorisieren_Click uses it after categorizing when all alias boxes are
' empty.
Option Compare Text

Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM

Partial Friend Class MetadatenForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True whenever a custom property is removed or committed.
    ''' </summary>
    Private BenDefChanged As Boolean

    ''' <summary>
    ''' Adds an attached-document row: the label is only the file name, column 1 holds the full path
    ''' that BtnOeffnen_Click opens, and Tag keeps the caller's number.
    ''' </summary>
    Private Function AddZusDoku(ByVal Name As String, ByVal Number As Integer) As ListViewItem
        Dim LVI As ListViewItem = lvZusDoku.Items.Add(IO.Path.GetFileName(Name))
        With LVI
            .SubItems.Add(Name)
            .Tag = Number
        End With
        Return LVI
    End Function

    ''' <summary>
    ''' The ListViewItem's Tag holds the CustomProperty object itself, so later edits change that
    ''' object and the row is found again by reference.
    ''' </summary>
    Private Sub AddBenDef(ByVal Prop As FFDocument.CustomProperty)
        Dim LVI As ListViewItem = LVBenDef.Items.Add(Prop.Name)
        LVI.Tag = Prop
        UpdateBenDefItem(LVI)
    End Sub
    ''' <summary>
    ''' Rebuilds the value and type columns from the property behind the row, then writes the name
    ''' as the label, so a renamed or retyped property shows its current state.
    ''' </summary>
    Private Sub UpdateBenDefItem(ByVal LVI As ListViewItem)
        Dim Prop As FFDocument.CustomProperty = LVI.Tag
        LVI.SubItems.Clear()
        LVI.SubItems.Add(Prop.ValueAsString)
        LVI.SubItems.Add(Prop.TypeAsString)
        LVI.Text = Prop.Name
    End Sub

    Private Sub BtnEntfernen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEntfernen.Click
        ' The prompt shows how many rows are selected; DefaultButton2 makes "No" the default, so
        ' pressing Enter keeps the documents.
        If MsgBox(String.Format(trans.late(909, "Ausgewählte {0} Dokumente wirklich entfernen?"), lvZusDoku.SelectedItems.Count) _
            , MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, trans.late(911, "Wirklich entfernen?")) = MsgBoxResult.Yes Then
            For Each LVI As ListViewItem In lvZusDoku.SelectedItems
                lvZusDoku.Items.Remove(LVI)
            Next
        End If
    End Sub

    Private Sub lvZusDoku_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvZusDoku.SelectedIndexChanged
        ' Removing and opening both work on the selection, so both buttons are enabled exactly
        ' when at least one row is selected.
        BtnEntfernen.Enabled = lvZusDoku.SelectedItems.Count > 0
        BtnOeffnen.Enabled = BtnEntfernen.Enabled
    End Sub

    Private Sub BtnOeffnen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOeffnen.Click
        For Each LVI As ListViewItem In lvZusDoku.SelectedItems
            Try
                ' Each selected row is handled separately: a missing file or a failed start only
                ' produces a message for that file, and the loop goes on with the next row.
                If IO.File.Exists(LVI.SubItems(1).Text) Then
                    Process.Start("""" & LVI.SubItems(1).Text & """")
                Else
                    MsgBox(String.Format(trans.late(910, "Die Datei '{0}' existiert nicht mehr."), LVI.SubItems(1).Text), MsgBoxStyle.Information, trans.late(912, "Datei existiert nicht"))
                End If
            Catch ex As Exception
                MsgBox(String.Format(trans.late(913, "Fehler beim Öffnen von '{0}' . ") & ex.Message & ".", LVI.SubItems(1).Text), MsgBoxStyle.Information, trans.late(914, "Fehler beim Öffnen"))
            End Try
        Next
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' getAliase shows its own message or returns Nothing when nothing can be taken over; then
        ' the boxes are left as they are.
        Dim Aliase As String() = getAliase(_FFDocument)
        If Not Aliase Is Nothing Then
            If MsgBox(trans.late(916, "Die ausgewählten Bezeichnungen werden mit den für die Dokument-Kategorisierung definierten Bezeichnungen überschrieben. Wollen Sie fortfahren?"), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
                ' Indexes 0 to 6 are read, so the Hauptwert enum that sizes the returned array
                ' needs at least seven members.
                cbAliasA.Text = Aliase(0)
                cbAliasB.Text = Aliase(1)
                cbAliasC.Text = Aliase(2)
                cbAliasD.Text = Aliase(3)
                cbAliasE.Text = Aliase(4)
                cbAliasF.Text = Aliase(5)
                cbAliasG.Text = Aliase(6)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Search the known values of FF-translatable catfields for values for catfields. 
    ''' </summary>
    ''' <returns>1 string for each hauptwert, with string.empty, altBezeichnung if found. Null in failure case.</returns>
    Private Function getAliase(ByVal FFDoc As FFDocument) As String()
        ' Returns Nothing when no data is available or the document kind has no categorization
        ' table.
        If Not DB.isDataAvailable Then Return Nothing
        Dim KT As DataTable
        Select Case DB.getKatTypeFromDocumentTypeConstants(FFDoc.SEDocument.Type)
            Case KatType.Bauteil
                KT = DB.KatPart
            Case KatType.Baugruppe
                KT = DB.KatAssemb
            Case KatType.Zeichnung
                KT = DB.KatDraft
            Case Else
                Return Nothing
        End Select

        ' v collects the table number resolved for each of the five levels (main group, product
        ' group, family, part, variant); -1 means not resolved, which also matches rows that leave
        ' that level empty.
        Dim v As Integer() = {-1, -1, -1, -1, -1}
        Dim DC As String() = {FastFinderCommons.DLM.DFN(FieldIDs.Hauptgruppe_Nummer), FastFinderCommons.DLM.DFN(FieldIDs.Warengruppe_Nummer), FastFinderCommons.DLM.DFN(FieldIDs.Familie_Nummer), FastFinderCommons.DLM.DFN(FieldIDs.Bauteil_Nummer), FastFinderCommons.DLM.DFN(FieldIDs.Variante_Nummer)}
        Dim FailedField As Integer = -1
        For i As Integer = 0 To v.Length - 1
            Dim Value As String = ""
            Dim DLField As String = DC(i)
            Dim DLFieldAlt As String
            ' DLFieldAlt is the next deeper level's column; requiring it to be -1 picks the row
            ' that describes level i itself rather than one of its children. The variant level has
            ' no deeper column.
            If i = 4 Then
                DLFieldAlt = Nothing
            Else
                DLFieldAlt = DC(i + 1)
            End If
            Select Case i
                Case 0
                    Value = FFDoc.FieldBySynID(FieldIDs.Hauptgruppe_Nummer).asString
                Case 1
                    Value = FFDoc.FieldBySynID(FieldIDs.Warengruppe_Nummer).asString
                Case 2
                    Value = FFDoc.FieldBySynID(FieldIDs.Familie_Nummer).asString
                Case 3
                    Value = FFDoc.FieldBySynID(FieldIDs.Bauteil_Nummer).asString
                Case 4
                    Value = FFDoc.FieldBySynID(FieldIDs.Variante_Nummer).asString
            End Select
            If Value.Length > 0 Then
                v(i) = -1
                For Each Row As DataRow In KT.Rows()
                    Dim ok As Boolean = True
                    For j As Integer = 0 To i - 1
                        ' A candidate row must carry the numbers already resolved for all higher
                        ' levels, so equal descriptions under different parents are told apart.
                        If Row(DC(j)) <> v(j) Then
                            ok = False
                            Exit For
                        End If
                    Next
                    ' Example: main group "Motors" matches the row with product group -1 and
                    ' description "Motors", giving v(0)=3; then "Electric" is searched only among
                    ' rows with main group 3 and family -1. With Option Compare Text, this
                    ' description match ignores case.
                    If ok AndAlso (DLFieldAlt Is Nothing OrElse Row(DLFieldAlt) = -1) AndAlso Row("Bezeichnung") = Value Then
                        v(i) = Row(DLField)
                        Exit For
                    End If
                Next
                If v(i) = -1 Then
                    FailedField = i
                    Exit For
                End If
            Else
                ' The first empty level ends the walk, so deeper levels stay -1 and the final
                ' lookup finds the row of the last resolved level.
                Exit For
            End If
        Next
        If Not FailedField = -1 Then
            ' Letters of the five levels, indexed like v, so FailedField names the level whose
            ' description was not found.
            Dim names As String() = {FastFinderCommons.DLM.KategorieLetter(Kategorie.Hauptgruppe), _
                                     FastFinderCommons.DLM.KategorieLetter(Kategorie.Warengruppe), _
                                     FastFinderCommons.DLM.KategorieLetter(Kategorie.Familie), _
                                     FastFinderCommons.DLM.KategorieLetter(Kategorie.Bauteil), _
                                     FastFinderCommons.DLM.KategorieLetter(Kategorie.Variante)}
            MsgBox(String.Format(trans.late(915, "Der in Kategorie {0} eingetragene Wert konnte in der Kategorisierungs-Tabelle nicht gefunden werden. Eine Übernahme der Bezeichnungen ist nicht möglich. Kategorisieren Sie dieses Dokument zuerst erneut."), names(FailedField)), MsgBoxStyle.Exclamation)
            Return Nothing
        End If

        ' The array has one entry per Hauptwert member. Entries stay Nothing if no row matches all
        ' five numbers.
        Dim LastField As Integer = [Enum].GetValues(GetType(Hauptwert)).Length - 1
        Dim ret(LastField) As String
        For Each Row As DataRow In KT.Rows()
            Dim ok As Boolean = True
            ' Matching all five columns, including the -1 ones, selects exactly the row for the
            ' deepest resolved level.
            For j As Integer = 0 To v.Length - 1
                If Row(DC(j)) <> v(j) Then
                    ok = False
                    Exit For
                End If
            Next
            If ok Then
                For i As Integer = 0 To ret.Length - 1
                    Dim hw As Hauptwert = DirectCast([Enum].GetValues(GetType(Hauptwert)).GetValue(i), Hauptwert)
                    ' Empty database cells become "" so the alias boxes receive text rather than
                    ' DBNull.
                    If Row(HauptwertDescrColumn(hw)) Is System.DBNull.Value Then
                        ret(i) = ""
                    Else
                        ret(i) = Row(HauptwertDescrColumn(hw))
                    End If
                Next
                Exit For
            End If
        Next
        Return ret
    End Function

    Private Sub LVBenDef_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVBenDef.SelectedIndexChanged
        ' Only the first selected row is shown, because the loop returns at once. With no
        ' selection, the editor switches to adding a new property.
        For Each LVI As ListViewItem In LVBenDef.SelectedItems
            Dim Prop As FFDocument.CustomProperty = LVI.Tag
            ShowCustomProperty(Prop)
            Return
        Next
        OfferNewCustomProperty()
    End Sub
    Private Sub ShowCustomProperty(ByVal cp As FFDocument.CustomProperty)
        Me.ShowBenDefType(cp.Type)
        tbBenDefName.Text = cp.Name
        ' The combo's Tag keeps the name of the shown property.
        cbBenDefValue.Tag = cp.Name
        cbBenDefValue.Text = cp.ValueAsString
        bBenDefRemove.Enabled = True
        bBenDefCommit.Text = trans.late(917, "Ändern")
        bBenDefCommit.Tag = cp
    End Sub
    Private Sub OfferNewCustomProperty()
        ' Type code 30 is preselected for a new property.
        Me.ShowBenDefType(30)
        tbBenDefName.Text = ""
        cbBenDefValue.Text = ""
        OfferAddCustomProperty()
    End Sub
    Private Sub OfferAddCustomProperty()
        bBenDefRemove.Enabled = False
        bBenDefCommit.Text = trans.late(335, "Hinzufügen")
        bBenDefCommit.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Combo entry pairing a display name (returned by ToString) with the numeric type code that
    ''' bBenDefCommit_Click reads back.
    ''' </summary>
    Private Class BenDefTypeItem
        Private _name As String
        Private _value As Integer
        Public Sub New(ByVal name As String, ByVal v As Integer)
            _name = name
            _value = v
        End Sub
        Public Overrides Function ToString() As String
            Return _name
        End Function
        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Refills the type combo from CustomProperty.KnownTypes. A code not among the known types gets
    ''' an extra "Unknown (code)" entry, so any property's current type can still be shown and kept.
    ''' </summary>
    Private Sub ShowBenDefType(ByVal t As Integer)
        Dim types As Hashtable = FFDocument.CustomProperty.KnownTypes()
        Dim idx As Integer = -1
        cbBenDefType.Items.Clear()
        For Each k As Integer In types.Keys
            Dim i As Integer = cbBenDefType.Items.Add(New BenDefTypeItem(types(k), k))
            If k = t Then
                idx = i
            End If
        Next
        If idx = -1 Then
            idx = cbBenDefType.Items.Add(New BenDefTypeItem(String.Format(trans.late(918, "Unbekannt ({0})"), t), t))
        End If
        cbBenDefType.SelectedIndex = idx
    End Sub

    Private Sub bBenDefRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bBenDefRemove.Click
        ' The selection is copied first because removing items changes LVBenDef.SelectedItems
        ' during the loop.
        Dim items As New ArrayList(LVBenDef.SelectedItems)
        Dim idx As Integer = -1
        For Each LVI As ListViewItem In items
            idx = LVI.Index
            LVI.Remove()
        Next

        ' Reselects the row now at the last removed index, or the nearest one above it. Example:
        ' removing index 2 of three rows leaves two, so index 1 is selected. With no selection or
        ' an empty list, idx ends at -1 and nothing is selected.
        While idx <> -1
            If idx < LVBenDef.Items.Count Then
                LVBenDef.Items(idx).Selected = True
                Exit While
            Else
                idx -= 1
            End If
        End While
        BenDefChanged = True
    End Sub


    Private Sub bBenDefCommit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bBenDefCommit.Click
        Dim Prop As FFDocument.CustomProperty = bBenDefCommit.Tag
        ' A Nothing Tag means the editor is in add mode (see OfferAddCustomProperty).
        Dim NewItem = Prop Is Nothing
        Dim OldType As Integer
        Dim NewType As Integer = DirectCast(cbBenDefType.SelectedItem, BenDefTypeItem).Value
        If NewItem Then
            'first, the name must be valid and not used.
            For Each LVI As ListViewItem In LVBenDef.Items
                Dim bd As FFDocument.CustomProperty = LVI.Tag
                ' String.Equals is ordinal and case-sensitive; it is not affected by Option
                ' Compare Text. This check and the empty-name check run only when adding.
                If bd.Name.Equals(tbBenDefName.Text) Then
                    MessageBox.Show(trans.late(919, "Eine Eigenschaft mit diesem Namen existiert bereits. Geben Sie einen anderen Namen ein."), trans.late(15, "Fehler"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    tbBenDefName.Focus()
                    Return
                End If
            Next
            If tbBenDefName.Text.Length = 0 Then
                MessageBox.Show(trans.late(920, "Geben Sie einen Namen für die neue Eigenschaft ein."), trans.late(15, "Fehler"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                tbBenDefName.Focus()
                Return
            End If
            ' OldType is only used to restore the type after a failed value conversion; a new
            ' property is discarded in that case anyway.
            OldType = 1
            Prop = New FFDocument.CustomProperty(tbBenDefName.Text, Nothing, NewType)
        Else
            OldType = Prop.Type
            ' The type is changed before the value is assigned, so ValueAsString parses the text
            ' under the new type. On failure, the catch block restores the old type.
            Prop.Type = NewType
        End If

        Try
            Prop.ValueAsString = cbBenDefValue.Text
        Catch ex As Exception
            MessageBox.Show(ex.Message, trans.late(15, "Fehler"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Prop.Type = OldType
            cbBenDefValue.Focus()
            Exit Sub
        End Try

        If NewItem Then
            AddBenDef(Prop)
        Else
            ' The rename is applied only after the value was accepted, then the row holding this
            ' same object is refreshed.
            Prop.Name = tbBenDefName.Text
            For Each LVI As ListViewItem In LVBenDef.Items
                If LVI.Tag Is Prop Then
                    UpdateBenDefItem(LVI)
                End If
            Next
        End If
        BenDefChanged = True
    End Sub

    Private Sub tbBenDefName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbBenDefName.TextChanged
    End Sub

    Private Sub BtnKategorisieren_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnKategorisieren.Click
        Dim KatForm As New KategorisierungForm()
        ' The table given to the categorization dialog follows the document kind, like in
        ' getAliase; other kinds cannot be categorized.
        Select Case DB.getKatTypeFromDocumentTypeConstants(_FFDocument.SEDocument.Type)
            Case KatType.Baugruppe
                KatForm.KatTable = DB.KatAssemb
            Case KatType.Bauteil
                KatForm.KatTable = DB.KatPart
            Case KatType.Zeichnung
                KatForm.KatTable = DB.KatDraft
            Case Else
                MsgBox(trans.late(921, "Dokumente diesen Typs werden nicht kategorisiert."), MsgBoxStyle.Information)
                KatForm.Dispose()
                Exit Sub
        End Select
        KatForm.Document = _FFDocument
        KatForm.ShowDialog()
        KatForm.Dispose()
        ' The summed text lengths are zero only when all seven alias boxes are empty, so existing
        ' aliases are never overwritten here, unlike in Button4_Click.
        If cbAliasA.Text.Length + cbAliasB.Text.Length + cbAliasC.Text.Length + cbAliasD.Text.Length + cbAliasE.Text.Length + cbAliasF.Text.Length + cbAliasG.Text.Length = 0 AndAlso _FFDocument.FieldBySynID(FieldIDs.KategorisierungsCode).isSet Then
            Dim Aliase As String() = getAliase(_FFDocument)
            If Not Aliase Is Nothing Then
                cbAliasA.Text = Aliase(0)
                cbAliasB.Text = Aliase(1)
                cbAliasC.Text = Aliase(2)
                cbAliasD.Text = Aliase(3)
                cbAliasE.Text = Aliase(4)
                cbAliasF.Text = Aliase(5)
                cbAliasG.Text = Aliase(6)
            End If
        End If
    End Sub

#Region " Windows Form Designer generated code "
    Private WithEvents bBenDefCommit As System.Windows.Forms.Button
    Private WithEvents cbBenDefType As System.Windows.Forms.ComboBox
    Private WithEvents tbBenDefName As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Combo for the property value; its Tag holds the name of the property being shown.
    ''' </summary>
    Private WithEvents cbBenDefValue As FastFinderCommons.AutoCompleteCombobox
    Private WithEvents LVBenDef As System.Windows.Forms.ListView
    Private WithEvents lvZusDoku As System.Windows.Forms.ListView
#End Region
End Class
