''' <summary>
''' Extends the receipt entry draft with an optional document date, a document number, and project,
''' project item and branch ids.
''' </summary>
Public Class SilaReceiptImportDraft
    Inherits VelratoReceiptEntryDraft

    Public Property DocumentDate As Date?
    Public Property DocumentNo As String = ""
    Public Property ProjectID As Long
    Public Property ProjectItemID As Long
    Public Property BranchID As Long

End Class
