''' <summary>
''' Holds the inputs of one final-accounts run: connection string, raw date values, cost center,
''' project, two branch filter strings, chart and inventory settings, an account settings row and an
''' operating flag. The constructor rejects a blank connection string or a missing settings row. It
''' stores null branch filters as empty strings, so later comparisons need no null checks.
''' HasDateFilter needs both dates non-null with non-blank text, so DBNull, whose text is empty,
''' counts as absent. HasTradingFilter is true when dates are set, the cost center is non-zero, the
''' project id is positive or the line branch filter is non-empty. The header branch filter plays no
''' part in it.
''' </summary>
Friend NotInheritable Class SilaFinalAccountsScope

    Friend Sub New(connectionString As String, fromDateValue As Object, toDateValue As Object,
                   costCenterId As Decimal, projectId As Long,
                   lineBranchFilter As String, headerBranchFilter As String,
                   chartType As Decimal, inventoryMode As Decimal,
                   accountSettings As DataRow, includeOperating As Boolean)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException(NameOf(connectionString))
        If accountSettings Is Nothing Then Throw New ArgumentNullException(NameOf(accountSettings))

        Me.ConnectionString = connectionString
        Me.FromDateValue = fromDateValue
        Me.ToDateValue = toDateValue
        Me.CostCenterId = costCenterId
        Me.ProjectId = projectId
        Me.LineBranchFilter = If(lineBranchFilter, String.Empty)
        Me.HeaderBranchFilter = If(headerBranchFilter, String.Empty)
        Me.ChartType = chartType
        Me.InventoryMode = inventoryMode
        Me.AccountSettings = accountSettings
        Me.IncludeOperating = includeOperating
    End Sub

    Friend ReadOnly Property ConnectionString As String
    Friend ReadOnly Property FromDateValue As Object
    Friend ReadOnly Property ToDateValue As Object
    Friend ReadOnly Property CostCenterId As Decimal
    Friend ReadOnly Property ProjectId As Long
    Friend ReadOnly Property LineBranchFilter As String
    Friend ReadOnly Property HeaderBranchFilter As String
    Friend ReadOnly Property ChartType As Decimal
    Friend ReadOnly Property InventoryMode As Decimal
    Friend ReadOnly Property AccountSettings As DataRow
    Friend ReadOnly Property IncludeOperating As Boolean

    Friend ReadOnly Property HasDateFilter As Boolean
        Get
            Return FromDateValue IsNot Nothing AndAlso ToDateValue IsNot Nothing AndAlso
                FromDateValue.ToString().Trim() <> "" AndAlso
                ToDateValue.ToString().Trim() <> ""
        End Get
    End Property

    Friend ReadOnly Property HasTradingFilter As Boolean
        Get
            Return HasDateFilter OrElse CostCenterId <> 0D OrElse ProjectId > 0L OrElse LineBranchFilter <> ""
        End Get
    End Property

End Class
