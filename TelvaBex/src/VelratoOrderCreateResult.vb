''' <summary>
''' Reports an outcome as plain properties; DocumentNo and Message start as empty strings, and the
''' rest start at their type defaults such as False or zero.
''' </summary>
Public NotInheritable Class VelratoOrderCreateResult
    Public Property Created As Boolean
    Public Property TargetSheetID As Long
    Public Property TargetFatoraID As Long
    Public Property DocumentNo As String = String.Empty
    Public Property LineCount As Integer
    Public Property Message As String = String.Empty
    Public Property NeedsPricing As Boolean
End Class
