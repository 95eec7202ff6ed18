' Checks the report studio's SQL guard against a small catalogue. It holds a sales pack with a
' grouping column, a base amount and a document amount, plus an items dimension keyed by item_id.
Imports TelvaBex
Imports SqlGuard = TelvaBex.SilaReportStudioSqlGuard

Public Class ReportStudioSqlGuardTests
    Private Shared Function Catalogue() As List(Of SqlGuard.Pack)
        Dim sales As New SqlGuard.Pack With {.Name = "sales"}
        sales.Columns.Add(New SqlGuard.PackColumn With {.Name = "customer"})
        sales.Columns.Add(New SqlGuard.PackColumn With {.Name = "net_base", .Kind = SqlGuard.MeasureKind.BaseAmount})
        sales.Columns.Add(New SqlGuard.PackColumn With {.Name = "net_doc", .Kind = SqlGuard.MeasureKind.DocumentAmount})
        Dim items As New SqlGuard.Pack With {.Name = "items", .IsDimension = True, .KeyColumn = "item_id"}
        items.Columns.Add(New SqlGuard.PackColumn With {.Name = "item_id"})
        Return New List(Of SqlGuard.Pack) From {sales, items}
    End Function

    <Fact>
    Public Sub GroupedSumOverOnePackPassesWithItsPlainSum()
        ' Column 1 (the base-amount sum) must be additive and column 2 (the document-amount sum)
        ' must not. The plain sum of net_base is recorded under its alias total.
        Dim verdict = SqlGuard.Check("SELECT customer, SUM(net_base) AS total, SUM(net_doc) AS doc FROM sales GROUP BY customer;", Catalogue())
        Assert.True(verdict.Ok, verdict.Message)
        Assert.Equal({"sales"}, verdict.Packs.ToArray())
        Assert.True(verdict.Columns(1).Additive)
        Assert.False(verdict.Columns(2).Additive)
        Assert.Equal("total", verdict.PlainSums.Single(Function(p) p.Measure = "net_base").ResultColumn)
    End Sub

    ''' <summary>
    ''' Each query is refused for a different reason: a column the pack lacks, a table outside the
    ''' catalogue, a second statement, a star, and a trailing comment.
    ''' </summary>
    <Theory>
    <InlineData("SELECT cost FROM sales")>
    <InlineData("SELECT customer FROM dbo.TblFatora")>
    <InlineData("SELECT customer FROM sales; DELETE FROM sales")>
    <InlineData("SELECT * FROM sales")>
    <InlineData("SELECT customer FROM sales -- note")>
    Public Sub HiddenColumnsOutsideObjectsWritesAndStarsAreRefused(sql As String)
        Assert.False(SqlGuard.Check(sql, Catalogue()).Ok)
    End Sub
End Class
