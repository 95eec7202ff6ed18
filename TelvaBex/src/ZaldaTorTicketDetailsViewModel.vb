' Holds one ticket's details as settable properties, including conversation and attachment tables,
' and builds a single pipe-separated string from eight of its text fields each time VisibleText is
' read.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Data

Public NotInheritable Class ZaldaTorTicketDetailsViewModel
    Public Property TicketId As Long
    Public Property RowVersion As Byte()
    Public Property PublicNumber As String
    Public Property CompanyName As String
    Public Property RequesterName As String
    Public Property RequesterContact As String
    Public Property Department As String
    Public Property CategoryText As String
    Public Property Subject As String
    Public Property Description As String
    Public Property StatusCode As String
    Public Property StatusText As String
    Public Property PriorityText As String
    Public Property RustDeskId As String
    ''' <summary>
    ''' Being a Long, this reads 0 until set; the class gives that value no special meaning.
    ''' </summary>
    Public Property PendingCommercialActionId As Long
    ''' <summary>
    ''' Both tables start as Nothing and are only stored here; this class neither defines nor checks
    ''' their columns.
    ''' </summary>
    Public Property Conversation As DataTable
    Public Property Attachments As DataTable

    ''' <summary>
    ''' Recomputed on every read, so it reflects later property changes; a field containing " | "
    ''' itself makes the result impossible to split back reliably.
    ''' </summary>
    Public ReadOnly Property VisibleText As String
        Get
            ' Null fields keep their slot as empty text: with only Subject "Printer" set, the
            ' result is " |  |  |  | Printer |  |  | ". The codes, RustDeskId,
            ' PendingCommercialActionId and both tables are never included.
            Return String.Join(" | ", New String() {
                If(PublicNumber, String.Empty),
                If(CompanyName, String.Empty),
                If(RequesterName, String.Empty),
                If(RequesterContact, String.Empty),
                If(Subject, String.Empty),
                If(Description, String.Empty),
                If(StatusText, String.Empty),
                If(PriorityText, String.Empty)
            })
        End Get
    End Property
End Class
