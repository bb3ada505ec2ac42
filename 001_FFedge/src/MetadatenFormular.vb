Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports FastFinderCommons

Partial Class MetadatenForm
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

#Region "Felder"
    'beinhaltet die geöffnete Datei als FFDocument.
#End Region

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called explicitly. On the finalizer path, managed
        ' objects such as the component container may already be finalized, so they are left alone
        ' there.
        If disposing Then
            ' components stays Nothing when the designer created no component that needs the
            ' container, so this check avoids a NullReferenceException on Dispose.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs on both paths, so the form's own cleanup of its window handle and
        ' child controls is never skipped, even when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

End Class
