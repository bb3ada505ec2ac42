''' <summary>
''' A combo box whose text is a list: an item picked from the list is added to the text already
''' there, joined with Separator ("Welle; Lager"). An item already in the text is not added again.
''' </summary>
Public Class MultiComboBox
    Inherits System.Windows.Forms.ComboBox

    Private _vorher As String = ""

    Public Property Separator As String = "; "

    ''' <summary>The text is kept before the list opens or the user types, because picking an item
    ''' replaces it.</summary>
    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        _vorher = Text
        MyBase.OnDropDown(e)
    End Sub

    Protected Overrides Sub OnTextUpdate(ByVal e As EventArgs)
        MyBase.OnTextUpdate(e)
        _vorher = Text
    End Sub

    Protected Overrides Sub OnSelectionChangeCommitted(ByVal e As EventArgs)
        MyBase.OnSelectionChangeCommitted(e)
        If SelectedItem Is Nothing Then Return
        Dim neu As String = Zusammen(_vorher, SelectedItem.ToString)
        _vorher = neu
        ' The combo box writes the picked item into the text after this event, so the joined text
        ' is set afterwards.
        BeginInvoke(New MethodInvoker(Sub()
                                          SelectedIndex = -1
                                          Text = neu
                                          SelectionStart = neu.Length
                                      End Sub))
    End Sub

    ''' <summary>Adds item to the separated list in text unless it is there (ignoring case).</summary>
    Friend Function Zusammen(ByVal text As String, ByVal item As String) As String
        Dim teile As New List(Of String)
        For Each t As String In text.Split(New String() {Separator.Trim}, StringSplitOptions.RemoveEmptyEntries)
            If t.Trim.Length > 0 Then teile.Add(t.Trim)
        Next
        If Not teile.Contains(item, StringComparer.OrdinalIgnoreCase) Then teile.Add(item)
        Return String.Join(Separator, teile)
    End Function
End Class
