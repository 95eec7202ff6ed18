''' <summary>
''' Computes a line cost, sums line costs into a template total, and divides that total by the
''' product's base quantity for a per-piece cost, rounding to three decimals at each stage.
''' </summary>
Friend NotInheritable Class FrmTarkebaCostCalculator

    Private Sub New()
    End Sub

    Public Shared Function CalculateLineCost(cardItemCost As Decimal, enteredQuantity As Decimal, componentUnitFactor As Decimal) As Decimal

        ' Any non-positive input gives 0, never a negative cost.
        If cardItemCost <= 0 OrElse enteredQuantity <= 0 OrElse componentUnitFactor <= 0 Then
            Return 0D
        End If

        Return RoundCost(cardItemCost * enteredQuantity * componentUnitFactor)

    End Function

    Public Shared Function CalculateTemplateTotal(lineCosts As IEnumerable(Of Decimal)) As Decimal

        If lineCosts Is Nothing Then
            Return 0D
        End If

        Dim total As Decimal = 0D
        For Each lineCost In lineCosts
            ' Lines are rounded before summing: 0.0004 twice totals 0, not 0.001.
            total += RoundCost(lineCost)
        Next

        Return RoundCost(total)

    End Function

    Public Shared Function CalculatePieceCost(templateTotal As Decimal, productBaseQuantity As Decimal) As Decimal

        If templateTotal <= 0 OrElse productBaseQuantity <= 0 Then
            Return 0D
        End If

        Return RoundCost(templateTotal / productBaseQuantity)

    End Function

    Private Shared Function RoundCost(value As Decimal) As Decimal
        ' Midpoints round away from zero: 1.2345 becomes 1.235.
        Return Math.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

End Class
