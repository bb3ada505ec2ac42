''' <summary>ComboBox that completes typed text with the first list entry that starts with it.</summary>
Public Class AutoCompleteCombobox
    Inherits ComboBox

    ''' <summary>True: the typed text must match an entry's upper and lower case.</summary>
    Public Property CaseSensitive As Boolean

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If e.Handled OrElse Char.IsControl(e.KeyChar) OrElse DropDownStyle = ComboBoxStyle.DropDownList Then Return
        ' The key replaces the selection, which after a completion is the completed rest.
        Dim typed As String = Text.Substring(0, SelectionStart) & e.KeyChar
        For Each o As Object In Items
            Dim s As String = GetItemText(o)
            If s.StartsWith(typed, If(CaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) Then
                e.Handled = True
                Text = s
                SelectionStart = typed.Length
                SelectionLength = s.Length - typed.Length
                Return
            End If
        Next
    End Sub
End Class
