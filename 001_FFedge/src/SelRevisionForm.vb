''' <summary>
''' Presents one link's revisions in a combo box, a file dialog for choosing any other file, and a
''' checkbox that marks whether this row's choice should be applied. The caller sets
''' aktuelleRevision first, then Revisions, then SelectedRevision, and the selection setter compares
''' against the current revision to decide the checkbox state. After that, any change the user makes
''' to the combo selection ticks the box, while refills through Revisions do not. RevisionComparer
''' sets the list order, which is numeric when both designations are integers.
''' </summary>
Friend Class SelRevisionControl

    Private _aktuelleRevision As DB.Revision
    ''' <summary>Revision welche als die aktuell verbaute definiert ist.
    ''' Wenn diese Revision als SelectedRevision gesetzt wird, so wird die
    ''' Checkbox gelöscht. Sonst CheckBox gesetzt.
    ''' Muss gesetzt sein, bevor SelectedRevision gesetzt wird.
    ''' </summary>
    Public Property aktuelleRevision() As DB.Revision
        Get
            Return _aktuelleRevision
        End Get
        Set(ByVal value As DB.Revision)
            _aktuelleRevision = value
            ' The checkbox caption shows the installed revision, so the user sees what would be
            ' replaced.
            CheckBox1.Text = _aktuelleRevision.Description
        End Set
    End Property

    ''' <summary>
    ''' Für den Datei öffnen Dialog kann der Startpfad vorgegeben werden.
    ''' </summary>
    Public Property InitialDirectory() As String
        Get
            Return OpenFileDialog1.InitialDirectory
        End Get
        Set(ByVal value As String)
            OpenFileDialog1.InitialDirectory = value
        End Set
    End Property


    ''' <summary>
    ''' True only while Revisions refills the combo box, so the index-change handler does not tick
    ''' the checkbox then.
    ''' </summary>
    Private DuringSet As Boolean = False
    Public WriteOnly Property Revisions() As List(Of DB.Revision)
        Set(ByVal value As List(Of DB.Revision))
            DuringSet = True
            ' Sorts the caller's list in place, so its order changes too; Sorted is switched off
            ' so the combo keeps this order instead of sorting by display text.
            value.Sort(New RevisionComparer)
            ComboBox1.Sorted = False
            With ComboBox1.Items
                .Clear()
                For Each rev In value
                    .Add(rev)
                Next
            End With
            DuringSet = False
        End Set
    End Property

    Public Property SelectedRevision() As DB.Revision
        Get
            If ComboBox1.SelectedIndex >= 0 Then
                Return ComboBox1.Items(ComboBox1.SelectedIndex)
            End If
            Return Nothing
        End Get
        Set(ByVal value As DB.Revision)
            ' Assigning SelectedItem fires the index-change handler, which ticks the box, and the
            ' lines below then set the final state. Example: with current revision 2, selecting 3
            ' gives Checked True and a salmon background, and selecting 2 clears the box.
            ComboBox1.SelectedItem = value
            If Not _aktuelleRevision Is Nothing Then
                If _aktuelleRevision.Equals(value) Then
                    Me.Checked = False
                Else
                    Me.Checked = True
                    Me.BackColor = Color.LightSalmon
                End If
            Else
                Me.Checked = False
            End If
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return CheckBox1.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBox1.Checked = value
        End Set
    End Property

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Not DuringSet Then CheckBox1.Checked = True
    End Sub

    ''' <summary>
    ''' Datei wählen
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OpenFileDialog1.Filter = _
        DB.trans.late(974, "Baugruppen - Dateien (*.asm)|*.asm|") & _
        DB.trans.late(975, "Volumenkörper - Dateien (*.par)|*.par|") & _
        DB.trans.late(976, "Blechteil - Dateien (*.psm)|*.psm|") & _
        DB.trans.late(977, "Schweissteil - Dateien (*.pwd)|*.pwd|") & _
        DB.trans.late(978, "Solid Edge - Dateien (*.asm; *.par; *.psm; *.pwd)|*.asm; *.par; *.psm; *.pwd|") & _
        DB.trans.late(891, "Alle Dateien (*.*)|*.*")

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The placeholder revision carries only the chosen file name, which is the only part
            ' SelectedLinks reads back.
            Dim i As Integer = ComboBox1.Items.Add(New DB.Revision("", "", OpenFileDialog1.FileName, "", ""))
            ComboBox1.SelectedIndex = i
            Me.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' jetzt sind die Resourcen vorhanden -> Text setzen
    ''' </summary>
    Private Sub SelRevisionControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Button1.Text = DB.trans.late(26, "Datei")
    End Sub

End Class

Friend Class RevisionComparer
    Implements IComparer(Of DB.Revision)

    Public Function Compare(ByVal sX As DB.Revision, ByVal sY As DB.Revision) As Integer Implements System.Collections.Generic.IComparer(Of DB.Revision).Compare
        Dim ix, iy As Integer
        ' And evaluates both TryParse calls. Example: 9 against 10 compares numerically, so 9
        ' sorts first, while 9 against 10a falls back to text comparison, so 10a sorts first.
        If Integer.TryParse(sX.RevBez, ix) And _
            Integer.TryParse(sY.RevBez, iy) Then
            'beide numerisch vergleichen
            Return ix.CompareTo(iy)
        Else
            'einer nicht numerisch, alphabetisch vergleichen
            Return sX.RevBez.CompareTo(sY.RevBez)
        End If
    End Function
End Class
