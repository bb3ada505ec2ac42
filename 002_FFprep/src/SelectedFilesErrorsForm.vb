''' <summary>
''' Shows files that failed processing next to their error messages, reusing the inherited list,
''' icons and remove handling. Execute relabels the controls, fills the list and blocks in
''' ShowDialog. On OK it returns the file names still listed for another attempt. Otherwise it
''' writes the remaining FileError objects back into ErrorFiles and returns Nothing.
''' </summary>
Public Class SelectedFilesErrorsForm
  Inherits SelectedFilesForm


  Public Overridable Overloads Function Execute(ByVal ErrorFiles As ArrayList, ByVal BasePath As String, ByVal trans As FastFinderCommons.Configuration.TranslationClass) As ArrayList
    ColumnHeader2.Text = trans.late(638, "Fehlermeldung")
    Button2.Text = trans.late(639, "Restliche Dateien erneut hinzufügen")
    Text = trans.late(640, "Fehlerprotokoll")
    Button1.Enabled = False

    If BasePath.Length = 0 Then
      Label1.Visible = False
    Else
      ' BasePath is passed as format argument 0 into the label's existing text.
      Label1.Text = String.Format(Label1.Text, BasePath)
    End If
    ' A trailing separator makes the stripped names relative, e.g. BasePath "C:\Data" and file
    ' "C:\Data\a.par" show as "a.par". The prefix test below is case-sensitive.
    If BasePath.Length > 0 AndAlso Not BasePath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then BasePath = BasePath + System.IO.Path.DirectorySeparatorChar

    With ListView1
      .BeginUpdate()
      .Items.Clear()
      Dim fileError As AddToDBForm.FileError

      For Each fileError In ErrorFiles
        Dim Filename As String = fileError.Filename
        If Filename.StartsWith(BasePath) Then
          Filename = Filename.Substring(BasePath.Length)
        End If

        Dim item As ListViewItem = .Items.Add(Filename)
        item.Tag = fileError
        ' The icon follows the lowercased extension of the full name. Other extensions leave
        ' ImageIndex unset.
        Select Case System.IO.Path.GetExtension(fileError.Filename).ToLower
          Case ".dft"
            item.ImageIndex = 2
          Case ".asm", ".pwd"
            item.ImageIndex = 1
          Case ".par", ".psm"
            item.ImageIndex = 0
        End Select
        item.SubItems.Add(fileError.Message)
        item = Nothing
      Next

      ' A width of -1 sizes a column to its content and -2 to its header, so an empty list still
      ' shows readable headers.
      If ErrorFiles.Count > 0 Then
        .Columns(0).Width = -1
        .Columns(1).Width = -1
      Else
        .Columns(0).Width = -2
        .Columns(1).Width = -2
      End If

      .EndUpdate()
    End With

    ' Either way ErrorFiles is rebuilt from the entries left after the user removed some.
    If ShowDialog() = DialogResult.OK Then
      ErrorFiles.Clear()
      Execute = New ArrayList
      For Each item As ListViewItem In ListView1.Items
        Dim fileError As AddToDBForm.FileError = item.Tag
        Execute.Add(fileError.Filename)
      Next
    Else
      ErrorFiles.Clear()
      For Each item As ListViewItem In ListView1.Items
        ErrorFiles.Add(item.Tag)
      Next
      Execute = Nothing
    End If
  End Function

  Public Property ShowRetryButton() As Boolean
    Get
      Return Button2.Visible
    End Get
    Set(ByVal Value As Boolean)
      Button2.Visible = Value
    End Set
  End Property
End Class
