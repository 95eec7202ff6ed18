Imports System.Drawing
Imports DevExpress.XtraPrinting

''' <summary>
''' Title, totals line and print time of a grid printed for a web print job, and the link area
''' handlers that draw them. Kept per thread, since print jobs render on worker threads.
''' </summary>
Friend NotInheritable Class NativeWebPrints
    <ThreadStatic> Friend Shared ReportTitle As String
    <ThreadStatic> Friend Shared ReportSubTitle As String
    <ThreadStatic> Friend Shared printDate As Date

    Friend Shared Sub CreateHeaderArea(sender As Object, e As CreateAreaEventArgs)
        e.Graph.DrawString(If(ReportTitle, ""), Color.Black, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 60), BorderSide.None)
    End Sub

    Friend Shared Sub CreateFooterArea(sender As Object, e As CreateAreaEventArgs)
        e.Graph.DrawString(If(ReportSubTitle, ""), Color.Black, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 30), BorderSide.None)
    End Sub

    Friend Shared Sub ShowDateTimeForPrint(sender As Object, e As CreateAreaEventArgs)
        e.Graph.DrawString(printDate.ToString("yyyy/MM/dd  HH:mm"), Color.Black, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 20), BorderSide.None)
    End Sub
End Class
