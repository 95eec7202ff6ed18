Partial Public NotInheritable Class SilaWebRequests
    Partial Friend NotInheritable Class WebUser
        ' The request being executed for this user; set by ExecuteClassified.
        Public RequestID As Guid

        Public Function CanContext(permissionKey As String, context As VelratoPermissionContext) As Boolean
            Return SilaPermissionEvaluator.EvaluateFor(Subject, permissionKey, context, False).ExecuteAllowed
        End Function

        ' Permission callback of the WhatsApp policy: only this user, with the permission.
        Public Function WhatsAppTemplateAllowed(userId As Long?, permission As String) As Boolean
            Return userId.HasValue AndAlso userId.Value = UserNo AndAlso Can(permission)
        End Function
    End Class

    ' Each journal line carries the document's own dimensions, one copy per line.
    Private Shared Function DimensionsForDocument(dims As DocDims) As DocDims
        Return New DocDims With {.BranchID = dims.BranchID, .ProjectID = dims.ProjectID,
            .ProjectItemID = dims.ProjectItemID, .BudgetAck = dims.BudgetAck}
    End Function

    ' The unit's shelf price in the document currency. UnitSar is already per unit; another
    ' currency is converted through the item rate like the class prices.
    Private Shared Function ShelfPriceOf(cat As DataRow, currencyId As Integer, rate As Decimal) As Decimal?
        If IsDBNull(cat("UnitSar")) Then Return Nothing
        Dim shelf = CDec(cat("UnitSar"))
        If Not IsDBNull(cat("ItemCurrID")) AndAlso CLng(cat("ItemCurrID")) = currencyId Then Return shelf
        Return RoundAway(shelf * ScreenItemRate(CDec(cat("ItemCurrRate"))) / rate, 6)
    End Function
End Class
