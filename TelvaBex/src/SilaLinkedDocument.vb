Option Strict On

''' <summary>
''' A document already linked to an order or a quotation.
''' </summary>
Public NotInheritable Class SilaLinkedDocument
    Public Property SheetID As Long
    Public Property FatoraID As Long
    Public Property BookType As Integer

    Public Property SheetName As String = String.Empty
    Public Property DocumentNo As String = String.Empty
    Public Property DocumentDate As Date?

    ''' <summary>
    ''' The linked document is still a draft — it has not been posted yet,
    ''' yet it already shows its status in the STRIP.
    ''' </summary>
    Public Property Pending As Boolean

    ''' <summary>Which of the order's links this document belongs to.</summary>
    Public Property Kind As SilaDocumentLinkKind

    Public ReadOnly Property Caption As String
        Get
            ' VB string comparison treats Nothing as equal to String.Empty, so a missing
            ' DocumentNo also falls back to FatoraID. Invariant culture keeps the number free
            ' of culture-specific formatting.
            Dim docref = If(DocumentNo = String.Empty, FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture), DocumentNo)
            ' The pending marker is appended only for drafts.
            Return SheetName & " " & docref & If(Pending, " (معلّق)", String.Empty)
        End Get
    End Property
End Class
