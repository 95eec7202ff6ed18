' Shared decimal helpers for financial statement figures: cost of sales adjusted for periodic
' inventory, closing inventory as a position amount, the profit a balance sheet implies, and a
' check for positions sitting on the wrong side. Each function that returns an amount rounds it
' through RoundMoney to three decimals. AmountTolerance, half of that smallest unit, makes smaller
' balances count as zero. The abnormal-balance check sorts a position code into one of two fixed
' code lists, then compares the balance's sign. Two property classes hold current and comparative
' period figures with error text for each period.
Option Strict On
Option Explicit On

Friend NotInheritable Class SilaFinancialStatementParityCalculator
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so its members are used
    ''' only as shared functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Half of 0.001, the smallest amount RoundMoney keeps; balances within it count as zero.
    ''' </summary>
    Friend Const AmountTolerance As Decimal = 0.0005D

    Friend Shared Function ApplyPeriodicInventoryToCostOfSales(
        rawCostOfSales As Decimal,
        openingInventory As Decimal,
        closingInventory As Decimal) As Decimal
        ' Raw 1000, opening 200, closing 300 gives 1000 + 300 - 200 = 1100.
        Return RoundMoney(rawCostOfSales + closingInventory - openingInventory)
    End Function

    Friend Shared Function PeriodicInventoryPositionAmount(
        closingInventory As Decimal) As Decimal
        ' Rounding here gives the inventory position the same three-decimal precision as the
        ' cost-of-sales adjustment.
        Return RoundMoney(closingInventory)
    End Function

    Friend Shared Function BalanceImpliedProfit(
        formalProfit As Decimal,
        assetsTotal As Decimal,
        liabilitiesAndEquityTotal As Decimal) As Decimal
        ' Profit 50, assets 1000, liabilities and equity 980 gives 70.
        Return RoundMoney(formalProfit + assetsTotal - liabilitiesAndEquityTotal)
    End Function

    ''' <summary>
    ''' An asset with a credit balance, or a liability or equity position with a debit balance, is
    ''' abnormal. Unknown codes are never abnormal.
    ''' </summary>
    Friend Shared Function IsAbnormalPositionBalance(
        positionCode As String,
        signedDebitBalance As Decimal) As Boolean
        ' The near-zero check comes first, so a balance of 0.0004 returns False for any code and
        ' rounding residue is never flagged.
        If Math.Abs(signedDebitBalance) <= AmountTolerance Then
            Return False
        End If
        If IsAssetCode(positionCode) Then
            ' An asset at -5 returns True, while one at +5 returns False.
            Return signedDebitBalance < -AmountTolerance
        End If
        If IsLiabilityOrEquityCode(positionCode) Then
            Return signedDebitBalance > AmountTolerance
        End If
        ' A code found in neither list lands here.
        Return False
    End Function

    Friend Shared Function RoundMoney(value As Decimal) As Decimal
        ' 2.0005 becomes 2.001 and -2.0005 becomes -2.001.
        Return Math.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function IsAssetCode(code As String) As Boolean
        ' Nothing counts as empty, and case and surrounding spaces are ignored.
        Select Case If(code, "").Trim().ToUpperInvariant()
            Case "CASH_EQUIVALENTS", "TRADE_RECEIVABLES", "INVENTORY",
                "OTHER_CURRENT_ASSET", "PPE", "INTANGIBLE_ASSET",
                "LONG_TERM_INVESTMENT", "OTHER_NONCURRENT_ASSET"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function IsLiabilityOrEquityCode(code As String) As Boolean
        ' The code is normalised the same way as in IsAssetCode, and this list shares no code with
        ' the asset list.
        Select Case If(code, "").Trim().ToUpperInvariant()
            Case "TRADE_PAYABLES", "SHORT_TERM_BORROWING",
                "OTHER_CURRENT_LIABILITY", "LONG_TERM_BORROWING",
                "OTHER_NONCURRENT_LIABILITY", "EQUITY_CAPITAL",
                "EQUITY_RESERVES", "EQUITY_RETAINED", "EQUITY_PARTNERS",
                "EQUITY_OTHER"
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class

Friend NotInheritable Class SilaLegacyFinalAccountsPeriodReference
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property TreeJardType As Integer
    Public Property GrossProfit As Decimal
    Public Property Profit As Decimal
    Public Property BalanceImpliedProfit As Decimal
    Public Property InventoryOpening As Decimal
    Public Property InventoryClosing As Decimal
    Public Property TrialBalanceDifference As Decimal
End Class

''' <summary>
''' Nothing in this class ties a period's error text to whether that period is set.
''' </summary>
Friend NotInheritable Class SilaLegacyFinalAccountsReference
    Public Property Current As SilaLegacyFinalAccountsPeriodReference
    Public Property Comparative As SilaLegacyFinalAccountsPeriodReference
    Public Property CurrentError As String
    Public Property ComparativeError As String
End Class
