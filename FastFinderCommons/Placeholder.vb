' Namespace imported by FFprep's WizardForm; nothing of it is used.
Namespace Global.FastFinderCommons.LanguageConversion
End Namespace
