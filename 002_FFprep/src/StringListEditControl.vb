' A user control for editing a list of strings in a list box. Entries come from a text box or, in
' directory mode, from a folder browser. setup must run first: it stores the configuration and
' translation objects that export and import use, creates the folder dialog the add handler needs,
' and picks the mode. Adding a new entry, removing and a successful import raise ItemsChanged for
' the host; export only writes the list out. Export and import read the control's Tag as a
' ConfigItem to suggest a file name, and handle one entry per line as UTF-8 with a byte order
' mark.
Imports System.IO

Public Class StringListEditControl

    ''' <summary>
    ''' Set by setup; when True the add button opens the folder browser before adding the text box
    ''' content.
    ''' </summary>
    Private _DirDialog As Boolean = False


    Dim trans As FastFinderCommons.Configuration.TranslationClass
    Dim config As FastFinderCommons.Configuration.ConfigClass

    Dim FolderBrowserDialog As FolderBrowserDialog

    ''' <summary>
    ''' Call before any button is clicked, since the add, export and import handlers dereference the
    ''' dialog, config and trans fields assigned here.
    ''' </summary>
    Public Sub setup(ByVal config As FastFinderCommons.Configuration.ConfigClass, ByVal trans As FastFinderCommons.Configuration.TranslationClass, ByVal Title As String, ByVal DirDialog As Boolean)
        Me.FolderBrowserDialog = New FolderBrowserDialog
        Me.config = config
        Me.trans = trans
        Me.GroupBox1.Text = Title


        Me.btnRemove.Text = trans.late(416, "Entfernen")

        _DirDialog = DirDialog
        If DirDialog Then
            Me.btnAdd.Text = "..."
            Me.Info.Text = trans.late(501, "Achtung: Ändern Sie das überwachte Verzeichnis nur, wenn die Datenbank leer ist, ") + ControlChars.Lf + trans.late(502, "bzw. bauen Sie anschließend die Datenbank neu auf, da FastFinder sonst nicht mehr korrekt funktionieren kann.")
        Else
            Me.btnAdd.Text = trans.late(335, "Hinzufügen")
            Me.Info.Text = ""
        End If

        Me.btnExport.Text = trans.late(1010, "Export")
        Me.btnImport.Text = trans.late(1011, "Import")
    End Sub


    ''' <summary>
    ''' The getter hands out the list box's own item collection, so callers see later edits; the
    ''' setter replaces all entries without raising ItemsChanged.
    ''' </summary>
    Public Property Items() As System.Collections.IEnumerable
        Get
            Return Me.ListBox1.Items()
        End Get
        Set(ByVal newitems As System.Collections.IEnumerable)
            Me.ListBox1.Items.Clear()
            For Each item In newitems
                Me.ListBox1.Items.Add(item)
            Next
        End Set
    End Property

    Public Event ItemsChanged(ByVal Sender As StringListEditControl)

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' An index of -1 means nothing is selected. Selecting copies the entry into the text box,
        ' so pressing Add unchanged only reselects it.
        If Me.ListBox1.SelectedIndex > -1 Then
            Me.btnRemove.Enabled = True
            Me.TextBox1.Text = Me.ListBox1.SelectedItem.ToString
        Else
            Me.btnRemove.Enabled = False
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If _DirDialog Then
            ' Seeds the browser's start folder: the typed text wins, else the first list entry,
            ' e.g. an empty box and a list starting with "C:\Data" opens at "C:\Data".
            If Me.TextBox1.Text.Length > 0 Then
                Me.FolderBrowserDialog.SelectedPath = Me.TextBox1.Text
            ElseIf Me.ListBox1.Items.Count > 0 Then
                Me.FolderBrowserDialog.SelectedPath = Me.ListBox1.Items.Item(0).ToString
            End If
            ' Cancelling with text already typed still falls through and adds that text;
            ' cancelling with an empty box adds nothing.
            If Me.FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.TextBox1.Text = Me.FolderBrowserDialog.SelectedPath
            ElseIf Me.TextBox1.Text.Length = 0 Then
                Exit Sub
            End If
        End If


        ' Contains compares the strings case-sensitively, so "C:\a" and "c:\a" are kept as two
        ' entries.
        If Not Me.ListBox1.Items.Contains(Me.TextBox1.Text) Then
            Me.ListBox1.Items.Add(Me.TextBox1.Text)
            RaiseEvent ItemsChanged(Me)
        Else
            ' Selecting fires SelectedIndexChanged, which fills the text box, and the next step
            ' clears it again.
            Me.ListBox1.SelectedIndex = Me.ListBox1.Items.IndexOf(Me.TextBox1.Text)
        End If

        Me.TextBox1.Text = ""
        Me.ListBox1.Focus()


    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' Always removes the first selected index, because the selection indices shift after each
        ' removal; this handles multiple selections in one click.
        While Me.ListBox1.SelectedIndices.Count > 0
            Me.ListBox1.Items.RemoveAt(Me.ListBox1.SelectedIndices.Item(0))
        End While

        ' Raised after every click, whether or not anything was removed.
        RaiseEvent ItemsChanged(Me)

        Me.TextBox1.Text = ""
        Me.ListBox1.Focus()
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click

        ' An empty list exports nothing and shows no dialog.
        If Me.ListBox1.Items.Count > 0 Then

            Dim filename As String
            Dim savefile = New Windows.Forms.SaveFileDialog
            With savefile
                .Reset()
                .Filter = " (*.txt)|*.txt"
                ' A Tag that is not one of these three items leaves the suggested file name empty.
                Select Case CType(Me.Tag, FastFinderCommons.Configuration.ConfigItem)
                    Case FastFinderCommons.Configuration.ConfigItem.DBAlias
                        .FileName = config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.txt) + ".txt"
                    Case FastFinderCommons.Configuration.ConfigItem.WatchedFolderList
                        .FileName = trans.late(500, "Überwachte Verzeichnisse")
                    Case FastFinderCommons.Configuration.ConfigItem.DumpExtension
                        .FileName = config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.FileExt) + ".txt"
                End Select
                .Title = trans.late(568, "Dateien auswählen...")
                If .ShowDialog() = DialogResult.OK Then
                    filename = .FileName
                Else
                    Exit Sub
                End If
            End With
            ' The True argument makes the writer emit a UTF-8 byte order mark at the start of the
            ' file.
            Dim encode As New System.Text.UTF8Encoding(True)

            'Ausgabe in Datei
            Try
                ' False overwrites an existing file instead of appending to it.
                Using Writer As StreamWriter = New StreamWriter(filename, False, encode)
                    For Each item As String In Me.ListBox1.Items
                        Writer.WriteLine(item)
                    Next
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message)

            End Try
        Else
        End If

    End Sub

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click

        Dim filename As String
        Dim importfile = New Windows.Forms.OpenFileDialog
        With importfile
            .Reset()
            .Filter = " (*.txt)|*.txt"
            Select Case CType(Me.Tag, FastFinderCommons.Configuration.ConfigItem)
                Case FastFinderCommons.Configuration.ConfigItem.DBAlias
                    .FileName = config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.txt) + ".txt"
                Case FastFinderCommons.Configuration.ConfigItem.WatchedFolderList
                    .FileName = trans.late(500, "Überwachte Verzeichnisse")
                Case FastFinderCommons.Configuration.ConfigItem.DumpExtension
                    .FileName = config.UserFriendlyName(FastFinderCommons.DLM.FieldIDs.FileExt) + ".txt"
            End Select
            .Title = trans.late(1012, "Datei auswählen")
            If .ShowDialog() = DialogResult.OK Then
                filename = .FileName
            Else
                Exit Sub
            End If
        End With
        ' The list is cleared before reading, so an import replaces the entries instead of merging
        ' them, and ItemsChanged is raised afterwards. A file that can't be read leaves the list as
        ' it was.
        Dim oldItems As New ArrayList(Me.ListBox1.Items)
        Me.ListBox1.Items.Clear()
        Dim encode As New System.Text.UTF8Encoding(True)

        'Eingabe aus Datei
        Try
            ' Every line, blank ones included, becomes its own entry, in file order.
            Using reader As StreamReader = New StreamReader(filename, encode)
                While Not reader.EndOfStream
                    Me.ListBox1.Items.Add(reader.ReadLine)
                End While
            End Using
        Catch ex As Exception
            ' Lines read before the failure are dropped and the saved entries are put back.
            Me.ListBox1.Items.Clear()
            Me.ListBox1.Items.AddRange(oldItems.ToArray)
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        ' Raised after every successful read, even if the file held the same entries.
        RaiseEvent ItemsChanged(Me)

    End Sub


End Class
