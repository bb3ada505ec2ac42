' Lets the user choose who receives a document for review. The first list entry returns it to the
' editor, followed by each loaded user whose user-group value is at least 2, with any domain
' prefix removed. Captions come from DB.trans.late lookups with German defaults, and UserName
' exposes the chosen text.
Option Compare Text
Option Strict On
Option Explicit On 
Option Infer Off

Friend Class PrueferForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend ReadOnly Property UserName() As String
        Get
            Return ComboboxName.Text
        End Get
    End Property

    Private Sub PrueferForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ButtonOK.Text = DB.trans.late(193, "OK")
        ButtonCancel.Text = DB.trans.late(192, "Abbrechen")
        Label1.Text = DB.trans.late(940, "Nach dem Speichern des Dokuments  kann es nur noch von einem Prüfer zurückgegeben oder freigegeben werden.")
        Label2.Text = DB.trans.late(941, "Zur Prüfung geben an:")
        Me.Text = DB.trans.late(942, "Zur Prüfung geben")

        With ComboboxName
            .Items.Clear()
            ' Index 0 is always the return-to-editor entry, and the preselection at the end relies
            ' on that position.
            .Items.Add(DB.trans.late(943, "an Bearbeiter zurückgeben"))

            Try
                '------------------- Namen einfügen ----------------------
                If DB.isDataAvailable(False) Then

                    Dim teststring As String

                    For Each Item As String In DB.Config.LoadedUsers()
                        If DB.Config.AsInteger(FastFinderCommons.Configuration.ConfigItem.UserGroup, Item) >= 2 Then
                            teststring = Item

                            'Teststring nur den reinen Namen ohne Domain, falls doch verwendet
                            Dim teststring1 As Int32 = teststring.IndexOf("\")
                            If teststring1 >= 0 Then
                                ' For example, "DOMAIN\smith" has its backslash at index 6, so the
                                ' name becomes "smith".
                                teststring = teststring.Substring(teststring1 + 1)
                            End If

                            .Items.Add(teststring)
                        End If
                    Next

                End If
            Catch ex As Exception
                ' A failure is only logged, and any names added before it stay in the list.
                Debug.WriteLine(Now() & ": " & "Fehler bei Laden der Prüfer-Namen: " & ex.Message)
            End Try

            ' With no reviewers listed, the return entry is selected; otherwise the first reviewer
            ' is preselected.
            If .Items.Count = 1 Then .SelectedIndex = 0 Else .SelectedIndex = 1

        End With

    End Sub


End Class
