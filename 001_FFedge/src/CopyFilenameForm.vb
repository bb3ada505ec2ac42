' Proposes a target path and file name for copying a document. Setting Daten copies the document's
' field values into DoksRow. When config flag 101 is set, the name comes from GenerateFileName;
' otherwise a saved document keeps its real name and an unsaved one is called "neu" plus its
' extension. Saved documents keep their folder, while unsaved ones get a folder from config key
' 66, 67 or 68, chosen by extension. Extension does the same for a bare extension, and a
' generation error opens the metadata editor and sets DialogResult to Retry.
Option Compare Text
Imports FastFinderCommons
Friend Class CopyFilenameForm
    Inherits FileForm

    Dim GeneratedFileName As String = ""
    Dim _gf As GenerateFileName
    Friend Overridable WriteOnly Property Daten() As FFDocument
        Set(ByVal Value As FFDocument)
            ' Set to OK first, so a GenerationError raised later during this setter can still
            ' replace it with Retry.
            DialogResult = Windows.Forms.DialogResult.OK
            _Daten = Value
            myExtension = DB.getExtensionFromDocumentTypeConstants(Value.SEDocument.Type)


            DoksRow = New Dictionary(Of DLM.FieldIDs, String)

            For Each dlmfeld As DLM.FieldSpec In DLM.Tables(0).Fields
                ' A field whose value cannot be read, or whose ID is already in DoksRow, is
                ' skipped silently by the empty Catch.
                If (Not _Daten Is Nothing) Then
                    Try
                        DoksRow.Add(dlmfeld.FieldID, CStr(_Daten.Item(dlmfeld.FieldID).asString))
                    Catch ex As Exception

                    End Try
                Else
                    DoksRow.Add(DLM.FieldIDs.Filetype, myExtension)
                    Exit For
                End If
            Next

            ' A saved document keeps its current folder, so only the file name is chosen here.
            If Value.isSaved Then
                If DB.Config.AsBoolean(101) Then
                    _gf = New GenerateFileName(DB.Config, DB.GlobalDLM)
                    AddHandler _gf.GenerationError, AddressOf GenerateFileName_GenerationError

                    Dim konfiguration As New FastFinderCommons.Configuration.DateinamenAssiConfigClass
                    konfiguration.GetFromConfig(DB.Config)
                    _gf.DateinamenAssiConfig = konfiguration

                    _gf.Erweiterung = myExtension
                    _gf.DoksRow = DoksRow
                    GeneratedFileName = _gf.Filename
                Else

                    ' Without flag 101 the copy keeps the document's real name.
                    GeneratedFileName = Value.GetFileNameReal

                End If

                Me.OriginalFolder = Value.getPath

                ' For example, folder "C:\a" and name "x.par" give "C:\a\x.par".
                myPathAndName = Value.getPath & "\" & GeneratedFileName
            Else
                Dim pfad As String = ""
                ' An unsaved document has no folder of its own, so the folder comes from config
                ' below.
                tbFilename.Text = ""
                OriginalFolder = Nothing

                If DB.Config.AsBoolean(101) Then
                    _gf = New GenerateFileName(DB.Config, DB.GlobalDLM)
                    AddHandler _gf.GenerationError, AddressOf GenerateFileName_GenerationError

                    Dim konfiguration As New FastFinderCommons.Configuration.DateinamenAssiConfigClass
                    konfiguration.GetFromConfig(DB.Config)
                    _gf.DateinamenAssiConfig = konfiguration
                    _gf.Erweiterung = myExtension
                    _gf.DoksRow = DoksRow
                    GeneratedFileName = _gf.Filename
                Else

                    GeneratedFileName = "neu" & myExtension

                End If
                Try
                    ' Option Compare Text makes these cases ignore letter case, so ".DFT" is also
                    ' matched.
                    Select Case myExtension
                        Case ".dft"
                            Try
                                ' A drawing is placed beside its first model with only the
                                ' extension changed, for example "C:\m\p.par" becomes
                                ' "C:\m\p.dft". Any failure falls back to the drawing folder from
                                ' config key 66.
                                Dim _FirstModel As New FFDocument(Value.FirstModel)
                                If _FirstModel IsNot Nothing Then
                                    pfad = System.IO.Path.ChangeExtension(_FirstModel.getPathAndNameReal, ".dft")
                                Else
                                    pfad = DB.Config.AsString(66) & "\" & GeneratedFileName
                                End If

                            Catch ex As Exception
                                pfad = DB.Config.AsString(66) & "\" & GeneratedFileName
                            End Try

                        Case ".asm", ".pwd"
                            pfad = DB.Config.AsString(68) & "\" & GeneratedFileName
                        Case Else
                            pfad = DB.Config.AsString(67) & "\" & GeneratedFileName
                    End Select
                Catch

                End Try

                ' If the Select throws, pfad keeps its empty start value.
                myPathAndName = pfad
            End If

            ' The extension is stored for the assistant button, which reads it when the text box
            ' is empty.
            ButtonAssi.Tag = System.IO.Path.GetExtension(myPathAndName)

        End Set
    End Property
    Friend WriteOnly Property Extension() As String
        Set(ByVal Value As String)
            ' Adds a leading dot when it is missing, so "par" becomes ".par".
            If Value.StartsWith(".") Then
                myExtension = Value
            Else
                myExtension = "." & Value
            End If

            If DB.Config.AsBoolean(101) Then
                _gf = New GenerateFileName(DB.Config, DB.GlobalDLM)
                AddHandler _gf.GenerationError, AddressOf GenerateFileName_GenerationError

                Dim konfiguration As New FastFinderCommons.Configuration.DateinamenAssiConfigClass
                konfiguration.GetFromConfig(DB.Config)
                _gf.DateinamenAssiConfig = konfiguration

                _gf.Erweiterung = myExtension
                ' No document is given here, so the generator gets whatever DoksRow an earlier
                ' Daten set left, or Nothing.
                _gf.DoksRow = DoksRow
                GeneratedFileName = _gf.Filename
            Else

                GeneratedFileName = "neu" & myExtension

            End If
            ' Same folder choice as for unsaved documents in Daten, but without the first-model
            ' lookup for drawings.
            Select Case myExtension
                Case ".dft"
                    myPathAndName = DB.Config.AsString(66) & "\" & GeneratedFileName
                Case ".asm", ".pwd"
                    myPathAndName = DB.Config.AsString(68) & "\" & GeneratedFileName
                Case Else
                    myPathAndName = DB.Config.AsString(67) & "\" & GeneratedFileName
            End Select

            ButtonAssi.Tag = System.IO.Path.GetExtension(myPathAndName)
        End Set
    End Property

    Dim _Daten As FFDocument
    Dim DoksRow As Dictionary(Of DLM.FieldIDs, String)

    Private Sub ButtonAssi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAssi.Click
        Dim ext As String
        If tbFilename.Text.Length > 0 Then
            ext = System.IO.Path.GetExtension(tbFilename.Text)
        ElseIf ButtonAssi.Tag IsNot Nothing Then
            ext = CStr(ButtonAssi.Tag)
        Else
            ext = ""
        End If

        ' The assistant works on the same DoksRow, and its name replaces the text box only when it
        ' closes with OK.
        Dim form As New DateinamenAssistent(DoksRow, DB.Config, DB.GlobalDLM)
        If form.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tbFilename.Text = form.FileName
        End If

    End Sub

    Private Sub CopyFilenameForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ButtonAssi.Text = DB.trans.late(856, "Assistent...")
    End Sub

    ''' <summary>
    ''' Lets the user complete the missing metadata, then marks the dialog result Retry.
    ''' </summary>
    Private Sub GenerateFileName_GenerationError(ByVal item As DLM.FieldIDs)
        DB.MetaDaten.Document = _Daten
        DB.MetaDaten.Text = DB.trans.late(684, "Metadaten bearbeiten")
        DB.MetaDaten.ShowDialog()
        DialogResult = Windows.Forms.DialogResult.Retry
    End Sub
End Class
