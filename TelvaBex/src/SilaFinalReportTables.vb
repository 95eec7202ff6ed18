''' <summary>
''' Pairs a DataSet named FinalReports, created anew with each instance, with decimal debit and
''' credit totals for the trading, profit and loss, balance, Wip and income summary sections, plus
''' gross and net income; it holds no logic of its own.
''' </summary>
Friend Class SilaFinalReportTables

    Public Property Tables As New DataSet("FinalReports")

    Public Property TradingTotalDebit As Decimal
    Public Property TradingTotalCredit As Decimal
    Public Property GrossIncome As Decimal
    Public Property ProfitLossTotalDebit As Decimal
    Public Property ProfitLossTotalCredit As Decimal
    Public Property NetIncome As Decimal
    Public Property BalanceTotalDebit As Decimal
    Public Property BalanceTotalCredit As Decimal
    Public Property WipTotalDebit As Decimal
    Public Property WipTotalCredit As Decimal
    Public Property IncomeSummaryTotalDebit As Decimal
    Public Property IncomeSummaryTotalCredit As Decimal

End Class
