' Holds one ticket's list-row data and joins its readable fields into a single pipe-separated
' line.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Public NotInheritable Class ZaldaTorTicketListItemViewModel
    Public Property TicketId As Long
    Public Property RowVersion As Byte()
    Public Property PublicNumber As String
    Public Property CompanyName As String
    Public Property Subject As String
    Public Property PriorityCode As String
    Public Property PriorityText As String
    Public Property StatusCode As String
    Public Property StatusText As String
    Public Property CreatedAtUtc As Date
    Public Property UpdatedAtUtc As Date

    ''' <summary>
    ''' Only the number, company, subject and the two display texts go in; ids, codes and dates stay
    ''' out.
    ''' </summary>
    Public ReadOnly Property VisibleText As String
        Get
            ' Null parts become empty strings, so there are always four separators, e.g. "T-7",
            ' null, "Login", "High", "Open" gives "T-7 |  | Login | High | Open".
            Return String.Join(" | ", New String() {
                If(PublicNumber, String.Empty),
                If(CompanyName, String.Empty),
                If(Subject, String.Empty),
                If(PriorityText, String.Empty),
                If(StatusText, String.Empty)
            })
        End Get
    End Property
End Class
