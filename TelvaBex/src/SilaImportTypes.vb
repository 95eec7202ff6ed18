' Carries data between the import steps. The lookup scan fills a SilaImportLookupPreview with
' SilaImportNewValue entries, each holding its row numbers. A profile's save receives a
' SilaImportSaveRequest and answers with a SilaImportSaveResult that holds SilaImportRowResult
' entries. The shared pre-flight in SilaImportProfile reads the preview's NewValues count together
' with CreateMissingLookupsConfirmed, and it uses Fail to build the failed result it returns.
Option Strict On
Option Explicit On
Imports System.Threading

''' <summary>A value a lookup cell could not find and the preview creates
''' automatically.</summary>
Public NotInheritable Class SilaImportNewValue
    Private _Kind As SilaImportNewValueKind
    Private _Key As String = ""
    Private _ParentKey As String = ""
    Private _DisplayText As String = ""
    Private _Depth As Integer
    Private _SimilarHint As String = ""
    ''' <summary>
    ''' The list is created once and handed out by reference, so callers append row numbers directly
    ''' rather than replacing it.
    ''' </summary>
    Private ReadOnly _RowNumbers As New List(Of Integer)

    Public Property Kind As SilaImportNewValueKind
        Get
            Return _Kind
        End Get
        Set(value As SilaImportNewValueKind)
            _Kind = value
        End Set
    End Property

    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    Public Property ParentKey As String
        Get
            Return _ParentKey
        End Get
        Set(value As String)
            _ParentKey = value
        End Set
    End Property

    Public Property DisplayText As String
        Get
            Return _DisplayText
        End Get
        Set(value As String)
            _DisplayText = value
        End Set
    End Property

    ''' <summary>Nesting depth within the kind, so the preview shows the structure
    ''' (root, under it ...) instead of a flat list.</summary>
    Public Property Depth As Integer
        Get
            Return _Depth
        End Get
        Set(value As Integer)
            _Depth = value
        End Set
    End Property

    ''' <summary>Most similar existing entry, shown as a hint to the reviewer.</summary>
    Public Property SimilarHint As String
        Get
            Return _SimilarHint
        End Get
        Set(value As String)
            _SimilarHint = value
        End Set
    End Property

    Public ReadOnly Property RowNumbers As List(Of Integer)
        Get
            Return _RowNumbers
        End Get
    End Property

    Public ReadOnly Property KindText As String
        Get
            ' Any kind without its own case gets the generic classification label.
            Select Case Kind
                Case SilaImportNewValueKind.Category : Return "فئة"
                Case SilaImportNewValueKind.ItemGroup : Return "مجموعة"
                Case SilaImportNewValueKind.Item : Return "صنف"
                Case SilaImportNewValueKind.Account : Return "حساب"
                Case Else : Return "تصنيف"
            End Select
        End Get
    End Property

End Class

''' <summary>The pre-save lookup scan: values the save would create automatically.</summary>
Public NotInheritable Class SilaImportLookupPreview
    ''' <summary>
    ''' This list is also handed out by reference and filled by the profile's lookup scan. Once it
    ''' holds any entry, the save pre-flight refuses to proceed unless CreateMissingLookupsConfirmed
    ''' is set.
    ''' </summary>
    Private ReadOnly _NewValues As New List(Of SilaImportNewValue)

    Public ReadOnly Property NewValues As List(Of SilaImportNewValue)
        Get
            Return _NewValues
        End Get
    End Property

    ''' <summary>
    ''' This is a linear scan on each call. Example: two Account entries and one Item give
    ''' CountOf(Account) = 2, and a kind with no entries gives 0.
    ''' </summary>
    Public Function CountOf(kind As SilaImportNewValueKind) As Integer
        Dim result = 0
        For Each item In NewValues
            If item.Kind = kind Then result += 1
        Next
        Return result
    End Function

End Class

''' <summary>Save outcome of one row, addressed by the row's client key.</summary>
Public NotInheritable Class SilaImportRowResult
    ''' <summary>
    ''' An unset ClientKey stays Guid.Empty, and an unset EntityID stays 0.
    ''' </summary>
    Private _ClientKey As Guid
    Private _Status As SilaImportRowStatus
    Private _EntityID As Long
    Private _Message As String = ""

    Public Property ClientKey As Guid
        Get
            Return _ClientKey
        End Get
        Set(value As Guid)
            _ClientKey = value
        End Set
    End Property

    Public Property Status As SilaImportRowStatus
        Get
            Return _Status
        End Get
        Set(value As SilaImportRowStatus)
            _Status = value
        End Set
    End Property

    Public Property EntityID As Long
        Get
            Return _EntityID
        End Get
        Set(value As Long)
            _EntityID = value
        End Set
    End Property

    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            _Message = value
        End Set
    End Property

End Class

''' <summary>What a profile's save receives (validated rows, the confirmed preview,
''' progress wiring).</summary>
Public NotInheritable Class SilaImportSaveRequest
    ''' <summary>
    ''' A request with Rows left as Nothing makes the shared pre-flight fail. A Nothing Preview
    ''' skips the lookup-confirmation check entirely.
    ''' </summary>
    Public Property Rows As IList(Of SilaImportRow)
    Public Property Preview As SilaImportLookupPreview
    Public Property CreateMissingLookupsConfirmed As Boolean
    Public Property ContinueOnWarnings As Boolean
    Public Property Context As VelratoImportHostContext
    Public Property Progress As IProgress(Of String)
    ''' <summary>
    ''' When left unset this is the default token, which is never cancelled.
    ''' </summary>
    Public Property Cancellation As CancellationToken
    Public Property SkippedCount As Integer
End Class

''' <summary>Save outcome: an overall verdict plus the per-row results.</summary>
Public NotInheritable Class SilaImportSaveResult
    ''' <summary>
    ''' Succeeded defaults to False, so a result only reports success when a profile sets it
    ''' explicitly.
    ''' </summary>
    Public Property Succeeded As Boolean
    Public Property Message As String = ""
    Public ReadOnly Property RowResults As New List(Of SilaImportRowResult)
    Public Property SavedCount As Integer
    Public Property CreatedValueCount As Integer
    Public Property UpdatedCount As Integer

    ''' <summary>
    ''' A Nothing message is stored as "", so callers can read Message without a null check.
    ''' </summary>
    Public Shared Function Fail(message As String) As SilaImportSaveResult
        Return New SilaImportSaveResult() With {
            .Succeeded = False,
            .Message = If(message, "")}
    End Function

End Class
