' Holds the designer side of a Windows Forms configuration dialog: disposal of the form's
' component container and the WithEvents fields for its controls. The fields cover a tab control
' with five pages, a user list with group and name editing, several option group boxes, numbered
' status check boxes and labels, and text boxes for special-table names and paths. Because every
' control field is WithEvents, handlers can attach through Handles clauses, and assigning a new
' control to a field moves those handlers to it.
Imports FastFinderCommons

Partial Public Class ConfigForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once from an explicit Dispose call with disposing True, or from finalization with
    ''' False. Only the True path touches managed objects, because during finalization they may
    ''' already have been collected.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The container is checked for Nothing first, since calling Dispose on a missing
            ' container would throw a NullReferenceException.
            If components IsNot Nothing Then components.Dispose()
        End If
        ' The base call runs in both cases and after the form's own cleanup, so the Form still
        ' releases its window handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

#Region "Konfiguration einstellen"
    ''' <summary>
    ''' The user list shows its rows through the two column headers declared below it.
    ''' </summary>
    Private WithEvents UserList As System.Windows.Forms.ListView
    Private WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents Panel4 As System.Windows.Forms.Panel
    Private WithEvents Panel5 As System.Windows.Forms.Panel
    Private WithEvents Panel6 As System.Windows.Forms.Panel
    Private WithEvents lbUsergroup As System.Windows.Forms.Label
    Private WithEvents gbViewerOptions As System.Windows.Forms.GroupBox
    Private WithEvents lbUsername As System.Windows.Forms.Label
    Private WithEvents tbUsername As System.Windows.Forms.TextBox
    Private WithEvents LabelNoSelection As System.Windows.Forms.Label
    Private WithEvents cbGroup As System.Windows.Forms.ComboBox
    Private WithEvents PanelPages As System.Windows.Forms.Panel
    Private WithEvents PanelSelection As System.Windows.Forms.Panel
    Private WithEvents gbAdminOptions As System.Windows.Forms.GroupBox
    Private WithEvents gbPrueferOptions As System.Windows.Forms.GroupBox
    Private WithEvents gbAnwenderOptions As System.Windows.Forms.GroupBox
    Private WithEvents gbDelOwn As System.Windows.Forms.GroupBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents CBStandardBeibehalten As System.Windows.Forms.CheckBox
    Private WithEvents gbDelDoks As System.Windows.Forms.GroupBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents gbBetrachterOptionen As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These fields are declared as six numbered pairs, each CheckBoxViewerStatusN next to
    ''' StatusLabelN. Code that loops over them by index must keep the numbering of both series
    ''' aligned.
    ''' </summary>
    Private WithEvents CheckBoxViewerStatus1 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel1 As StatusLabel
    Private WithEvents CheckBoxViewerStatus2 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel2 As StatusLabel
    Private WithEvents CheckBoxViewerStatus3 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel3 As StatusLabel
    Private WithEvents CheckBoxViewerStatus4 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel4 As StatusLabel
    Private WithEvents CheckBoxViewerStatus5 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel5 As StatusLabel
    Private WithEvents CheckBoxViewerStatus6 As System.Windows.Forms.CheckBox
    Private WithEvents StatusLabel6 As StatusLabel
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    ''' <summary>
    ''' The tab control's five TabPage fields follow it, and each page hosts one group of the
    ''' settings declared in this class.
    ''' </summary>
    Private WithEvents tcConfig As System.Windows.Forms.TabControl
    Private WithEvents tpBenutzer As System.Windows.Forms.TabPage
    Private WithEvents Splitter1 As System.Windows.Forms.Splitter
    Private WithEvents tpBezeichnungen As System.Windows.Forms.TabPage
    Private WithEvents tpSondertabellen As System.Windows.Forms.TabPage
    Private WithEvents tpAuswahllisten As System.Windows.Forms.TabPage
    Private WithEvents tpSonstiges As System.Windows.Forms.TabPage
    ''' <summary>
    ''' StatusLabel7 to StatusLabel12 are declared without matching check boxes, unlike numbers 1 to
    ''' 6 above.
    ''' </summary>
    Private WithEvents StatusLabel8 As StatusLabel
    Private WithEvents StatusLabel7 As StatusLabel
    Private WithEvents StatusLabel9 As StatusLabel
    Private WithEvents StatusLabel10 As StatusLabel
    Private WithEvents StatusLabel11 As StatusLabel
    Private WithEvents StatusLabel12 As StatusLabel
    Private WithEvents lbl01Dokuname As System.Windows.Forms.Label
    Private WithEvents TextBoxDokuBez As System.Windows.Forms.TextBox
    Private WithEvents TextBoxArtikelNr As System.Windows.Forms.TextBox
    Private WithEvents lbl02Artikelnr As System.Windows.Forms.Label
    Private WithEvents gbTxtBezeichnungenEigenschaften As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The gbST1 group combines a label and a text box for the name, a label and a text box for the
    ''' path, and a check box.
    ''' </summary>
    Private WithEvents gbST1 As System.Windows.Forms.GroupBox
    Private WithEvents lbST1Bezeichnung As System.Windows.Forms.Label
    Private WithEvents lbST1Path As System.Windows.Forms.Label
    Private WithEvents tbST1Name As System.Windows.Forms.TextBox
    Private WithEvents tbST1Path As System.Windows.Forms.TextBox
    Private WithEvents cbST1 As System.Windows.Forms.CheckBox
    Private WithEvents gbST2 As System.Windows.Forms.GroupBox
    Private WithEvents tbST2Path As System.Windows.Forms.TextBox
#End Region
End Class
