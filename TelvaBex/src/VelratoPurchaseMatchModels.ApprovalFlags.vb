Partial Public NotInheritable Class VelratoPurchaseMatchResult
    ' Set by VelratoPurchaseMatchService.EvaluateOnApprove: a billed quantity goes beyond its
    ' order's basis outside the tolerance, the case an approver without the accept permission may
    ' only hold.
    Public Property HasExceed As Boolean
    ' Set by EvaluateOnApprove: the invoice is already held awaiting variance approval and the
    ' approving user may accept it, so accepting releases the held invoice.
    Public Property PlanCanRaiseReceived As Boolean
End Class
