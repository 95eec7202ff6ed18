Imports System.Drawing
Imports DevExpress.XtraPrinting

Partial Public NotInheritable Class SilaWebPrints
    ' Header and page footer of a grid printed for a web print job.
    Private Shared Sub ReportHeaderArea(e As CreateAreaEventArgs, title As String)
        e.Graph.DrawString(If(title, ""), Color.Black, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 60), BorderSide.None)
    End Sub

    Private Shared Sub ReportFooterArea(e As CreateAreaEventArgs, userName As String, printDate As Date)
        e.Graph.DrawString("اسم المستخدم: " & userName & "        " & printDate.ToString("yyyy/MM/dd  HH:mm"), Color.Black,
                           New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 20), BorderSide.None)
    End Sub
End Class
