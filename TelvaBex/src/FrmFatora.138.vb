' Adds manufacturing cost maintenance to the invoice form. One routine rewrites the raw-material
' cost fields on the current document's movement rows with a single SQL update. Another routine
' first previews a backdated cost replay over later sales documents, then applies it after the
' user confirms. Both replay calls go through a generic helper that runs the work on a thread-pool
' task while pumping a progress relay on the calling context. The replay guards against re-entry
' with _itemCostReplayRunning and snapshots the connection and document identity before each
' await.
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonEdit
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraTreeList
Imports Newtonsoft.Json
Imports Renci.SshNet.Sftp
Imports System.Data.SqlClient
Imports System.Threading.Tasks

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Calls relay.Pump on the caller's context whenever the work finishes or 50 ms pass, whichever
    ''' comes first, so progress stays visible while the form responds. The final Await rethrows any
    ''' exception from work, and Using disposes the relay on both success and failure.
    ''' </summary>
    Private Async Function RunWithValuationProgressAsync(Of T)(defaultStage As String, work As Func(Of T)) As Task(Of T)
        Using relay As New ValuationProgressRelay(Me, defaultStage)
            Dim workTask = Task.Run(Function() work())
            Do While Not workTask.IsCompleted
                ' The WhenAny result is unused; the call only provides the wait of up to 50 ms
                ' between pumps.
                Dim first = Await Task.WhenAny(workTask, Task.Delay(50))
                relay.Pump()
            Loop
            Return Await workTask
        End Using
    End Function

    Private Async Function RefreshManufacturingRawCostSnapshotsAsync(
        useAsyncIO As Boolean
    ) As Task(Of Boolean)
        ' Returning True here means nothing to refresh rather than failure: only an integrated
        ' expense document with form type 14 and a positive saved id proceeds.
        If Not IsIntegratedExpenseDocument OrElse FormType_Number <> 14 OrElse
           OBJ.ToDec(FatoraID.Text) <= 0 Then
            Return True
        End If

        Dim documentId = CLng(OBJ.ToDec(FatoraID.Text))
        Dim documentType = CLng(DocumentType_Sheet).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' Per row, Total = ROUND(Sum × rate, 3), where the rate is the row's CurrSarf when
        ' positive and the header's otherwise; ItemCost and CostBeforeExpenses = ROUND(Total /
        ' Kmia, 6), or 0 when Kmia is null or zero. Example: Sum 100, row rate 0, header rate
        ' 3.75, Kmia 8 gives Total 375.000 and ItemCost 46.875. ExpenseAllocated resets to 0. Rows
        ' with IsEntajRow set, and documents with DocumentWait 0 or Del set, are left untouched.
        Dim sqlStatement =
            "UPDATE h SET InventoryCostTotal=c.Total,ExpenseAllocated=0," &
            "ItemCost=CASE WHEN ISNULL(h.Kmia,0)>0 THEN ROUND(c.Total/h.Kmia,6) ELSE 0 END," &
            "CostBeforeExpenses=CASE WHEN ISNULL(h.Kmia,0)>0 THEN ROUND(c.Total/h.Kmia,6) ELSE 0 END " &
            "FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID " &
            "AND f.DocumentType=h.DocumentType " &
            "CROSS APPLY(SELECT CAST(CASE WHEN ISNULL(h.Kmia,0)>0 THEN ROUND(ISNULL(h.[Sum],0)*" &
            "CASE WHEN ISNULL(h.CurrSarf,0)>0 THEN h.CurrSarf ELSE f.CurrSarf END,3) ELSE 0 END " &
            "AS decimal(21,3)) AS Total)c " &
            "WHERE h.FatoraID=" & documentId.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " AND h.DocumentType=" & documentType &
            " AND ISNULL(h.IsEntajRow,0)=0 AND ISNULL(f.DocumentWait,1)=1 AND ISNULL(f.Del,0)=0"
        ' A null or blank error text counts as success; any other text is shown to the user and
        ' turned into False so the caller can stop.
        Dim errorText = Await RunItemEntrySqlCommandAsync(useAsyncIO, sqlStatement)
        If String.IsNullOrWhiteSpace(errorText) Then
            Return True
        End If
        XtraMessageBox.Show(
            errorText,
            "تعذر تحديث تكلفة الخامات",
            MessageBoxButtons.OK,
            MessageBoxIcon.Error
        )
        Return False
    End Function

    Private Async Function ReplayLaterItemCostsAsync() As Task
        ' A running replay or pending item entry makes this return silently, with no message.
        If _itemCostReplayRunning OrElse HasPendingItemEntry() Then Return
        If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", False) Then
            XtraMessageBox.Show(Me,
                "إعادة ترصيد التكلفة تعدّل فواتير البيع اللاحقة، وتحتاج صلاحية تعديل هذا المستند.",
                ItemCostReplayCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' These values are captured once, so the background lambdas never read form controls off
        ' the UI thread, and so they can be compared after the await.
        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim sourceDocumentNumber = CLng(OBJ.ToDec(FatoraID.Text))
        Dim sourceDocumentType = CLng(DocumentType_Sheet)
        Dim userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        _itemCostReplayRunning = True
        Try
            Dim preview = Await RunWithValuationProgressAsync(
                "جارٍ حساب أثر التصنيع على الحركات اللاحقة…",
                Function() SilaBackdatedCostReplay.Preview(connectionString, sourceDocumentNumber, sourceDocumentType, userNumber))
            ' If the form closed or the connection or document changed while the preview ran, the
            ' result is dropped without any message.
            If IsDisposed OrElse connectionString <> OBJ.SQLconn.ConnectionString OrElse
               sourceDocumentNumber <> CLng(OBJ.ToDec(FatoraID.Text)) OrElse
               sourceDocumentType <> CLng(DocumentType_Sheet) Then Return
            If Not preview.Success Then
                FrmVelratoErrorDetails.ShowFailure("تعذرت معاينة إعادة ترصيد التكلفة. لم يتغير شيء.",
                    New InvalidOperationException(preview.ResultText),
                    "FrmFatora.ItemCostReplayPreview", Me, preview.ResultText, "")
                Return
            End If
            ' The user is told nothing needs doing when there are no later movements, or when no
            ' lines, journals or blockers were found.
            If preview.SkippedNoLaterMovements OrElse
               (preview.ChangedMovements = 0 AndAlso preview.UpdatedJournals = 0 AndAlso preview.Blockers.Count = 0) Then
                XtraMessageBox.Show(Me, "تكلفة المبيعات اللاحقة لأصناف هذا المستند صحيحة؛ لا شيء يحتاج إعادة ترصيد.",
                    ItemCostReplayCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' Only the first six blockers are listed, each with a bullet prefix.
            If Not preview.CanApply Then
                XtraMessageBox.Show(Me,
                    "لا يمكن إعادة الترصيد الآن، ولم يتغير شيء:" & Environment.NewLine &
                    String.Join(Environment.NewLine, preview.Blockers.Take(6).Select(Function(reason) "• " & reason)) &
                    Environment.NewLine & "عالج هذه المستندات ثم أعد المحاولة.",
                    ItemCostReplayCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' The cost-difference line appears only when the difference is non-zero, formatted to
            ' three decimals. The locked-documents line appears only when that count is positive.
            Dim confirmation =
                "سيُعاد حساب تكلفة " & preview.ChangedMovements.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                " سطر في " & preview.AffectedDocuments.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                " مستند لاحق من تاريخ " & preview.DocumentDate.ToString("yyyy/MM/dd",
                    System.Globalization.CultureInfo.InvariantCulture) &
                "، ويُحدَّث " & preview.UpdatedJournals.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                " قيد تكلفة مبيعات." &
                (If(preview.CostDifference <> 0D, Environment.NewLine & "فرق التكلفة: " &
                    preview.CostDifference.ToString("N3", System.Globalization.CultureInfo.InvariantCulture), "")) &
                (If(preview.LockedLaterDocuments > 0,
                    Environment.NewLine & "منها " & preview.LockedLaterDocuments.ToString(
                        System.Globalization.CultureInfo.InvariantCulture) &
                    " مستند مقفل يُفتح ويُحدَّث ثم يُقفل كما كان.",
                    "")) & Environment.NewLine & "أثناء التنفيذ ينتظر اعتماد المستندات الأخرى لحظات. متابعة؟"
            If XtraMessageBox.Show(Me, confirmation, ItemCostReplayCaption,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' Run receives the same captured values as Preview, not the current form state.
            Dim applied = Await RunWithValuationProgressAsync("جارٍ ترصيد الحركات اللاحقة",
                Function() SilaBackdatedCostReplay.Run(connectionString, sourceDocumentNumber,
                    sourceDocumentType, userNumber))
            If IsDisposed Then Return
            ' The history entry and success message require both Success and a false
            ' RecordedNotice. Any other outcome, including a success with RecordedNotice set,
            ' shows the warning branch.
            If applied.Success AndAlso Not applied.RecordedNotice Then
                SetUserHistory(0, 0, ItemCostReplayCaption,
                    "إعادة ترصيد تكلفة الأصناف والمبيعات اللاحقة لـ [ " & LblTitel.Text & " ] رقم: [ " &
                    sourceDocumentNumber.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ]: " &
                    applied.ResultText & " عند الساعة: " & Now & " ")
                XtraMessageBox.Show(Me, "تمت إعادة الترصيد: " & applied.ResultText, ItemCostReplayCaption,
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                XtraMessageBox.Show(Me, "لم تكتمل إعادة الترصيد، ولم يتغير شيء: " &
                    applied.ResultText, ItemCostReplayCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذرت إعادة ترصيد التكلفة. أعد فتح المستند للتحقق.", ex,
                "FrmFatora.ItemCostReplay", Me, "", "")
        Finally
            ' Clearing the flag in Finally keeps an early return or an exception from blocking
            ' later replay attempts.
            _itemCostReplayRunning = False
        End Try
    End Function

End Class
