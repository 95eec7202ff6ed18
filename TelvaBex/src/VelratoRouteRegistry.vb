''' <summary>
''' Sorts string intent keys into three groups: read-only routes, write routes that await
''' confirmation, and logout, which is in neither set. Each check trims the key and compares it
''' ignoring case, so " Trial_Balance " matches TrialBalance. Both sets are shared, built once and
''' never changed, so the checks need no instance and no call order.
''' </summary>
Public NotInheritable Class VelratoRouteRegistry
    Public Const ItemListReport As String = "item_list_report"
    Public Const ItemMovementReport As String = "item_movement_report"
    Public Const AccountStatement As String = "account_statement"
    Public Const InactiveAccountsReport As String = "inactive_accounts_report"
    Public Const InvoiceReport As String = "invoice_report"
    Public Const InvoiceEntry As String = "invoice_entry"
    Public Const ReceiptEntry As String = "receipt_entry"
    Public Const JournalEntry As String = "journal_entry"
    Public Const InventoryCount As String = "inventory_count"
    Public Const TrialBalance As String = "trial_balance"
    Public Const FinalReport As String = "final_report"
    Public Const AccountingInsight As String = "accounting_insight"
    Public Const InvoiceAccountReconciliation As String = "invoice_account_reconciliation"
    Public Const ReportWizard As String = "report_wizard"
    Public Const Help As String = "help"
    Public Const Logout As String = "logout"
    Public Const UsageStatus As String = "usage_status"

    ''' <summary>
    ''' Report, help and status keys; OrdinalIgnoreCase makes lookups ignore case. No key here also
    ''' appears in the write set.
    ''' </summary>
    Private Shared ReadOnly ReadOnlyRoutes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        ItemListReport,
        ItemMovementReport,
        AccountStatement,
        InactiveAccountsReport,
        InvoiceReport,
        TrialBalance,
        FinalReport,
        AccountingInsight,
        InvoiceAccountReconciliation,
        ReportWizard,
        Help,
        UsageStatus
    }

    ''' <summary>
    ''' Keys that enter or change data, reported by IsWritePendingConfirmationRoute.
    ''' </summary>
    Private Shared ReadOnly WritePendingRoutes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        InvoiceEntry,
        ReceiptEntry,
        JournalEntry,
        InventoryCount
    }

    ''' <summary>
    ''' The private constructor blocks instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsReadOnlyRoute(intentKey As String) As Boolean
        ' Null becomes an empty string before trimming, so a null or blank key returns False, as
        ' no set holds an empty key.
        Return ReadOnlyRoutes.Contains((If(intentKey, "")).Trim())
    End Function

    Public Shared Function IsWritePendingConfirmationRoute(intentKey As String) As Boolean
        Return WritePendingRoutes.Contains((If(intentKey, "")).Trim())
    End Function

    Public Shared Function IsKnownRoute(intentKey As String) As Boolean
        Dim key = (If(intentKey, "")).Trim()
        ' Logout is in neither set, so it is tested on its own; both narrower checks return False
        ' for it.
        Return ReadOnlyRoutes.Contains(key) OrElse WritePendingRoutes.Contains(key) OrElse String.Equals(key, Logout, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
