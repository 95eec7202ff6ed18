''' <summary>
''' Mutable draft of a journal entry. Its strings start empty rather than Nothing, except
''' ReminderNote, and Lines starts as an empty list so lines can be added without creating it first.
''' </summary>
Public Class SilaJournalEntryDraft
    Public Property SessionId As String = ""
    Public Property ChatId As Long
    Public Property OriginalText As String = ""
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property SheetTblNoName As String = ""
    Public Property Note As String = ""
    ''' <summary>
    ''' Unless set, the currency fields default to ID 1 with rate 1D and the name shown.
    ''' </summary>
    Public Property CurrID As Integer = 1
    Public Property CurrSarf As Decimal = 1D
    Public Property CurrName As String = "دينار"
    Public Property CostCenterId As Integer
    Public Property CostCenterName As String = ""
    ''' <summary>
    ''' This and PendingCreateLineIndex default to -1, which no zero-based List index can equal.
    ''' </summary>
    Public Property PendingLineIndex As Integer = -1
    Public Property PendingSide As String = ""
    Public Property PendingCreateAccountName As String = ""
    Public Property PendingCreateParentTreeId As Integer = 0
    Public Property PendingCreateLineIndex As Integer = -1
    Public Property PendingCreateIntermediateGroupName As String = ""
    Public Property PendingCreatePathPreview As String = ""
    Public Property PendingCreatePlacementClass As String = ""
    Public Property Lines As New List(Of SilaJournalEntryLineDraft)
    ''' <summary>
    ''' These nullable values stay Nothing until assigned, which is distinct from any real date or
    ''' time.
    ''' </summary>
    Public Property DocumentDate As Date?
    Public Property ReminderDate As Date?
    Public Property ReminderNote As String
    Public Property ReminderTime As TimeSpan?
End Class

''' <summary>
''' Numeric fields start at zero, Posted at False and DocumentNo at an empty string.
''' </summary>
Public Class SilaJournalEntrySaveResult
    Public Property QaidID As Integer
    Public Property QaidMalyID As Integer
    Public Property DocumentNo As String = ""
    Public Property DocumentType As Integer
    Public Property Posted As Boolean
End Class

''' <summary>
''' Friend, so this class is visible only within the same assembly.
''' </summary>
Friend Class SilaJournalAccountInfo
    Public Property TreeId As Integer
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property TreeParentName As String = ""
    Public Property IsLeaf As Boolean
End Class

Friend Class SilaJournalSheetInfo
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property TblNoName As String = ""
    ''' <summary>
    ''' Defaults to 11, whereas SilaJournalEntrySaveResult.DocumentType defaults to 0.
    ''' </summary>
    Public Property DocumentType As Integer = 11
End Class
