''' <summary>
''' Sealed class holding a result: a completion flag, a message, a permission flag and five integer
''' counts, each settable by callers.
''' </summary>
Public NotInheritable Class VelratoOrderPricingResult
    Public Property Done As Boolean
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so it is Nothing only if a caller assigns
    ''' that.
    ''' </summary>
    Public Property Message As String = String.Empty
    Public Property NeedsPermission As Boolean
    Public Property PricedLines As Integer
    Public Property RevaluedReceiptLines As Integer
    Public Property RebuiltJournals As Integer
    Public Property PendingAdjustments As Integer
    Public Property RestampedPermitLines As Integer
End Class
