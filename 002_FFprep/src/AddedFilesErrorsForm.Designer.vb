<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddedFilesErrorsForm
   Inherits FFprep.SelectedFilesErrorsForm

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
     If Not (components Is Nothing) Then
      components.Dispose()
     End If
    End If
    MyBase.Dispose(disposing)
   End Sub

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddedFilesErrorsForm))
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Button2
    '
    Me.Button2.Visible = False
    '
    'AddedFilesErrorsForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 398)
    Me.Name = "AddedFilesErrorsForm"
    Me.ShowRetryButton = True
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

   End Sub

End Class
