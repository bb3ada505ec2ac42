''' <summary>Error dialog: the message, the exception's message and its details.</summary>
Public Class ExceptionBoxForm
    Inherits Form

    ''' <summary>Writes the error to the trace log and shows it (ex may be Nothing).</summary>
    Public Shared Sub Display(ByVal message As String, ByVal ex As Exception)
        Trace.WriteLine(Now & ": " & message & If(ex Is Nothing, "", " " & ex.ToString))
        Dim trans As New Configuration.TranslationClass
        Using f As New ExceptionBoxForm
            Dialograhmen(f, trans.late(15, "Fehler"), 480, 260, trans, False)
            f.Controls.Add(New Label With {.Text = message, .Location = New Point(12, 12), .Size = New Size(456, 40)})
            If ex IsNot Nothing Then
                f.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                    .Location = New Point(12, 56), .Size = New Size(456, 160), .Text = ex.Message & vbCrLf & vbCrLf & ex.ToString})
            End If
            f.ShowDialog()
        End Using
    End Sub
End Class
