Option Compare Text
Imports FastFinderCommons.DLM

''' <summary>
''' Classifies Document against a category table (DB.KatAssemb, KatPart or KatDraft): one list per
''' level A to E. A row of the table is an entry of level i when its columns KategorieColumn(0..i)
''' hold numbers and the next deeper column holds -1; its parents are the rows with the same numbers
''' above. OK writes each level's Bezeichnung into the document's level field and the numbers,
''' joined with ".", into KategorisierungsCode; levels left empty are cleared.
''' </summary>
Friend Class KategorisierungForm
    Inherits System.Windows.Forms.Form

    Private Shared ReadOnly Ebenen As FieldIDs() = {FieldIDs.Hauptgruppe_Nummer, FieldIDs.Warengruppe_Nummer,
        FieldIDs.Familie_Nummer, FieldIDs.Bauteil_Nummer, FieldIDs.Variante_Nummer}
    Private Shared ReadOnly EbenenNamen As String() = {"Hauptgruppe", "Warengruppe", "Familie", "Bauteil", "Variante"}

    ''' <summary>A list entry: the level's number in the table and its Bezeichnung.</summary>
    Private Class Eintrag
        Public Nr As Integer
        Public Bezeichnung As String
        Public Overrides Function ToString() As String
            Return Bezeichnung
        End Function
    End Class

    Private ReadOnly Listen(4) As ComboBox
    Private WithEvents ButtonOK As New Button With {.Text = "OK", .Location = New Point(176, 176), .Size = New Size(96, 23)}
    Private WithEvents ButtonCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel,
        .Location = New Point(280, 176), .Size = New Size(96, 23)}

    Friend Property KatTable As DataTable
    Friend Property Document As FFDocument

    Friend Sub New()
        Text = DB.trans.late(690, "Kategorisierung")
        ClientSize = New Size(384, 208)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        For i As Integer = 0 To 4
            Controls.Add(New Label With {.Text = KategorieLetter(CType(i, Kategorie)) & " " & EbenenNamen(i) & ":",
                                         .Location = New Point(8, 12 + 32 * i), .Size = New Size(112, 20)})
            Listen(i) = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(120, 8 + 32 * i),
                                           .Size = New Size(256, 21), .Tag = i}
            AddHandler Listen(i).SelectedIndexChanged, AddressOf Liste_SelectedIndexChanged
            Controls.Add(Listen(i))
        Next
        Controls.AddRange(New Control() {ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
    End Sub

    Private Function Nr(ByVal row As DataRow, ByVal ebene As Integer) As Integer
        Return CInt(row(KategorieColumn(CType(ebene, Kategorie))))
    End Function

    ''' <summary>Fills level ebene with the entries below the ones chosen above; an empty first line
    ''' leaves the level unset. Deeper levels are emptied.</summary>
    Private Sub Fuellen(ByVal ebene As Integer)
        For i As Integer = ebene To 4
            Listen(i).Items.Clear()
        Next
        If ebene > 4 OrElse KatTable Is Nothing Then Return
        If ebene > 0 AndAlso Not TypeOf Listen(ebene - 1).SelectedItem Is Eintrag Then Return
        Listen(ebene).Items.Add("")
        For Each row As DataRow In KatTable.Rows
            If Nr(row, ebene) = -1 OrElse (ebene < 4 AndAlso Nr(row, ebene + 1) <> -1) Then Continue For
            Dim passt As Boolean = True
            For j As Integer = 0 To ebene - 1
                If Nr(row, j) <> DirectCast(Listen(j).SelectedItem, Eintrag).Nr Then passt = False : Exit For
            Next
            If passt Then Listen(ebene).Items.Add(New Eintrag With {.Nr = Nr(row, ebene), .Bezeichnung = row("Bezeichnung").ToString})
        Next
    End Sub

    Private Sub Liste_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Fuellen(CInt(DirectCast(sender, ComboBox).Tag) + 1)
    End Sub

    ''' <summary>The document's current classification is preselected as far as the table has it.</summary>
    Private Sub KategorisierungForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Fuellen(0)
        For i As Integer = 0 To 4
            Dim wert As String = Document.FieldBySynID(Ebenen(i)).asString
            If wert.Length = 0 Then Exit For
            Dim gefunden As Boolean = False
            For Each item As Object In Listen(i).Items
                If TypeOf item Is Eintrag AndAlso DirectCast(item, Eintrag).Bezeichnung = wert Then
                    Listen(i).SelectedItem = item
                    gefunden = True
                    Exit For
                End If
            Next
            If Not gefunden Then Exit For
        Next
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        Dim code As New List(Of String)
        For i As Integer = 0 To 4
            Dim ein As Eintrag = TryCast(Listen(i).SelectedItem, Eintrag)
            If ein Is Nothing Then
                Document(Ebenen(i)) = Nothing
            Else
                Document(Ebenen(i)) = New FFDocument.SEPropType(ein.Bezeichnung, DB.Config.DokColumnByFieldID(Ebenen(i)))
                code.Add(CStr(ein.Nr))
            End If
        Next
        If code.Count = 0 Then
            Document(FieldIDs.KategorisierungsCode) = Nothing
        Else
            Document(FieldIDs.KategorisierungsCode) = New FFDocument.SEPropType(String.Join(".", code),
                DB.Config.DokColumnByFieldID(FieldIDs.KategorisierungsCode))
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
