' Runs a wizard that creates the SQL Server database DLM_SE in a chosen folder, then its tables,
' indexes and roles, and shows progress while it works. Execute stores the server name and creates
' the DLM and translation objects, then hands control to the base wizard, whose PreparePage,
' FinishPage and PageActive events drive the pages. PreparePage suggests a folder, and FinishPage
' makes sure that folder exists and holds no old data or log file. PageActive on the progress page
' then runs the steps in order: CREATE DATABASE through master on _Server, then tables, indexes
' and roles inside DLM_SE. After the first step theDLM.ServerName is set, and every later
' SQLExecute call passes Nothing as its server.
Imports FastFinderCommons
Imports FastFinderCommons.Utils
Imports FastFinderCommons.DLM
Imports FastFinderCommons.Configuration
Imports System.IO
Imports Scripting

Public Class CreateDatabaseForm
  Inherits WizardForm

  ' Enthält die allgemeinen Datenbankroutinen
  Private theDLM As DLM
  ' Enthält die Übersetzungen
  Private trans As TranslationClass
  ''' <summary>
  ''' Server name handed to Execute; used for CREATE DATABASE against master and then copied to
  ''' theDLM.ServerName for all later steps.
  ''' </summary>
  Private _Server As String
  ' Fett-Schrift für die Fortschrittsanzeige, wird einmal erstellt
  Private BoldFont As Font

  ''' <summary>
  ''' Erstellt die Datenbank.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Every caption is read through trans, which only Execute assigns, so the form must be started
  ''' through Execute and not shown directly, or trans is still Nothing here.
  ''' </summary>
  Private Sub CreateDatabaseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Übersetzungen durchführen...
    PageDBFile.Text = trans.Late(4, "Verzeichnis")
    Label1.Text = trans.Late(619, "Speicherort für die Datenbank")
    PageProgress.Text = trans.Late(621, "Fortschritt")
    PageProgress.ToolTipText = trans.Late(622, "Die Datenbank wird erstellt. Dieser Vorgang kann einige Zeit in Anspruch nehmen. ") _
      & trans.Late(623, "Bitte warten Sie...")
    LabelStep3.Text = trans.Late(624, "Berechtigungsgruppen definieren")
    LabelStep2.Text = trans.Late(625, "Tabellen erstellen")
    LabelStep1.Text = trans.Late(626, "Datenbank anlegen")
    PageSuccess.Text = trans.Late(994, "Ergebnis")
    ' The numbered notes are joined with neueZeile between them to fill the multi-line text box.
    TextBox1.Text = trans.Late(609, "Hinweis:") & neueZeile _
      & trans.Late(610, "1. Für den Benutzer der Datenbank muss in Windows ein Benutzerkonto angelegt sein.") & neueZeile _
      & trans.Late(611, "2. 'Prüfer', 'Anwender' und 'Viewer' sind Mitglied der Gruppe Benutzer") & neueZeile _
      & trans.Late(612, "3. Die Anmeldung an der Datenbank erfolgt ausschließlich über die Windowsauthorisierung.") & neueZeile _
      & trans.Late(613, "4. Jeder Benutzer der Datenbank muss einer der oben genannten Rollen zugeordet sein.") & neueZeile _
      & trans.Late(614, "5. Durch die Zuordnung des Benutzers zu einer Rolle wird seine Berechtigung geregelt.") & neueZeile _
      & trans.Late(615, "6. Ist ein Benutzer mehreren Rollen zugeordet, so gilt die Berechtigung mit der höchtsten Rolle.") & neueZeile _
      & trans.Late(616, "Reihenfolge: 'SysAdmin', 'Prüfer', 'Anwender', 'Viewer'") & neueZeile _
      & trans.Late(617, "7. Der 'SysAdmin' hat immer alle Rechte.")
    PageSuccess.ToolTipText = trans.Late(627, "Die Datenbank wurde erfolgreich erstellt.")
    Me.Text = trans.Late(628, "Datenbank erstellen")
    ButtonSelectFolder.Text = trans.Late(917, "ändern")
  End Sub

  ''' <summary>
  ''' Returns whatever the base wizard's Execute returns for this run.
  ''' </summary>
  Friend Overloads Function Execute(ByVal Server As String) As Boolean
    _Server = Server

    ' Both objects are created here before MyBase.Execute, so they exist before Load and the page
    ' events use them.
    theDLM = New DLM()
    trans = New TranslationClass()

    PageDBFile.ToolTipText = trans.Late(618, "Wo soll die Datenbank gespeichert werden?")

    Return MyBase.Execute(trans)
  End Function

  ''' <summary>
  ''' On PageDBFile this suggests a default folder, and on PageProgress it clears the progress
  ''' display from any earlier visit.
  ''' </summary>
  Private Sub CreateDatabaseForm_PreparePage(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage, ByVal IsForward As Boolean) Handles Me.PreparePage
    If Page Is PageDBFile Then
      ' Das Laufwerk mit dem größten freien Speicherplatz suchen.
      Dim LW_max_Platz As String = "C:"
      Dim FS_object As New FileSystemObject
      Dim s As String = ""
      Dim d_freie_Bytes As Int64 = 0
      For Each d As Drive In FS_object.Drives
        ' Only fixed drives count, and the strict ">" keeps the earlier drive on a tie. Example:
        ' C: with 20 GB free and D: with 80 GB free gives D:, so the text becomes "D:\FFDB".
        If d.DriveType = DriveTypeConst.Fixed Then
          If CLng(d.FreeSpace) > d_freie_Bytes Then
            LW_max_Platz = d.Path()
            d_freie_Bytes = CLng(d.FreeSpace)
          End If
        End If
      Next
      LW_max_Platz &= "\FFDB"
      TextBoxDBFolder.Text = LW_max_Platz
      Label2.Text = String.Format(trans.Late(629, "In diesem Ordner werden die zwei Dateien '{0}' und '{1}' erstellt, in denen die Datenbankinhalte gespeichert werden."), "DLM_SE_dat.mdf", "DLM_SE_log.ldf")
    ElseIf Page Is PageProgress Then
      ResetProgress()
    End If
  End Sub

  ''' <summary>
  ''' Runs when leaving a page; setting Cancel keeps the wizard on it. The checks matter because
  ''' CREATE DATABASE later uses exactly these two file paths in this folder.
  ''' </summary>
  Private Sub CreateDatabaseForm_FinishPage(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage, ByRef Cancel As Boolean) Handles Me.FinishPage
    If Page Is PageDBFile Then
      Dim Directory As String = TextBoxDBFolder.Text
      ' A missing folder may be created on request; declining or a failed CreateDirectory cancels.
      If Not System.IO.Directory.Exists(Directory) Then
        If MsgBox(trans.Late(630, "Der Ordner existiert nicht. Soll der Ordner erstellt werden?"), MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, trans.Late(631, "Ordner existiert nicht")) = MsgBoxResult.Yes Then
          Try
            System.IO.Directory.CreateDirectory(Directory)
          Catch ex As Exception
            MsgBox(String.Format(trans.Late(632, "Der Ordner konnte nicht erstellt werden. Meldung: {0}"), ex.Message), MsgBoxStyle.Critical, "Fehler")
            Cancel = True
            Exit Sub
          End Try
        Else
          Cancel = True
          Exit Sub
        End If
      End If

      ' If the user declines the deletion, Cancel is set to True and the wizard stays on this page.
      If (System.IO.File.Exists(System.IO.Path.Combine(Directory, "DLM_SE_dat.mdf")) OrElse System.IO.File.Exists(System.IO.Path.Combine(Directory, "DLM_SE_log.ldf"))) Then
        If MsgBox(String.Format(trans.Late(633, "Mindestens eine der Datenbankdateien {0} und {1} existieren in dem angegebenen Ordner bereits. Sollen die Dateien unwiederruflich gelöscht werden?"), "DLM_SE_dat.mdf", "DLM_SE_log.ldf"), _
        MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, trans.Late(186, "Löschen bestätigen")) = MsgBoxResult.Yes Then
          Try
            ' Both deletes share one Try, so a failure on the first skips the second. File.Delete
            ' does not throw for a file that is absent, so it works when only one of the two files
            ' exists.
            System.IO.File.Delete(System.IO.Path.Combine(Directory, "DLM_SE_dat.mdf"))
            System.IO.File.Delete(System.IO.Path.Combine(Directory, "DLM_SE_log.ldf"))
          Catch ex As Exception
            MsgBox(String.Format(trans.Late(634, "Die Dateien konnten nicht gelöscht werden. Meldung: {0}"), ex.Message))
            Cancel = True
          End Try
        Else
          Cancel = True
        End If
      End If
    End If
  End Sub
#Region "Fortschrittsanzeige"
  ''' <summary>
  ''' Puts all three step labels back to the normal font and hides the three check pictures.
  ''' </summary>
  Private Sub ResetProgress()
    LabelStep1.Font = Me.Font
    LabelStep2.Font = Me.Font
    LabelStep3.Font = Me.Font
    PictureBox1.Visible = False
    PictureBox2.Visible = False
    PictureBox3.Visible = False
  End Sub
  ''' <summary>
  ''' BeginNotEnd True bolds the stage's label and False shows its picture; a Stage outside 1 to 3
  ''' changes nothing but still refreshes. Refresh paints at once, because the creation steps run
  ''' inside the same event handler.
  ''' </summary>
  Private Sub DisplayProgress(ByVal BeginNotEnd As Boolean, ByVal Stage As Integer)
    ' Created on first use, reused for every stage, and disposed in the Disposed handler.
    If BoldFont Is Nothing Then BoldFont = New Font(Me.Font, FontStyle.Bold)
    Select Case Stage
      Case 1 'Datenbank anlegen
        If BeginNotEnd Then
          LabelStep1.Font = BoldFont
        Else
          PictureBox1.Visible = True
        End If
      Case 2 'Tabellen erstellen
        If BeginNotEnd Then
          LabelStep2.Font = BoldFont
        Else
          PictureBox2.Visible = True
        End If
      Case 3 'Berechtigungsgruppen anlegen
        If BeginNotEnd Then
          LabelStep3.Font = BoldFont
        Else
          PictureBox3.Visible = True
        End If
    End Select
    Me.Refresh()
  End Sub

  Private Sub CreateDatabaseForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    If BoldFont IsNot Nothing Then
      BoldFont.Dispose()
      BoldFont = Nothing
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Any exception stops the remaining steps, and the wizard stays on this page after the exception
  ''' box signals the failure.
  ''' </summary>
  Private Sub CreateDatabaseForm_PageActive(ByVal Sender As Object, ByVal Page As System.Windows.Forms.TabPage) Handles Me.PageActive
    ' Next stays disabled while the steps run; Finally restores the cursor and enables Next only
    ' if every step completed.
    If Page Is PageProgress Then
      Me.Cursor = Cursors.WaitCursor
      Me.CanGoNext = False
      Dim Succeeded As Boolean = False

      Try
        DisplayProgress(True, 1)
        ' Die Datenbank anlegen.
        Dim FileDirectory As String = TextBoxDBFolder.Text
        Dim FileName As String = System.IO.Path.Combine(FileDirectory, "DLM_SE_dat.mdf")
        Dim FileNameLog As String = System.IO.Path.Combine(FileDirectory, "DLM_SE_log.ldf")
        ' Single quotes in the paths are doubled to keep the T-SQL literal valid, e.g. C:\Team's
        ' DB gives 'C:\Team''s DB\DLM_SE_dat.mdf'. Sizes are in MB: 100 MB data growing by 10%,
        ' and a 3 MB log. It runs in master because DLM_SE does not exist yet.
        theDLM.SQLExecute("CREATE DATABASE DLM_SE ON (NAME=DLM_SE_dat, FILENAME ='" + FileName.Replace("'", "''") + "', SIZE = 100, FILEGROWTH = 10%) LOG ON (NAME=DLM_SE_log, FILENAME ='" + FileNameLog.Replace("'", "''") + "', SIZE = 3)", 1, "master", _Server)
        DisplayProgress(False, 1)

        ' Set only after the database exists; later calls name "DLM_SE" as database and pass
        ' Nothing for the server.
        theDLM.ServerName = _Server

        ' Alle Tabellen erstellen
        CreateTables()

        ' Alle Indizies erstellen
        CreateIndexes()

        ' Alle Berechtigungsgruppen anlegen.
        CreateRoles()
        Succeeded = True
      Catch ex As Exception
        ExceptionBox(trans.Late(635, "Unerwarterter Ausnahmefehler beim Erstellen der Datenbank."), ex)
      Finally
        Me.Cursor = Cursors.Default
        Me.CanGoNext = Succeeded
      End Try
      If Not Succeeded Then Exit Sub

      ' Reached only on success: moves the wizard to PageSuccess and disables going back, so the
      ' steps cannot run a second time over the new database.
      Me(True) = PageSuccess
      Me.CanGoPrevious = False
    End If
  End Sub

  ''' <summary>
  ''' A failing CREATE TABLE ends the method and is reported by PageActive. A SqlException from the
  ''' settings insert only shows a message box and creation goes on; other exception types still
  ''' propagate.
  ''' </summary>
  Private Sub CreateTables()
    DisplayProgress(True, 2)

    ' Alle Tabellen erstellen
    Dim TS As TableSpec
    For Each TS In Tables.Values
      CreateTable(TS)
    Next

    Try
      ' Die Einstellung "LetzteDBAktualisierung" vornehmen.
      theDLM.SQLParam(Tables(13), "LetzteDBAktualisierung", Now)
      Dim insert_statement As String = theDLM.CreateInsertCommandText(Tables(13))
      theDLM.SQLExecute(insert_statement, 1, "DLM_SE", Nothing)
    Catch ex As System.Data.SqlClient.SqlException
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, _
       "Die Tabelle " + Tables(13).Name + " konnte nicht initialisiert werden.")
    End Try

    DisplayProgress(False, 2)
  End Sub

  ''' <summary>
  ''' Builds one CREATE TABLE from the spec. Example: fields A "int" and B "nvarchar(50)" plus
  ''' MoreArgs X give "CREATE TABLE T ([A] int, [B] nvarchar(50) X)". The first flag puts commas
  ''' only between written columns, so skipped AdditionalField entries leave no stray comma.
  ''' </summary>
  Private Sub CreateTable(ByVal TS As TableSpec)
    Dim such As String = String.Format("CREATE TABLE {0} (", TS.Name)

    Dim first As Boolean = True
    Dim fs As FieldSpec
    For Each fs In TS.Fields
      ' Wenn es ein zusätzliches Feld ist, so soll es nicht erstellt werden.
      If Not TypeOf (fs) Is AdditionalField Then
        If Not first Then
          such = such & ", "
        End If
        first = False
        such = such & "[" & fs.Name & "] " & fs.TypeSpec
      End If
    Next

    If Not TS.MoreArgs Is Nothing Then
      such = such & " " & TS.MoreArgs
    End If

    such = such & ")"

    theDLM.SQLExecute(such, 1, "DLM_SE", Nothing)

    ' AlterAdd runs as its own statement, after the table exists.
    If Not TS.AlterAdd Is Nothing Then
      such = String.Format("ALTER TABLE {0} ADD {1}", TS.Name, TS.AlterAdd)

      theDLM.SQLExecute(such, 1, "DLM_SE", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Runs after all tables exist. The name IDate is reused on several tables, which works because
  ''' SQL Server index names only need to be unique within one table. Only IPNMD5 is UNIQUE, so
  ''' duplicate values in that column are rejected.
  ''' </summary>
  Private Sub CreateIndexes()
    CreateIndex("IDate", Tables(0).Name, DFN(24))
    CreateIndex("IDate", Tables(5).Name, "Date")
    CreateIndex("IErw", Tables(0).Name, DFN(8))
    CreateIndex("IPNMD5", Tables(0).Name, DFN(10), "UNIQUE")
    CreateIndex("IDate", Tables(1).Name, DFN(24))
    CreateIndex("IDate", Tables(2).Name, DFN(24))
    CreateIndex("IDate", Tables(4).Name, DFN(24))
    CreateIndex("IDate", Tables(3).Name, DFN(24))
  End Sub

  ''' <summary>
  ''' The optional unique text sits between CREATE and INDEX; with the default "" the statement
  ''' reads "CREATE  INDEX", which is still valid.
  ''' </summary>
  Private Sub CreateIndex(ByVal index_name As String, ByVal table_name As String, ByVal column_name As String, Optional ByVal unique As String = "")
    Debug.WriteLine("CREATE " + unique + " INDEX [" + index_name + "] ON [" + table_name + "] ([" + column_name + "])" + "done!")
    theDLM.SQLExecute("CREATE " + unique + " INDEX [" + index_name + "] ON [" + table_name + "] ([" + column_name + "])", 1, "DLM_SE", Nothing)
  End Sub

  ''' <summary>
  ''' Creates each role in Roles and then grants it rights on every table, so Grant runs once per
  ''' right, per role and per table.
  ''' </summary>
  Private Sub CreateRoles()
    DisplayProgress(True, 3)

    For Each Name As String In Roles
      theDLM.SQLExecute("CREATE ROLE " + Name, 1, "DLM_SE", Nothing)

      Dim TS As TableSpec
      For Each TS In Tables.Values
        CreateRole(TS, Name)
      Next
    Next

    DisplayProgress(False, 3)
  End Sub

  ''' <summary>
  ''' Every role gets SELECT on every table. Select Case takes the first Case whose name matches.
  ''' DLM_SldEdgeViewers is left without INSERT and DELETE on the Tables(0) group and without UPDATE
  ''' on the Tables(1) to (4) group. Tables(9), (7) and (8) get SELECT only, and any table not
  ''' listed gets ALL.
  ''' </summary>
  Private Sub CreateRole(ByVal TS As TableSpec, ByVal RoleName As String)
    ' Für jeden Rolle und jede Tabelle werden die Rechte hier bestimmt.
    Grant("SELECT", TS.Name, RoleName)
    Select Case TS.Name
      Case Tables(13).Name
        Grant("UPDATE", TS.Name, RoleName)
      Case Tables(0).Name
        If Not RoleName = "DLM_SldEdgeViewers" Then
          Grant("INSERT", TS.Name, RoleName)
          Grant("DELETE", TS.Name, RoleName)
        End If
        Grant("UPDATE", TS.Name, RoleName)
      Case Tables(1).Name, Tables(4).Name, Tables(2).Name, Tables(3).Name
        ' [BUG 2133]
        If Not RoleName = "DLM_SldEdgeViewers" Then
          Grant("INSERT", TS.Name, RoleName)
          Grant("DELETE", TS.Name, RoleName)
          Grant("UPDATE", TS.Name, RoleName)
        End If
      Case Tables(6).Name
        If Not RoleName = "DLM_SldEdgeViewers" Then
          Grant("INSERT", TS.Name, RoleName)
          Grant("UPDATE", TS.Name, RoleName)
        End If
        ' DELETE on this table is granted to every role, DLM_SldEdgeViewers included.
        Grant("DELETE", TS.Name, RoleName)
      Case Tables(9).Name, Tables(7).Name, Tables(8).Name
      Case Tables(10).Name
        Grant("UPDATE", TS.Name, RoleName)
        Grant("DELETE", TS.Name, RoleName)
        Grant("INSERT", TS.Name, RoleName)
      Case Else
        Grant("ALL", TS.Name, RoleName)
    End Select

  End Sub

  ''' <summary>
  ''' Joins the privilege, table and role into one GRANT without brackets, so the names must be
  ''' valid plain identifiers.
  ''' </summary>
  Private Sub Grant(ByVal PRIVILEGE_TYPE As String, ByVal Table As String, _
   ByVal RoleName As String)

    theDLM.SQLExecute("GRANT " + PRIVILEGE_TYPE + " ON " + Table + " TO " + RoleName, 1, "DLM_SE", Nothing)
  End Sub

  Private Sub ButtonSelectFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectFolder.Click
    Dim Verz As String = Utils.Verzeichnis(trans, trans.Late(620, "Wählen Sie das Verzeichnis für die Datenbank:"), True, trans.Late(619, "Speicherort für die Datenbank:"), TextBoxDBFolder.Text)
    ' For a String, "= Nothing" is also True for "", so an empty result leaves the current folder
    ' unchanged.
    If Not Verz = Nothing Then
      TextBoxDBFolder.Text = Verz
    End If
  End Sub
End Class
