''' <summary>Message, wait, choice and folder dialogs of the programs.</summary>
Public Module Utils

    Private _WaitBox As Form

    ''' <summary>Shows the error message and the exception (ex may be Nothing); see ExceptionBoxForm.</summary>
    Public Sub ExceptionBox(ByVal message As String, ByVal ex As Exception)
        ExceptionBoxForm.Display(message, ex)
    End Sub

    ''' <summary>Shows a modeless "please wait" box until closeWaitBox.</summary>
    Public Sub WaitBox()
        closeWaitBox()
        _WaitBox = New Form With {.ControlBox = False, .FormBorderStyle = FormBorderStyle.FixedDialog, .ShowInTaskbar = False,
            .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(240, 60), .TopMost = True}
        _WaitBox.Controls.Add(New Label With {.Text = New Configuration.TranslationClass().late(1140, "Bitte warten ..."),
            .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        _WaitBox.Show()
        _WaitBox.Refresh()
        Cursor.Current = Cursors.WaitCursor
    End Sub

    ''' <summary>Closes the wait box; nothing happens when none is open.</summary>
    Public Sub closeWaitBox()
        If _WaitBox IsNot Nothing Then
            _WaitBox.Close()
            _WaitBox.Dispose()
            _WaitBox = Nothing
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lets the user choose one of items in a combo box of the given style, preset selected.
    ''' With abbrechbar the dialog has a Cancel button and cancelling gives Nothing; without it the
    ''' dialog always hands back the text of the combo box ("" when nothing is chosen).
    ''' </summary>
    Public Function Auswahl(ByVal trans As Configuration.TranslationClass, ByVal prompt As String, ByVal abbrechbar As Boolean, ByVal items As List(Of String), ByVal style As ComboBoxStyle, ByVal title As String, ByVal preset As String) As String
        Using f As New Form
            Dim hoehe As Integer = TextRenderer.MeasureText(prompt, f.Font, New Size(336, 0), TextFormatFlags.WordBreak).Height
            Dialograhmen(f, title, 360, hoehe + 90, trans, abbrechbar)
            f.Controls.Add(New Label With {.Text = prompt, .Location = New Point(12, 12), .Size = New Size(336, hoehe)})
            Dim cb As New ComboBox With {.DropDownStyle = style, .Location = New Point(12, hoehe + 20), .Width = 336}
            cb.Items.AddRange(items.ToArray)
            If preset IsNot Nothing AndAlso items.Contains(preset) Then
                cb.SelectedIndex = items.IndexOf(preset)
            ElseIf style <> ComboBoxStyle.DropDownList Then
                cb.Text = preset
            End If
            f.Controls.Add(cb)
            If f.ShowDialog() = DialogResult.OK OrElse Not abbrechbar Then Return cb.Text
        End Using
        Return Nothing
    End Function

    ''' <summary>Folder dialog starting at startPath; Nothing when cancelled.</summary>
    Public Function Verzeichnis(ByVal trans As Configuration.TranslationClass, ByVal description As String, ByVal showNewFolder As Boolean, ByVal label As String, ByVal startPath As String) As String
        Using d As New FolderBrowserDialog
            d.Description = If(String.IsNullOrEmpty(label), description, label & Configuration.neueZeile & description)
            d.ShowNewFolderButton = showNewFolder
            If Not String.IsNullOrEmpty(startPath) Then d.SelectedPath = startPath
            If d.ShowDialog() = DialogResult.OK Then Return d.SelectedPath
        End Using
        Return Nothing
    End Function

    ''' <summary>Makes f a fixed dialog of the given client size with OK (and Cancel) at its bottom right.</summary>
    Friend Sub Dialograhmen(ByVal f As Form, ByVal title As String, ByVal breite As Integer, ByVal hoehe As Integer, ByVal trans As Configuration.TranslationClass, ByVal abbrechbar As Boolean)
        f.Text = title
        f.FormBorderStyle = FormBorderStyle.FixedDialog
        f.MaximizeBox = False
        f.MinimizeBox = False
        f.ShowInTaskbar = False
        f.StartPosition = FormStartPosition.CenterParent
        f.ClientSize = New Size(breite, hoehe)
        Dim ok As New Button With {.Text = trans.late(193, "OK"), .DialogResult = DialogResult.OK,
            .Location = New Point(breite - If(abbrechbar, 172, 87), hoehe - 35)}
        f.Controls.Add(ok)
        f.AcceptButton = ok
        If abbrechbar Then
            Dim ab As New Button With {.Text = trans.late(192, "Abbrechen"), .DialogResult = DialogResult.Cancel,
                .Location = New Point(breite - 87, hoehe - 35)}
            f.Controls.Add(ab)
            f.CancelButton = ab
        End If
    End Sub
End Module
