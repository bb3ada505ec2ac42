' Stands in for the CAD host's revision manager (RevisionManager.Application): the version
' numbers, family (FOP) status and linked documents of a CAD file, read from the plain-text CAD
' files of CadFile.vb ("[File]" keys CreatedVersion, SavedVersion, FOPStatus and the "[Links]"
' section, one "FullName|FOPStatus|Occurrences" line per linked document).
Imports CadFileFormat

Namespace RevisionManager
    Public Enum DocFOPStatus
        FopStatusUnknown = 0
    End Enum

    Public Class Application
        Public Function Open(Filename As String) As Document
            Dim f = CadFile.Load(Filename)
            Dim doc As New Document(Filename, CInt(Val(f.Value("File", "FOPStatus"))), 1)
            For Each line In If(f.Lines("Links"), New List(Of String))
                Dim l = CadFile.Fields(line, 3)
                doc.LinkedDocuments.Add(New Document(l(0), CInt(Val(l(1))), If(l(2) = "", 1, CInt(l(2)))))
            Next
            Return doc
        End Function

        Public Sub GetCreatedSEFileVersion(Filename As String, ByRef Version As Integer)
            Version = CInt(Val(CadFile.Load(Filename).Value("File", "CreatedVersion")))
        End Sub

        Public Sub GetSavedSEFileVersion(Filename As String, ByRef Version As Integer)
            Version = CInt(Val(CadFile.Load(Filename).Value("File", "SavedVersion")))
        End Sub

        Public Sub Quit()
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property FullName As String
        ''' <summary>How often the parent document uses this linked document.</summary>
        Public ReadOnly Property Occurrences As Integer
        Public ReadOnly Property LinkedDocuments As New LinkedDocuments
        Private ReadOnly Fop As Integer

        Friend Sub New(fullName As String, fop As Integer, occurrences As Integer)
            Me.FullName = fullName : Me.Fop = fop : Me.Occurrences = occurrences
        End Sub

        Public ReadOnly Property Dependencies As Object
            Get
                Return LinkedDocuments
            End Get
        End Property

        ''' <summary>FopStatus gets the document's family status; returns 1 when the file records one, else 0.</summary>
        Public Function IsDocumentFOP(ByRef FopStatus As Integer) As Integer
            FopStatus = Fop
            Return If(Fop = DocFOPStatus.FopStatusUnknown, 0, 1)
        End Function
    End Class

    Public Class LinkedDocuments
        Inherits List(Of Document)
    End Class
End Namespace
