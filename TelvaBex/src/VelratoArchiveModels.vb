''' <summary>
''' Carries archive search data between layers: VelratoArchiveFileRef describes one file revision
''' with its source context, search state and match details. The search request holds filters and a
''' page number, and the search page wraps the matched files with a total and a content-search flag.
''' The text part holds one positioned piece of extracted text with an OCR flag and a confidence
''' value.
''' </summary>
Public Class VelratoArchiveFileRef
    Public Const GeneralDocumentType As Long = -2147483000

    Public Property Storage As SilaArchiveStorageKind
    Public Property FileID As Long
    Public Property RevisionID As Guid
    Public Property DocumentID As Long
    Public Property DocumentType As Long
    Public Property ServiceID As Guid
    Public Property SourceKey As String = ""
    Public Property FileName As String = ""
    Public Property FileType As String = ""
    Public Property Title As String = ""
    Public Property Description As String = ""
    Public Property GroupName As String = ""
    Public Property SourceName As String = ""
    Public Property SheetName As String = ""
    Public Property RecordTitle As String = ""
    Public Property SavedAt As DateTime
    Public Property VersionNumber As Long
    Public Property SearchState As String = "غير مطلوب"
    Public Property MatchReason As String = ""
    Public Property Snippet As String = ""
    Public Property Location As String = ""

    Public ReadOnly Property Identity As String
        Get
            ' Joins the storage kind's integer value, the file ID and the revision GUID as 32
            ' digits without hyphens, so Storage 1 and FileID 42 yield "1:42:" followed by the
            ' GUID digits; two revisions of one file get different identities.
            Return CInt(Storage).ToString() & ":" & FileID.ToString() & ":" & RevisionID.ToString("N")
        End Get
    End Property
End Class

Public Class VelratoArchiveSearchRequest
    Public Property Text As String = ""
    Public Property Source As String = ""
    Public Property SheetID As Long
    Public Property DocumentID As Long
    Public Property FolderID As Long
    Public Property GroupName As String
    Public Property Extension As String = ""
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property IncludeHistory As Boolean
    Public Property Page As Integer
End Class

Public Class VelratoArchiveSearchPage
    Public Property Files As New List(Of VelratoArchiveFileRef)
    Public Property Total As Long
    Public Property ContentSearchAvailable As Boolean
End Class

Public Class VelratoArchiveTextPart
    Public Property Position As Integer
    Public Property Location As String = ""
    Public Property Text As String = ""
    Public Property IsOcr As Boolean
    Public Property Confidence As Single
End Class
