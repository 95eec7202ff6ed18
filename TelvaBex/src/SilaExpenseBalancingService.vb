Imports System.Data.SqlClient

' The production-quantity step of a saved manufacturing draft.
Public NotInheritable Class SilaExpenseBalancingService
    Private Sub New()
    End Sub

    ' Replaces the draft's raw materials with those of the product's last saved template for the
    ' new quantity, through the recipe reload (expenses and vouchers keep their values; the output
    ' line takes the new quantity). The unit's factor is read for the product; the replacement of
    ' the user's raw-line edits goes ahead only once the user has confirmed it.
    Public Shared Sub ApplyProductionQuantityWorkflow(ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long,
                                                      ByVal product As Long, ByVal unit As Long, ByVal rawStore As Long,
                                                      ByVal quantity As Decimal, ByVal replaceConfirmed As Boolean)
        If Not replaceConfirmed Then Throw New InvalidOperationException("لم يُؤكَّد استبدال الخامات؛ لم تتغير المذكرة.")
        Dim factor As Decimal
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT TOP(1) UnitKmia FROM dbo.TblUnity WHERE UnitID=@unit AND ItemID=@item", connection)
                command.Parameters.Add("@unit", SqlDbType.BigInt).Value = unit
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = product
                Dim value = command.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then factor = Convert.ToDecimal(value)
            End Using
        End Using
        If factor <= 0D Then Throw New InvalidOperationException("وحدة المنتج غير صالحة؛ لم تتغير المذكرة.")
        SilaInvoiceDocumentPostingService.ReloadRecipe(connectionString, invoice, sheet, product, unit, factor, quantity, rawStore)
    End Sub

End Class
