''' <summary>
''' نتيجة حساب تكلفة الصنف من الدفعات.
''' </summary>
Public NotInheritable Class SilaItemCostCalculationResult
    ''' <summary>
    ''' Here Success is set directly and is not tied to ErrorMessage.
    ''' </summary>
    Public Property Success As Boolean
    Public Property HasCostSource As Boolean
    Public Property Cost As Decimal
    Public Property CalculationMode As String
    Public Property ErrorMessage As String
    Public Property SqlErrorNumber As Integer
End Class

''' <summary>
''' نتيجة تحديث تكلفة الصنف في الصفحة الرئيسية.
''' </summary>
Public NotInheritable Class SilaItemCostRefreshResult
    Public Property Success As Boolean
    Public Property Updated As Boolean
    Public Property HasCostSource As Boolean
    Public Property Cost As Decimal
    Public Property ErrorMessage As String
    Public Property SqlErrorNumber As Integer
End Class

''' <summary>
''' نتيجة تصحيح تكلفة الأصناف على مستوى المنشأة.
''' </summary>
Public NotInheritable Class SilaItemCostRepairResult
    Public Property UpdatedCount As Integer
    Public Property SkippedCount As Integer
    Public Property ErrorMessage As String

    Public ReadOnly Property Success As Boolean
        Get
            ' Success depends only on ErrorMessage. Zero updated and zero skipped with no message
            ' still counts as success.
            Return String.IsNullOrWhiteSpace(ErrorMessage)
        End Get
    End Property
End Class
