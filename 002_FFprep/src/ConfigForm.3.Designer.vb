Partial Public Class ConfigForm
    Inherits System.Windows.Forms.Form

    Private WithEvents cbNeueRevision As System.Windows.Forms.CheckBox
    Private WithEvents cbAssiForName As System.Windows.Forms.CheckBox
    Private WithEvents lbl11Autor As System.Windows.Forms.Label
    Private WithEvents TextBoxAuthor As System.Windows.Forms.TextBox
    Friend WithEvents cbUseSSL As System.Windows.Forms.CheckBox
    Private WithEvents tpAssi As System.Windows.Forms.TabPage
    Friend WithEvents gbDateinamensAssistent As System.Windows.Forms.GroupBox
    Private WithEvents cbDateinamenAssiUeberSondertabellen As System.Windows.Forms.CheckBox
    Private WithEvents cbUseDateinamenAssi As System.Windows.Forms.CheckBox
    Private WithEvents cbDateinamenAssiUeberAlleTypen As System.Windows.Forms.CheckBox
    Private WithEvents gpDNAssiMethod As System.Windows.Forms.GroupBox
    Private WithEvents rbProperties As System.Windows.Forms.RadioButton
    Private WithEvents rbTime As System.Windows.Forms.RadioButton
    Private WithEvents rbDatum As System.Windows.Forms.RadioButton
    Private WithEvents rbLfdNr As System.Windows.Forms.RadioButton
    Private WithEvents gbStati As System.Windows.Forms.GroupBox
    Private WithEvents cbAuchSEStatiSetzen As System.Windows.Forms.CheckBox
    Private WithEvents gpLfdNrnProErweiterung As System.Windows.Forms.GroupBox
    Private WithEvents lbLfdNrPwd As System.Windows.Forms.Label
    Private WithEvents lbLfdNrPsm As System.Windows.Forms.Label
    Private WithEvents lbLfdNrDft As System.Windows.Forms.Label
    Private WithEvents lbLfdNrAsm As System.Windows.Forms.Label
    Private WithEvents lbLfdNrPar As System.Windows.Forms.Label
    Private WithEvents LfdNrPwd As System.Windows.Forms.NumericUpDown
    Private WithEvents LfdNrPsm As System.Windows.Forms.NumericUpDown
    Private WithEvents LfdNrDft As System.Windows.Forms.NumericUpDown
    Private WithEvents LfdNrAsm As System.Windows.Forms.NumericUpDown
    Private WithEvents LfdNrPar As System.Windows.Forms.NumericUpDown
    Private WithEvents gpLfdNrnUeberAlles As System.Windows.Forms.GroupBox
    Private WithEvents LfdNr As System.Windows.Forms.NumericUpDown
    Private WithEvents lbLfdNr As System.Windows.Forms.Label
    Private WithEvents cbPflichtfeld As System.Windows.Forms.CheckBox

End Class
