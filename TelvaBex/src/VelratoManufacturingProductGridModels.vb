' Wraps a manufacturing batch output for display in a product grid: the row passes the output's
' values through read-only properties, formats the estimated price and expiry date as text, and
' flags when typed quantity text no longer matches the stored quantity. The event args class pairs
' such a row with an action string for handlers.
Option Strict On
Option Explicit On

Imports System.Globalization

''' <summary>
''' Output must be assigned before any read-only property is read, since each one dereferences it
''' directly.
''' </summary>
Public NotInheritable Class VelratoManufacturingProductUiRow
    Public Property Output As SilaManufacturingBatchOutput
    Public Property UnitName As String = ""
    Public Property StoreName As String = ""
    Public Property QuantityText As String = ""

    Public ReadOnly Property OutputLineID As Long
        Get
            Return Output.OutputLineID
        End Get
    End Property

    Public ReadOnly Property ItemName As String
        Get
            Return Output.ItemName
        End Get
    End Property

    Public ReadOnly Property MaterialCost As Decimal
        Get
            Return Output.MaterialCost
        End Get
    End Property

    Public ReadOnly Property OverheadPercent As Decimal
        Get
            Return Output.OverheadPercent
        End Get
    End Property

    Public ReadOnly Property ExpenseAllocated As Decimal
        Get
            Return Output.ExpenseAllocated
        End Get
    End Property

    Public ReadOnly Property UnitCost As Decimal
        Get
            Return Output.UnitCost
        End Get
    End Property

    Public ReadOnly Property InventoryCostTotal As Decimal
        Get
            Return Output.InventoryCostTotal
        End Get
    End Property

    Public ReadOnly Property RecipeState As String
        Get
            Return If(Output.RecipeLoaded, "قالب محفوظ", "خامات يدوية")
        End Get
    End Property

    Public ReadOnly Property EstimatedPriceText As String
        Get
            ' A missing price shows as an empty cell; "n3" follows the user's culture, so 1234.5
            ' shows as "1,234.500" under en-US.
            If Not Output.EstimatedUnitPrice.HasValue Then Return ""
            Return Output.EstimatedUnitPrice.Value.ToString("n3", CultureInfo.CurrentCulture)
        End Get
    End Property

    Public ReadOnly Property ExpiryText As String
        Get
            If Not Output.SlahiaDate.HasValue Then Return ""
            ' The fixed pattern with invariant culture keeps the expiry as day/month/year whatever
            ' the user's culture.
            Return Output.SlahiaDate.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property QuantityPending As Boolean
        Get
            Dim grid As Decimal
            Dim errorMessage As String = Nothing
            ' Pending when the text does not evaluate, or when both values rounded to three places
            ' differ: "2.0004" against 2 gives 2.000 each (not pending), while "2.0005" rounds to
            ' 2.001 (pending).
            Return Not SilaDecimalExpression.TryCalculate(QuantityText, grid, errorMessage) OrElse
                   Decimal.Round(grid, 3, MidpointRounding.AwayFromZero) <>
                   Decimal.Round(Output.Quantity, 3, MidpointRounding.AwayFromZero)
        End Get
    End Property
End Class

Public NotInheritable Class VelratoManufacturingProductActionEventArgs
    Inherits EventArgs

    Public Sub New(action As String, row As VelratoManufacturingProductUiRow)
        Me.Action = action
        Me.Row = row
    End Sub

    Public ReadOnly Property Action As String
    Public ReadOnly Property Row As VelratoManufacturingProductUiRow
End Class
