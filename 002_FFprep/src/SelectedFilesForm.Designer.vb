<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectedFilesForm
  Inherits System.Windows.Forms.Form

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

  Protected WithEvents ListView1 As System.Windows.Forms.ListView
  Protected WithEvents Panel1 As System.Windows.Forms.Panel
  Protected WithEvents Button1 As System.Windows.Forms.Button
  Protected WithEvents Button3 As System.Windows.Forms.Button
  Protected WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
  Protected WithEvents Label1 As System.Windows.Forms.Label

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.ListView1 = New System.Windows.Forms.ListView
    Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.Button3 = New System.Windows.Forms.Button
    Me.Button1 = New System.Windows.Forms.Button
    Me.Label1 = New System.Windows.Forms.Label
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'ListView1
    '
    Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
    Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ListView1.FullRowSelect = True
    Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
    Me.ListView1.Location = New System.Drawing.Point(8, 40)
    Me.ListView1.Name = "ListView1"
    Me.ListView1.Size = New System.Drawing.Size(490, 318)
    Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
    Me.ListView1.TabIndex = 0
    Me.ListView1.UseCompatibleStateImageBehavior = False
    Me.ListView1.View = System.Windows.Forms.View.Details
    '
    'ColumnHeader1
    '
    Me.ColumnHeader1.Text = "Datei"
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.Button3)
    Me.Panel1.Controls.Add(Me.Button1)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(8, 358)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(490, 32)
    Me.Panel1.TabIndex = 1
    '
    'Button3
    '
    Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Button3.Location = New System.Drawing.Point(408, 8)
    Me.Button3.Name = "Button3"
    Me.Button3.Size = New System.Drawing.Size(80, 23)
    Me.Button3.TabIndex = 2
    Me.Button3.Text = "Schließen"
    '
    'Button1
    '
    Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Button1.Location = New System.Drawing.Point(0, 8)
    Me.Button1.Name = "Button1"
    Me.Button1.Size = New System.Drawing.Size(120, 23)
    Me.Button1.TabIndex = 0
    Me.Button1.Text = "Auswahl verwerfen"
    '
    'Label1
    '
    Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
    Me.Label1.Location = New System.Drawing.Point(8, 8)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(490, 32)
    Me.Label1.TabIndex = 2
    Me.Label1.Text = "Alle Dateien ohne Pfadangabe befinden sich im Ordner {0} ."
    '
    'SelectedFilesForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.Button3
    Me.ClientSize = New System.Drawing.Size(506, 398)
    Me.Controls.Add(Me.ListView1)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.Label1)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "SelectedFilesForm"
    Me.Padding = New System.Windows.Forms.Padding(8)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Ausgewählte Dateien"
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
