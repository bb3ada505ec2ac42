' Runs a multi-page wizard in a tab control whose headers are pushed outside a clipping panel, so
' only one page shows and pages change only through the Next and Previous buttons. Execute stores
' the translator, labels the buttons, checks that FirstPage and LastPage belong to the tab
' control, opens the first page and shows the form as a dialog. Each page change goes through the
' CurrentPage setter, which records the target in _SelectedTab, updates the buttons and raises
' PreparePage and PageActive. The SelectedIndexChanged handler reverts any other selection change,
' and Next first raises FinishPage, whose handlers can veto the move.
#Region "Imports"

Imports FastFinderCommons.LanguageConversion

#End Region

Public Class WizardForm


#Region "Konstruktoren/Destruktoren"


    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
    End Sub

#End Region


#Region " Form Events "


    ''' <summary>
    ''' Draws a 2-pixel etched line across the top of the panel as a separator.
    ''' </summary>
    Private Sub Panel3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel3.Paint
        With CType(sender, Panel)
            ControlPaint.DrawBorder3D(e.Graphics, New Rectangle(0, 0, .Width, 2), Border3DStyle.Etched)
        End With
    End Sub

    Private Sub Panel3_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.Resize
        ' Repaints the whole panel so the separator line stretches to the new width.
        CType(sender, Panel).Invalidate()
    End Sub

#End Region


#Region "Variablen/Eigenschaften"


    ''' <summary>
    ''' The CurrentPage setter calls this translator, so pages are switched only after Execute has
    ''' stored it.
    ''' </summary>
    Private trans As FastFinderCommons.Configuration.TranslationClass
    Private _CancelPressed As Boolean = False

    Public ReadOnly Property CancelPressed() As Boolean
        Get
            Return _CancelPressed
        End Get
    End Property

    Private sFirstPage, sLastPage As TabPage
    Public Property FirstPage() As TabPage
        Get
            Return sFirstPage
        End Get
        Set(ByVal Value As TabPage)
            sFirstPage = Value
        End Set
    End Property
    Public Property LastPage() As TabPage
        Get
            Return sLastPage
        End Get
        Set(ByVal Value As TabPage)
            sLastPage = Value
        End Set
    End Property

#End Region


#Region "Properties/Events mit Ausführung von Code"


    ''' <summary>
    ''' The only selection the SelectedIndexChanged handler accepts; any other tab the control
    ''' selects is switched back to this one.
    ''' </summary>
    Private _SelectedTab As TabPage = Nothing
    Protected Property CurrentPage(Optional ByVal IsForward As Boolean = True) As TabPage
        Get
            Return PagesControl.SelectedTab
        End Get
        Set(ByVal Value As TabPage)
            '
            ' Dieses Property ist häufig mehrdeutig (z.B. wenn das Tab nicht
            ' verändert wird), so daß auch immer _SelectedTab gesetzt werden muß.
            '
            _SelectedTab = Value
            '
            CanGoNext = (Not Value Is LastPage)
            CanGoPrevious = (Not Value Is FirstPage)
            ' Raised after both buttons are set, so handlers can still change CanGoNext or
            ' CanGoPrevious, for example to block Next until a page is valid. IsForward is False
            ' only when arriving via Previous.
            RaiseEvent PreparePage(Me, Value, IsForward)
            If Value Is LastPage Then
                ' On the last page the cancel button becomes the finish button and closes the
                ' dialog with OK, which makes Execute return True.
                ButtonCancel.Text = trans.late(581, "Fertig")
                ButtonCancel.DialogResult = Windows.Forms.DialogResult.OK
            Else
                ButtonCancel.Text = trans.late(192, "Abbrechen")
                ButtonCancel.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            ' Comes after _SelectedTab is set, so the SelectedIndexChanged this triggers sees a
            ' match and updates the tooltip label instead of reverting.
            PagesControl.SelectedTab = Value
            RaiseEvent PageActive(Me, Value)
        End Set
    End Property

    ' Moves the wizard on to the given page, as when a step has finished.
    Protected WriteOnly Property IsFinished() As TabPage
        Set(ByVal Value As TabPage)
            CurrentPage = Value
        End Set
    End Property

    ' Me(IsForward) stands for CurrentPage(IsForward).
    Protected Default Property Page(ByVal IsForward As Boolean) As TabPage
        Get
            Return CurrentPage(IsForward)
        End Get
        Set(ByVal Value As TabPage)
            CurrentPage(IsForward) = Value
        End Set
    End Property

    Protected Overridable Function Execute(ByVal trans As FastFinderCommons.Configuration.TranslationClass) As Boolean
        Me.trans = trans
        ButtonCancel.Text = trans.late(192, "Abbrechen")
        ButtonNext.Text = trans.late(516, "Weiter >")
        ButtonPrevious.Text = trans.late(562, "< Zurück")
        ' With no FirstPage the dialog is never shown.
        If FirstPage Is Nothing Then Return False
        If Not PagesControl.TabPages.Contains(FirstPage) Then
            Throw New ArgumentOutOfRangeException("FirstPage", "Diese Page ist nicht enthalten.")
        End If
        If Not PagesControl.TabPages.Contains(LastPage) Then
            Throw New ArgumentOutOfRangeException("LastPage", "Diese Page ist nicht enthalten.")
        End If

        CurrentPage = FirstPage
        Return (ShowDialog() = Windows.Forms.DialogResult.OK)
    End Function

    Protected Property CanGoNext() As Boolean
        Get
            Return ButtonNext.Enabled
        End Get
        Set(ByVal Value As Boolean)
            ButtonNext.Enabled = Value
        End Set
    End Property
    Protected Property CanGoPrevious() As Boolean
        Get
            Return ButtonPrevious.Enabled
        End Get
        Set(ByVal Value As Boolean)
            ButtonPrevious.Enabled = (Value AndAlso _SelectedTab IsNot FirstPage)
        End Set
    End Property

    Protected Event PreparePage(ByVal Sender As Object, ByVal Page As TabPage, ByVal IsForward As Boolean)
    Protected Event PageActive(ByVal Sender As Object, ByVal Page As TabPage)
    Protected Event FinishPage(ByVal Sender As Object, ByVal Page As TabPage, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Default-Implementierung zum Bestimmen der jeweils nächsten Page, 
    ''' die angezeigt werden soll.
    ''' </summary>
    Protected Overridable Function GetNextPage() As TabPage
        ' Uses the current page's TabIndex plus one as a position in TabPages, so page TabIndex
        ' values must match their order: TabIndex 2 gives TabPages(3). Next is disabled on the
        ' last page, so the index is not taken past the end from there.
        Return PagesControl.TabPages.Item(Me.CurrentPage.TabIndex + 1)
    End Function

    ''' <summary>
    ''' Default-Implementierung zum Bestimmen der jeweils vorhergehenden Page, 
    ''' die angezeigt werden soll.
    ''' </summary>
    Protected Overridable Function GetPreviousPage() As Control
        Return PagesControl.TabPages.Item(Me.CurrentPage.TabIndex - 1)
    End Function

    Private Sub ButtonNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        If Not Me.CanGoNext Then Exit Sub
        Dim Cancel As Boolean = False
        ' Handlers set Cancel to True to stay on the current page, for example when its input is
        ' incomplete.
        RaiseEvent FinishPage(Me, CurrentPage, Cancel)
        If Cancel Then Exit Sub
        Me.CurrentPage = GetNextPage()
    End Sub

    Private Sub ButtonPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click
        If Not CanGoPrevious Then Exit Sub
        ' Passes IsForward False so PreparePage handlers know the user went back.
        Me.CurrentPage(False) = CType(GetPreviousPage(), TabPage)
    End Sub

    Private Sub PanelPages_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles PanelPages.Layout
        If DesignMode Then Exit Sub
        If PagesControl.TabPages.Count = 0 Then Exit Sub
        Dim F As TabPage = PagesControl.TabPages.Item(0)
        ' F.Left and F.Top are the page's offset inside the tab control; shifting by their
        ' negatives puts the page's corner at the panel origin and the headers outside the clipped
        ' area. With a page at (4, 22), 292 wide in a 300-wide control and a 500-wide panel, the
        ' control goes to (-4, -22) and 508 wide, so the page is exactly 500 wide.
        PagesControl.Left = -F.Left
        PagesControl.Top = -F.Top
        PagesControl.Width = PanelPages.Width + (PagesControl.Width - F.Width)
        PagesControl.Height = PanelPages.Height + (PagesControl.Height - F.Height)
    End Sub

#End Region


#Region "Steuerelement-Events"


    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If Me.ActiveControl Is PagesControl OrElse PagesControl.Contains(Me.ActiveControl) Then
            ' Swallows Ctrl+Tab, with or without Shift, while focus is in the pages, so the
            ' keyboard cannot switch tabs behind the wizard's back.
            If (keyData And Keys.KeyCode) = Keys.Tab AndAlso (keyData And Keys.Control) = Keys.Control Then
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub PagesControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PagesControl.SelectedIndexChanged
        If PagesControl.SelectedTab Is _SelectedTab Then
            If PagesControl.SelectedIndex >= 0 AndAlso PagesControl.SelectedIndex < PagesControl.TabPages.Count Then
                LabelToolTip.Text = PagesControl.TabPages(PagesControl.SelectedIndex).ToolTipText
            Else
                ' Reached when no page is selected, for example with an index of -1.
                LabelToolTip.Text = "Bestimmen Sie diesen Text über den ToolTipText der jeweiligen Seite."
            End If
        Else
            PagesControl.SelectedTab = _SelectedTab
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Calls the handler directly so the label shows the tooltip of the page Execute selected
        ' before the form was shown.
        PagesControl_SelectedIndexChanged(PagesControl, EventArgs.Empty)
        MyBase.OnLoad(e)
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Set on every click of this button, whatever its caption at the time.
        _CancelPressed = True
    End Sub

#End Region


End Class
