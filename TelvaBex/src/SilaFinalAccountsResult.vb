''' <summary>
''' Carries the outputs of one final-accounts run: source tables, account catalog, net profit,
''' balance plug, grouped balance accounts and whether filters were applied. The balance difference
''' is the plug minus net profit. For example, a plug of 1000.000 with profit 999.996 gives 0.004,
''' which is below the 0.005 threshold and so not material. The caption depends on filtering:
''' unfiltered runs label it unbalanced entries, and filtered runs label it unclosed prior-period
''' profits and other differences.
''' </summary>
Friend NotInheritable Class SilaFinalAccountsResult

    Friend Sub New(legacyTables As DataSet, accountCatalog As DataTable,
                   netProfit As Decimal, balancePlug As Decimal,
                   balanceAccounts As SilaFinalAccountsBalanceAccounts, hasFilters As Boolean)
        Me.LegacyTables = legacyTables
        Me.AccountCatalog = accountCatalog
        Me.NetProfit = netProfit
        Me.BalancePlug = balancePlug
        Me.BalanceAccounts = balanceAccounts
        Me.HasFilters = hasFilters
    End Sub

    Friend ReadOnly Property LegacyTables As DataSet
    Friend ReadOnly Property AccountCatalog As DataTable
    Friend ReadOnly Property NetProfit As Decimal
    Friend ReadOnly Property BalancePlug As Decimal
    Friend ReadOnly Property BalanceAccounts As SilaFinalAccountsBalanceAccounts
    Friend ReadOnly Property HasFilters As Boolean

    Friend ReadOnly Property BalanceDifference As Decimal
        Get
            Return Decimal.Subtract(BalancePlug, NetProfit)
        End Get
    End Property

    Friend ReadOnly Property HasMaterialBalanceDifference As Boolean
        Get
            Return Math.Abs(BalanceDifference) >= 0.005D
        End Get
    End Property

    Friend ReadOnly Property BalanceDifferenceCaption As String
        Get
            Return If(Not HasFilters,
                "فرق قيود غير متوازنة",
                "أرباح فترات سابقة لم تُقفل وفروق أخرى")
        End Get
    End Property

End Class
