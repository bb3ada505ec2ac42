Option Compare Text
''' <summary>
''' Dateiname und Vorlage eines neuen Teils, das in der aktiven Baugruppe (in place) entsteht: der
''' Name wie beim Reservieren eines ".par", im Ordner der Baugruppe.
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

    ''' <summary>Vorlage des neuen Teils; ein Muster wie "Ordner\*.*" gibt nur den Ordner zur Auswahl vor.</summary>
    Friend Property Template As String
        Get
            Return tbTemplate.Text
        End Get
        Set(ByVal value As String)
            tbTemplate.Text = value
        End Set
    End Property

    ''' <summary>Daten ist die Baugruppe, in der das Teil entsteht.</summary>
    Friend Overrides WriteOnly Property Daten() As FFDocument
        Set(ByVal Value As FFDocument)
            DialogResult = Windows.Forms.DialogResult.OK
            Extension = ".par"
            ' Ohne Dateinamen-Assistent bleibt nur die Erweiterung: wie bei einem neuen Dokument "neu.par".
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
