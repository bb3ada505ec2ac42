''' <summary>
''' User control showing a status icon with three radio buttons that select a delete permission for
''' that status. Status passes straight through to StatusLabel2, whose image list comes from the
''' shared status images on load. Permission maps the checked radio button to a DeletePermission
''' value and back. PermissionChanged is raised when the user changes the choice, but not while the
''' Permission setter itself is switching buttons.
''' </summary>
Public Class AnwenderUndPrueferStatusPermissions

#Region "Local Variables"

    ''' <summary>
    ''' True only while the Permission setter runs; the CheckedChanged handlers read it to stay
    ''' silent.
    ''' </summary>
    Private DuringSet As Boolean = False

#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Property Status() As Integer
        Get
            Return Me.StatusLabel2.Status
        End Get
        Set(ByVal Value As Integer)
            Me.StatusLabel2.Status = Value
        End Set
    End Property

    Public Property Permission() As FastFinderCommons.Configuration.DeletePermission
        Get
            ' RadioButton2 maps to SEApprove and RadioButton3 to SERequsest; RadioButton1, or no
            ' button checked, yields SEDisabled.
            If Me.RadioButton2.Checked Then
                Return FastFinderCommons.Configuration.DeletePermission.SEApprove

            ElseIf Me.RadioButton3.Checked Then
                Return FastFinderCommons.Configuration.DeletePermission.SERequsest

            Else
                Return FastFinderCommons.Configuration.DeletePermission.SEDisabled

            End If
        End Get
        Set(ByVal newp As FastFinderCommons.Configuration.DeletePermission)
            ' The flag is set first because setting Checked runs the CheckedChanged handlers at
            ' once; any value other than the two named ones falls back to RadioButton1, which
            ' reads back as SEDisabled.
            DuringSet = True
            Select Case newp
                Case FastFinderCommons.Configuration.DeletePermission.SEApprove
                    Me.RadioButton2.Checked = True
                Case FastFinderCommons.Configuration.DeletePermission.SERequsest
                    Me.RadioButton3.Checked = True
                Case Else
                    Me.RadioButton1.Checked = True
            End Select
            DuringSet = False
        End Set
    End Property

#Region "Events"

    ''' <summary>
    ''' The control passes itself, letting a handler read its Status and Permission.
    ''' </summary>
    Public Event PermissionChanged(ByVal Sender As AnwenderUndPrueferStatusPermissions)

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If Me.DuringSet = False Then
            RaiseEvent PermissionChanged(Me)
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If Me.DuringSet = False Then
            RaiseEvent PermissionChanged(Me)
        End If
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If Me.DuringSet = False Then
            RaiseEvent PermissionChanged(Me)
        End If
    End Sub

    Private Sub AnwenderStatusPerm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The status label shows no icon until this image list is assigned.
        StatusLabel2.ImageList = FFPrepMain.imgs.imgsSEStatus
    End Sub

#End Region

End Class
