' Proposes the next revision label for a document and a matching new file name. The Daten setter
' loads the original path, revision, descriptor and revision delimiter, and reads the revisions
' already stored for that descriptor and extension. Load then steps the revision past any existing
' ones. Each revision change rebuilds the file name from the original values kept in the Tag
' properties. When RevAutoNeueDatei is on, that path is skipped and a file-name assistant supplies
' the name instead. Daten must be set before the form loads, because Load reads the Tags and
' aAllRevisions.
Option Compare Text
Friend Class NewRevisionForm
    Inherits CopyFilenameForm
    ''' <summary>
    ''' Revisions already recorded in the database; only the first row (index 0) of the first
    ''' dimension is compared, across the whole second dimension.
    ''' </summary>
    Private aAllRevisions(,) As String
    ''' <summary>
    ''' Separator put between the base name and the revision in generated file names.
    ''' </summary>
    Private SERevDelim As String
    Private DokuBez As String
    Private _Daten As FFDocument
    ''' <summary>
    ''' Load, both button handlers and the Tag-based file-name generation all depend on the values
    ''' captured here.
    ''' </summary>
    Friend Overrides WriteOnly Property Daten() As FFDocument
        Set(ByVal value As FFDocument)
            _Daten = value
            MyPathAndName = value.getPathAndNameReal
            OriginalFolder = System.IO.Path.GetDirectoryName(value.getPathAndNameReal)
            SERevDelim = DB.Config(FastFinderCommons.Configuration.ConfigItem.SERevDelim)
            ' When no delimiter is configured, the Solid Edge global parameter is tried, and "-"
            ' is the last fallback.
            If SERevDelim.Length = 0 Then
                Try
                    Dim RevDelim As Object = Nothing
                    value.SEDocument.Application.GetGlobalParameter(CType(33, SolidEdgeFramework.ApplicationGlobalConstants), RevDelim)
                    ' Both operands of And are evaluated, so a Nothing result throws on Length and
                    ' the Catch below also yields "-".
                    If Not RevDelim Is Nothing And RevDelim.Length > 0 Then
                        SERevDelim = RevDelim
                    Else
                        SERevDelim = "-"
                    End If
                Catch ex As Exception
                    SERevDelim = "-"
                End Try
            End If
            ' The Tags keep the original revision and full path unchanged while the user edits the
            ' text boxes, so GenFilename always works from the originals.
            tbRevision.Tag = value.RevBez
            tbFilename.Tag = value.getPathAndNameReal
            DokuBez = value(FastFinderCommons.DLM.FieldIDs.VorDokuBezeichnung).asString
            Dim Erweiterung As String = System.IO.Path.GetExtension(value.getPathAndNameReal).ToLower
            ' The extension is lowercased before the lookup, so revisions are matched per
            ' descriptor and lowercase extension.
            aAllRevisions = DB.getAllRevisionsFromDB(DokuBez, Erweiterung)
            tbRevText.Text = ""
        End Set
    End Property
    Private Sub NewRevisionForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Text = DB.trans.late(930, "Neue Revision erstellen")
        LabelSearch.Text = DB.trans.late(61, "für") & " " & DokuBez
        Me.btnGenFileName.Text = DB.trans.late(936, "Erzeugen")
        LabelFilename.Text = String.Format(DB.trans.late(935, "Dateiname: (Original-Dateiname = {0})"), System.IO.Path.GetFileName(tbFilename.Tag))
        Me.btnNextRevision.Text = DB.trans.late(939, "Nächste")
        Me.lbRevision.Text = String.Format(DB.trans.late(934, "Revision: (Original-Revision {0})"), tbRevision.Tag)
        lvRevText.Text = DB.trans.late(938, "Beschreibung der Änderungen:")
        ' A Nothing result means the original revision could not be stepped, so the configured
        ' starting text is shown instead.
        Dim newRevi As String = GenerateRevision(tbRevision.Tag)
        If newRevi Is Nothing Then
            tbRevision.Text = DB.Config(FastFinderCommons.Configuration.ConfigItem.TextDerRevision)
        Else
            tbRevision.Text = newRevi
        End If
        ' In assistant mode the name is generated at once without showing the assistant dialog.
        If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.RevAutoNeueDatei) Then
            FileNameFromAssistent(False)
        End If
    End Sub
    Public ReadOnly Property Revision() As String
        Get
            Return tbRevision.Text
        End Get
    End Property
    Public ReadOnly Property RevText() As String
        Get
            Return tbRevText.Text
        End Get
    End Property

    ''' <summary>
    ''' Steps the revision repeatedly until the candidate is not in aAllRevisions; Option Compare
    ''' Text makes that match case-insensitive. For example, original "B" with "C" and "D" stored
    ''' gives C (taken), D (taken), then "E". After 1000 extra steps, the last candidate is returned
    ''' even if it is taken.
    ''' </summary>
    Private Function GenerateRevision(ByVal OrigRevBez As String) As String
        Dim revision As String = OrigRevBez
        Dim sanityCheck As Integer = 1000
        Dim revSimple As String = Nothing
        While True
            revSimple = GenerateRevisionSimple(revision)
            If revSimple Is Nothing Then
                ' Propagates Nothing when the label cannot be stepped at all.
                GenerateRevision = revSimple
                Exit While
            End If
            Dim found As Boolean = False
            For i As Integer = 0 To aAllRevisions.GetUpperBound(1)
                If revSimple = aAllRevisions(0, i) Then
                    revision = revSimple
                    found = True
                    Exit For
                End If
            Next i
            If Not found Or sanityCheck = 0 Then
                GenerateRevision = revSimple
                Exit While
            End If
            sanityCheck -= 1
        End While
        Return GenerateRevision
    End Function
    ''' <summary>
    ''' Computes one increment. Empty input gives the configured first revision. Numeric input is
    ''' increased by one, and the zero-padded format keeps at least the original width: "007" gives
    ''' "008" and "099" gives "100". Letters are stepped from the right with carry: "AZ" gives "BA".
    ''' Any other character returns Nothing.
    ''' </summary>
    Private Function GenerateRevisionSimple(ByVal OrigRevBez As String) As String
        If OrigRevBez Is Nothing OrElse OrigRevBez.Length = 0 Then
            Return DB.Config(FastFinderCommons.Configuration.ConfigItem.TextDerRevision)
        End If
        Dim lVal As Integer
        If Integer.TryParse(OrigRevBez, lVal) Then
            lVal += 1
            Dim fmt As String = ""
            For i As Integer = 0 To OrigRevBez.Length - 1
                fmt += "0"
            Next i
            Return Format(lVal, fmt)
        End If
        Try
            ' Working copy that collects the wrapped characters while the carry moves left.
            Dim changed As String = New String(OrigRevBez.ToCharArray)
            For i As Integer = OrigRevBez.Length - 1 To 0 Step -1
                Dim c As Char = OrigRevBez(i)
                Select Case c
                    Case "a"c To "z"c, "A"c To "Z"c, " "c, "_"c
                        Select Case c
                            ' z or Z wraps and the loop continues, carrying into the next
                            ' character to the left; "ZZ" wraps every position, falls out of the
                            ' loop and returns Nothing.
                            Case "z"c : changed = ReplaceCharAt(changed, i, "a"c)
                            Case "Z"c : changed = ReplaceCharAt(changed, i, "A"c)
                            ' A space or underscore acts as an empty slot: it becomes a or A and
                            ' ends the step without carry.
                            Case " "c : Return ReplaceCharAt(changed, i, "a"c)
                            Case "_"c : Return ReplaceCharAt(changed, i, "A"c)
                            Case Else : Return ReplaceCharAt(changed, i, Chr(Asc(c) + 1))
                        End Select
                    Case Else
                        Return Nothing
                End Select
            Next i
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' P must lie within 0 to S.Length-1, otherwise Substring throws.
    ''' </summary>
    Friend Function ReplaceCharAt(ByVal S As String, ByVal P As Integer, ByVal C As Char) As String
        Return S.Substring(0, P) & C & S.Substring(P + 1)
    End Function

    ''' <summary>
    ''' Does nothing in assistant mode. Interactive controls whether a failure is reported to the
    ''' user.
    ''' </summary>
    Friend Sub UpdateGeneratedFilename(ByVal Interactive As Boolean)
        If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.RevAutoNeueDatei) Then Return
        ' Works from the original name and revision; the new revision comes from tbRevision.Text
        ' inside GenFilename.
        Dim gfn As String = GenFilename(tbFilename.Tag, tbRevision.Tag)
        If Not gfn Is Nothing Then
            tbFilename.Text = gfn
        ElseIf Interactive Then
            MsgBox(DB.trans.late(933, "Der Dateiname kann nicht automatisch generiert werden."), _
                MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, DB.trans.late(932, "Automatische Revision nicht möglich"))
        End If
    End Sub
    ''' <summary>
    ''' Returns a bare file name without a folder, or Nothing when the original file name is
    ''' Nothing. With no original revision, "Part.par" with delimiter "-" and revision "A" gives
    ''' "Part-A.par".
    ''' </summary>
    Private Function GenFilename(ByVal OrigFilename As String, ByVal OrigRevBez As String) As String
        If (OrigRevBez Is Nothing OrElse OrigRevBez.Length = 0) And Not OrigFilename Is Nothing Then
            Dim erweiterung As String = System.IO.Path.GetExtension(OrigFilename)
            Dim basisName As String = System.IO.Path.GetFileNameWithoutExtension(OrigFilename)
            Return basisName & SERevDelim & tbRevision.Text & erweiterung
        ElseIf Not OrigRevBez Is Nothing AndAlso Not OrigFilename Is Nothing AndAlso OrigRevBez.Length > 0 Then
            Dim erweiterung As String = System.IO.Path.GetExtension(OrigFilename)
            Dim basisName As String = System.IO.Path.GetFileNameWithoutExtension(OrigFilename)
            ' The original revision is replaced only when the base name ends with it and has at
            ' least one character before it.
            If basisName.EndsWith(OrigRevBez) AndAlso basisName.Length > OrigRevBez.Length Then
                Dim c As Char = basisName.Substring(basisName.Length - OrigRevBez.Length - 1, 1)  ' character before refbez
                ' The preceding character must be outside "0" to "z" or equal the delimiter.
                ' "Part-B.par" with revision B becoming C gives "Part-C.par". "HubB.par" has b
                ' before B, so the suffix is kept and the result is "HubB-C.par".
                If c < "0" Or c > "z" Or c = SERevDelim Then
                    Return basisName.Substring(0, basisName.Length - OrigRevBez.Length) & tbRevision.Text & erweiterung
                Else
                    Return basisName & SERevDelim & tbRevision.Text & erweiterung
                End If
            Else
                Return basisName & SERevDelim & tbRevision.Text & erweiterung
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Steps from the revision currently shown, not the original. Assigning the text raises
    ''' TextChanged, which regenerates the file name.
    ''' </summary>
    Private Sub btnNextRevision_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextRevision.Click
        Dim newRevi As String = GenerateRevision(tbRevision.Text)
        If Not newRevi Is Nothing Then
            tbRevision.Text = newRevi
        Else
            MsgBox(DB.trans.late(931, "Die Revision kann nicht automatisch generiert werden."), _
                MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, DB.trans.late(932, "Automatische Revision nicht möglich"))
        End If
    End Sub
    ''' <summary>
    ''' Every edit of the revision, typed or generated, rebuilds the file name.
    ''' </summary>
    Private Sub tbRevision_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRevision.TextChanged
        UpdateGeneratedFilename(True)
    End Sub
    ''' <summary>
    ''' The assistant is opened with its dialog only in assistant mode; otherwise the name is
    ''' rebuilt from the original file name.
    ''' </summary>
    Private Sub btnGenFileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenFileName.Click
        If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.RevAutoNeueDatei) Then
            FileNameFromAssistent(True)
        Else
            UpdateGeneratedFilename(True)
        End If
    End Sub
    ''' <summary>
    ''' basisName actually holds the original extension. DoksRow gets every field of the first DLM
    ''' table from the document. Without a document it holds only the extension field.
    ''' </summary>
    Private Sub FileNameFromAssistent(ByVal withDialog As Boolean)
        Dim basisName As String
        If tbFilename.Tag.Length > 0 Then
            basisName = System.IO.Path.GetExtension(tbFilename.Tag)
        Else
            basisName = ""
        End If
        Dim DoksRow As New Dictionary(Of FastFinderCommons.DLM.FieldIDs, String)
        For Each field As FastFinderCommons.DLM.FieldSpec In FastFinderCommons.DLM.Tables(0).Fields
            If Not _Daten Is Nothing Then
                DoksRow.Add(field.FieldID, _Daten(field.FieldID).asString)
            Else
                DoksRow.Add(FastFinderCommons.DLM.FieldIDs.VorDokuErw, basisName)
                Exit For
            End If
        Next
        ' With the dialog, the name changes only when the user confirms with OK.
        If withDialog Then
            Dim dnDialog As New FastFinderCommons.DateinamenAssistent(DoksRow, DB.Config, DB.GlobalDLM)
            If dnDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                tbFilename.Text = dnDialog.FileName
            End If
        Else
            ' Without EasyDateiName the silent path produces no name and clears the box.
            If DB.Config.AsBoolean(FastFinderCommons.Configuration.ConfigItem.EasyDateiName) Then
                Dim newName As New FastFinderCommons.GenerateFileName(DB.Config, DB.GlobalDLM)
                AddHandler newName.GenerationError, AddressOf GenerateFileName_GenerationError
                Dim newNameCfg As New FastFinderCommons.Configuration.DateinamenAssiConfigClass
                newNameCfg.GetFromConfig(DB.Config)
                ' For TypeValue 3, visible columns bound to a field get the document's value. A
                ' field missing from DoksRow throws and is filled with "%" instead.
                If newNameCfg.TypeValue = 3 Then
                    ' replace with actual values for visible fields
                    For Each col As FastFinderCommons.Configuration.DNColumnConfig In newNameCfg.TheColumns
                        If Not col Is Nothing AndAlso col.Visible AndAlso col.DBFieldID <> FastFinderCommons.DLM.FieldIDs.None Then
                            Try
                                col.Value = DoksRow(col.DBFieldID)
                            Catch ex As Exception
                                col.Value = "%"
                            End Try
                        End If
                    Next col
                End If
                newName.DateinamenAssiConfig = newNameCfg
                newName.Erweiterung = basisName
                newName.DoksRow = DoksRow
                tbFilename.Text = newName.Filename
            Else
                tbFilename.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raised by GenerateFileName when a needed field fails. It opens the metadata editor for this
    ''' document. Setting DialogResult on a modal form then closes this form with Retry.
    ''' </summary>
    Private Sub GenerateFileName_GenerationError(ByVal item As FastFinderCommons.DLM.FieldIDs)
        DB.MetaDaten.Document = _Daten
        DB.MetaDaten.Text = DB.trans.late(684, "Metadaten bearbeiten")
        DB.MetaDaten.ShowDialog()
        Me.DialogResult = System.Windows.Forms.DialogResult.Retry
    End Sub
End Class
