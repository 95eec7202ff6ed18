''' <summary>
''' Holds one shift's cash and bank figures: opening balances, operating debits and credits (overall
''' and split into cash and bank), settlement amounts, expected, actual and difference results, and
''' invoice and receipt totals. The caller sets the stored values. The class only derives four
''' read-only balances from them, and these are recomputed on each read, so they follow later
''' assignments.
''' </summary>
Public Class SilaShiftCashTotals
    Public Property OpeningCash As Decimal

    Public Property OpeningBank As Decimal

    ' بنود التشغيل العامة
    Public Property OperatingDebit As Decimal

    Public Property OperatingCredit As Decimal

    ' بنود التشغيل المفصلة حسب الخزنة
    Public Property CashOperatingDebit As Decimal

    Public Property CashOperatingCredit As Decimal

    Public Property BankOperatingDebit As Decimal

    Public Property BankOperatingCredit As Decimal

    ' التسوية
    Public Property SettlementDelivered As Decimal

    Public Property SettlementReceived As Decimal

    Public Property SettlementRemaining As Decimal

    ' النتائج المالية
    Public Property ExpectedBeforeSettlement As Decimal

    Public Property ExpectedAfterSettlement As Decimal

    Public Property ActualBeforeSettlement As Decimal

    Public Property ActualAfterSettlement As Decimal

    Public Property DifferenceBeforeSettlement As Decimal

    Public Property DifferenceAfterSettlement As Decimal

    ' الفواتير
    Public Property FatoraTotal As Decimal

    Public Property FatoraCash As Decimal

    Public Property FatoraBank As Decimal

    Public Property FatoraDeferred As Decimal

    ' السندات
    Public Property ReceiptInTotal As Decimal

    Public Property ReceiptOutTotal As Decimal

    Public Property ReceiptSettlementTotal As Decimal

    Public Property AjezAmount As Decimal

    Public Property FaiedAmount As Decimal

    Public Property CashAjezAmount As Decimal

    Public Property CashFaiedAmount As Decimal

    Public Property BankAjezAmount As Decimal

    Public Property BankFaiedAmount As Decimal

    Public Property CardKhazenaID As Long

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so callers can read it before it is assigned.
    ''' </summary>
    Public Property CardKhazenaName As String = ""

    Public Property CashExpectedBeforeSettlement As Decimal

    Public Property CashActualBeforeSettlement As Decimal

    Public Property CashRemainingAfterSettlement As Decimal

    Public Property CashDifferenceBeforeSettlement As Decimal

    Public Property BankExpectedBeforeSettlement As Decimal

    Public Property BankActualBeforeSettlement As Decimal

    Public Property BankRemainingAfterSettlement As Decimal

    Public Property BankDifferenceBeforeSettlement As Decimal

    Public Property CashSettlementQaidID As Long

    Public Property BankSettlementQaidID As Long

    ' محسوبات مساندة
    Public ReadOnly Property OperatingNet As Decimal
        Get
            ' Net of the general operating items, positive when debits exceed credits; a debit of
            ' 500 and a credit of 200 give 300.
            Return OperatingDebit - OperatingCredit
        End Get
    End Property

    Public ReadOnly Property DebitWithOpening As Decimal
        Get
            ' Adds only the cash opening balance, not OpeningBank, to the general operating debit;
            ' an opening of 1000 and a debit of 500 give 1500.
            Return OpeningCash + OperatingDebit
        End Get
    End Property

    Public ReadOnly Property CashBookBalance As Decimal
        Get
            ' Uses the cash-split operating items rather than the general ones; an opening of
            ' 1000, a debit of 400 and a credit of 150 give 1250.
            Return OpeningCash + CashOperatingDebit - CashOperatingCredit
        End Get
    End Property

    Public ReadOnly Property BankBookBalance As Decimal
        Get
            ' Mirrors the cash formula with OpeningBank and the bank-split items; 2000, 300 and
            ' 100 give 2200.
            Return OpeningBank + BankOperatingDebit - BankOperatingCredit
        End Get
    End Property
End Class
