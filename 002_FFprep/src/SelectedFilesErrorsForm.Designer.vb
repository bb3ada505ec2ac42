<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectedFilesErrorsForm
    Inherits FFprep.SelectedFilesForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Protected WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Protected WithEvents Button2 As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectedFilesErrorsForm))
    Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
    Me.Button2 = New System.Windows.Forms.Button
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'ListView1
    '
    Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
    Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable
    Me.ListView1.Size = New System.Drawing.Size(640, 318)
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.Button2)
    Me.Panel1.Size = New System.Drawing.Size(640, 32)
    Me.Panel1.Controls.SetChildIndex(Me.Button2, 0)
    Me.Panel1.Controls.SetChildIndex(Me.Button1, 0)
    Me.Panel1.Controls.SetChildIndex(Me.Button3, 0)
    '
    'Button3
    '
    Me.Button3.Location = New System.Drawing.Point(708, 8)
    Me.Button3.TabIndex = 5
    '
    'Label1
    '
    Me.Label1.Size = New System.Drawing.Size(640, 32)
    '
    'ColumnHeader2
    '
    Me.ColumnHeader2.Text = "Fehlermeldung"
    '
    'Button2
    '
    Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Button2.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.Button2.Location = New System.Drawing.Point(128, 8)
    Me.Button2.Name = "Button2"
    Me.Button2.Size = New System.Drawing.Size(200, 23)
    Me.Button2.TabIndex = 3
    Me.Button2.Text = "Restliche Dateien erneut hinzufügen"
    '
    'SelectedFilesErrorsForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 398)
    Me.Name = "SelectedFilesErrorsForm"
    Me.Text = "Fehlerprotokoll"
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
