' Carries the output of VelratoInventoryCountCalculator.RollForward, which fills each settable
' property with a rounded base-unit quantity, cost or value. The status and NeedsAdjustment both
' follow from the shortage and surplus fields.
Imports System

''' <summary>
''' يمثل هذا الملف نتيجة حساب ترحيل جرد الصنف من تاريخ الجرد إلى الرصيد الحالي.
''' </summary>
Public NotInheritable Class VelratoItemJardRollForwardResult

    Public Property BookQuantityAtCount As Decimal

    Public Property RawPhysicalQuantity As Decimal

    Public Property CurrentBookQuantity As Decimal

    Public Property MovementAfterCount As Decimal

    Public Property RolledPhysicalQuantity As Decimal

    Public Property DifferenceBaseQuantity As Decimal

    Public Property ShortageQuantity As Decimal

    Public Property SurplusQuantity As Decimal

    Public Property BaseItemCost As Decimal

    Public Property AdjustmentValue As Decimal

    Public Property StatusName As String

    Public ReadOnly Property NeedsAdjustment As Boolean
        Get
            ' At most one of the two is positive. Both are zero only when the rounded difference
            ' is zero.
            Return ShortageQuantity > 0D OrElse SurplusQuantity > 0D
        End Get
    End Property

End Class
