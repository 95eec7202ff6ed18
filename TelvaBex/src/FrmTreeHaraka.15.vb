' Prints the account statement from a button click: it confirms the statement scope, reruns the
' search if the shown result is stale, optionally loads invoice details, then builds the report
' off the UI thread behind a wait form, reporting any failure in an error dialog.
Imports ZaldaTor
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraPrinting

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnPrint2_Click(sender As Object, e As EventArgs) Handles BtnPrint2.Click

        If Not EnsureStatementScopeForAction() Then Exit Sub

        If Not StatementResultIsCurrent() Then
            Await PerformSearchAsync()
        End If

        ' The search may still leave the result stale, so printing stops quietly here.
        If Not StatementResultIsCurrent() Then Exit Sub

        If ChShowFatoraDetails.IsOn Then
            ' Awaited before the background print starts, so the details are loaded first.
            Await PrefetchFatoraDetailsAsync()
        End If

        Try
            SplashScreenManager.ShowDefaultWaitForm("طباعة", "جاري إنشاء التقرير...")
            Await Task.Run(AddressOf PrintStatementReport)
        Catch ex As Exception
            ' Failure to close the wait form is ignored so the error dialog still appears.
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTreeHaraka.BtnPrint2_Click", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try

    End Sub

End Class
