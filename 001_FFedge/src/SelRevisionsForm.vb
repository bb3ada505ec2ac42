' Builds a dialog with one revision-selection row per link and returns the links whose row is
' checked. Setting Links creates each row, gives it the link's revisions, marks the revision whose
' file is the link's current target, and preselects the last revision; the link object is kept in
' the row's Tag. SelectedLinks later writes each checked row's chosen file name into that link.
' InitialDirectory has to be set before Links, because it is copied into the rows only at that
' point. Option Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text

Friend Class SelRevisionsForm

    Private _InitialDirectory As String
    Public Property InitialDirectory() As String
        Get
            Return _InitialDirectory
        End Get
        Set(ByVal value As String)
            _InitialDirectory = value
        End Set
    End Property

    Private _Links As List(Of DB.Link)
    Friend WriteOnly Property Links() As List(Of DB.Link)
        Set(ByVal value As List(Of DB.Link))
            _Links = value

            With Panel1
                .SuspendLayout()
                .Controls.Clear()
                For Each lnk In _Links
                    Dim src As New SelRevisionControl
                    src.Revisions = lnk.Revisions
                    src.InitialDirectory = _InitialDirectory
                    ' The current link is converted to the same form, UNC or local, as the
                    ' revision's file name before comparing, and if several revisions match, the
                    ' last one wins. This runs before SelectedRevision is set, as the row
                    ' requires.
                    For Each rev In lnk.Revisions()
                        If DB.unc.isUNC(rev.Filename) Then
                            If rev.Filename.ToLower = DB.unc.toUNC(lnk.CurrentLink).ToLower Then
                                src.aktuelleRevision = rev
                            End If
                        Else
                            If rev.Filename.ToLower = DB.unc.toLocal(lnk.CurrentLink).ToLower Then
                                src.aktuelleRevision = rev
                            End If
                        End If
                    Next
                    ' The Revisions setter above sorted this same list, so the last entry is the
                    ' highest designation.
                    src.SelectedRevision = lnk.Revisions(lnk.Revisions.Count - 1)
                    src.Tag = lnk
                    src.Dock = DockStyle.Top
                    .Controls.Add(src)
                    ' Each new row docked to the top is brought to the front, which places it
                    ' below the rows already added and keeps the links in order from top to
                    ' bottom.
                    src.BringToFront()
                Next
                .ResumeLayout()
            End With
        End Set
    End Property

    ''' <summary>
    ''' Die im Dialog selektierten Revisions
    ''' </summary>
    Friend ReadOnly Property SelectedLinks() As List(Of DB.Link)
        Get
            Dim rv As New List(Of DB.Link)
            For Each sel As SelRevisionControl In Panel1.Controls
                If sel.Checked Then
                    Dim lnk As DB.Link = sel.Tag
                    ' The link object itself is modified, so the caller's list sees the new
                    ' SelectedLink.
                    lnk.SelectedLink = sel.SelectedRevision.Filename
                    rv.Add(lnk)
                End If
            Next
            Return rv
        End Get
    End Property

    Private Sub SelRevisionsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Button1.Text = DB.trans.late(193, "OK")
        Button2.Text = DB.trans.late(192, "Abbrechen")
        btnAlle.Text = DB.trans.late(927, "alle")
        btnKeine.Text = DB.trans.late(928, "keine")
        Label1.Text = DB.trans.late(979, "Hier können Sie die verbauten Teile durch andere Revisionen des Teils ersetzen. Es werden Teile mit gleicher Bezeichnung mit allen Revisionen angeboten. Über Datei kann eine beliebige Ersetzung erfolgen.")
        Text = DB.trans.late(980, "Verwendungen austauschen")
    End Sub

    Private Sub btnAlle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlle.Click
        For Each sel As SelRevisionControl In Panel1.Controls
            sel.Checked = True
        Next
    End Sub

    Private Sub btnKeine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeine.Click
        For Each sel As SelRevisionControl In Panel1.Controls
            sel.Checked = False
        Next
    End Sub
End Class
