Imports DevExpress.XtraSplashScreen

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The custom print of the statement: runs off the UI thread (BtnPrint2), so the link and the
    ''' preview are built through Invoke on the form's thread, the way BarPrint does; the statement
    ''' link prints the drawn Fatora details when they were all prefetched.
    ''' </summary>
    Private Sub PrintStatementReport()
        Invoke(Sub()
                   Dim FrmRe As New FrmReport
                   Dim link As DevExpress.XtraPrinting.PrintableComponentLink = BuildPrintLink(BuildPrintFrame(Nothing))
                   FrmRe.docViewer.DocumentSource = link
                   FrmRe.docViewer.Refresh()
                   link.CreateDocument()
                   FrmRe.docViewer.Refresh()
                   FrmRe.DocumentTitel = Me.Text
                   FrmRe.DocumentNo = ""
                   FrmRe.HesabNum = Me.TreeID.Text
                   FrmRe.reciver_number = Me.MobileNo.Text
                   ' The wait form opened by the caller is closed before the preview shows.
                   Try
                       SplashScreenManager.CloseDefaultWaitForm()
                   Catch
                   End Try
                   FrmRe.ShowDialog()
                   SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")
               End Sub)
    End Sub
End Class
