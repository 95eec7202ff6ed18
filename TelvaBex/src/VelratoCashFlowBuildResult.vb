''' <summary>
''' Result of building the cash-flow statement: line and detail tables with the computed totals.
''' </summary>
Public Class VelratoCashFlowBuildResult
    ''' <summary>
    ''' Each instance starts with line and detail tables from the service's factory methods, so the
    ''' two schemas match what the service produces.
    ''' </summary>
    Public Property Lines As DataTable = VelratoCashFlowService.CreateLinesTable()
    Public Property Details As DataTable = VelratoCashFlowService.CreateDetailsTable()
    Public Property OpeningCash As Decimal
    Public Property ClosingCash As Decimal
    Public Property PeriodCashChange As Decimal
    Public Property AllocatedCashChange As Decimal
    Public Property ReconciliationDifference As Decimal
    Public Property UnclassifiedGrossAmount As Decimal
    Public Property UnclassifiedMovementCount As Integer
    Public Property CashAccountCount As Integer
    Public Property CanPrint As Boolean
    Public Property ValidationMessage As String = ""

    Public Shared Function CreateValidation(message As String) As VelratoCashFlowBuildResult
        Dim result As New VelratoCashFlowBuildResult()
        ' A null message becomes an empty string, and the trimmed text is also written into the
        ' warning row.
        result.ValidationMessage = If(message, "").Trim()
        result.CanPrint = False
        ' The result carries a single Warning line and CanPrint is False, so callers can show the
        ' message through the normal lines table.
        result.Lines.Rows.Add("Warning", 0, "تنبيه", result.ValidationMessage, DBNull.Value, DBNull.Value, DBNull.Value, "", 0, 0)
        Return result
    End Function

    Public Function GetDetails(lineKey As String) As DataTable
        ' Clone copies only the schema. An empty or blank key therefore returns an empty table
        ' with Details' columns.
        Dim result = Details.Clone()
        Dim key = If(lineKey, "").Trim()
        If key = "" Then Return result
        ' Single quotes are doubled so that the key stays a literal inside the Select filter. Rows
        ' come back ordered by date, then QaidID, then IDNumber, and ImportRow copies them into
        ' the new table.
        For Each row As DataRow In Details.Select("LineKey='" & key.Replace("'", "''") & "'", "DocumentDate, QaidID, IDNumber")
            result.ImportRow(row)
        Next
        Return result
    End Function
End Class
