' Lets the user drop entries from a file list before it is used. Execute shows each path relative
' to its watched folder, shows the form modally and then refills the caller's list in place with
' the full paths still listed. The nested unc class maps between mapped drive letters and UNC
' share names through the Scripting drive list. The three watch-folder functions use it to match a
' path against a semicolon-separated folder list. Each entry is compared case-insensitively with
' the path converted to that entry's form, and the first match wins.
Imports System.IO

''' <summary>
''' Bietet die Möglichkeit bestimmte Dateien aus einer Liste auszusortieren.
''' </summary>
Public Class SelectedFilesForm

  Private Sub SelectedFilesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Items pick their icon from this shared image list by extension key.
    ListView1.SmallImageList = FFPrepMain.imgs.imgsFileTypes
  End Sub

  ''' <summary>Nimmt die Dateien entgegen und sondert die nicht gewünschten aus.</summary>
    ''' <param name="Files">Dateiliste</param>
    Public Overridable Sub Execute(ByVal Files As ArrayList, ByVal conf As FastFinderCommons.Configuration.ConfigClass)
      Dim trans As FastFinderCommons.Configuration.TranslationClass = conf.trans

        Button1.Text = trans.late(678, "Auswahl verwerfen")
        Button1.Enabled = False
        Label1.Visible = False

        With ListView1
      .BeginUpdate()

      .Columns(0).Width = ListView1.Width - 5
      .Items.Clear()
      For Each Filename As String In Files
        Dim Path As String = Filename
        ' A path under no watched folder gets "", and StartsWith("") is true with Substring(0), so
        ' the path is shown unchanged. Because this prefix test is case-sensitive on the
        ' unconverted path, a folder matched only after UNC/local conversion leaves the path
        ' unshortened.
        Dim watchFolder As String = getWatchFolderOf(Path, conf.AsString(FastFinderCommons.Configuration.ConfigItem.WatchedFolderList, Nothing))
        If Path.StartsWith(watchFolder) Then
          Path = Path.Substring(watchFolder.Length)
        End If

        Dim item As ListViewItem = .Items.Add(Path)
        ' The tag keeps the full name, so the write-back below returns original paths whatever was
        ' displayed.
        item.Tag = Filename
        item.ImageKey = System.IO.Path.GetExtension(Filename).ToLower
        item = Nothing
      Next
      .EndUpdate()

      ' The dialog result is ignored, so the list is always written back however the form closes.
      ShowDialog()

      Files.Clear()
      For Each item As ListViewItem In .Items
        Files.Add(item.Tag)
      Next
    End With
  End Sub

  Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
    Button1.Enabled = ListView1.SelectedIndices.Count > 0
  End Sub

  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
    ' Each selected entry is removed and so is dropped from the list written back to the caller.
    For Each item As ListViewItem In ListView1.SelectedItems
      item.Remove()
    Next
  End Sub

  Private Sub ListView1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyDown
    If e.Modifiers = Keys.Control AndAlso e.KeyCode = Keys.A Then
      For Each item As ListViewItem In ListView1.Items
        item.Selected = True
      Next
    End If
  End Sub

#Region " unc/local - Klasse "
  Public Class unc
    Public Shared Function isUNC(ByVal Filename As String) As Boolean
      ' Only a leading double backslash counts as UNC.
      isUNC = Filename.StartsWith("\\")
    End Function

    Public Shared Function toUNC(ByVal Filename As String) As String
      If isUNC(Filename) Then
        Return Filename
      Else
        ' Each drive with a share name whose root prefixes the file case-insensitively has that
        ' root replaced by the share. With root "Z:" and share "\\srv\data", "Z:\x\a.par" becomes
        ' "\\srv\data\x\a.par". With no match the name comes back unchanged.
        Dim FS As New Scripting.FileSystemObject
        Dim drive As Scripting.Drive
        For Each drive In FS.Drives
          If Not drive.ShareName Is Nothing AndAlso Filename.ToLower.StartsWith(drive.Path.ToLower) Then
            Dim Path As String = Filename.Substring(drive.Path.Length)
            If Path.StartsWith("\") Then
              Return drive.ShareName & Path
            Else
              Return drive.ShareName & "\" & Path
            End If
          End If
        Next

        Return Filename
      End If
    End Function
    Public Shared Function toLocal(ByVal Filename As String) As String
      If isUNC(Filename) Then
        Dim FS As New Scripting.FileSystemObject
        Dim drive As Scripting.Drive, Path As String
        For Each drive In FS.Drives
          ' This is the reverse of toUNC. Only drives with a non-empty share name qualify, and a
          ' single backslash is kept between the root and the rest.
          If Not String.IsNullOrEmpty(drive.ShareName) AndAlso Filename.ToLower.StartsWith(drive.ShareName.ToLower) Then
            Path = Filename.Substring(drive.ShareName.Length)
            If Path.StartsWith("\") Then
              Return drive.Path & Path
            Else
              Return drive.Path & "\" & Path
            End If
          End If
        Next
        Return Filename
      Else
        Return Filename
      End If
    End Function
  End Class
#End Region

  Public Shared Function isWatched(ByVal PathToCheck As String, ByVal configWatchFolder As String) As Boolean
    ' Entries are trimmed, so spaces around semicolons are tolerated. Each converted form of the
    ' path is computed once, on first need, and reused for later entries.
    Dim ConfigFolders As String() = configWatchFolder.Split(";")
    Dim UNCPath As String = Nothing, LocalPath As String = Nothing
    For Each WatchFolder As String In ConfigFolders
      If unc.isUNC(WatchFolder) Then
        If UNCPath Is Nothing Then UNCPath = unc.toUNC(PathToCheck)
        If UNCPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          Return True
        End If
      Else
        If LocalPath Is Nothing Then LocalPath = unc.toLocal(PathToCheck)
        If LocalPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          Return True
        End If
      End If
    Next
    Return False
  End Function

  Public Function getWatchFolderOf(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String
    Dim ConfigFolders As String() = configWatchFolder.Split(";")
    Dim UNCPath As String = Nothing, LocalPath As String = Nothing
    For Each WatchFolder As String In ConfigFolders
      If unc.isUNC(WatchFolder) Then
        If UNCPath Is Nothing Then UNCPath = unc.toUNC(PathToCheck)
        If UNCPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          ' The entry is returned trimmed and in its configured spelling, not as it appears in the
          ' path.
          Return WatchFolder.Trim ' return unc
        End If
      Else
        If LocalPath Is Nothing Then LocalPath = unc.toLocal(PathToCheck)
        If LocalPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          Return WatchFolder.Trim
        End If
      End If
    Next
    Return ""
  End Function

  ''' <summary>
  ''' Returns exactly five directory names below the matching watch folder. For watch "C:\W" and
  ''' path "C:\W\a\b\c.par", the rest "\a\b\c.par" loses its leading backslash and file name to give
  ''' "a\b", so the result is {"a","b","","",""}.
  ''' </summary>
  Public Function getEbenenUnderWatchFolder(ByVal PathToCheck As String, ByVal configWatchFolder As String) As String()
    Dim ConfigFolders As String() = configWatchFolder.Split(";")
    Dim UNCPath As String = Nothing, LocalPath As String = Nothing
    Dim Path As String = ""
    For Each WatchFolder As String In ConfigFolders
      If unc.isUNC(WatchFolder) Then
        If UNCPath Is Nothing Then UNCPath = unc.toUNC(PathToCheck)
        If UNCPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          Path = UNCPath.Substring(WatchFolder.Trim.Length)
          Exit For
        End If
      Else
        If LocalPath Is Nothing Then LocalPath = unc.toLocal(PathToCheck)
        If LocalPath.ToLower.StartsWith(WatchFolder.ToLower.Trim) Then
          Path = LocalPath.Substring(WatchFolder.Trim.Length)
          Exit For
        End If
      End If
    Next

    If Path.StartsWith("\") Then Path = Path.Substring(1)
    If Path <> "" Then Path = System.IO.Path.GetDirectoryName(Path)
    ' GetDirectoryName returns Nothing for a root path, so this keeps the split below from
    ' failing.
    If Path Is Nothing Then Path = ""

    Dim Dirs As String()
    Dim Ebenen(4) As String, i As Integer  ' max. 5 temp. Ebenen

    ' Unused levels stay "" rather than Nothing. A file directly in the watch folder or matching
    ' no folder splits to one empty name, so every slot is "".
    Ebenen(0) = "" : Ebenen(1) = "" : Ebenen(2) = "" : Ebenen(3) = "" : Ebenen(4) = ""

    Dirs = Path.Split("\")
    Dim maxEbene As Integer = Dirs.Length - 1
    ' Directories deeper than five levels are cut off, and only the top five are kept.
    If maxEbene > 4 Then maxEbene = 4

    For i = 0 To maxEbene
      Ebenen(i) = Dirs(i)
    Next

    Return Ebenen
  End Function

End Class
