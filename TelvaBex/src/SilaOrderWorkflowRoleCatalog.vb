''' <summary>
''' Maps each order workflow group role to a preset of permission column values and a display
''' caption, and lists the roles offered for selection. ColumnValues and Caption switch on the same
''' roles. ColumnValues sends Management and None alike to the fallback that grants every column,
''' while Caption gives Management its own label.
''' </summary>
Public NotInheritable Class SilaOrderWorkflowRoleCatalog
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a fresh dictionary on each call, keyed by permission column name. A Nothing value is
    ''' kept distinct from 0, as with AllowPermitPrices for Sales and Purchases.
    ''' </summary>
    Public Shared Function ColumnValues(role As SilaOrderWorkflowGroupRole) As Dictionary(Of String, Integer?)
        Select Case role
            Case SilaOrderWorkflowGroupRole.Sales, SilaOrderWorkflowGroupRole.Purchases
                ' Sales and Purchases share one preset and differ only in AllowOrderPrice, which
                ' is 1 for Sales and 0 for Purchases.
                Return New Dictionary(Of String, Integer?) From {
                    {"AllowOrderConfirm", 1}, {"AllowOrderClose", 1}, {"AllowOrderReopen", 1},
                    {"AllowOrderOverdeliver", 0}, {"AllowOrderApproveLarge", 0}, {"AllowPurchaseVarianceAccept", 0},
                    {"AllowCreateFromOrder", 0}, {"AllowPermitFromOrder", 0}, {"AllowPermitOverdeliver", 0},
                    {"AllowPermitPrices", Nothing}, {"AllowOrderPrice", If(role = SilaOrderWorkflowGroupRole.Sales, 1, 0)}}
            Case SilaOrderWorkflowGroupRole.Storekeeper
                Return New Dictionary(Of String, Integer?) From {{"AllowOrderConfirm", 0}, {"AllowOrderClose", 0}, {"AllowOrderReopen", 0}, {"AllowOrderOverdeliver", 0}, {"AllowOrderApproveLarge", 0}, {"AllowPurchaseVarianceAccept", 0}, {"AllowCreateFromOrder", 0}, {"AllowPermitFromOrder", 1}, {"AllowPermitOverdeliver", 0}, {"AllowPermitPrices", 0}, {"AllowOrderPrice", 0}}
            Case SilaOrderWorkflowGroupRole.Accountant
                Return New Dictionary(Of String, Integer?) From {{"AllowOrderConfirm", 0}, {"AllowOrderClose", 0}, {"AllowOrderReopen", 0}, {"AllowOrderOverdeliver", 0}, {"AllowOrderApproveLarge", 0}, {"AllowPurchaseVarianceAccept", 1}, {"AllowCreateFromOrder", 1}, {"AllowPermitFromOrder", 0}, {"AllowPermitOverdeliver", 0}, {"AllowPermitPrices", 1}, {"AllowOrderPrice", 1}}
            Case Else
                Dim values As New Dictionary(Of String, Integer?)
                ' The fallback takes its keys from GrantColumns rather than the fixed list above,
                ' so it sets 1 for whatever columns that collection holds.
                For Each columnName In VelratoOrderWorkflowSetupService.GrantColumns
                    values(columnName) = 1
                Next
                Return values
        End Select
    End Function

    Public Shared Function Caption(role As SilaOrderWorkflowGroupRole) As String
        Select Case role
            Case SilaOrderWorkflowGroupRole.Sales : Return "المبيعات"
            Case SilaOrderWorkflowGroupRole.Purchases : Return "المشتريات"
            Case SilaOrderWorkflowGroupRole.Storekeeper : Return "أمين المخزن"
            Case SilaOrderWorkflowGroupRole.Accountant : Return "المحاسب"
            Case SilaOrderWorkflowGroupRole.Management : Return "الإدارة"
            ' None and any role not listed above fall here.
            Case Else : Return "كل صلاحيات الدورة"
        End Select
    End Function

    Public Shared ReadOnly Property Choices As SilaOrderWorkflowGroupRole()
        Get
            ' A new array is built on every read, with None first, so a caller that changes it
            ' does not affect later reads.
            Return {SilaOrderWorkflowGroupRole.None, SilaOrderWorkflowGroupRole.Sales, SilaOrderWorkflowGroupRole.Purchases, SilaOrderWorkflowGroupRole.Storekeeper, SilaOrderWorkflowGroupRole.Accountant, SilaOrderWorkflowGroupRole.Management}
        End Get
    End Property
End Class
