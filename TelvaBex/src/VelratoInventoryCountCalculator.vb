' Computes the results of a stock count. Calculate takes a physical count in a selected unit,
' converts it to base units with the unit factor, compares it with the book quantity, splits the
' difference into a shortage or a surplus, and values the adjustment at base cost. RollForward
' takes a count that is already in base units and first shifts it by the book movement since the
' count, then compares it with the current book quantity. Both methods round every input and every
' derived value with the three shared rounding helpers, and they keep no state.
Imports System

''' <summary>
''' يمثل هذا الملف حاسبة مركزية لحساب عمليات الجرد وتحويل الوحدات وتوليد الفروقات والتكلفة.
''' </summary>
Public NotInheritable Class VelratoInventoryCountCalculator

    ''' <summary>
    ''' The private constructor prevents instances, so every member is called through the class.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Calculate(bookQuantity As Decimal, physicalQuantity As Decimal,
                                     unitFactor As Decimal, baseItemCost As Decimal) As VelratoInventoryCountResult
        If physicalQuantity < 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(physicalQuantity), "كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
        End If

        ' The factor is checked after rounding, so a value such as 0.0004 rounds to zero and is
        ' rejected. This also guarantees a nonzero divisor for the adjustment units below. The
        ' book quantity has no sign check.
        If RoundQuantity(unitFactor) <= 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(unitFactor), "معامل تحويل الوحدة يجب أن يكون أكبر من صفر.")
        End If

        If baseItemCost < 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(baseItemCost), "تكلفة الصنف لا يمكن أن تكون سالبة.")
        End If

        ' Every later step works on these rounded copies, not on the raw arguments.
        Dim result As New VelratoInventoryCountResult With {
            .BookQuantity = RoundQuantity(bookQuantity),
            .PhysicalQuantity = RoundQuantity(physicalQuantity),
            .UnitFactor = RoundQuantity(unitFactor),
            .BaseItemCost = RoundUnitCost(baseItemCost)
        }

        ' Example: physical 2.5 with factor 12 and book 32 gives a base quantity of 30 and a
        ' difference of 2, which is a shortage of 2. Adjustment units are 2/12, which rounds to
        ' 0.167.
        result.PhysicalBaseQuantity = RoundQuantity(result.PhysicalQuantity * result.UnitFactor)
        result.DifferenceBaseQuantity = RoundQuantity(result.BookQuantity - result.PhysicalBaseQuantity)
        result.ShortageQuantity = If(result.DifferenceBaseQuantity > 0D, result.DifferenceBaseQuantity, 0D)
        result.SurplusQuantity = If(result.DifferenceBaseQuantity < 0D, Math.Abs(result.DifferenceBaseQuantity), 0D)
        result.AdjustmentUnitQuantity = RoundQuantity(Math.Abs(result.DifferenceBaseQuantity) / result.UnitFactor)
        result.SelectedUnitCost = RoundUnitCost(result.BaseItemCost * result.UnitFactor)
        ' The value uses the base cost and the base difference rather than the rounded unit
        ' quantity, so the rounding at the adjustment units never reaches the money amount.
        result.AdjustmentValue = RoundMoney(Math.Abs(result.DifferenceBaseQuantity) * result.BaseItemCost)
        ' The shortage name is chosen when book exceeds count, the surplus name when count exceeds
        ' book, and the third name only when the rounded difference is zero.
        result.StatusName = If(result.ShortageQuantity > 0D, "عجز",
                               If(result.SurplusQuantity > 0D, "زيادة", "مطابق"))

        Return result
    End Function

    Public Shared Function RollForward(bookQuantityAtCount As Decimal, rawPhysicalBaseQuantity As Decimal,
                                        currentBookQuantity As Decimal, baseItemCost As Decimal) As VelratoItemJardRollForwardResult
        If rawPhysicalBaseQuantity < 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(rawPhysicalBaseQuantity), "كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
        End If

        If baseItemCost < 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(baseItemCost), "تكلفة الصنف لا يمكن أن تكون سالبة.")
        End If

        Dim result As New VelratoItemJardRollForwardResult With {
            .BookQuantityAtCount = RoundQuantity(bookQuantityAtCount),
            .RawPhysicalQuantity = RoundQuantity(rawPhysicalBaseQuantity),
            .CurrentBookQuantity = RoundQuantity(currentBookQuantity),
            .BaseItemCost = RoundUnitCost(baseItemCost)
        }

        ' Example: book 100 at count, counted 95, current book 120. Movement is 20, the rolled
        ' count is 115, and the difference of 5 is a shortage.
        result.MovementAfterCount = RoundQuantity(result.CurrentBookQuantity - result.BookQuantityAtCount)
        result.RolledPhysicalQuantity = RoundQuantity(result.RawPhysicalQuantity + result.MovementAfterCount)
        result.DifferenceBaseQuantity = RoundQuantity(result.CurrentBookQuantity - result.RolledPhysicalQuantity)
        result.ShortageQuantity = If(result.DifferenceBaseQuantity > 0D, result.DifferenceBaseQuantity, 0D)
        result.SurplusQuantity = If(result.DifferenceBaseQuantity < 0D, Math.Abs(result.DifferenceBaseQuantity), 0D)
        result.AdjustmentValue = RoundMoney(Math.Abs(result.DifferenceBaseQuantity) * result.BaseItemCost)
        result.StatusName = If(result.ShortageQuantity > 0D, "عجز",
                               If(result.SurplusQuantity > 0D, "زيادة", "مطابق"))

        Return result
    End Function

    Public Shared Function RoundQuantity(value As Decimal) As Decimal
        ' AwayFromZero sends 0.0005 to 0.001 and -0.0005 to -0.001, unlike the default banker's
        ' rounding.
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Function RoundMoney(value As Decimal) As Decimal
        ' Money uses the same three places as quantities but is kept as a separate helper.
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Function RoundUnitCost(value As Decimal) As Decimal
        Return Decimal.Round(value, 6, MidpointRounding.AwayFromZero)
    End Function

End Class
