' Plain data holders for invoice expense allocation inputs, invoice expense lines and
' manufacturing expense totals; only the totals class computes anything, summing its three expense
' buckets on each read.
Option Strict On
Option Explicit On

Public NotInheritable Class VelratoInvoiceExpenseAllocationInput
    Public Property Percent As Decimal
    ''' <summary>
    ''' Nullable, so Nothing can be told apart from an explicit zero amount.
    ''' </summary>
    Public Property ManualAmount As Decimal?
End Class

Public NotInheritable Class VelratoInvoiceExpenseLine
    Public Property ExpenseID As Long
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property TreeID As Long
    Public Property TreeName As String
    Public Property TreeParentName As String
    Public Property CurrID As Long
    Public Property CurrName As String
    ''' <summary>
    ''' Starts at 1D rather than the Decimal default of 0.
    ''' </summary>
    Public Property CurrSarf As Decimal = 1D
    Public Property CurrCredit As Decimal
    Public Property Note As String
    Public Property SortOrder As Integer
    Public Property TemplateExpenseID As Long?
    Public Property SourceProductID As Long
    Public Property RowVersion() As Byte()
End Class

Public NotInheritable Class VelratoManufacturingExpenseTotals
    Public Property NewExpenses As Decimal
    Public Property LegacyExpenses As Decimal
    Public Property WorkOrderExpenses As Decimal
    ''' <summary>
    ''' Recomputed on every read and never cached, so 100 + 50 + 25 gives 175.
    ''' </summary>
    Public ReadOnly Property Total As Decimal
        Get
            Return NewExpenses + LegacyExpenses + WorkOrderExpenses
        End Get
    End Property
End Class
