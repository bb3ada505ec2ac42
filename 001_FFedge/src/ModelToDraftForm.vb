Imports FastFinderCommons.DLM

''' <summary>
''' Lists the filled-in properties of the draft's first model; the checked ones come back in Results
''' for the metadata form to take over.
''' </summary>
Friend Class ModelToDraftForm
    Inherits System.Windows.Forms.Form

    Friend Enum SpecKind
        standard
        numeric
        custom
    End Enum

    ''' <summary>Name is the DFN name of the field (standard, numeric) or the custom property's name.</summary>
    Friend Class PropertySpec
        Public Kind As SpecKind
        Public Name As String
        Public Value As String
        Public Custom As FFDocument.CustomProperty
    End Class

    ''' <summary>The fields the metadata form takes over, in its order.</summary>
    Private Shared ReadOnly StandardFelder As FieldIDs() = {
        FieldIDs.num_DokumentenBezeichnung, FieldIDs.num_DokumentenRevision, FieldIDs.num_Dokumententitel,
        FieldIDs.num_UrsprungStichwort, FieldIDs.num_ReserviertFuer, FieldIDs.num_Zweck, FieldIDs.Kategorie,
        FieldIDs.num_Stichwoerter, FieldIDs.num_Kommentare, FieldIDs.num_Projektname,
        FieldIDs.num_Userdef1, FieldIDs.num_Userdef2, FieldIDs.num_Userdef3, FieldIDs.num_Userdef4, FieldIDs.num_Userdef5,
        FieldIDs.num_Userdef6, FieldIDs.num_Userdef7, FieldIDs.num_Userdef8, FieldIDs.num_Userdef9, FieldIDs.num_Userdef10,
        FieldIDs.num_ArtikelNummer, FieldIDs.num_RevisionsIndex, FieldIDs.num_DatumDerRevision,
        FieldIDs.Dok_alias_A, FieldIDs.Dok_alias_B, FieldIDs.Dok_alias_C, FieldIDs.Dok_alias_D,
        FieldIDs.Dok_alias_E, FieldIDs.Dok_alias_F, FieldIDs.Dok_alias_G}
    Private Shared ReadOnly NumerischeFelder As FieldIDs() = {
        FieldIDs.num_HW_A, FieldIDs.num_HW_B, FieldIDs.num_HW_C, FieldIDs.num_HW_D,
        FieldIDs.num_HW_E, FieldIDs.num_HW_F, FieldIDs.num_HW_G}

    Private WithEvents Liste As New ListView With {.CheckBoxes = True, .View = View.Details, .FullRowSelect = True,
        .Location = New Point(8, 8), .Size = New Size(464, 300), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Private WithEvents ButtonOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK,
        .Location = New Point(272, 318), .Size = New Size(96, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Private WithEvents ButtonCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel,
        .Location = New Point(376, 318), .Size = New Size(96, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    ''' <summary>The draft; its first model gives the values.</summary>
    Friend Property Document As FFDocument

    ''' <summary>
    ''' Only the two buttons close the dialog: ButtonOK and ButtonCancel carry DialogResult OK and
    ''' Cancel and no click handler, and AcceptButton and CancelButton bind them to Enter and Esc.
    ''' After OK the caller reads Results.
    ''' </summary>
    Friend Sub New()
        Text = "Eigenschaften aus dem Modell übernehmen"
        ClientSize = New Size(480, 349)
        Liste.Columns.Add("Eigenschaft", 200)
        Liste.Columns.Add("Wert", 240)
        Controls.AddRange(New Control() {Liste, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>Only properties with a value are offered, all checked.</summary>
    Private Sub ModelToDraftForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' With no Document or no first model the load stops here, so the list stays empty and
        ' Results gives an empty ArrayList.
        Dim model As SolidEdgeFramework.SolidEdgeDocument = If(Document Is Nothing, Nothing, Document.FirstModel)
        If model Is Nothing Then Return
        ' The model is wrapped in an FFDocument so its fields and custom properties are read the
        ' same way as the draft's own.
        Dim FFModel As New FFDocument(model)
        For Each fid As FieldIDs In StandardFelder
            ' Name gets the DFN name so the metadata form can find the field again, while the list
            ' shows the configured caption from UserFriendlyName. Custom properties below use
            ' their own name for both.
            Anbieten(SpecKind.standard, DFN(fid), FFModel(fid).asString, DB.Config.UserFriendlyName(fid), Nothing)
        Next
        For Each fid As FieldIDs In NumerischeFelder
            Anbieten(SpecKind.numeric, DFN(fid), FFModel(fid).asString, DB.Config.UserFriendlyName(fid), Nothing)
        Next
        For Each cp As FFDocument.CustomProperty In FFModel.BenDef
            Anbieten(SpecKind.custom, cp.Name, cp.ValueAsString, cp.Name, cp)
        Next
    End Sub

    ''' <summary>
    ''' Each offered property gets a checked row showing anzeige and value. The PropertySpec in the
    ''' row's Tag is what Results hands back, so the displayed text plays no part in taking a value
    ''' over.
    ''' </summary>
    Private Sub Anbieten(ByVal kind As SpecKind, ByVal name As String, ByVal value As String, ByVal anzeige As String, ByVal cp As FFDocument.CustomProperty)
        ' Empty values are never offered. For example, a Userdef3 holding "" on the model gets no
        ' row, so it can never overwrite the draft's value.
        If String.IsNullOrEmpty(value) Then Return
        Dim lvi As ListViewItem = Liste.Items.Add(anzeige)
        lvi.SubItems.Add(value)
        lvi.Checked = True
        lvi.Tag = New PropertySpec With {.Kind = kind, .Name = name, .Value = value, .Custom = cp}
    End Sub

    ''' <summary>The checked PropertySpec entries.</summary>
    Friend ReadOnly Property Results As ArrayList
        Get
            ' The list is built anew on each read from the current check marks. It keeps the
            ' list's order: standard fields, then numeric fields, then custom properties.
            Dim res As New ArrayList
            For Each lvi As ListViewItem In Liste.Items
                If lvi.Checked Then res.Add(lvi.Tag)
            Next
            Return res
        End Get
    End Property
End Class
