''' <summary>
''' Dialog that collects a domain and user name and, when closed with OK, creates a matching SQL
''' Server login through the DLM before the form may close. Execute stores the DLM and
''' configuration, translates the captions and shows the form modally. Callers can fill Domains and
''' UserName before Execute and read UserName after it. UserName joins the domain combo box and the
''' name text box as "domain\name", and OnClosing builds its CREATE LOGIN statement from that
''' combined value. A failed statement, other than the already-exists error, shows the exception and
''' keeps the dialog open.
''' </summary>
Public Class AddUserForm

#Region "Local Variables"

    Private Config As FastFinderCommons.Configuration.ConfigClass
    Private _dlm As FastFinderCommons.DLM
    Private trans As FastFinderCommons.Configuration.TranslationClass

#End Region

    Public Sub New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' OnClosing uses _dlm, which only this method sets, so the dialog is shown from here rather
    ''' than by a bare ShowDialog; the result of ShowDialog is returned unchanged.
    ''' </summary>
    Public Function Execute(ByVal pdlm As FastFinderCommons.DLM, ByVal Config As FastFinderCommons.Configuration.ConfigClass) As System.Windows.Forms.DialogResult
        ' Lokalen Pointer zu FastFinderCommons.Configuration.ConfigClass setzen. 
        Me.Config = Config

        ' Lokalen Pointer zum FastFinderCommons.DLM setzen. 
        _dlm = pdlm

        ' Lokalen Pointer zu FastFinderCommons.Configuration.TranslationClass setzen. 
        trans = FFPrepMain.trans

        ' Alles anpassen
        Label2.Text = trans.late(533, "Domäne:")
        Label3.Text = trans.late(270, "Name:")
        Button1.Text = trans.late(193, "OK")
        Button2.Text = trans.late(192, "Abbrechen")
        Me.Text = trans.late(534, "Benutzer hinzufügen")
        Label1.Text = trans.late(535, "Beachten Sie, daß an der angegebenen Domäne bereits ein Benutzerkonto mit " & _
            "dem angegebenen Namen existieren muß.") & trans.late(536, "In einer Windows-Arbeitsgruppe geben Sie den Namen des Server-Rechners als Domäne ein.")

        Return Me.ShowDialog()
    End Function

    Public Property UserName() As String
        Get
            ' An empty domain yields the bare name, e.g. "" and "bob" give "bob", while "CORP" and
            ' "bob" give "CORP\bob".
            Dim Domain As String = ComboBox1.Text

            If Domain.Length() = 0 Then
                Return TextBox1.Text
            Else
                Return Domain & "\" & TextBox1.Text
            End If
        End Get
        Set(ByVal Value As String)
            ' "CORP\bob" splits into domain "CORP" and name "bob"; a value without a backslash
            ' clears the domain and puts the whole value in the name box.
            Dim d As String() = Value.Split("\"c)

            If d.Length > 1 Then
                ComboBox1.Text = d(0)
                TextBox1.Text = d(1)
            Else
                ComboBox1.Text = ""
                TextBox1.Text = d(0)
            End If
        End Set
    End Property

    Public Property Domains() As System.Collections.IEnumerable
        Get
            Return ComboBox1.Items
        End Get
        Set(ByVal NewDomains As System.Collections.IEnumerable)
            Dim d As String

            ' The list is always cleared first, so under SQL authentication it stays empty and no
            ' domain can be picked from it.
            ComboBox1.Items.Clear()

            If FastFinderCommons.Configuration.SQLAuthenticate Then
                Exit Property
            End If

            For Each d In NewDomains
                ' Repeated entries in the source are added only once.
                If ComboBox1.Items.Contains(d) = False Then
                    ComboBox1.Items.Add(d)
                End If
            Next
        End Set
    End Property

    Protected Overloads Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Only an OK close touches the server; any other close skips login creation.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Dim cmdText As String

            Cursor = Cursors.WaitCursor
            Try
                Try
                    ' Closing brackets are doubled so the name stays inside the bracketed
                    ' identifier; single quotes are likewise doubled inside the quoted literal.
                    Dim loginName As String = Me.UserName.Replace("]", "]]")
                    If FastFinderCommons.Configuration.SQLAuthenticate Then
                        cmdText = "CREATE LOGIN [" & loginName & "] WITH PASSWORD='" & Me.UserName.Replace("'", "''") & "' , CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF"
                    Else
                        cmdText = "CREATE LOGIN [" & loginName & "] FROM WINDOWS"
                    End If
                    _dlm.SQLExecute(cmdText, 1, "DLM_SE", Nothing)
                Catch ex As SqlClient.SqlException
                    If ex.Number = 15025 Then
                        ' Logname already exists in this Server. 
                        ' OK
                    Else
                        ' Some other error occured. ABORT. 
                        FastFinderCommons.Utils.ExceptionBox("SQL.User.Add", ex)
                        ' Cancelling the close keeps the dialog open with its entries, so the user
                        ' can correct them and press OK again.
                        e.Cancel = True
                    End If
                End Try
            Finally
                ' The cursor is restored even when an exception other than SqlException leaves the
                ' inner handler.
                Cursor = Cursors.Default
            End Try
        End If
        MyBase.OnClosing(e)
    End Sub

    Private Sub ComboBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.TextChanged
        ' OK is enabled only when a name is entered; the domain may stay empty. Both text handlers
        ' share this rule.
        Button1.Enabled = (TextBox1.Text.Length() > 0)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Button1.Enabled = (TextBox1.Text.Length() > 0)
    End Sub
End Class
