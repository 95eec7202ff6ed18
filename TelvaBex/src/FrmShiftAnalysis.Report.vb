' Declares private enums that label shift-analysis tabs, close-report routes, print scope, paper
' size and audit view mode, plus a totals holder for the shift close report. The holder's settable
' Decimal figures start at zero. Its read-only properties compute net movement and cash and bank
' book balances from those figures on every read, so they always match the latest assigned values.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports TelvaBex.FrmShiftAnalysis

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every member carries an explicit number, so adding or reordering members keeps existing
    ''' numbers stable; changing a number changes what any Integer conversion of this enum yields.
    ''' </summary>
    Private Enum ShiftTabKind
        Summary = 0
        Fatora = 1
        Esal = 2
        Qaid = 3
        Khazena = 4
        BankMovement = 5
        AccountMovement = 6
        Settlement = 7
        JournalGroup = 8
        StockGroup = 9
        ItemJard = 10
        UserHistory = 11
        IncomeSummary = 12
        HospitalMovement = 13
    End Enum

    ''' <summary>
    ''' Explicit numbering here and in the enums below keeps each value fixed if members are
    ''' reordered.
    ''' </summary>
    Private Enum ShiftCloseReportRoute
        Thermal = 0
        HospitalSummary = 1
        GenericGrid = 2
    End Enum


    Private Enum ShiftPrintScope
        CloseReport = 0
        CurrentTab = 1
        AllDetails = 2
    End Enum

    Private Enum ShiftPrintPaper
        A4 = 0
        A5 = 1
        Thermal80 = 2
    End Enum

    Private Enum ShiftAuditViewMode
        Normal = 0
        Deleted = 1
        Pending = 2
    End Enum


#Region "Shift Close Report (strict)"

    Partial Private Class ShiftCloseTotals
        ''' <summary>
        ''' Opening balances are kept separately for cash and bank so that the cash and bank book
        ''' balances below can each add only their own opening figure.
        ''' </summary>
        Public Property OpeningCash As Decimal
        Public Property OpeningBank As Decimal

        Public Property OperatingDebit As Decimal
        Public Property OperatingCredit As Decimal

        Public Property CashOperatingDebit As Decimal
        Public Property CashOperatingCredit As Decimal

        Public Property BankOperatingDebit As Decimal
        Public Property BankOperatingCredit As Decimal

        Public Property ExpectedAfterSettlement As Decimal
        Public Property ActualBeforeSettlement As Decimal
        Public Property ActualAfterSettlement As Decimal

        Public Property DifferenceBeforeSettlement As Decimal
        Public Property DifferenceAfterSettlement As Decimal

        Public Property FatoraTotal As Decimal
        Public Property FatoraCash As Decimal
        Public Property FatoraBank As Decimal
        Public Property FatoraDeferred As Decimal

        Public Property ReceiptInTotal As Decimal
        Public Property ReceiptOutTotal As Decimal
        Public Property ReceiptSettlementTotal As Decimal

        Public Property AjezAmount As Decimal
        Public Property FaiedAmount As Decimal

        Public Property CashAjezAmount As Decimal
        Public Property CashFaiedAmount As Decimal

        Public Property BankAjezAmount As Decimal
        Public Property BankFaiedAmount As Decimal

        ''' <summary>
        ''' Defaults to zero with a Nothing name until assigned, so readers should not assume a card
        ''' till is set.
        ''' </summary>
        Public Property CardKhazenaID As Long
        Public Property CardKhazenaName As String

        Public Property CashExpectedBeforeSettlement As Decimal
        Public Property CashActualBeforeSettlement As Decimal
        Public Property CashRemainingAfterSettlement As Decimal
        Public Property CashDifferenceBeforeSettlement As Decimal

        Public Property BankExpectedBeforeSettlement As Decimal
        Public Property BankActualBeforeSettlement As Decimal
        Public Property BankRemainingAfterSettlement As Decimal
        Public Property BankDifferenceBeforeSettlement As Decimal

        ''' <summary>
        ''' Opening balances are excluded; e.g. debit 500 and credit 200 give 300, and credit above
        ''' debit gives a negative result.
        ''' </summary>
        Public ReadOnly Property NetMovement As Decimal
            Get
                Return OperatingDebit - OperatingCredit
            End Get
        End Property

        ''' <summary>
        ''' Only OpeningCash is added, not OpeningBank; e.g. OpeningCash 1000 plus OperatingDebit
        ''' 500 gives 1500.
        ''' </summary>
        Public ReadOnly Property DebitWithOpening As Decimal
            Get
                Return OpeningCash + OperatingDebit
            End Get
        End Property

        ''' <summary>
        ''' Cash-only figures; e.g. opening 1000, cash debit 400, cash credit 150 gives 1250.
        ''' </summary>
        Public ReadOnly Property CashBookBalance As Decimal
            Get
                Return OpeningCash + CashOperatingDebit - CashOperatingCredit
            End Get
        End Property

        ''' <summary>
        ''' Mirrors CashBookBalance using the bank figures; e.g. opening 2000, bank debit 300, bank
        ''' credit 800 gives 1500.
        ''' </summary>
        Public ReadOnly Property BankBookBalance As Decimal
            Get
                Return OpeningBank + BankOperatingDebit - BankOperatingCredit
            End Get
        End Property
    End Class

#End Region

End Class
