Partial Class CreateDatabaseForm
  Inherits FFprep.WizardForm

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateDatabaseForm))
    Me.PageDBFile = New System.Windows.Forms.TabPage
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.ButtonSelectFolder = New System.Windows.Forms.Button
    Me.TextBoxDBFolder = New System.Windows.Forms.TextBox
    Me.PageProgress = New System.Windows.Forms.TabPage
    Me.LabelStep3 = New System.Windows.Forms.Label
    Me.PictureBox3 = New System.Windows.Forms.PictureBox
    Me.LabelStep2 = New System.Windows.Forms.Label
    Me.PictureBox2 = New System.Windows.Forms.PictureBox
    Me.LabelStep1 = New System.Windows.Forms.Label
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.PageSuccess = New System.Windows.Forms.TabPage
    Me.TextBox1 = New System.Windows.Forms.TextBox
    Me.PanelPages.SuspendLayout()
    Me.Panel5.SuspendLayout()
    Me.PagesControl.SuspendLayout()
    Me.PageDBFile.SuspendLayout()
    Me.PageProgress.SuspendLayout()
    CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PageSuccess.SuspendLayout()
    Me.SuspendLayout()
    '
    'PanelPages
    '
    Me.PanelPages.Size = New System.Drawing.Size(506, 272)
    '
    'Panel5
    '
    Me.Panel5.Size = New System.Drawing.Size(506, 332)
    '
    'PagesControl
    '
    Me.PagesControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.PagesControl.Controls.Add(Me.PageDBFile)
    Me.PagesControl.Controls.Add(Me.PageProgress)
    Me.PagesControl.Controls.Add(Me.PageSuccess)
    Me.PagesControl.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PagesControl.Size = New System.Drawing.Size(506, 272)
    '
    'PanelHeader
    '
    Me.PanelHeader.Size = New System.Drawing.Size(506, 60)
    '
    'PageDBFile
    '
    Me.PageDBFile.Controls.Add(Me.Label2)
    Me.PageDBFile.Controls.Add(Me.Label1)
    Me.PageDBFile.Controls.Add(Me.ButtonSelectFolder)
    Me.PageDBFile.Controls.Add(Me.TextBoxDBFolder)
    Me.PageDBFile.Location = New System.Drawing.Point(4, 22)
    Me.PageDBFile.Name = "PageDBFile"
    Me.PageDBFile.Size = New System.Drawing.Size(498, 246)
    Me.PageDBFile.TabIndex = 0
    Me.PageDBFile.Text = "TabPage1"
    Me.PageDBFile.ToolTipText = "Wo soll die Datenbank gespeichert werden?"
    '
    'Label2
    '
    Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Label2.Location = New System.Drawing.Point(24, 88)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(410, 48)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Label2"
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(24, 24)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(376, 16)
    Me.Label1.TabIndex = 2
    Me.Label1.Text = "Speicherort für die Datenbank:"
    '
    'ButtonSelectFolder
    '
    Me.ButtonSelectFolder.Location = New System.Drawing.Point(422, 48)
    Me.ButtonSelectFolder.Name = "ButtonSelectFolder"
    Me.ButtonSelectFolder.Size = New System.Drawing.Size(75, 20)
    Me.ButtonSelectFolder.TabIndex = 1
    Me.ButtonSelectFolder.Text = "..."
    '
    'TextBoxDBFolder
    '
    Me.TextBoxDBFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.Client
    Me.TextBoxDBFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDBFolder.Location = New System.Drawing.Point(24, 48)
    Me.TextBoxDBFolder.Name = "TextBoxDBFolder"
    Me.TextBoxDBFolder.ReadOnly = True
    Me.TextBoxDBFolder.Size = New System.Drawing.Size(392, 20)
    Me.TextBoxDBFolder.TabIndex = 0
    Me.TextBoxDBFolder.Text = "TextBoxDBFolder"
    '
    'PageProgress
    '
    Me.PageProgress.Controls.Add(Me.LabelStep3)
    Me.PageProgress.Controls.Add(Me.PictureBox3)
    Me.PageProgress.Controls.Add(Me.LabelStep2)
    Me.PageProgress.Controls.Add(Me.PictureBox2)
    Me.PageProgress.Controls.Add(Me.LabelStep1)
    Me.PageProgress.Controls.Add(Me.PictureBox1)
    Me.PageProgress.Location = New System.Drawing.Point(4, 22)
    Me.PageProgress.Name = "PageProgress"
    Me.PageProgress.Size = New System.Drawing.Size(542, 246)
    Me.PageProgress.TabIndex = 1
    Me.PageProgress.Text = "Fortschritt"
    Me.PageProgress.ToolTipText = "Die Datenbank wird erstellt. Dieser Vorgang kann einige Zeit in Anspruch nehmen. " & _
        "Bitte warten Sie..."
    '
    'LabelStep3
    '
    Me.LabelStep3.Location = New System.Drawing.Point(56, 88)
    Me.LabelStep3.Name = "LabelStep3"
    Me.LabelStep3.Size = New System.Drawing.Size(264, 16)
    Me.LabelStep3.TabIndex = 5
    Me.LabelStep3.Text = "Berechtigungsgruppen definieren"
    Me.LabelStep3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'PictureBox3
    '
    Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
    Me.PictureBox3.Location = New System.Drawing.Point(24, 88)
    Me.PictureBox3.Name = "PictureBox3"
    Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
    Me.PictureBox3.TabIndex = 4
    Me.PictureBox3.TabStop = False
    '
    'LabelStep2
    '
    Me.LabelStep2.Location = New System.Drawing.Point(56, 56)
    Me.LabelStep2.Name = "LabelStep2"
    Me.LabelStep2.Size = New System.Drawing.Size(264, 16)
    Me.LabelStep2.TabIndex = 3
    Me.LabelStep2.Text = "Tabellen erstellen"
    Me.LabelStep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'PictureBox2
    '
    Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
    Me.PictureBox2.Location = New System.Drawing.Point(24, 56)
    Me.PictureBox2.Name = "PictureBox2"
    Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
    Me.PictureBox2.TabIndex = 2
    Me.PictureBox2.TabStop = False
    '
    'LabelStep1
    '
    Me.LabelStep1.Location = New System.Drawing.Point(56, 24)
    Me.LabelStep1.Name = "LabelStep1"
    Me.LabelStep1.Size = New System.Drawing.Size(264, 16)
    Me.LabelStep1.TabIndex = 1
    Me.LabelStep1.Text = "Datenbank anlegen"
    Me.LabelStep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'PictureBox1
    '
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(24, 24)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
    Me.PictureBox1.TabIndex = 0
    Me.PictureBox1.TabStop = False
    '
    'PageSuccess
    '
    Me.PageSuccess.Controls.Add(Me.TextBox1)
    Me.PageSuccess.Location = New System.Drawing.Point(4, 22)
    Me.PageSuccess.Name = "PageSuccess"
    Me.PageSuccess.Size = New System.Drawing.Size(542, 246)
    Me.PageSuccess.TabIndex = 2
    Me.PageSuccess.Text = "TabPage1"
    Me.PageSuccess.ToolTipText = "Die Datenbank wurde erfolgreich erstellt."
    '
    'TextBox1
    '
    Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox1.Location = New System.Drawing.Point(8, 8)
    Me.TextBox1.Multiline = True
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.ReadOnly = True
    Me.TextBox1.Size = New System.Drawing.Size(488, 152)
    Me.TextBox1.TabIndex = 0
    '
    'CreateDatabaseForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(506, 372)
    Me.FirstPage = Me.PageDBFile
    Me.LastPage = Me.PageSuccess
    Me.Name = "CreateDatabaseForm"
    Me.Text = "Datenbank erstellen"
    Me.PanelPages.ResumeLayout(False)
    Me.Panel5.ResumeLayout(False)
    Me.PagesControl.ResumeLayout(False)
    Me.PageDBFile.ResumeLayout(False)
    Me.PageDBFile.PerformLayout()
    Me.PageProgress.ResumeLayout(False)
    CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PageSuccess.ResumeLayout(False)
    Me.PageSuccess.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Private WithEvents PageDBFile As System.Windows.Forms.TabPage
  Private WithEvents TextBoxDBFolder As System.Windows.Forms.TextBox
  Private WithEvents ButtonSelectFolder As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Private WithEvents PageProgress As System.Windows.Forms.TabPage
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents PageSuccess As System.Windows.Forms.TabPage
  Private WithEvents TextBox1 As System.Windows.Forms.TextBox
  Private WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Private WithEvents PictureBox2 As System.Windows.Forms.PictureBox
  Private WithEvents PictureBox3 As System.Windows.Forms.PictureBox
  Private WithEvents LabelStep1 As System.Windows.Forms.Label
  Private WithEvents LabelStep2 As System.Windows.Forms.Label
  Private WithEvents LabelStep3 As System.Windows.Forms.Label
End Class
