' Three order-workflow helpers for the invoice form. OrderWorkflowHoldForVarianceAsync saves the
' invoice, then marks it held for a variance. QueueOrderWorkflowSync waits for any pending save
' task, then marks the invoice saved. ImportPastedLinesAsync runs the pasted-line import inside
' the tracked item-entry guard and records user history on success. Workflow identifiers and the
' connection string are copied into locals on the UI thread before each Task.Run, and the workflow
' view refresh is queued on every path of the first two helpers.
#Region "Imports"

Imports System.Data.SqlClient
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraScheduler.Drawing
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Data
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPivotGrid
Imports Newtonsoft.Json
Imports ZaldaTor.Core

Imports Tesseract
Imports TwainDotNet.TwainNative

Imports DevExpress.Spreadsheet

#End Region

Partial Public Class FrmFatora

    ''' <summary>
    ''' تعليم الفاتورة «بانتظار اعتماد الفرق» بدل إزالة شريانها تلقائياً — حتى يعاد الاعتماد من زر «اعتماد» بعد التقييد.
    ''' </summary>
    Private Async Function OrderWorkflowHoldForVarianceAsync() As Task(Of Boolean)
        ' The reason is cleared as soon as it is read, so it is used by this call only, even when
        ' the save below fails.
        Dim reason As String = _orderWfVarianceReason
        _orderWfVarianceReason = String.Empty

        ' If FatoraDon returns False, the method stops before the workflow is touched.
        If Not FatoraDon(False, False) Then Return False

        Dim cs As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim wfSheet As Integer = OrderWfSheet
        Dim wfDocument As Long = OrderWfDocument
        Dim wfActor As Long = OrderWfActor

        Try
            ' If this call fails, the invoice is already saved. The user is told to retry through
            ' approval.
            Await Task.Run(Sub() OrderWorkflowGate.MarkHoldForVariance(cs, wfSheet, wfDocument, wfActor, reason))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("حُفظت الفاتورة معلّقة، وتعذر تعليمها «بانتظار اعتماد الفرق». أعد المحاولة من «اعتماد».", ex, "FrmFatora.OrderWorkflowHold", Me, "", "")
            QueueOrderWorkflowRefresh()
            Return False
        End Try

        XtraMessageBox.Show(Me, "حُفظت الفاتورة معلّقة بانتظار اعتماد الفرق." & Environment.NewLine & "لا قيد ولا مخزون منها حتى يعتمدها من يملك «قبول فروق الشراء».", "فروق الشراء", MessageBoxButtons.OK, MessageBoxIcon.Information)
        QueueOrderWorkflowRefresh()
        ' Every path returns False, whether the save fails, the marking fails, or both succeed.
        Return False
    End Function

    ''' <summary>
    ''' ينتظر مهمة القيد المعلّقة للفاتورة إن وُجدت، ثم يعلّم سير الطلب بأن الفاتورة حُفظت، ثم يحدّث العرض.
    ''' </summary>
    Private Async Sub QueueOrderWorkflowSync(Optional varianceReason As String = Nothing)
        Dim sourceCs As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim sourceWfSheet As Integer = OrderWfSheet
        Dim sourceWfDocument As Long = OrderWfDocument
        Dim sourceWfActor As Long = OrderWfActor
        ' True only when OrderWfBookType is 2. It is passed to the gate as closeRequestedVendor.
        Dim closeRequestedVendor As Boolean = (OrderWfBookType = 2)
        Try
            Dim pendingQaid As Task(Of String) = GetPendingSaveQaidTask(sourceWfDocument, sourceWfSheet)
            ' The pending task is awaited only while it is still running. Its exception is
            ' swallowed so that a failed task does not stop the invoice being marked saved.
            If pendingQaid IsNot Nothing AndAlso Not pendingQaid.IsCompleted Then
                Try
                    Await pendingQaid
                Catch
                End Try
            End If
            Await Task.Run(Sub()
                               OrderWorkflowGate.MarkInvoiceSavedFromAnySource(sourceCs, sourceWfSheet, sourceWfDocument,
                                                                               sourceWfActor, closeRequestedVendor)
                           End Sub)
        Catch ex As Exception
            ' Failures are reported here and not rethrown. This matters because an Async Sub
            ' cannot surface exceptions to its caller.
            VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmFatora.OrderWorkflowSync", ex.Message)
        End Try
        ' This line is outside the Try, so the refresh runs after both success and failure.
        QueueOrderWorkflowRefresh()
    End Sub

    ''' <summary>
    ''' الصق المنظّم بعد الاعتماد: استيراد الأسطر دفعة واحدة عبر حارس إدخال واحد.
    ''' </summary>
    Private Async Function ImportPastedLinesAsync(lines As IList(Of SilaInvoicePastedLine),
                                                  options As SilaInvoiceImportOptions,
                                                  progress As IProgress(Of String)) As Task(Of SilaImportSaveResult)
        Dim result As New SilaImportSaveResult()
        Dim accepted As Boolean = False

        'صف إدخال قائم: أكمِل إدخاله أولاً — وإلا تبقى البضاعة «تُنتظر» ومؤقت حفظ حصتها يكرّرها.
        Await RunTrackedUserItemEntryAsync(Function()
                                               accepted = True
                                               Return ImportPastedLinesCoreAsync(lines, options, progress, result)
                                           End Function)

        If Not accepted Then
            Return SilaImportSaveResult.Fail("شاشة الفاتورة مشغولة بإدخال صنف؛ أكمل الإدخال ثم أعد المحاولة.")
        End If

        ' History is written only for a successful import, and not when Sheet_StopUserHistory is
        ' 1. The saved count is formatted with the invariant culture.
        If result.Succeeded AndAlso Sheet_StopUserHistory <> 1 Then
            SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text)), "لصق أسطر من إكسل", "إدخال " & result.SavedCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] من اللصق الذكي عند الساعة: " & Now & " ")
        End If

        Return result
    End Function

End Class
