''' <summary>هوية دفتر داخل دورة الأوامر: نوعه (Sheet.BookType) ونمط فوترته.</summary>
Public NotInheritable Class SilaOrderWorkflowBook
    Public Property SheetID As Long
    Public Property Exists As Boolean
    Public Property BookType As Integer
    ''' <summary>الدفتر داخل دورة الأوامر.</summary>
    Public Property InWorkflow As Boolean
    ''' <summary>
    ''' FromFulfilled applies when no policy is set.
    ''' </summary>
    Public Property BillingPolicy As VelratoOrderBillingPolicy = VelratoOrderBillingPolicy.FromFulfilled
End Class
