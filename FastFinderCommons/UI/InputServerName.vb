Partial Public Module Configuration

    ''' <summary>Asks for the name of the SQL Server, current preset; Nothing when cancelled.</summary>
    Public Function InputServerName(ByVal owner As IWin32Window, ByVal trans As TranslationClass, ByVal current As String) As String
        ' With abbrechbar True, Dialograhmen adds OK and Cancel as the accept and cancel buttons,
        ' so Enter confirms and Escape cancels.
        Using f As New Form
            Dialograhmen(f, trans.late(410, "Servername"), 320, 95, trans, True)
            f.Controls.Add(New Label With {.Text = trans.late(410, "Servername") & ":", .Location = New Point(12, 17), .AutoSize = True})
            Dim tb As New TextBox With {.Text = current, .Location = New Point(100, 14), .Width = 208}
            f.Controls.Add(tb)
            ' Only OK returns the trimmed text, which is "" for an empty box; any other close
            ' returns Nothing.
            If f.ShowDialog(owner) = DialogResult.OK Then Return tb.Text.Trim
        End Using
        Return Nothing
    End Function
End Module
