Option Compare Text
''' <summary>
''' File name and template of a new part made in the active assembly (in place): the name as when a
''' ".par" is reserved, in the assembly's folder.
''' </summary>
Friend Class CreateInPlacePartForm
    Inherits CopyFilenameForm

    Friend WithEvents LabelTemplate As New Label With {.Location = New Point(8, 252), .Size = New Size(488, 20), .Text = "Vorlage:"}
    Friend WithEvents tbTemplate As New TextBox With {.Location = New Point(8, 272), .Size = New Size(488, 20)}
    Friend WithEvents ButtonTemplate As New Button With {.Location = New Point(502, 270), .Size = New Size(120, 23), .Text = "Vorlage..."}

    Friend Sub New()
        Controls.AddRange(New Control() {LabelTemplate, tbTemplate, ButtonTemplate})
        MarkAsInWorkIsVisible = False
        Text = DB.trans.late(1093, "Neues Teil in der Baugruppe")
    End Sub

    ''' <summary>Template of the new part; a pattern like "folder\*.*" only sets the folder to choose from.</summary>
    Friend Property Template As String
        Get
            Return tbTemplate.Text
        End Get
        Set(ByVal value As String)
            tbTemplate.Text = value
        End Set
    End Property

    ''' <summary>Daten is the assembly the part is made in.</summary>
    Friend Overrides WriteOnly Property Daten() As FFDocument
        Set(ByVal Value As FFDocument)
            DialogResult = Windows.Forms.DialogResult.OK
            Extension = ".par"
            ' Without the file-name assistant only the extension is left, as for a new document "neu.par".
            If tbFilename.Text = ".par" Then tbFilename.Text = "neu.par"
            If Value.isSaved Then
                OriginalFolder = Value.getPath
                myPathAndName = Value.getPath & "\" & tbFilename.Text
            End If
        End Set
    End Property

    Private Sub ButtonTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonTemplate.Click
        Using dlg As New OpenFileDialog With {.InitialDirectory = IO.Path.GetDirectoryName(Template),
                                              .Filter = DB.trans.late(975, "Volumenkörper - Dateien (*.par)|*.par|") & DB.trans.late(976, "Blechteil - Dateien (*.psm)|*.psm")}
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Template = dlg.FileName
        End Using
    End Sub
End Class
