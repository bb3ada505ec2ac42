<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FFPrepMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form-Designer benötigt diesen Code.
    Private components As System.ComponentModel.IContainer

    Private WithEvents ButtonEigenschaftenExport As System.Windows.Forms.Button
    Private WithEvents ButtonBlattformatExport As System.Windows.Forms.Button
    Private WithEvents btnSpeichernKat As System.Windows.Forms.Button
    Private WithEvents ContextMenuKategorie As System.Windows.Forms.ContextMenu
    Private WithEvents MenuItemBaugruppen As System.Windows.Forms.MenuItem
    Private WithEvents MenuItemBauteile As System.Windows.Forms.MenuItem
    Private WithEvents MenuItemZeichnungen As System.Windows.Forms.MenuItem
    Private WithEvents ContextMenuUserName As System.Windows.Forms.ContextMenu
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents Panel4 As System.Windows.Forms.Panel
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents TextBoxServer As System.Windows.Forms.TextBox
    Private WithEvents ButtonConfigure As System.Windows.Forms.Button
    Private WithEvents ButtonAddToDB As System.Windows.Forms.Button
    Private WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Private WithEvents GroupBoxTasks As System.Windows.Forms.GroupBox
    Private WithEvents GroupBoxExtras As System.Windows.Forms.GroupBox
    Private WithEvents ButtonCreateDelete As System.Windows.Forms.Button
    Private WithEvents ButtonDBWechseln As System.Windows.Forms.Button
    Private WithEvents ButtonSchliessen As System.Windows.Forms.Button
    Private WithEvents ButtonRemoveFromDB As System.Windows.Forms.Button
    Private WithEvents ButtonBlattformate As System.Windows.Forms.Button
    Private WithEvents btnEinlesenKat As System.Windows.Forms.Button
    Private WithEvents ButtonSchriftkopfvorlagen As System.Windows.Forms.Button
    Private WithEvents btnAufbereitung As System.Windows.Forms.Button
    Private WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FFPrepMain))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ButtonCreateDelete = New System.Windows.Forms.Button
        Me.ButtonDBWechseln = New System.Windows.Forms.Button
        Me.ButtonConfigure = New System.Windows.Forms.Button
        Me.TextBoxServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.GroupBoxTasks = New System.Windows.Forms.GroupBox
        Me.ButtonRemoveFromDB = New System.Windows.Forms.Button
        Me.ButtonAddToDB = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.GroupBoxExtras = New System.Windows.Forms.GroupBox
        Me.btnSpeichernKat = New System.Windows.Forms.Button
        Me.ButtonEigenschaftenExport = New System.Windows.Forms.Button
        Me.ButtonBlattformatExport = New System.Windows.Forms.Button
        Me.btnEinlesenKat = New System.Windows.Forms.Button
        Me.ButtonSchriftkopfvorlagen = New System.Windows.Forms.Button
        Me.ButtonBlattformate = New System.Windows.Forms.Button
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnAufbereitung = New System.Windows.Forms.Button
        Me.ButtonSchliessen = New System.Windows.Forms.Button
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ContextMenuKategorie = New System.Windows.Forms.ContextMenu
        Me.MenuItemBaugruppen = New System.Windows.Forms.MenuItem
        Me.MenuItemBauteile = New System.Windows.Forms.MenuItem
        Me.MenuItemZeichnungen = New System.Windows.Forms.MenuItem
        Me.ContextMenuUserName = New System.Windows.Forms.ContextMenu
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBoxTasks.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBoxExtras.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(4)
        Me.Panel1.Size = New System.Drawing.Size(320, 83)
        Me.Panel1.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ButtonCreateDelete)
        Me.GroupBox1.Controls.Add(Me.ButtonDBWechseln)
        Me.GroupBox1.Controls.Add(Me.ButtonConfigure)
        Me.GroupBox1.Controls.Add(Me.TextBoxServer)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 75)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datenbank"
        '
        'ButtonCreateDelete
        '
        Me.ButtonCreateDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreateDelete.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCreateDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCreateDelete.Location = New System.Drawing.Point(8, 44)
        Me.ButtonCreateDelete.Name = "ButtonCreateDelete"
        Me.ButtonCreateDelete.Size = New System.Drawing.Size(144, 23)
        Me.ButtonCreateDelete.TabIndex = 4
        Me.ButtonCreateDelete.Text = "Erstellen/Entfernen"
        '
        'ButtonDBWechseln
        '
        Me.ButtonDBWechseln.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDBWechseln.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonDBWechseln.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDBWechseln.Location = New System.Drawing.Point(240, 16)
        Me.ButtonDBWechseln.Name = "ButtonDBWechseln"
        Me.ButtonDBWechseln.Size = New System.Drawing.Size(64, 23)
        Me.ButtonDBWechseln.TabIndex = 2
        Me.ButtonDBWechseln.Text = "Wechseln"
        '
        'ButtonConfigure
        '
        Me.ButtonConfigure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonConfigure.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonConfigure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonConfigure.Location = New System.Drawing.Point(160, 44)
        Me.ButtonConfigure.Name = "ButtonConfigure"
        Me.ButtonConfigure.Size = New System.Drawing.Size(144, 23)
        Me.ButtonConfigure.TabIndex = 3
        Me.ButtonConfigure.Text = "Konfigurieren"
        '
        'TextBoxServer
        '
        Me.TextBoxServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxServer.Location = New System.Drawing.Point(80, 16)
        Me.TextBoxServer.Name = "TextBoxServer"
        Me.TextBoxServer.ReadOnly = True
        Me.TextBoxServer.Size = New System.Drawing.Size(152, 20)
        Me.TextBoxServer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Servername:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBoxTasks)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(4, 87)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(4)
        Me.Panel2.Size = New System.Drawing.Size(320, 96)
        Me.Panel2.TabIndex = 2
        '
        'GroupBoxTasks
        '
        Me.GroupBoxTasks.Controls.Add(Me.ButtonRemoveFromDB)
        Me.GroupBoxTasks.Controls.Add(Me.ButtonAddToDB)
        Me.GroupBoxTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxTasks.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTasks.Location = New System.Drawing.Point(4, 4)
        Me.GroupBoxTasks.Name = "GroupBoxTasks"
        Me.GroupBoxTasks.Size = New System.Drawing.Size(312, 88)
        Me.GroupBoxTasks.TabIndex = 0
        Me.GroupBoxTasks.TabStop = False
        Me.GroupBoxTasks.Text = "Aufgaben"
        '
        'ButtonRemoveFromDB
        '
        Me.ButtonRemoveFromDB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemoveFromDB.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonRemoveFromDB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonRemoveFromDB.Location = New System.Drawing.Point(8, 56)
        Me.ButtonRemoveFromDB.Name = "ButtonRemoveFromDB"
        Me.ButtonRemoveFromDB.Size = New System.Drawing.Size(296, 23)
        Me.ButtonRemoveFromDB.TabIndex = 4
        Me.ButtonRemoveFromDB.Text = "Dokumente aus der Datenbank entfernen..."
        '
        'ButtonAddToDB
        '
        Me.ButtonAddToDB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddToDB.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonAddToDB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAddToDB.Image = CType(resources.GetObject("ButtonAddToDB.Image"), System.Drawing.Image)
        Me.ButtonAddToDB.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonAddToDB.Location = New System.Drawing.Point(8, 24)
        Me.ButtonAddToDB.Name = "ButtonAddToDB"
        Me.ButtonAddToDB.Size = New System.Drawing.Size(296, 23)
        Me.ButtonAddToDB.TabIndex = 3
        Me.ButtonAddToDB.Text = "Dokumente zur Datenbank hinzufügen..."
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.GroupBoxExtras)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(4, 183)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(4)
        Me.Panel3.Size = New System.Drawing.Size(320, 125)
        Me.Panel3.TabIndex = 3
        '
        'GroupBoxExtras
        '
        Me.GroupBoxExtras.Controls.Add(Me.btnSpeichernKat)
        Me.GroupBoxExtras.Controls.Add(Me.ButtonEigenschaftenExport)
        Me.GroupBoxExtras.Controls.Add(Me.ButtonBlattformatExport)
        Me.GroupBoxExtras.Controls.Add(Me.btnEinlesenKat)
        Me.GroupBoxExtras.Controls.Add(Me.ButtonSchriftkopfvorlagen)
        Me.GroupBoxExtras.Controls.Add(Me.ButtonBlattformate)
        Me.GroupBoxExtras.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxExtras.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxExtras.Location = New System.Drawing.Point(4, 4)
        Me.GroupBoxExtras.Name = "GroupBoxExtras"
        Me.GroupBoxExtras.Size = New System.Drawing.Size(312, 117)
        Me.GroupBoxExtras.TabIndex = 0
        Me.GroupBoxExtras.TabStop = False
        Me.GroupBoxExtras.Text = "Sonder-Aufgaben (Administrator)"
        '
        'btnSpeichernKat
        '
        Me.btnSpeichernKat.Location = New System.Drawing.Point(160, 84)
        Me.btnSpeichernKat.Name = "btnSpeichernKat"
        Me.btnSpeichernKat.Size = New System.Drawing.Size(144, 23)
        Me.btnSpeichernKat.TabIndex = 10
        Me.btnSpeichernKat.Text = "Kategorisierung Export"
        Me.btnSpeichernKat.UseVisualStyleBackColor = True
        '
        'ButtonEigenschaftenExport
        '
        Me.ButtonEigenschaftenExport.Location = New System.Drawing.Point(160, 55)
        Me.ButtonEigenschaftenExport.Name = "ButtonEigenschaftenExport"
        Me.ButtonEigenschaftenExport.Size = New System.Drawing.Size(144, 23)
        Me.ButtonEigenschaftenExport.TabIndex = 9
        Me.ButtonEigenschaftenExport.Text = "Eigenchaften Export"
        Me.ButtonEigenschaftenExport.UseVisualStyleBackColor = True
        '
        'ButtonBlattformatExport
        '
        Me.ButtonBlattformatExport.Location = New System.Drawing.Point(160, 26)
        Me.ButtonBlattformatExport.Name = "ButtonBlattformatExport"
        Me.ButtonBlattformatExport.Size = New System.Drawing.Size(144, 23)
        Me.ButtonBlattformatExport.TabIndex = 8
        Me.ButtonBlattformatExport.Text = "Blattformat Export"
        Me.ButtonBlattformatExport.UseVisualStyleBackColor = True
        '
        'btnEinlesenKat
        '
        Me.btnEinlesenKat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEinlesenKat.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnEinlesenKat.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEinlesenKat.Location = New System.Drawing.Point(8, 84)
        Me.btnEinlesenKat.Name = "btnEinlesenKat"
        Me.btnEinlesenKat.Size = New System.Drawing.Size(144, 23)
        Me.btnEinlesenKat.TabIndex = 6
        Me.btnEinlesenKat.Text = "Kategorisierung einlesen..."
        '
        'ButtonSchriftkopfvorlagen
        '
        Me.ButtonSchriftkopfvorlagen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSchriftkopfvorlagen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSchriftkopfvorlagen.Location = New System.Drawing.Point(8, 55)
        Me.ButtonSchriftkopfvorlagen.Name = "ButtonSchriftkopfvorlagen"
        Me.ButtonSchriftkopfvorlagen.Size = New System.Drawing.Size(144, 23)
        Me.ButtonSchriftkopfvorlagen.TabIndex = 5
        Me.ButtonSchriftkopfvorlagen.Text = "Eigenschaften einlesen..."
        '
        'ButtonBlattformate
        '
        Me.ButtonBlattformate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBlattformate.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonBlattformate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonBlattformate.Location = New System.Drawing.Point(8, 26)
        Me.ButtonBlattformate.Name = "ButtonBlattformate"
        Me.ButtonBlattformate.Size = New System.Drawing.Size(144, 23)
        Me.ButtonBlattformate.TabIndex = 4
        Me.ButtonBlattformate.Text = "Blattformate einlesen..."
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnAufbereitung)
        Me.Panel4.Controls.Add(Me.ButtonSchliessen)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(4, 308)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(320, 32)
        Me.Panel4.TabIndex = 4
        '
        'btnAufbereitung
        '
        Me.btnAufbereitung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAufbereitung.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAufbereitung.Location = New System.Drawing.Point(12, 5)
        Me.btnAufbereitung.Name = "btnAufbereitung"
        Me.btnAufbereitung.Size = New System.Drawing.Size(144, 23)
        Me.btnAufbereitung.TabIndex = 1
        Me.btnAufbereitung.Text = "&Aufbereitung"
        Me.btnAufbereitung.Visible = False
        '
        'ButtonSchliessen
        '
        Me.ButtonSchliessen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSchliessen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSchliessen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSchliessen.Location = New System.Drawing.Point(236, 4)
        Me.ButtonSchliessen.Name = "ButtonSchliessen"
        Me.ButtonSchliessen.Size = New System.Drawing.Size(80, 23)
        Me.ButtonSchliessen.TabIndex = 0
        Me.ButtonSchliessen.Text = "Schließen"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.DereferenceLinks = False
        '
        'ContextMenuKategorie
        '
        Me.ContextMenuKategorie.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemBaugruppen, Me.MenuItemBauteile, Me.MenuItemZeichnungen})
        '
        'MenuItemBaugruppen
        '
        Me.MenuItemBaugruppen.DefaultItem = True
        Me.MenuItemBaugruppen.Index = 0
        Me.MenuItemBaugruppen.Text = "Baugruppen"
        '
        'MenuItemBauteile
        '
        Me.MenuItemBauteile.Index = 1
        Me.MenuItemBauteile.Text = "Bauteile"
        '
        'MenuItemZeichnungen
        '
        Me.MenuItemZeichnungen.Index = 2
        Me.MenuItemZeichnungen.Text = "Zeichnungen"
        '
        'FFPrepMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonSchliessen
        Me.ClientSize = New System.Drawing.Size(328, 343)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FFPrepMain"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.Text = "FFPrep"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.GroupBoxTasks.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GroupBoxExtras.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
