Imports System.Data.SqlClient
Imports FastFinderCommons.Configuration

''' <summary>
''' Makes a file name (with Erweiterung appended) by the method of the file-name assistant,
''' DateinamenAssiConfig.TypeValue: 0 running number; 1 date yyyyMMdd and the first free
''' three-digit number of the day; 2 date and time yyyyMMdd, HHmmss; 3 the visible columns of
''' DateinamenAssiConfig.TheColumns (the document's value from DoksRow, else the column's Value;
''' a column without field gives its Value as fixed text), followed by a running number when the
''' document management adapter is on. Parts are joined by ConfigItem.Trennzeichen ("-" when unset).
''' Numbers that would give a taken name (see Belegt) are passed over. Reading Filename runs the
''' generation.
''' </summary>
Public Class GenerateFileName

    ''' <summary>Raised when a visible column's field has no value; Filename then gives "".</summary>
    Public Event GenerationError(ByVal item As DLM.FieldIDs)

    Public DateinamenAssiConfig As DateinamenAssiConfigClass
    ''' <summary>Extension with its dot.</summary>
    Public Erweiterung As String
    ''' <summary>The document's fields (may be Nothing).</summary>
    Public DoksRow As Dictionary(Of DLM.FieldIDs, String)

    Private ReadOnly _cfg As ConfigClass
    Private ReadOnly _dlm As DLM

    Public Sub New(ByVal cfg As ConfigClass, ByVal dlm As DLM)
        _cfg = cfg
        _dlm = dlm
    End Sub

    Public ReadOnly Property Filename As String
        Get
            If DateinamenAssiConfig Is Nothing Then
                DateinamenAssiConfig = New DateinamenAssiConfigClass
                DateinamenAssiConfig.GetFromConfig(_cfg)
            End If
            Dim ext As String = If(Erweiterung, "")
            Dim sep As String = _cfg.AsString(ConfigItem.Trennzeichen)
            If sep.Length = 0 Then sep = "-"
            Dim name As String = Nothing
            Select Case DateinamenAssiConfig.TypeValue
                Case 1
                    Dim tag As String = Now.ToString("yyyyMMdd") & sep
                    For i As Integer = 1 To 999
                        If Not Belegt(tag & i.ToString("000"), ext) Then
                            name = tag & i.ToString("000")
                            Exit For
                        End If
                    Next
                    If name Is Nothing Then Throw New InvalidOperationException("999 " & tag)
                Case 2
                    Dim t As Date = Now
                    Do
                        name = t.ToString("yyyyMMdd") & sep & t.ToString("HHmmss")
                        t = t.AddSeconds(1)
                    Loop While Belegt(name, ext)
                Case 3
                    Dim teile As New List(Of String)
                    For Each col As DNColumnConfig In DateinamenAssiConfig.TheColumns
                        If col Is Nothing OrElse Not col.Visible Then Continue For
                        Dim v As String = Nothing
                        If col.DBFieldID <> DLM.FieldIDs.None AndAlso DoksRow IsNot Nothing Then DoksRow.TryGetValue(col.DBFieldID, v)
                        If String.IsNullOrEmpty(v) Then v = col.Value
                        ' "%" is what callers put in for a field the document does not have.
                        If String.IsNullOrEmpty(v) OrElse v = "%" Then
                            If col.DBFieldID = DLM.FieldIDs.None Then Continue For
                            RaiseEvent GenerationError(col.DBFieldID)
                            Return ""
                        End If
                        ' Property values may hold characters that a Windows file name cannot.
                        For Each c As Char In "\/:*?""<>|"
                            v = v.Replace(c, "_"c)
                        Next
                        teile.Add(v)
                    Next
                    Dim basis As String = String.Join(sep, teile)
                    name = basis
                    If _cfg.AsBoolean(ConfigItem.DocMgmtAdapter) Then name = basis & sep & LaufendeNummer(ext, Function(n) Belegt(basis & sep & n, ext))
                Case Else
                    name = LaufendeNummer(ext, Function(n) Belegt(n.ToString, ext)).ToString
            End Select
            Return name & ext
        End Get
    End Property

    ''' <summary>
    ''' The next running number: one counter (ConfigItem.LfdNr) when the assistant works over all
    ''' document types, else the counter of the extension (LfdNrAsm, LfdNrDft, LfdNrPar, LfdNrPsm,
    ''' LfdNrPwd; LfdNr for others). The counter holds the last number given; numbers for which
    ''' belegt is True are passed over. The new value is stored in the "" record in the database.
    ''' </summary>
    Private Function LaufendeNummer(ByVal ext As String, ByVal belegt As Func(Of Long, Boolean)) As Long
        Dim item As ConfigItem = ConfigItem.LfdNr
        If Not _cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln) Then
            Select Case ext.ToLower
                Case ".asm" : item = ConfigItem.LfdNrAsm
                Case ".dft" : item = ConfigItem.LfdNrDft
                Case ".par" : item = ConfigItem.LfdNrPar
                Case ".psm" : item = ConfigItem.LfdNrPsm
                Case ".pwd" : item = ConfigItem.LfdNrPwd
            End Select
        End If
        Dim n As Long = CLng(_cfg.AsObject(item))
        Do
            n += 1
        Loop While belegt(n)
        _cfg.AsObject(item, "") = n
        Dim t As DLM.TableSpec = DLM.Tables(10)
        _dlm.SQLParam(t, "Eintrag", CInt(item))
        _dlm.SQLExecute("DELETE FROM " & t.Name & " WHERE Benutzer = '' AND Eintrag = @Eintrag")
        _dlm.SQLParam(t, "Benutzer", "")
        _dlm.SQLParam(t, "Eintrag", CInt(item))
        _dlm.SQLParam(t, "Wert", ConfigClass.Encode(n))
        _dlm.SQLExecute(_dlm.CreateInsertCommandText(t))
        Return n
    End Function

    ''' <summary>
    ''' True when a document in the database has the name name &amp; ext, or name with any extension
    ''' when the assistant works over all document types; with the special tables switched on, a
    ''' deleted or reserved file of that name counts too.
    ''' </summary>
    Private Function Belegt(ByVal name As String, ByVal ext As String) As Boolean
        Dim alleTypen As Boolean = _cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleTabellenRegeln)
        Dim fn As String = DLM.DFN(DLM.FieldIDs.Filename)
        Dim pn As String = DLM.DFN(DLM.FieldIDs.PathAndName)
        Dim sql As String = "SELECT [" & fn & "] FROM " & DLM.Tables(0).Name & " WHERE [" & fn & "] LIKE @Muster"
        If _cfg.AsBoolean(ConfigItem.KI_DateinamenAssistentUeberAlleSondertabellenRegeln) Then
            For Each k As Integer In {5, 6}
                sql &= " UNION ALL SELECT [" & pn & "] FROM " & DLM.Tables(k).Name & " WHERE [" & pn & "] LIKE @Muster"
            Next
        End If
        _dlm.SQLParam(DLM.Tables(0), "Muster", "%" & name & "%")
        Dim dr As SqlDataReader = CType(_dlm.SQLExecute(sql, DLM.DBCmd.Reader, "DLM_SE", Nothing), SqlDataReader)
        Try
            While dr.Read()
                If dr.IsDBNull(0) Then Continue While
                Dim f As String = dr.GetString(0)
                f = f.Substring(f.LastIndexOfAny({"\"c, "/"c}) + 1)
                If String.Equals(f, name & ext, StringComparison.OrdinalIgnoreCase) OrElse
                   (alleTypen AndAlso String.Equals(IO.Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase)) Then Return True
            End While
        Finally
            dr.Close()
        End Try
        Return False
    End Function
End Class
