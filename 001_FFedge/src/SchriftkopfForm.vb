' Builds a title block (Schriftkopf) on the active sheet of a Solid Edge draft. Each enabled row
' of a layout table from the database becomes a positioned, formatted text box, filled with
' document metadata, a custom property, a fixed text, today's date or revision history. On load
' the form lists the layout tables and preselects the one registered for the drawing's template
' and sheet format, with its offset. The OK handler may copy metadata from the first placed model,
' then saves the document, reads the revision history and passes everything to ZeichenKopf, which
' calls MakeTextbox for each box. A double-click exports the sheet's current text boxes to two
' Excel files through OLE DB. Option Compare Text makes string =, > and Select Case comparisons in
' this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports System.Data
Imports System.Data.SqlClient
Imports FastFinderCommons
Imports FastFinderCommons.DLM
Imports System.Data.OleDb

''' <summary>
''' The form keeps the wrapped draft in document for its whole life, and every handler reads and
''' writes metadata through it. Blattformat reads the active sheet anew on each access.
''' </summary>
Friend Class SchriftkopfForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Combo box entry for one layout table. Entries built from a name alone carry offset 0/0 and
    ''' leave the offset fields editable. The three-argument constructor marks the entry as the
    ''' registered default for this template and sheet format, which locks those fields and adds a
    ''' suffix through ToString, the text the ComboBox displays.
    ''' </summary>
    Private Class cbTabellenZeile
        Public Name As String
        Public VersatzX As Double = 0
        Public VersatzY As Double = 0

        Public IsDefault As Boolean = False

        Public Sub New(Name As String)
            Me.Name = Name
        End Sub

        Public Sub New(Name As String, VersatzX As Double, VersatzY As Double)
            Me.Name = Name
            Me.VersatzX = VersatzX
            Me.VersatzY = VersatzY
            IsDefault = True
        End Sub

        Public Overrides Function ToString() As String
            If IsDefault Then
                Return Name & " (Vorlage&Hintergrundblatt entsprechend)"
            Else
                Return Name
            End If
        End Function
    End Class

    ''' <summary>
    ''' Geometry and formatting of one text box, in the units ZeichenKopf produces by dividing table
    ''' values by 1000. X1/X2 are the left and right edges, Y2 is the table origin and Y1 = Y2 -
    ''' Hoehe. Offset shifts both Y values for stacked revision rows, and nachunten (+1 or -1) sets
    ''' the stacking direction. L_Z_R is 0, 1 or 2 and is cast straight to the alignment enum.
    ''' AlwaysTextbox is 1 or 2, as tested in MakeTextbox.
    ''' </summary>
    Private Structure sTBInfo
        Friend Text As String
        Friend X1 As Double
        Friend Y1 As Double
        Friend X2 As Double
        Friend Y2 As Double
        Friend Offset As Double
        Friend Hoehe As Double
        Friend MaxZeichen As Integer
        Friend L_Z_R As Integer
        Friend Schriftart As String
        Friend Schriftgrad As Double
        Friend Fett As Boolean
        Friend Kursiv As Boolean
        Friend Unterstrichen As Boolean
        Friend Color As Double
        Friend AlwaysTextbox As Integer
        Friend nachunten As Double
    End Structure

    Dim document As FFDocument

    ''' <summary>
    ''' Stays False while the constructor sets the checkboxes from the configuration, so their
    ''' CheckedChanged handlers do not write those same values back. It becomes True once setup is
    ''' finished.
    ''' </summary>
    Private newDone As Boolean = False
    ''' <summary>
    ''' Revision history from DB.getAllRevisionsFromDB. The first index selects the column (0 label,
    ''' 1 date, 2 name, 3 text, as mapped in ZeichenKopf) and the second selects the revision.
    ''' ZeichenKopf trims entries from the end of the second dimension.
    ''' </summary>
    Private GesamtRevision(,) As String

    Public Sub New(ByVal theDocument As SolidEdgeFramework.SolidEdgeDocument)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        document = New FFDocument(theDocument)
        ' Setting Checked here raises CheckedChanged, which is ignored because newDone is still
        ' False.
        ChBFromDraft.Checked = DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfFromDraft)
        chbAlwaysBox.Checked = DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfAlwaysErstellen)
        copyMetaFromModel.Checked = DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfCopyMetaDataFromModel)
        newDone = True

    End Sub

    ''' <summary>
    ''' Sheet format key: the active sheet's own name when its section type is 1, otherwise the name
    ''' of its background sheet. Any exception yields an empty string, which the load handler shows
    ''' as a blank label and still uses as the lookup value.
    ''' </summary>
    Private ReadOnly Property Blattformat As String
        Get
            Try
                Dim drft As SolidEdgeDraft.DraftDocument = document.SEDocument
                If drft.ActiveSheet.SectionType = CType(1, SolidEdgeDraft.SheetSectionTypeConstants) Then
                    Return drft.ActiveSheet.Name
                End If
                Return drft.ActiveSheet.Background.Name
            Catch
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Localizes every caption through DB.trans.late (numeric key plus German fallback), then fills
    ''' the table list and preselects an entry. Finding no tables throws into the outer Catch, which
    ''' shows the message and closes the form. A drawing with no registered layout is handled by the
    ''' inner Catch instead: it keeps the first table selected and puts a warning into the OK
    ''' button's tooltip.
    ''' </summary>
    Private Sub SchriftkopfForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            Try
                chbAlwaysBox.Text = DB.trans.late(944, "auch leere Textboxen erstellen")

                GroupBox2.Text = DB.trans.late(945, "Schriftkopftabelle")
                Label1.Text = DB.trans.late(946, "Versatz:")
                Label8.Text = DB.trans.late(947, "Hintergrundblatt:")
                Label7.Text = DB.trans.late(948, "Vorlage:")

                GroupBox1.Text = DB.trans.late(949, "Revisionen")
                ChBFromDraft.Text = DB.trans.late(950, "Informationen aus Draft anstatt aus erstem platzierten  Model ")
                Label9.Text = DB.trans.late(949, "Revisionen")
                rdbAendZeile.Text = DB.trans.late(952, "Nur Änderungszeile der höchsten Revision")
                rdbGesamt.Text = DB.trans.late(953, "Gesamter Schriftkopf aber nur die letzten")

                ButtonOK.Text = DB.trans.late(236, "Erstellen")
                ButtonCancel.Text = DB.trans.late(192, "Abbrechen")

                Text = DB.trans.late(1013, "Schriftkopf")

                copyMetaFromModel.Text = DB.trans.late(1031, "Übernehme Metadaten vom Modell")

                Try
                    Dim tn As String

                    ' An unsaved document only produces a notice; loading continues.
                    If Not document.isSaved Then
                        MsgBox(DB.trans.late(954, "Dieses Dokument wurde noch nicht gespeichert. Einige Textboxen erhalten keine sinnvollen Daten!"), MsgBoxStyle.Information, DB.trans.late(955, "Information"))
                    End If

                    If document(DLM.FieldIDs.BlattTemplate).isSet Then lblHintergrundblatt.Text = document(DLM.FieldIDs.BlattTemplate).asString Else lblHintergrundblatt.Text = ""
                    If Blattformat.Length = 0 Then lblVorlage.Text = "" Else lblVorlage.Text = Blattformat

                    ' Filllen der Schriftkopftabellen-Combobox
                    With cbTabelle.Items
                        .Clear()

                        ' Plain entries for every layout table come first, so index 0 is the first
                        ' table found and serves as the fallback selection.
                        For Each tn In FindAllExistingTables()
                            .Add(New cbTabellenZeile(tn))
                        Next
                        If .Count = 0 Then _
                            Throw New Exception(DB.trans.late(956, "Es konnten keine Schriftkopftabellen in der FastFinder-Datenbank gefunden werden. Fügen Sie diese mit FFPrep hinzu und starten Sie den Vorgang erneut."))
                    End With
                    ' selIndex starts at 0 and is replaced only when the lookup below succeeds and
                    ' appends the registered default entry.
                    Dim selIndex As Integer = 0
                    Try
                        Dim sqlCmd As String
                        ' Template and sheet format are passed as named parameters registered
                        ' through SQLParam; only table and column names are concatenated. The
                        ' result ends in WHERE Template = @Template AND Blattformat =
                        ' @Blattformat.
                        sqlCmd = "SELECT VersatzX, VersatzY, Schriftkopftabelle FROM " & Tables(DLM.TableIDs.DLM_Blattformat).Name & _
                        String.Format(" WHERE {0} = @{0} AND {1} = @{1}", "Template", "Blattformat")

                        DB.GlobalDLM.SQLParam(DLM.Tables(DLM.TableIDs.DLM_Blattformat), "Template", document(DLM.FieldIDs.BlattTemplate).asString)
                        DB.GlobalDLM.SQLParam(DLM.Tables(DLM.TableIDs.DLM_Blattformat), "Blattformat", Blattformat)
                        With DirectCast(DB.GlobalDLM.SQLExecute(sqlCmd, 3, "DLM_SE", Nothing), SqlDataReader)
                            Try
                                Dim sktab As String = Nothing
                                Dim versatzX As Double
                                Dim versatzY As Double

                                ' If several rows match, each pass overwrites the values, so the
                                ' last row read wins. With no row, sktab stays Nothing and the
                                ' throw below reaches the Catch.
                                Do While .Read
                                    versatzX = CDbl(.Item("VersatzX"))
                                    versatzY = CDbl(.Item("VersatzY"))
                                    sktab = .Item("Schriftkopftabelle").ToString
                                Loop

                                If Not sktab Is Nothing Then
                                    ' The registered table is appended as its own entry, in
                                    ' addition to any plain entry with the same name from the list
                                    ' above, and its index becomes the selection.
                                    selIndex = cbTabelle.Items.Add(New cbTabellenZeile(sktab, versatzX, versatzY))
                                Else
                                    Throw New System.Exception
                                End If
                            Finally
                                ' Closing the reader and the follow-up SQLExecute call with mode 6
                                ' sit in Finally, so they also run when reading fails or the
                                ' missing-row throw happens.
                                .Close()
                                DB.GlobalDLM.SQLExecute("", 6, "DLM_SE", Nothing)
                            End Try
                        End With

                        ToolTip1.SetToolTip(ButtonOK, DB.trans.late(957, "Schriftkopf erstellen"))
                    Catch ex As Exception
                        Dim Message As String = String.Format(DB.trans.late(958, "Für das Template ('{0}') und das Blattformat ('{1}')") & _
                                           neueZeile & DB.trans.late(959, " dieser Zeichnung ist kein Schriftkopf in der FastFinder-Datenbank definiert.") & _
                                           neueZeile & DB.trans.late(960, " Es wird der erste vorhandene Schriftkopf ausgewählt. Beachten Sie aber, daß") & _
                                           neueZeile & DB.trans.late(961, " dieser Schriftkopf bzw. dieser Versatz vermutlich nicht zu dieser Zeichnung passt.") & _
                                           neueZeile & DB.trans.late(962, " Sie können den Schriftkopf und den Versatz auch manuell verändern.") & _
                                           neueZeile, document(DLM.FieldIDs.BlattTemplate).asString, Blattformat)
                        ToolTip1.SetToolTip(ButtonOK, Message)
                    End Try

                    ' Setting SelectedIndex raises SelectedIndexChanged, which fills the offset
                    ' boxes and enables or locks them.
                    cbTabelle.SelectedIndex = selIndex


                    ' A stored count outside the control's Minimum/Maximum makes this setter
                    ' throw; the outer Catch then shows the error and closes the form.
                    nupAnzahlRevisionen.Value = DB.Config.AsInteger(Configuration.ConfigItem.DrftSchriftkopfNumberOfRevisions)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, DB.trans.late(15, "Fehler"))
                    Me.Close()
                End Try

            Finally
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the distinct names from the Schriftkopf table, skipping those that start with
    ''' Pflichtfeld, Export or Import. StartsWith is a .NET call, so Option Compare Text does not
    ''' apply and the prefixes match case-sensitively. No names gives a zero-length array, which the
    ''' load handler treats as fatal.
    ''' </summary>
    Private Function FindAllExistingTables() As String()
        Dim ret As New List(Of String)
        With DirectCast(DB.GlobalDLM.SQLExecute("SELECT DISTINCT Name FROM " & DLM.Tables(DLM.TableIDs.DLM_Schriftkopf).Name, 3, "DLM_SE", Nothing), SqlDataReader)
            Try
                Do While .Read
                    Dim str As String = .GetString(0)
                    If str.StartsWith("Pflichtfeld") Then
                        'nix
                    ElseIf str.StartsWith("Export") Then
                    ElseIf str.StartsWith("Import") Then
                        'nix
                    Else
                        ' Okay, die haben wir gefunden
                        ret.Add(str)
                    End If
                Loop
            Finally
                .Close()
                DB.GlobalDLM.SQLExecute("", 6, "DLM_SE", Nothing)
            End Try
        End With
        Return ret.ToArray
    End Function


    ''' <summary>
    ''' Shows the chosen entry's offsets in table units; ButtonOK_Click divides them by 1000 later.
    ''' Registered defaults lock the fields, while plain entries start at 0/0 and stay editable.
    ''' </summary>
    Private Sub cbTabelle_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTabelle.SelectedIndexChanged
        If cbTabelle.SelectedIndex >= 0 Then
            With DirectCast(cbTabelle.Items.Item(cbTabelle.SelectedIndex), cbTabellenZeile)
                TBVersatzX.Text = .VersatzX.ToString
                TBVersatzY.Text = .VersatzY.ToString
                TBVersatzX.Enabled = Not .IsDefault
                TBVersatzY.Enabled = Not .IsDefault
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs creation in a fixed order. First the optional metadata copy from the model, then saving
    ''' the draft so the copied values are stored. Then it chooses whose document number and
    ''' revision label drive the revision lookup, loads the layout rows and draws. Any exception
    ''' reaches the outer Catch, which reports it and cancels. Finally resets the cursor on every
    ''' path, including the Exit Sub after a failed table load.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            Dim DokumentNr As String
            ' Extension stays .dft when information comes from the draft or no model is found.
            ' Otherwise it becomes the model's extension and goes with the document number into
            ' the revision query.
            Dim Extension As String = ".dft"
            Dim RevBez As String
            Dim doc As FFDocument
            Dim asmDoc As SolidEdgeAssembly.AssemblyDocument
            Dim parDoc As SolidEdgeFramework.SolidEdgeDocument

            Me.Cursor = Cursors.WaitCursor

            DokumentNr = document(DLM.FieldIDs.DokNr).asString
            RevBez = document.RevBez

            If copyMetaFromModel.Checked Then
                doCopyMetaFromModel()
            End If

            ' Saving comes after the optional copy and before the revision lookup.
            DB.SaveDocToDB(document, False)
            ' Unless draft information was chosen, document number and revision label come from
            ' the first placed model. Exceptions inside are swallowed, so values assigned before
            ' the failure are kept and the draft's values stand for the rest.
            If Not ChBFromDraft.Checked Then
                Dim meinSEDoc As SolidEdgeFramework.SolidEdgeDocument
                meinSEDoc = document.FirstModel
                If Not meinSEDoc Is Nothing Then
                    Try
                        Extension = System.IO.Path.GetExtension(meinSEDoc.FullName).ToLower
                        ' A model path containing '!' with the .asm extension is first opened
                        ' through the Solid Edge application, and the opened document is then
                        ' wrapped to read its values.
                        If meinSEDoc.FullName.IndexOf("!") > -1 And Extension = ".asm" Then
                            'Sub-Assembly benötigt !  ??? Sollte die Funktion "FirstModel" dies nicht auflösen ???
                            '????!!!! Diese Anweisung sollte fast wie ein wiederholtes FirstModel agieren ?????!!
                            If Extension = ".asm" Then
                                asmDoc = DB.seApp.Documents.Open(meinSEDoc.FullName)
                                doc = New FFDocument(asmDoc)
                            ElseIf Extension = ".par" Then
                                parDoc = DB.seApp.Documents.Open(meinSEDoc.FullName)
                                doc = New FFDocument(parDoc)
                            Else
                                doc = New FFDocument(meinSEDoc)
                            End If
                            DokumentNr = doc(DLM.FieldIDs.DokNr).asString
                            RevBez = doc.RevBez
                        Else
                            doc = New FFDocument(meinSEDoc)
                            DokumentNr = doc(DLM.FieldIDs.DokNr).asString
                            RevBez = doc.RevBez
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' Stored in the field and also passed explicitly to ZeichenKopf.
            GesamtRevision = DB.getAllRevisionsFromDB(DokumentNr, Extension)
            ' With no table selected nothing is drawn and the form just closes.
            If cbTabelle.SelectedIndex >= 0 Then
                Dim cbt As cbTabellenZeile = DirectCast(cbTabelle.Items.Item(cbTabelle.SelectedIndex), cbTabellenZeile)
                Dim et As DataTable = Nothing
                Try
                    ' Loads the chosen layout's rows. On failure nothing is drawn and the dialog
                    ' returns Cancel.
                    et = DB.fuellenEigenschaftsTabelle(cbt.Name)
                Catch ex As Exception
                    MsgBox( _
                    DB.trans.late(963, "Kein Zugriff auf Schriftkopf-Tabelle!") & neueZeile & _
                    neueZeile & _
                    DB.trans.late(964, "Mögliche Ursache:") & neueZeile & _
                    DB.trans.late(965, "- Die Schriftkopftabelle '") & cbt.Name & DB.trans.late(966, "' ist nicht vorhanden.") & neueZeile & _
                    DB.trans.late(965, "- Die Schriftkopftabelle '") & cbt.Name & DB.trans.late(967, "' ist leer.") & neueZeile & _
                    DB.trans.late(968, "- Der in 'DLM_Blattformat' eingetragene Defaultname ist falsch.") _
                    , MsgBoxStyle.Exclamation, DB.trans.late(969, "Schriftkopf-Tabelle"))
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End Try
                ' The revision count is persisted only here, after the table has loaded.
                DB.Config.AsInteger(Configuration.ConfigItem.DrftSchriftkopfNumberOfRevisions) = CInt(nupAnzahlRevisionen.Value)
                ' Offsets typed by the user are divided by 1000 to match the scaling ZeichenKopf
                ' applies to table coordinates, so 250 becomes 0.25. CDbl parses with the current
                ' culture, and non-numeric text throws into the outer Catch.
                ZeichenKopf(document, et, rdbAendZeile.Checked, CInt(nupAnzahlRevisionen.Value), CDbl(TBVersatzX.Text) / 1000, CDbl(TBVersatzY.Text) / 1000, chbAlwaysBox.Checked, GesamtRevision, RevBez)
            End If
        Catch ex As Exception
            Utils.ExceptionBox(DB.trans.late(970, "Fehler beim Schreiben des Schriftkopfs."), ex)
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' Closes the form on every path that reaches here, including after the error handling
        ' above.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns each layout row whose Ja_Nein is true into one or more text boxes. Ordinary rows draw
    ''' one box unless NurAend is set. Revision rows draw either just the newest applicable revision
    ''' (NurAend) or the last letzteXRevisionen entries stacked by row height. A single sTBInfo is
    ''' reused, and every field except AlwaysTextbox is reassigned for each row.
    ''' </summary>
    Private Sub ZeichenKopf(ByVal Doc As FFDocument, ByVal Table As DataTable, ByVal NurAend As Boolean, ByVal letzteXRevisionen As Integer, ByVal VersatzX As Double, ByVal VersatzY As Double, ByVal AlwaysTextbox As Boolean, ByVal GesamtRevision(,) As String, ByVal MaxRevBez As String)
        Dim t As sTBInfo

        ' 1 creates boxes even for empty text; 2 creates them only for non-empty text.
        If AlwaysTextbox Then t.AlwaysTextbox = 1 Else t.AlwaysTextbox = 2

        ' Anz becomes the index of the newest revision whose label is not greater than MaxRevBez,
        ' compared as text. Labels A, B, C with MaxRevBez B give Anz 2, then 1 after dropping C. A
        ' Nothing array throws into the empty Catch and leaves Anz at -1, and so does a history
        ' whose labels are all greater; either way no revision boxes are drawn.
        Dim Anz As Integer = -1
        Try
            Anz = GesamtRevision.GetUpperBound(1)
            Do While Anz > -1
                If GesamtRevision(0, Anz) > MaxRevBez Then
                    Anz = Anz - 1
                Else
                    Exit Do
                End If
            Loop
        Catch ex As System.Exception
        End Try


        Dim v As Integer
        ' v is the first revision index drawn, so at most letzteXRevisionen entries end at Anz.
        ' Anz 4 with letzteXRevisionen 3 gives v 2 (revisions 2, 3, 4). Anz 1 gives -1, clamped to
        ' 0. A negative count draws from index 0.
        If letzteXRevisionen > -1 Then
            v = Anz - letzteXRevisionen + 1
            If v < 0 Then v = 0
        Else
            v = 0
        End If

        For Each r As DataRow In Table.Rows
            If CBool(r("Ja_Nein")) Then

                ' Table values are divided by 1000; the offsets were already scaled by the caller.
                ' UrsprungY is the fixed edge Y2. A negative Hoehe keeps its size but flips the
                ' stacking direction. UrsprungY 50 with Hoehe -5 gives Y2 0.05, Hoehe 0.005, Y1
                ' 0.045 and nachunten -1, so the next revision row sits 0.005 lower.
                t.X1 = CDbl(r("UrsprungX")) / 1000 + VersatzX
                t.Y2 = CDbl(r("UrsprungY")) / 1000 + VersatzY
                t.Hoehe = CDbl(r("Hoehe")) / 1000
                If t.Hoehe < 0 Then
                    t.nachunten = -1
                    t.Hoehe = -1 * t.Hoehe
                Else
                    t.nachunten = 1
                End If
                t.Y1 = t.Y2 - t.Hoehe

                t.X2 = CDbl(r("Breite")) / 1000 + t.X1

                t.Offset = 0

                t.MaxZeichen = CInt(r("MaxZeichen"))

                ' Alignment comes from the last character of L_Z_R: Z gives 1, R gives 2, anything
                ' else 0. EndsWith is a .NET call and matches case-sensitively despite Option
                ' Compare Text.
                Dim s As String = CStr(r("L_Z_R"))
                t.L_Z_R = 0
                If s.EndsWith("Z") Then t.L_Z_R = 1
                If s.EndsWith("R") Then t.L_Z_R = 2

                t.Schriftart = CStr(r("Schriftart"))
                t.Schriftgrad = CDbl(r("Schriftgrad")) / 1000
                t.Fett = CBool(r("Fett"))
                t.Kursiv = CBool(r("Kursiv"))
                t.Unterstrichen = CBool(r("Unterstrichen"))
                t.Color = CDbl(r("Farbe"))
                t.Text = ""


                ' Suchen des Textes
                Dim Revision As Integer = -1
                Dim tmp As String
                ' An ID_Nr that CStr cannot convert, such as DBNull, counts as empty and falls
                ' through to the column lookup by Bezeichnung.
                Try
                    tmp = CStr(r("ID_Nr"))
                Catch ex As System.Exception
                    tmp = ""
                End Try

                ' ID_Nr selects the text source. Datum gives today's short date in the current
                ' culture, Custom reads the custom property named in Bezeichnung, Text uses
                ' Bezeichnung literally, and anything else looks Bezeichnung up as a configured
                ' column.
                If tmp = "Datum" Then
                    Dim vDatum As Date = Now

                    t.Text = vDatum.ToShortDateString
                Else
                    s = CStr(r("Bezeichnung"))
                    If tmp = "Custom" Then
                        t.Text = Doc.getCustomProperty(s)
                    ElseIf tmp = "Text" Then
                        t.Text = s
                    Else
                        Dim tf As Configuration.ColumnConfig = DB.Config.DoKColumnByName(s)
                        Dim tfid As DLM.FieldIDs = tf.DBFieldID
                        ' Field id 0 means the column is not a DLM field. In VB, comparing
                        ' UserFriendlyName with Nothing is also true for an empty string. Only
                        ' then are the four revision column names mapped to the first index of
                        ' GesamtRevision; every other name reads a custom property.
                        Select Case tfid
                            Case 0  ' nicht in DLM
                                If (tf.UserFriendlyName = Nothing) Then
                                    Select Case s
                                        Case "Revisionen_Nr"
                                            Revision = 0
                                        Case "Revisionen_Datum"
                                            Revision = 1
                                        Case "Revisionen_Name"
                                            Revision = 2
                                        Case "Revisionen_Text"
                                            Revision = 3
                                        Case Else
                                            t.Text = Doc.getCustomProperty(s)
                                    End Select
                                Else
                                    t.Text = Doc.getCustomProperty(s)
                                End If

                            Case 14, 16, 79
                                ' NIX - die Keys "CreatedBy", "ModifiedBy" sind Server-spezifische Aliase.
                                ' Diese Aliase werden verwendet, um einem Arbeiter mehrere Aliase zuordnen zu können
                                ' Der erste Valide Alias wird für die Dokumentenzusammenfassung benötigt...
                            Case 34
                                ' The stored value of field 34 is shown through GetUserAlias
                                ' rather than as stored.
                                t.Text = GetUserAlias(Doc.Item(tfid).asString)
                            Case 28     ' Gewicht
                                t.Text = Doc.getGewichtsAnzeige
                            Case 27     ' Material
                                t.Text = Doc.Material
                            Case 80 ' Massstab
                                ' setMassstab runs before the field is read, so the displayed
                                ' scale is refreshed first.
                                Doc.setMassstab()
                                t.Text = Doc.Item(tfid).asString
                            Case Else
                                t.Text = Doc.Item(tfid).asString
                        End Select
                    End If
                End If

                ' Anzeigen der Texte
                If Revision = -1 Then
                    If Not NurAend Then
                        MakeTextbox(Doc, t)
                    End If
                ElseIf NurAend Then
                    If Anz > -1 Then
                        t.Offset = Anz * t.Hoehe * t.nachunten
                        t.Text = GesamtRevision(Revision, Anz)
                        MakeTextbox(Doc, t)
                    End If
                Else
                    For i As Integer = v To Anz
                        t.Offset = (i - v) * t.Hoehe * t.nachunten
                        If Revision = 2 Then
                            ' Name values go through the alias lookup, and line feeds are stripped
                            ' only in this mode.
                            t.Text = GetUserAlias(GesamtRevision(Revision, i))
                        Else
                            t.Text = GesamtRevision(Revision, i)
                        End If
                        t.Text = t.Text.Replace(vbLf, "")
                        MakeTextbox(Doc, t)
                    Next i
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Before creating a box, deletes every text box on the active sheet whose origin lies within
    ''' 0.001 of (X1, Y2 + Offset). Running the dialog again therefore replaces boxes instead of
    ''' piling them up, and the deletion happens even when no new box follows. TB is ByRef, so
    ''' truncation to MaxZeichen is written back to the caller, which sets Text anew before each
    ''' call.
    ''' </summary>
    Private Sub MakeTextbox(ByVal Doc As FFDocument, ByRef TB As sTBInfo)
        Dim drft As SolidEdgeDraft.DraftDocument = Doc.SEDocument

        If drft.ActiveSheet.TextBoxes.count > 0 Then
            For Each se As SolidEdgeFrameworkSupport.TextBox In drft.ActiveSheet.TextBoxes
                Dim orgX, orgY, orgZ As Double
                se.GetOrigin(orgX, orgY, orgZ)

                Dim Tol As Double = 0.001

                ' A box at origin (0.1005, 0.2) matches X1 0.1, Y2 0.2 and Offset 0, since 0.0995
                ' < 0.1 < 0.1015 on X and Y matches as well.
                If (orgX - Tol < TB.X1) And (orgX + Tol > TB.X1) And (orgY - Tol < TB.Y2 + TB.Offset) And (orgY + Tol > TB.Y2 + TB.Offset) Then
                    se.Delete()
                End If
            Next
        End If

        ' AlwaysTextbox 1 always creates the box; 2 creates it only when the text is non-empty.
        If (TB.AlwaysTextbox = 1) Or ((TB.AlwaysTextbox = 2) And (TB.Text.Length > 0)) Then
            ' Corners are (X1, Y1+Offset) and (X2, Y2+Offset) at Z 0; formatting is applied before
            ' the text is set.
            With DirectCast(drft.ActiveSheet.TextBoxes.AddByTwoPoints(TB.X1, TB.Y1 + TB.Offset, 0, TB.X2, TB.Y2 + TB.Offset, 0), SolidEdgeFrameworkSupport.TextBox)
                .Edit.Font = TB.Schriftart
                .Edit.TextSize = TB.Schriftgrad
                .Edit.Bold = TB.Fett
                .Edit.Italic = TB.Kursiv
                .Edit.UnderLine = TB.Unterstrichen
                .Edit.Color = CInt(TB.Color)
                .Edit.HorizontalAlignment = CType(TB.L_Z_R, SolidEdgeFrameworkSupport.TextHorizontalAlignmentConstants)
                .PlacementType = CType(1, SolidEdgeFrameworkSupport.TextPlacementTypeConstants)
                ' MaxZeichen 0 or less means no limit. Otherwise MaxZeichen 5 shortens Zeichnung
                ' to Zeich.
                If TB.MaxZeichen > 0 Then
                    If TB.Text.Length > TB.MaxZeichen Then TB.Text = TB.Text.Substring(0, TB.MaxZeichen)
                End If

                .TextScale = 1

                .Text = TB.Text
                .VerticalAlignment = CType(1, SolidEdgeFrameworkSupport.TextVerticalAlignmentConstants)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Loads the configuration stored under the domain name joined to the user name and returns its
    ''' UserAlias entry. An empty alias returns the input unchanged.
    ''' </summary>
    Private Function GetUserAlias(ByVal user As String) As String
        Dim cnf As New FastFinderCommons.Configuration.ConfigClass
        Dim user_cnf As String = DB.GlobalDLM.DomainName & user
        cnf.Load(user_cnf)
        Dim ret As String = cnf.AsString(Configuration.ConfigItem.UserAlias, user_cnf)
        If ret.Length = 0 Then ret = user
        Return ret
    End Function

    ''' <summary>
    ''' Copies metadata from the first placed model into the draft wrapper. This covers each DLM
    ''' field that is a Solid Edge property with a defined property set, except material, sheet
    ''' format, document number, weight, scale and sheet template, which stay the draft's own. Then
    ''' each model custom property is written through setCustomProperty. Without a model nothing
    ''' happens. ButtonOK_Click saves the result to the database afterwards.
    ''' </summary>
    Private Sub doCopyMetaFromModel()
        Dim meinSEDoc As SolidEdgeFramework.SolidEdgeDocument
        meinSEDoc = document.FirstModel
        If Not meinSEDoc Is Nothing Then
            Dim doc As FFDocument = New FFDocument(meinSEDoc) ' das File für die Infos...
            Dim se_fs As FastFinderCommons.DLM.FieldSpec
            For Each se_fs In FastFinderCommons.DLM.Tables(FastFinderCommons.DLM.TableIDs.DLM).Fields
                If TypeOf se_fs Is FastFinderCommons.DLM.SEPropertyField Then
                    Dim pc_fs As FastFinderCommons.DLM.SEPropertyField = DirectCast(se_fs, FastFinderCommons.DLM.SEPropertyField)
                    Dim se_p As FastFinderCommons.DLM.SEProperty = pc_fs.SEProperty
                    If se_p.SetNameId <> FastFinderCommons.DLM.SEPropertySetNameIds.undefined Then
                        ' Do not touch special Solid Edge Properties
                        If pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.Material _
                            And pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.BlattFormat _
                            And pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.DokNr _
                            And pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.Gewicht _
                            And pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.Masstab _
                            And pc_fs.FieldID <> FastFinderCommons.DLM.FieldIDs.BlattTemplate Then
                            document(pc_fs.FieldID) = doc(pc_fs.FieldID)
                        End If
                    End If
                End If
            Next


            ' Copying custom sheetMetalProperties to draft
            Dim sheetpropertySets As SolidEdgeFramework.PropertySets = meinSEDoc.Properties
            Dim targetPropsSets As SolidEdgeFramework.PropertySets = document.SEDocument.Properties

            Dim sheetCustomProperties As SolidEdgeFramework.Properties = sheetpropertySets.Item("Custom")
            Dim targetCustomProps As SolidEdgeFramework.Properties = targetPropsSets.Item("Custom")

            ' Solid Edge property collections are indexed from 1, hence 1 To Count.
            For i As Integer = 1 To sheetCustomProperties.Count
                Dim custProp As SolidEdgeFramework.Property = sheetCustomProperties.Item(i)
                document.setCustomProperty(custProp.Name, custProp.Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Exports the current sheet's title block to two Excel workbooks next to the executing
    ''' assembly, the reverse of ZeichenKopf. Blattformat.xls gets one row for this template and
    ''' sheet format, holding the origin of the text box that reads Nullpunkt. Properties.xls gets
    ''' one row per other non-empty box, positioned relative to that point. Coordinates and sizes
    ''' are multiplied by 1000, undoing the division used when drawing. The form closes afterwards.
    ''' </summary>
    Private Sub SchriftkopfForm_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim DictProps As New Dictionary(Of String, String)
        Dim DictProp_Typen As New Dictionary(Of String, String)
        Dim SchriftkopfIndex As New Dictionary(Of String, String)
        Dim Props As Dictionary(Of String, String)
        Dim drft As SolidEdgeDraft.DraftDocument
        Dim XLSFile As String
        Dim xls As SXLS

        ' Puffern aller Feldnamen
        Props = New Dictionary(Of String, String)
        Props.Clear()
        ' Props holds each DLM field name from index 1 upward plus the four revision column names.
        ' It only serves to tell known field names from custom ones; Dictionary.Add throws if a
        ' name repeats.
        For i As Integer = 1 To DLM.DFN.Length - 1
            Props.Add(DLM.DFN(i), DB.Config.UserFriendlyName(CType(i, FastFinderCommons.DLM.FieldIDs)))
        Next
        Props.Add("Revisionen_Nr", "Revisionen_Nr")
        Props.Add("Revisionen_Name", "Revisionen_Name")
        Props.Add("Revisionen_Text", "Revisionen_Text")
        Props.Add("Revisionen_Datum", "Revisionen_Datum")

        drft = document.SEDocument

        With SchriftkopfIndex
            .Clear()
            .Add("Template", document(DLM.FieldIDs.BlattTemplate).asString)
            .Add("Blattformat", Blattformat)
        End With

        ' This dictionary also defines the CREATE TABLE columns when the workbook has no sheet
        ' yet, so its insertion order becomes the column order.
        With DictProp_Typen
            .Clear()
            .Add("Template", "char(255)")
            .Add("Blattformat", "char(255)")
            .Add("VersatzX", "Double")
            .Add("VersatzY", "Double")
            .Add("Schrifkopftabelle", "char(255)")
        End With
        With DictProps
            .Clear()
            .Add("Template", document(DLM.FieldIDs.BlattTemplate).asString)
            .Add("Blattformat", Blattformat)
        End With

        ' Lesen des Textes "Nullpunkt"
        Dim fOriginX As Double = 0
        Dim fOriginY As Double = 0
        Dim fOriginZ As Double = 0

        ' With several boxes reading Nullpunkt the last one wins. With none the origin stays 0,0
        ' and all exported positions are absolute.
        For Each tb As SolidEdgeFrameworkSupport.TextBox In drft.ActiveSheet.TextBoxes
            If (tb.Text.ToString() = "Nullpunkt") Then
                tb.GetOrigin(fOriginX, fOriginY, fOriginZ)
            End If
        Next
        With DictProps
            ' A Nullpunkt at (0.35, 0.02) writes VersatzX 350 and VersatzY 20.
            .Add("VersatzX", (fOriginX * 1000).ToString)
            .Add("VersatzY", (fOriginY * 1000).ToString)
            .Add("Schrifkopftabelle", System.IO.Path.GetFileNameWithoutExtension(document.Item(DLM.FieldIDs.BlattTemplate).asString))
        End With

        ' An existing workbook is deleted only after confirmation. If it is kept, XLSWrite updates
        ' the row with the same key or appends a new one.
        XLSFile = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\Blattformat.xls"
        If System.IO.File.Exists(XLSFile) Then
            If MsgBox(String.Format(DB.trans.late(971, "Soll {0} gelöscht werden?"), XLSFile), MsgBoxStyle.YesNo, DB.trans.late(972, "XLS Löschen!")) = MsgBoxResult.Yes Then
                Try
                    System.IO.File.Delete(XLSFile)
                Catch err As Exception
                    MsgBox(DB.trans.late(973, "Löschen nicht erfolgreich"))
                End Try
            End If
        End If
        xls = XLSCreateOpen(XLSFile, DictProp_Typen)
        Try
            ' Keyed by Template and Blattformat, so exporting the same drawing type again
            ' overwrites its offset row.
            XLSWrite(xls, SchriftkopfIndex, DictProp_Typen, DictProps)
        Finally
            XLSClose(xls)
        End Try

        ' Column list for Properties.xls, used both as the CREATE TABLE definition and as the set
        ' of written columns.
        DictProp_Typen.Clear()
        DictProp_Typen.Add("Name", "char(255)")
        DictProp_Typen.Add("Art", "char(255)")
        DictProp_Typen.Add("Meta", "char(255)")
        DictProp_Typen.Add("Anzeigen", "char(255)")
        DictProp_Typen.Add("UrsprungX", "Double")
        DictProp_Typen.Add("UrsprungY", "Double")
        DictProp_Typen.Add("Breite", "Double")
        DictProp_Typen.Add("Höhe", "Double")
        DictProp_Typen.Add("AnzahlZeichen", "Double")
        DictProp_Typen.Add("Bündigkeit", "char(255)")
        DictProp_Typen.Add("Schriftart", "char(255)")
        DictProp_Typen.Add("Schriftgrad", "Double")
        DictProp_Typen.Add("Fett", "char(255)")
        DictProp_Typen.Add("Kursiv", "char(255)")
        DictProp_Typen.Add("Unterstrichen", "char(255)")
        DictProp_Typen.Add("Farbe", "Double")

        XLSFile = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\Properties.xls"
        If System.IO.File.Exists(XLSFile) Then
            If MsgBox(String.Format(DB.trans.late(971, "Soll {0} gelöscht werden?"), XLSFile), MsgBoxStyle.YesNo, DB.trans.late(972, "XLS Löschen!")) = MsgBoxResult.Yes Then
                Try
                    System.IO.File.Delete(XLSFile)
                Catch err As Exception
                    MsgBox(DB.trans.late(973, "Löschen nicht erfolgreich"))
                End Try
            End If
        End If

        xls = XLSCreateOpen(XLSFile, DictProp_Typen)
        Try
            For Each tb As SolidEdgeFrameworkSupport.TextBox In drft.ActiveSheet.TextBoxes
                Dim s As String = tb.Text.ToString
                ' Empty boxes and the Nullpunkt marker itself are not exported.
                If (s.Length > 0) And Not (s = "Nullpunkt") Then
                    Dim x, y, z As Double

                    DictProps.Clear()
                    DictProps.Add("Name", System.IO.Path.GetFileNameWithoutExtension(document.Item(DLM.FieldIDs.BlattTemplate).asString))
                    ' Art is Datum for a box reading Datum, Custom for text that is not a known
                    ' field name, and empty for known fields.
                    If s.Equals("Datum") Then
                        DictProps.Add("Art", "Datum")
                    ElseIf Not Props.ContainsKey(s) Then
                        DictProps.Add("Art", "Custom")
                    Else
                        DictProps.Add("Art", "")
                    End If

                    DictProps.Add("Meta", s)
                    tb.GetOrigin(x, y, z)
                    DictProps.Add("Anzeigen", "WAHR")
                    ' A box at x 0.4 with Nullpunkt at x 0.35 writes UrsprungX 50.
                    DictProps.Add("UrsprungX", ((x - fOriginX) * 1000).ToString)
                    DictProps.Add("UrsprungY", ((y - fOriginY) * 1000).ToString)
                    DictProps.Add("Breite", (tb.Width * 1000).ToString)  '  Breite *1000
                    DictProps.Add("Höhe", (tb.Height * 1000).ToString)  '  Höhe in mm
                    ' Character limit, alignment and color are written as fixed values (0, Z, 0)
                    ' rather than read from the box.
                    DictProps.Add("AnzahlZeichen", "0")
                    DictProps.Add("Bündigkeit", "Z") ' L, Z, R
                    DictProps.Add("Schriftart", tb.Edit.Font.ToString)
                    DictProps.Add("Schriftgrad", (tb.Edit.TextSize * 1000).ToString)
                    DictProps.Add("Fett", b2t(tb.Edit.Bold))
                    DictProps.Add("Kursiv", b2t(tb.Edit.Italic))
                    DictProps.Add("Unterstrichen", b2t(tb.Edit.UnderLine))
                    DictProps.Add("Farbe", "0")


                    ' Each row is keyed by template name and box text, so two boxes with the same
                    ' text share one row and the later one overwrites it.
                    SchriftkopfIndex.Clear()
                    SchriftkopfIndex.Add("Name", System.IO.Path.GetFileNameWithoutExtension(document.Item(DLM.FieldIDs.BlattTemplate).asString))
                    SchriftkopfIndex.Add("Meta", s)

                    XLSWrite(xls, SchriftkopfIndex, DictProp_Typen, DictProps)
                End If
            Next
        Finally
            XLSClose(xls)
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes booleans as WAHR/FALSCH, the form the exported tables use.
    ''' </summary>
    Private Function b2t(ByVal b As Boolean) As String
        If b Then
            Return "WAHR"
        Else
            Return "FALSCH"
        End If
    End Function

    ''' <summary>
    ''' Inverse of the L_Z_R mapping in ZeichenKopf: 1 gives Z, 2 gives R, anything else L.
    ''' </summary>
    Private Function HA2t(ByVal ha As Integer) As String
        If ha = 1 Then
            Return "Z"
        ElseIf ha = 2 Then
            Return "R"
        End If
        Return "L"
    End Function

    ''' <summary>
    ''' Open workbook handle: the connection, one command reused for every statement, and the sheet
    ''' name already wrapped as " [Name$] ". A default instance with cmd Nothing tells XLSWrite to
    ''' do nothing.
    ''' </summary>
    Private Structure SXLS
        Dim TableName As String
        Dim Verbdg As OleDbConnection
        Dim cmd As OleDbCommand
    End Structure

    ''' <summary>
    ''' Opens the workbook and picks its first table from the OLE DB schema, adding the $ suffix of
    ''' Excel sheet tables. If the workbook has no table yet, creates one named after the file with
    ''' the columns from Items, e.g. CREATE TABLE [Blattformat]([Template] char(255), [Blattformat]
    ''' char(255), ...). Failures to open throw to the caller. Schema or create failures show a
    ''' message, close the connection and return an empty handle.
    ''' </summary>
    Private Function XLSCreateOpen(ByVal FileName As String, ByVal Items As Dictionary(Of String, String)) As SXLS
        Dim rtn As New SXLS
        rtn.cmd = Nothing
        rtn.Verbdg = Nothing
        rtn.TableName = ""

        Dim Verbdg As OleDbConnection
        Dim cmd As OleDbCommand

        Dim s As String = XLSConnectionString(FileName, False)
        Verbdg = New OleDbConnection(s)
        Verbdg.Open()

        If Verbdg.State <> ConnectionState.Open Then
            Return rtn
        End If

        rtn.Verbdg = Verbdg
        cmd = Verbdg.CreateCommand
        rtn.cmd = cmd

        If rtn.TableName.Length = 0 Then
            Try
                Dim dbt As DataTable = rtn.Verbdg.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                If dbt.Rows.Count > 0 Then
                    rtn.TableName = dbt.Rows(0)("TABLE_NAME").ToString
                    If Not rtn.TableName.EndsWith("$") Then rtn.TableName &= "$"
                Else

                    rtn.TableName = System.IO.Path.GetFileNameWithoutExtension(FileName)

                    s = "CREATE TABLE [" & rtn.TableName & "]("
                    Dim b As Boolean = True
                    For Each kvp As KeyValuePair(Of String, String) In Items
                        If b Then
                            s &= "[" & kvp.Key & "] " & kvp.Value
                            b = False
                        Else
                            s &= ", [" & kvp.Key & "] " & kvp.Value
                        End If
                    Next
                    s &= ")"

                    rtn.cmd.CommandText = s
                    rtn.cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                rtn.Verbdg.Close()
                Return New SXLS ' on Error empty return Structure
            End Try
        Else
        End If

        ' The leading and trailing spaces let callers put the name right after FROM, INTO or
        ' UPDATE.
        If Not rtn.TableName.EndsWith("$") Then rtn.TableName &= "$"
        rtn.TableName = " [" & rtn.TableName & "] "
        Return rtn
    End Function

    ''' <summary>
    ''' Inserts or updates one row. It selects rows matching all Index keys, then INSERTs the Values
    ''' entries or UPDATEs them under the same WHERE. OLE DB binds ? placeholders by position, so
    ''' each dictionary is enumerated once for the SQL text and again in the same order for the
    ''' parameters. In the UPDATE the Values come first, then the Index values, matching SET before
    ''' WHERE.
    ''' </summary>
    Private Function XLSWrite(ByVal XLS As SXLS, ByVal Index As Dictionary(Of String, String), ByVal Items As Dictionary(Of String, String), ByVal Values As Dictionary(Of String, String)) As Boolean
        If XLS.cmd Is Nothing Then Return False
        ' Index {Template, Blattformat} yields WHERE [Template] = ? AND [Blattformat] = ?.
        Dim WHERE As String = "WHERE ["
        Dim b As Boolean = True
        For Each kvp As KeyValuePair(Of String, String) In Index
            If b Then
                WHERE &= kvp.Key & "] = ?"
                b = False
            Else
                WHERE &= " AND [" & kvp.Key & "] = ?"
            End If
        Next

        Dim SQL As String = "SELECT * FROM" & XLS.TableName & WHERE
        XLS.cmd.CommandText = SQL
        XLS.cmd.Parameters.Clear()
        For Each kvp As KeyValuePair(Of String, String) In Index
            XLS.cmd.Parameters.AddWithValue("?", kvp.Value)
        Next
        ' ExecuteScalar returns Nothing when no row matches, which selects INSERT. A matching row
        ' selects UPDATE, even when its first cell is empty and comes back as DBNull.
        Dim Action As Object = XLS.cmd.ExecuteScalar
        If Action Is Nothing Then ' INSERT
            Dim Fields As String = "("
            Dim Vals As String = " VALUES("
            b = True
            For Each kvp As KeyValuePair(Of String, String) In Values
                If b Then
                    Fields &= "[" & kvp.Key & "]"
                    Vals &= "?"
                    b = False
                Else
                    Fields &= ", [" & kvp.Key & "]"
                    Vals &= ", ?"
                End If
            Next
            Fields &= ")"
            Vals &= ")"

            SQL = "INSERT INTO" & XLS.TableName & Fields & Vals
            XLS.cmd.CommandText = SQL
            XLS.cmd.Parameters.Clear()
            For Each kvp As KeyValuePair(Of String, String) In Values
                XLS.cmd.Parameters.AddWithValue("?", kvp.Value)
            Next
        Else ' UPDATE
            Dim [SET] As String = "SET "
            b = True
            For Each kvp As KeyValuePair(Of String, String) In Values
                If b Then
                    [SET] &= "[" & kvp.Key & "] = ? "
                    b = False
                Else
                    [SET] &= ", [" & kvp.Key & "] = ? "
                End If
            Next
            SQL = "UPDATE" & XLS.TableName & [SET] & WHERE
            XLS.cmd.CommandText = SQL
            XLS.cmd.Parameters.Clear()
            For Each kvp As KeyValuePair(Of String, String) In Values
                XLS.cmd.Parameters.AddWithValue("?", kvp.Value)
            Next
            For Each kvp As KeyValuePair(Of String, String) In Index
                XLS.cmd.Parameters.AddWithValue("?", kvp.Value)
            Next
        End If

        XLS.cmd.ExecuteNonQuery()
        Return True
    End Function


    ''' <summary>
    ''' Returns False instead of throwing when the handle has no connection, as after a failed
    ''' XLSCreateOpen.
    ''' </summary>
    Private Function XLSClose(ByVal XLS As SXLS) As Boolean
        Try
            XLS.Verbdg.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an Excel connection string from the installed OLE DB providers. The list is read to
    ''' the end, so when both ACE 12.0 and Jet 4.0 are present the one listed last is used; with
    ''' neither, an exception is thrown. withHeader quotes the extended properties and adds HDR=YES;
    ''' otherwise no HDR option is given.
    ''' </summary>
    Public Function XLSConnectionString(ByVal XLSFileName As String, Optional ByVal withHeader As Boolean = False) As String
        Dim EXTENDEDPROPERTIES As String

        Dim tbl As OleDbDataReader
        tbl = OleDbEnumerator.GetRootEnumerator

        Dim p As String = ""
        Dim b As Boolean = False

        Debug.WriteLine(Now & ": OLE DB - installed Providers")
        Debug.Indent()
        Do While tbl.Read
            Dim s As String = tbl.Item(0)
            Debug.WriteLine(Now & ": " & s)
            If s.Equals("Microsoft.ACE.OLEDB.12.0") OrElse s.Equals("Microsoft.Jet.OLEDB.4.0") Then
                p = s
                b = True
            End If
        Loop
        tbl.Close()

        Debug.Unindent()
        Debug.WriteLine(Now & ": Using : " & p)

        If Not b Then
            Throw New System.Exception(DB.trans.late(683, "Es steht kein Excel OLE DB zur Verfügung!"))
        End If

        EXTENDEDPROPERTIES = "Excel 8.0"

        If withHeader Then
            Return "Provider=" & p & ";Data Source=" & XLSFileName & ";Extended Properties=" & """" & EXTENDEDPROPERTIES & ";HDR=YES" & """"
        Else
            Return "Provider=" & p & ";Data Source=" & XLSFileName & ";Extended Properties=" & EXTENDEDPROPERTIES & ";"
        End If
    End Function

    ''' <summary>
    ''' Once newDone is set, each checkbox change is written to the configuration at once, so the
    ''' choice is kept even if the dialog is then cancelled.
    ''' </summary>
    Private Sub ChBFromDraft_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChBFromDraft.CheckedChanged
        If newDone Then DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfFromDraft) = ChBFromDraft.Checked
    End Sub

    Private Sub chbAlwaysBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chbAlwaysBox.CheckedChanged
        If newDone Then DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfAlwaysErstellen) = chbAlwaysBox.Checked
    End Sub

    Private Sub copyPropsFromModel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles copyMetaFromModel.CheckedChanged
        If newDone Then DB.Config.AsBoolean(Configuration.ConfigItem.DrftSchriftkopfCopyMetaDataFromModel) = copyMetaFromModel.Checked
    End Sub

End Class
