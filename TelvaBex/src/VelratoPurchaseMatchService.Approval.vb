Imports System.Data.SqlClient
Imports TelvaBex.SilaOrderWorkflowSql

Partial Public NotInheritable Class VelratoPurchaseMatchService

    ' The purchase match the invoice form checks before approving a workflow target: Nothing when
    ' the document is not a purchase invoice or its links are off, refused or absent. Unsaved screen
    ' values (keyed by item) stand in for the saved line of that item when the item has one line.
    Public Shared Function EvaluateOnApprove(ByVal link As SilaDocumentLinkInfo, ByVal isPurchase As Boolean, ByVal documentCanAccept As Boolean,
                                             ByVal screenLines As IDictionary(Of Long, VelratoPurchaseLineOverride)) As VelratoPurchaseMatchResult
        If link Is Nothing OrElse Not isPurchase OrElse link.Links.Count = 0 OrElse
           link.Outcome = SilaDocumentLinkOutcome.Refused OrElse link.Outcome = SilaDocumentLinkOutcome.WorkflowOff Then Return Nothing
        Using connection As New SqlConnection(link.ConnectionString)
            connection.Open()
            Dim lineOverrides As New Dictionary(Of Long, VelratoPurchaseLineOverride)()
            If screenLines IsNot Nothing AndAlso screenLines.Count > 0 Then
                Dim lines = Query(connection, Nothing,
                    "SELECT IDNumber,ISNULL(ItemID,0) AS ItemID FROM dbo.TblFatoraHaraka WHERE DocumentType=@d AND FatoraID=@f",
                    "@d", link.DocType, "@f", link.FatoraID).Rows.Cast(Of DataRow)().
                    GroupBy(Function(row) SilaOrderWorkflowSql.ToLong(row("ItemID"))).Where(Function(item) item.Count() = 1)
                For Each item In lines
                    Dim screen As VelratoPurchaseLineOverride = Nothing
                    If screenLines.TryGetValue(item.Key, screen) Then lineOverrides(SilaOrderWorkflowSql.ToLong(item.First()("IDNumber"))) = screen
                Next
            End If
            Dim result = Evaluate(connection, Nothing, link.DocType, link.FatoraID, lineOverrides)
            result.HasExceed = result.Variances.Any(Function(item) item.Kind = VelratoPurchaseVarianceKind.Quantity AndAlso Not item.WithinTolerance)
            result.PlanCanRaiseReceived = documentCanAccept AndAlso IsAwaiting(connection, Nothing, link.DocType, link.FatoraID)
            Return result
        End Using
    End Function

End Class
