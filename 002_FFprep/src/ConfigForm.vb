' Declares the configuration form's state: a default font, a translation object, a DLM instance
' and a folder browser dialog. None has an initializer, so each is Nothing until it is assigned.
Imports FastFinderCommons

Partial Public Class ConfigForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private DefaultUserFont As System.Drawing.Font
#Region "Config Properties"
    Private trans As FastFinderCommons.Configuration.TranslationClass
#End Region

#Region "Variables"
    Private _dlm As DLM

    Private FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
#End Region

End Class
