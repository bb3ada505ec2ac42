Partial Class MetadatenForm
    Inherits System.Windows.Forms.Form

    Private WithEvents lblUserDef5 As System.Windows.Forms.Label
    Private WithEvents lblUserDef4 As System.Windows.Forms.Label
    Private WithEvents UserDef3 As FastFinderCommons.AutoCompleteCombobox
    Private WithEvents UserDef2 As FastFinderCommons.AutoCompleteCombobox
    Private WithEvents UserDef1 As FastFinderCommons.AutoCompleteCombobox
    Private WithEvents lblBenennung3 As System.Windows.Forms.Label
    Private WithEvents lblBenennung2 As System.Windows.Forms.Label
    Private WithEvents lblBenennung1 As System.Windows.Forms.Label
    Private WithEvents UserDef10 As FastFinderCommons.AutoCompleteCombobox
    Private WithEvents lblUserDef10 As System.Windows.Forms.Label
    Private WithEvents KategorieOldStyle As FastFinderCommons.AutoCompleteCombobox
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
End Class
