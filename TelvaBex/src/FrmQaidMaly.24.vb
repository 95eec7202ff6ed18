' Form logic for editing journal entries (Qaid): grid navigation and totals, opening-balance
' loading, bulk review and lock, copying an entry, and automatic currency revaluation and
' settlement drafts. Revaluation asks the user for a rate per foreign currency and computes a
' per-account difference table. It then commits through SilaQaidFirstLineCommitService and keeps
' the result, rates and balances in form fields so the pending-resume helpers can take over. Most
' actions first check the pending-save and revaluation-resume helpers and stop when either reports
' outstanding work, so one unfinished commit blocks a new one.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Turns the mouse wheel into single-row focus moves instead of view scrolling. For example, at
    ''' row 0 a wheel-up leaves focus where it is, and on the last row a wheel-down does nothing.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim Row As Integer
            Row = GridView1.FocusedRowHandle
            If e.Delta > 0 Then '' Scroll Up
                If Row > 0 Then
                    GridView1.FocusedRowHandle = Row - 1
                End If
            Else
                If Row < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = Row + 1
                End If
            End If
            ' Marking the event handled stops the grid from also running its own wheel scrolling
            ' on top of the focus change.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the opening draft without the currency and cost-centre source;
    ''' GetTreeMelsavelWithCurrency differs only in passing True.
    ''' </summary>
    Public Sub GetTreeMelsavel()

        QaidCreateOpeningDraft(False)

    End Sub

    Public Sub GetTreeMelsavelWithCurrency()
        QaidCreateOpeningDraft(True)

    End Sub

    Private Sub BtnGetTreeMelsavel_Click(sender As Object, e As EventArgs) Handles BtnGetTreeMelsavel.Click

        ' Asks twice. The first question defaults to Yes and the second to No, so pressing Enter
        ' through both takes the path without currencies.
        If XtraMessageBox.Show("هل تريد جلب أرصدة أول المدة للحسابات وإنشاء قيد إفتتاحي ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) <> vbNo Then
            If XtraMessageBox.Show("هل تريد جلب أرصدة أول المدة للحسابات من ملف أرصدة مراكز التكلفة والعملات بعد الترحيل ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = vbNo Then
                GetTreeMelsavel()
            Else
                GetTreeMelsavelWithCurrency()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Recomputes both column totals from every visible row whenever the row count changes. Empty
    ''' or non-numeric cells are skipped rather than failing the conversion.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As System.Object, e As System.EventArgs) Handles GridView1.RowCountChanged
        Dim SumMa1 As Decimal = 0
        Dim SumDa1 As Decimal = 0
        For i = 0 To GridView1.RowCount - 1
            Dim ma1 As Object, da1 As Object
            ma1 = GridView1.GetRowCellValue(i, colma)
            da1 = GridView1.GetRowCellValue(i, colda)

            If ma1 IsNot Nothing AndAlso IsNumeric(ma1) Then
                SumMa1 += Convert.ToDecimal(ma1)
            End If
            If da1 IsNot Nothing AndAlso IsNumeric(da1) Then
                SumDa1 += Convert.ToDecimal(da1)
            End If
        Next

        ' The totals are handed on before formatting. "n3" always shows three decimals, so 1234.5
        ' displays as 1,234.500 with the culture's separators.
        CaptureQaidOutputTotals(SumMa1, SumDa1)
        SumMa.Text = SumMa1.ToString("n3")
        SumDa.Text = SumDa1.ToString("n3")
    End Sub

    Private Sub BtnSetAsDon_Click(sender As System.Object, e As System.EventArgs) Handles BtnSetAsDon.Click
        Dim Txt As String = ""
        Txt = "مـراجـعـة وقفل الحركة"

        If XtraMessageBox.Show("هـل تريد تأكيد " & Txt & " لكافة المستندات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> vbNo Then
            ' Wait-form errors are swallowed on both show and close so that a splash-screen
            ' problem cannot block the review.
            Try
                SplashScreenManager.ShowDefaultWaitForm()
            Catch : End Try

            Dim reviewedCount% = 0
            Dim failError$ = ""
            ' A negative return means the bulk review failed. reviewedCount comes back as the
            ' number of documents skipped because they were in use, and failError carries any
            ' message text.
            Dim reviewCount% = VelratoHospitalFinancialScope.TryReviewAllJournals(OBJ.SQLconn, 2000, reviewedCount, failError)
            If reviewCount < 0 Then
                Try
                    SplashScreenManager.CloseDefaultWaitForm()
                Catch : End Try

                ' Falls back to a fixed message when the service gave no error text.
                XtraMessageBox.Show(If(failError.Trim = "", "تعذر تنفيذ المراجعة الشاملة الآن", failError), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' User history is written only after the review succeeded.
            SetUserHistory(0, 0, Txt, Txt & " عند الساعة: " & Now() & " ")
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch : End Try

            If reviewedCount > 0 Then
                XtraMessageBox.Show("تم " & Txt & " لعدد " & reviewCount & " قيد، وتـم تـخـطـي " & reviewedCount & " مستند قيد الاستخدام المالي الآن", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                XtraMessageBox.Show("تم " & Txt & " لكافة المستندات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns False on every early exit. On success it returns True only when
    ''' QaidPresentKnownRevaluation has cleared the stored result.
    ''' </summary>
    Private Function CreateCurrencyRevaluationQaid() As Boolean
        If QaidResumeRevaluationIfPending() Then Return False
        If QaidPendingSaveReloadCode() <> "" Then Return False
        ' Both special accounts must be configured on TreeDr before any data is read.
        If IsNothing(TreeDr) OrElse OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara"), Nothing) = 0 OrElse OBJ.ToDec(TreeDr("TreeID_CurrencyRebah"), Nothing) = 0 Then
            XtraMessageBox.Show("خطـأ في إعدادات دليل الحسـبات: الرجاء تحديد حساب ربح وخسارة العملة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Lists each foreign currency (not the system currency) used by non-waiting, non-deleted
        ' entries on accounts of the filtered tree type, with its name and stored rate as the
        ' default. Reads use NOLOCK.
        Dim CurrBal$ = "SELECT a.CurrID, " &
                       "ISNULL((SELECT TOP(1) CurrName FROM TblCurrency WITH (NOLOCK) WHERE CurrID=a.CurrID), '') AS CurrName, " &
                       "ISNULL((SELECT TOP(1) CurrSarf FROM TblCurrency WITH (NOLOCK) WHERE CurrID=a.CurrID), 0) AS CurrSarf " &
                       "FROM TblQaid a WITH (NOLOCK) " &
                       "JOIN TblTree t WITH (NOLOCK) ON a.TreeID=t.TreeID " &
                       "WHERE ISNULL(a.CurrID,0)<>0 AND a.CurrID<>" & OBJ.ToDec(SysCurrID, Nothing) & " AND a.DocumentWait<>1 AND a.Del<>1 " &
                       "AND t.TreeType=N'ميزانية' " &
                       "GROUP BY a.CurrID " &
                       "ORDER BY CurrName"
        Dim CurrDt As DataTable = OBJ.GetDataTable(CurrBal)

        If IsNothing(CurrDt) Then
            XtraMessageBox.Show("لم يتم قراءة أرصدة العملات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return False
        End If
        If CurrDt.Rows.Count = 0 Then
            XtraMessageBox.Show("لا توجد حركات بعملات أجنبية تحتاج إلى تسوية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return False
        End If

        Dim NewRates As New Dictionary(Of Long, Decimal)
        ' Prompts once per currency. A cancelled or blank input aborts the whole revaluation with
        ' nothing saved.
        For i = 0 To CurrDt.Rows.Count - 1
            Dim nCurr As Long = OBJ.ToDec(CurrDt.Rows(i)("CurrID"), Nothing)
            Dim nCurrName As String = CurrDt.Rows(i)("CurrName").ToString.Trim
            Dim nCurrSarf As Decimal = OBJ.ToDec(CurrDt.Rows(i)("CurrSarf"), Nothing)
            If nCurrName = "" Then nCurrName = nCurr.ToString
            Dim NewRate As Object = XtraInputBox.Show(Of Decimal)("الـرجـاء إدخـال سعر التقييم لـ [ " & nCurrName & " ]", "سعر التقييم", nCurrSarf)
            If IsNothing(NewRate) OrElse NewRate.ToString.Trim = "" Then Return False
            ' Input text goes through CalcQema before conversion. A resulting rate of zero is
            ' rejected, because it would revalue every balance to zero.
            nCurrSarf = OBJ.ToDec(CalcQema(NewRate.ToString), Nothing)
            If nCurrSarf = 0 Then
                XtraMessageBox.Show("لا يمكن إنشاء قيد تسوية تقييم العملات بسعر صرف صفر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return False
            End If
            NewRates(nCurr) = nCurrSarf
        Next

        ' Groups balances by account, currency and cost centre (null cost centre becomes 0). It
        ' uses the same filters as the currency query, so each group can be matched to a rate
        ' entered above.
        Dim BalSql$ = "SELECT a.TreeID, a.CurrID, ISNULL(a.TreeCostID,0) AS TreeCostID, " &
                      "SUM(a.Currma-a.Currda) AS ForeignBalance, " &
                      "SUM(a.ma-a.da) AS BaseBalance " &
                      "FROM TblQaid a WITH (NOLOCK) " &
                      "JOIN TblTree t WITH (NOLOCK) ON a.TreeID=t.TreeID " &
                      "WHERE ISNULL(a.TreeID,0)<>0 AND ISNULL(a.CurrID,0)<>0 AND a.CurrID<>" & OBJ.ToDec(SysCurrID, Nothing) & " AND a.DocumentWait<>1 AND a.Del<>1 " &
                      "AND t.TreeType=N'ميزانية' " &
                      "GROUP BY a.TreeID, a.CurrID, ISNULL(a.TreeCostID,0) " &
                      "ORDER BY a.CurrID, a.TreeID, ISNULL(a.TreeCostID,0)"
        Dim BalDt As DataTable = OBJ.GetDataTable(BalSql)
        If IsNothing(BalDt) Then
            XtraMessageBox.Show("لم يتم قراءة أرصدة الحسابات حسب العملة ومركز التكلفة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return False
        End If

        Dim DiffDt As New DataTable
        DiffDt.Columns.Add("TreeID", GetType(Long))
        DiffDt.Columns.Add("CurrID", GetType(Long))
        DiffDt.Columns.Add("TreeCostID", GetType(Long))
        DiffDt.Columns.Add("CurrSarf", GetType(Decimal))
        DiffDt.Columns.Add("Diff", GetType(Decimal))

        For i = 0 To BalDt.Rows.Count - 1
            Dim tID As Long = OBJ.ToDec(BalDt.Rows(i)("TreeID"), Nothing)
            Dim cID As Long = OBJ.ToDec(BalDt.Rows(i)("CurrID"), Nothing)
            Dim CostID As Long = OBJ.ToDec(BalDt.Rows(i)("TreeCostID"), Nothing)
            Dim BalCurr As Decimal = OBJ.ToDec(BalDt.Rows(i)("ForeignBalance"), Nothing)
            Dim BalBase As Decimal = OBJ.ToDec(BalDt.Rows(i)("BaseBalance"), Nothing)

            If NewRates.ContainsKey(cID) Then
                Dim NewRate As Decimal = NewRates(cID)
                ' The difference is foreign balance times new rate minus booked base balance,
                ' rounded to 3 places. For example, 100 × 3.75 − 370 = 5.000 adds a row, while an
                ' exact match adds nothing.
                Dim diff As Decimal = Math.Round(CDec(OBJ.ToDec(BalCurr * NewRate, Nothing)) - BalBase, 3)
                If diff <> 0 Then DiffDt.Rows.Add(tID, cID, CostID, NewRate, diff)
            End If
        Next

        If DiffDt.Rows.Count = 0 Then
            XtraMessageBox.Show("لا توجد فروقات تقييم عملات تحتاج إلى قيد تسوية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return False
        End If

        ' After preparing the shift, the revaluation goes ahead only into an empty form: a pending
        ' reload code or an existing QaidID stops it.
        If Not PrepareShiftForSave() Then Return False
        If QaidPendingSaveReloadCode() <> "" OrElse OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
            Return False
        End If
        QaidNote.Text = "قيد تسوية تقييم أرصدة العملات الأجنبية"
        Note.Text = QaidNote.Text
        ' Copies of the rates and balances are kept on the form and then passed to the commit, so
        ' the stored snapshot is exactly what was submitted.
        _qaidRevaluationRates = New Dictionary(Of Long, Decimal)(NewRates)
        _qaidRevaluationBalances = BalDt.Copy()
        Dim rvValidation As VelratoQaidLineValidationContext = QaidQuickValidationContext()
        rvValidation.CanEdit = True
        Dim rvRequest As SilaQaidFirstLineCommitRequest = QaidQuickBuildFirstLineRequest(New VelratoQaidLineDraft(), rvValidation)
        ' A reserved document ID of 0 and the current date and time are set on the request built
        ' from an empty draft line.
        rvRequest.ReservedDocumentID = 0&
        rvRequest.SaveDate = Now.Date
        rvRequest.SaveTime = Now.TimeOfDay

        Dim revaluationSource$ = OBJ.SQLconn.ConnectionString
        Dim revaluationResult As SilaQaidBatchCommitResult = New SilaQaidFirstLineCommitService(revaluationSource).RevalueManual(
            rvRequest,
            _qaidRevaluationBalances,
            _qaidRevaluationRates,
            OBJ.ToDec(SysCurrID, Nothing),
            OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara"), Nothing),
            OBJ.ToDec(TreeDr("TreeID_CurrencyRebah"), Nothing),
            OBJ.ToDec(CurrID.Text, Nothing))
        If Not revaluationResult.Succeeded Then
            QaidRecordNativeSaveFailure(revaluationResult.ErrorCode)
            ' The COMMIT_OUTCOME_UNKNOWN code sets the unknown flag. That flag then picks the
            ' warning telling the user to check before repeating, instead of the plain not-saved
            ' message.
            If revaluationResult.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then
                _qaidRevaluationUnknown = True
            End If
            FrmVelratoErrorDetails.ShowFailure(If(_qaidRevaluationUnknown, "نتيجة تسوية العملات غير مؤكدة؛ لا تكررها قبل التحقق.", "لم تُحفظ التسوية. بقيت بياناتها دون اعتماد."), New InvalidOperationException(revaluationResult.ErrorCode), "FrmQaidMaly.CreateCurrencyRevaluationQaid", Me, revaluationResult.ErrorCode)
            Return False
        End If
        ' The result and connection string are stored only on success, for
        ' QaidPresentKnownRevaluation.
        _qaidRevaluationKnown = revaluationResult
        _qaidRevaluationSource = revaluationSource
        ' History logging failures are ignored so that a committed revaluation is not reported as
        ' failed.
        Try
            Dim summary = "ترحيل القيد المالي [ " & QaidNote.Text.Trim & " ] رقم تسلسل: [ " & revaluationResult.QaidMalyID.ToString & " ]"
            SetUserHistoryBatch({
                CaptureUserHistoryEntry(DocumentType_Sheet, revaluationResult.QaidMalyID, "إنشاء قيد", summary),
                CaptureUserHistoryEntry(DocumentType_Sheet, revaluationResult.QaidMalyID, "ترحيل قيد", summary)})
        Catch : End Try
        QaidPresentKnownRevaluation()
        Return _qaidRevaluationKnown Is Nothing
    End Function

    ''' <summary>
    ''' Any pending revaluation, save reload or settlement proposal is resumed first. Otherwise the
    ''' form is reset with BtnNew_Click before the user picks an automatic entry type.
    ''' </summary>
    Private Sub BtnAutoQaid_Click(sender As Object, e As EventArgs) Handles BtnAutoQaid.Click
        If QaidResumeRevaluationIfPending() Then Exit Sub
        If QaidPendingSaveReloadCode() <> "" Then Exit Sub

        If QaidResumeSingleSettlementProposal() Then Exit Sub
        BtnNew_Click(Nothing, Nothing)
        Dim dlg As New FrmMessageList : dlg.Text = "القـيـود الماليــة" : dlg.lbl_text.Text = "الـرجـاء إخـتـيار القـيد الألي المطلـوب" : dlg.Btn1.Text = "قيـد تسوية جميع الحسابات بالعملة" : dlg.Btn2.Text = "" : dlg.Btn3.Text = "قيـد تسوية حساب العملة"
        Try
            dlg.ShowDialog(Me)

            If dlg.ResponseButton = "Btn1" Then
                CreateCurrencyRevaluationQaid()
                Exit Sub
            End If

            ' The second choice has an empty caption and only closes the dialog.
            If dlg.ResponseButton = "Btn2" Then
                Exit Sub
            End If

            If dlg.ResponseButton = "Btn3" Then
                CreateSingleCurrencySettlementDraft()
            End If
        Finally : dlg.Dispose() : End Try

    End Sub
    Private Sub BtnEmpQaid_Click(sender As Object, e As EventArgs) Handles BtnEmpQaid.Click
        Dim dlg As New FrmPayrollRun
        dlg.Show(Me)

    End Sub

    Private Sub BtnCopyQaid_Click(sender As Object, e As EventArgs) Handles BtnCopyQaid.Click
        ' While a copy is busy, of unknown outcome or pending, the native copy handler gets the
        ' first chance to finish it.
        If (_qaidCopyBusy OrElse _qaidCopyUnknown OrElse _qaidCopyPending IsNot Nothing) AndAlso QaidHandleNativeManualCopy() Then Exit Sub
        If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then Exit Sub
        ' A call with e = Nothing skips the confirmation, so other code can trigger the copy
        ' silently.
        If Not IsNothing(e) AndAlso XtraMessageBox.Show("هل تريد إنشـاء قيـد ممـاثـل ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = vbNo Then Exit Sub

        ' The native handler is tried again. The row-copy fallback below runs only when it returns
        ' False.
        If QaidHandleNativeManualCopy() Then Exit Sub
        Dim Strx As String = "SELECT * FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing)
        Dim DT = OBJ.GetDataTable(Strx)
        If IsNothing(DT) OrElse DT.Rows.Count = 0 Then XtraMessageBox.Show("لا يوجد بيـانات لجلبهـا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' IDs are cleared so that SaveQaidID allocates fresh ones into the text boxes. The loaded
        ' rows are then re-pointed to the new QaidID and inserted as a new set.
        QaidID.Text = "" : QaidMalyID.Text = "" : DocumentNo.Text = ""
        Dim Resp As Boolean = SaveQaidID("CopyQaid")
        If Not Resp Then Exit Sub

        For i = 0 To DT.Rows.Count - 1
            DT.Rows(i)("QaidID") = QaidID.Text
        Next

        Strx = "SELECT * FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing)

        ' A non-empty ERR string means the insert failed. The error is shown and the grid is not
        ' refreshed.
        ERR = OBJ.AddNewRowByDataTable(Strx, DT)
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.BtnCopyQaid_Click", Me, ERR) : Exit Sub

        FillGrid(focusedRowIDNumber:=OBJ.ToDec(IDNumber.Text, Nothing))

        Dim txt As String
        txt = "إعداد قيـد مماثل من [ " & LblTitel.Text & " ] رقم: [ " & QaidMalyID.Text & " ]  عند الساعة:  " & Now() & "  "
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "إعداد قيـد مماثل", txt)

        XtraMessageBox.Show("تم إعداد قيـد مماثل بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Backspace in an empty credit field moves to the debit field with its text selected, for
    ''' keyboard-only correction.
    ''' </summary>
    Private Sub Currda_KeyDown(sender As Object, e As KeyEventArgs) Handles Currda.KeyDown
        If e.KeyCode = Keys.Back AndAlso Currda.Text.Trim = "" Then
            Currma.Select()
            Currma.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Works only when the line's currency text equals the system currency. It fills the credit
    ''' field with the absolute value of the amount kept in the Tag.
    ''' </summary>
    Private Sub TxtUserKhazenaQema_DoubleClick(sender As Object, e As EventArgs) Handles TxtUserKhazenaQema.DoubleClick, LabelSettlementBookValue.DoubleClick
        If SysCurrID = CurrID.Text Then
            Currda.Text = Math.Abs(OBJ.ToDec(TxtUserKhazenaQema.Tag))
            Currda.Select()
            Currda.SelectAll()
        End If

    End Sub


    Private Sub gridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        ' Only clicks on a row open the custom menu, after the order and rate items are made
        ' visible or hidden for the focused line. Other hit areas get no custom menu here.
        If e.HitInfo.InRow Then
            QaidQuickPrepareOrderMenu()
            PrepareQaidCurrencyRateMenu()
            PopupMenu1.ShowPopup(MousePosition)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' The rate menu item is created at load time. Its icon is read from the form's resources, and
    ''' TryCast leaves the icon empty if the resource is not an SVG image.
    ''' </summary>
    Private Sub AttachQaidCurrencyRateMenu(sender As Object, e As EventArgs) Handles MyBase.Load
        BarChangeCurrSarf = New DevExpress.XtraBars.BarButtonItem()
        BarChangeCurrSarf.Caption = "تغيير سعر الصرف"
        BarChangeCurrSarf.ImageOptions.SvgImage = TryCast(New ComponentResourceManager(GetType(FrmQaidMaly)).GetObject("BarChangeCurrSarf.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        AddHandler BarChangeCurrSarf.ItemClick, AddressOf Me.BarChangeCurrSarf_ItemClick
        Me.PopupMenu1.ItemLinks.Add(BarChangeCurrSarf)
    End Sub

    Private Sub PrepareQaidCurrencyRateMenu()
        ' Guards against a menu opening before Load has created the item.
        If BarChangeCurrSarf Is Nothing Then Exit Sub
        If QaidLineCurrencyRateEditable() Then
            BarChangeCurrSarf.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            BarChangeCurrSarf.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If
    End Sub

    ''' <summary>
    ''' Checks the quick-grid draft line or the focused data row, depending on the mode. Either way,
    ''' the rate is editable only for a non-zero currency that is not the system currency, and in
    ''' quick mode only when the currency column is editable.
    ''' </summary>
    Private Function QaidLineCurrencyRateEditable() As Boolean
        If QaidQuickGridEnabled Then
            If Not QaidQuickCanEditColumn(colCurrName) Then Return False
            Dim line As VelratoQaidLineDraft = QaidQuickCurrentLine()
            If line Is Nothing Then Return False
            Return line.CurrID <> 0 AndAlso Not TelvaBexModule.IsSystemCurrency(line.CurrID)
        End If

        If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False
        Dim rowView As DataRow = QaidGridGetDataRow(GridView1.FocusedRowHandle)
        If IsNothing(rowView) Then Return False
        Dim lineCurrID = QaidGridLong(rowView, "CurrID")
        Return lineCurrID <> 0 AndAlso Not TelvaBexModule.IsSystemCurrency(lineCurrID)
    End Function
End Class
