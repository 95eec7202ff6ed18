' Locates and opens journal entries for this form, lets the user step between them, maps keyboard
' shortcuts to form buttons, keeps the entry time in step in settlement date mode, and applies
' currency changes. Every way of finding an entry, whether by entry number, sequence number,
' document number, the search dialog or prev/next navigation, ends the same way: it writes the ID
' into QaidID.Text and calls QaidID_KeyDown with null sender and args. Currency picks finish in
' CompleteQaidCurrencyChange, which recomputes the amount fields and then moves focus to the next
' field to fill.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Asks for an entry number. A result of 0 cancels. The number must exist in TblQaidNo before
    ''' it is written to QaidID, so the load step only ever gets an ID that the database knows.
    ''' </summary>
    Private Sub QaidID_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QaidID.DoubleClick
        Dim vReturn = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم القيـد...", "الـبـحـث عـن قيـد", ""))
        If vReturn = 0 Then Return
        If Not OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(vReturn)) Then
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم القيـد", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
        End If
        QaidID.Text = vReturn
        QaidID_KeyDown(Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' A null event args value counts as Enter, so other handlers can call this directly. The
    ''' sequence number is mapped to an entry ID by QaidResolveIDByDocument, where any result of 0
    ''' or below means not found. SkipSetUserHistory is passed on unchanged to QaidID_KeyDown.
    ''' </summary>
    Private Sub QaidMalyID_KeyDown(sender As Object, e As KeyEventArgs, Optional SkipSetUserHistory As Boolean = False) Handles QaidMalyID.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If OBJ.ToDec(QaidMalyID.Text) = 0 Then Exit Sub
            Dim lResolvedQaidID As Long
            lResolvedQaidID = QaidResolveIDByDocument(OBJ.ToDec(QaidMalyID.Text))
            If lResolvedQaidID <= 0 Then
                QaidShowOpenFailure(0, "DOCUMENT_NOT_FOUND")
                Exit Sub
            End If
            QaidID.Text = lResolvedQaidID.ToString()
            QaidID_KeyDown(Nothing, Nothing, SkipSetUserHistory)
        End If
    End Sub

    ''' <summary>
    ''' Limits the search dialog to this form's document type and includes deleted documents. A
    ''' QaidID of 0 after the dialog closes means nothing was chosen, so the current entry stays
    ''' loaded.
    ''' </summary>
    Private Sub BtnSearchQaid_Click(sender As Object, e As EventArgs) Handles BtnSearchQaid.Click
        Dim vFrmSearchQaid = New FrmSearchQaid
        vFrmSearchQaid.DocumentType_Number = DocumentType_Sheet
        vFrmSearchQaid.IncludeDeletedDocuments = True
        vFrmSearchQaid.ShowDialog(Me)
        If vFrmSearchQaid.QaidID > 0 Then
            QaidID.Text = vFrmSearchQaid.QaidID.ToString()
            QaidID_KeyDown(Nothing, Nothing, False)
        End If
        vFrmSearchQaid.Dispose()
    End Sub

    Private Sub QaidMalyID_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QaidMalyID.DoubleClick
        Dim vReturn = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم تسلسـل القيـد...", "الـبـحـث عـن قيـد", ""))
        If vReturn = 0 Then Return
        ' The table name comes from SelectedTblQaidlNo at runtime, so the existence check runs
        ' against whichever numbering table is selected.
        If Not OBJ.CheckRecordExsist("SELECT QaidMalyID FROM " & SelectedTblQaidlNo & " WHERE QaidMalyID=" & OBJ.ToDec(vReturn)) Then
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم تسلسـل القيـد", "خـطـأ",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
        End If
        QaidMalyID.Text = vReturn
        QaidMalyID_KeyDown(Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Document numbers are free text, so the user's input goes into a typed NVarChar parameter
    ''' rather than into the SQL string. Several entries of the same type can share a document
    ''' number, and TOP(1) with a descending order then picks the one with the highest QaidID.
    ''' </summary>
    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim vReturn As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن قيـد", "")

        ' Nothing or an empty string means the input box was cancelled or left blank.
        If IsNothing(vReturn) Then Return
        If vReturn = "" Then Return

        ' جلب آخر QaidID بناءً على DocumentNo + DocumentType
        Dim lastQaidID As Decimal = 0
        Using cn As New SqlConnection(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
            cn.Open()
            Using cmd As New SqlCommand(
            "SELECT TOP(1) QaidID FROM TblQaidNo WHERE DocumentNo=@documentNo AND DocumentType=@documentType ORDER BY QaidID DESC", cn)
                cmd.Parameters.Add("@documentNo", SqlDbType.NVarChar, 100).Value = vReturn.ToString()
                cmd.Parameters.Add("@documentType", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(DocumentType_Sheet))
                Dim scalar = cmd.ExecuteScalar()
                If scalar IsNot Nothing AndAlso scalar IsNot DBNull.Value Then
                    lastQaidID = CDec(OBJ.ToDec(scalar))
                End If
            End Using
        End Using

        ' lastQaidID stays 0 both when no row matches and when the column is null. In that case a
        ' hint is shown and nothing is loaded.
        If lastQaidID = 0 Then
            SaveStatus.ShowHint("رقم المستند غير موجود، تأكد منه وأعد المحاولة.")
            Return
        End If

        ' فتح القيد باستخدام رقم القيد الصحيح
        QaidID.Text = lastQaidID
        QaidID_KeyDown(Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Moves to the previous entry. The last argument, False, selects the backward direction, and
    ''' BtnNext_Click passes True. Results are limited to the current user's documents only when a
    ''' user row exists and the permission check denies seeing other users' journal documents. With
    ''' no user row there is no such limit and the cost centre ID stays 0.
    ''' </summary>
    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        Try
            Dim showsOnlyCurrentUser As Boolean =
                Not IsNothing(UserDr) AndAlso
                Not SilaPermissionEvaluator.ShowsOtherUsersDocuments("accounting.journal")
            Dim currentTreeCostID As Long = 0
            If Not IsNothing(UserDr) Then
                currentTreeCostID = OBJ.ToDec(UserDr("TreeCostID"))
            End If
            Dim vPrevQuery As String =
                VelratoQaidDocumentWorkflow.BuildNavigationQuery(
                    OBJ.ToDec(QaidID.Text),
                    OBJ.ToDec(DocumentType_Sheet),
                    OBJ.ToDec(User),
                    showsOnlyCurrentUser,
                    currentTreeCostID,
                    False)
            ' A value of 0 or below means there is no earlier entry, so the form stays where it
            ' is.
            Dim vPrevID As Long = OBJ.ToDec(OBJ.GetValue(vPrevQuery, "QaidID"))
            If vPrevID <= 0 Then Exit Sub

            ' The button is disabled while the entry loads, so repeated clicks cannot start
            ' overlapping loads. The Finally block turns it back on on every path, including the
            ' early exit above.
            BtnPrev.Enabled = False
            QaidID.Text = vPrevID.ToString()
            QaidID_KeyDown(Nothing, Nothing, False)
            BtnPrev.Enabled = True
        Catch
            ' Exceptions are only written to the diagnostics log, keyed by the entry ID that was
            ' showing. No message is shown to the user.
            VelratoQaidWorkflowDiagnostics.Write("NAV_PREV_FAILED", OBJ.ToDec(QaidID.Text), "NAVIGATION_EXCEPTION")
        Finally
            BtnPrev.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of BtnPrev_Click, with True passed as the last argument so the navigation query steps
    ''' forward.
    ''' </summary>
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        Try
            Dim showsOnlyCurrentUser As Boolean =
                Not IsNothing(UserDr) AndAlso
                Not SilaPermissionEvaluator.ShowsOtherUsersDocuments("accounting.journal")
            Dim currentTreeCostID As Long = 0
            If Not IsNothing(UserDr) Then
                currentTreeCostID = OBJ.ToDec(UserDr("TreeCostID"))
            End If
            Dim vNextQuery As String =
                VelratoQaidDocumentWorkflow.BuildNavigationQuery(
                    OBJ.ToDec(QaidID.Text),
                    OBJ.ToDec(DocumentType_Sheet),
                    OBJ.ToDec(User),
                    showsOnlyCurrentUser,
                    currentTreeCostID,
                    True)
            ' A value of 0 or below means there is no later entry.
            Dim vNextID As Long = OBJ.ToDec(OBJ.GetValue(vNextQuery, "QaidID"))
            If vNextID <= 0 Then Exit Sub

            BtnNext.Enabled = False
            QaidID.Text = vNextID.ToString()
            QaidID_KeyDown(Nothing, Nothing, False)
            BtnNext.Enabled = True
        Catch
            VelratoQaidWorkflowDiagnostics.Write("NAV_NEXT_FAILED", OBJ.ToDec(QaidID.Text), "NAVIGATION_EXCEPTION")
        Finally
            BtnNext.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The key checks run in order and each match exits, so only one action runs per key press. F4
    ''' steps forward and F5 steps back. F10 opens the search only when Shift is not held.
    ''' </summary>
    Private Sub FrmEsal_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.F4 Then
            BtnNext_Click(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.F5 Then
            BtnPrev_Click(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.F10 AndAlso e.Shift = False Then
            BtnSearchQaid_Click(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.F11 Then
            BtnDelete_Click(BtnDelete, EventArgs.Empty)
            Exit Sub
        End If

        If e.KeyCode = Keys.F12 Then
            ApproveThenPrintQaid()
            Exit Sub
        End If

        ' Ctrl+S reaches BtnQaidDon only when the button is visible and enabled and the document
        ' is flagged as waiting or deleted (DocumentWait or Del equal to 1). Otherwise the key
        ' falls through to the checks below.
        If e.Handled = False AndAlso e.Control AndAlso e.KeyCode = Keys.S AndAlso BtnQaidDon.Visible AndAlso BtnQaidDon.Enabled Then
            If OBJ.ToDec(DocumentWait.Text) = 1 OrElse OBJ.ToDec(Del.Text) = 1 Then
                BtnQaidDon_Click(BtnQaidDon, EventArgs.Empty)
                Exit Sub
            End If
        End If

        If e.Handled = False AndAlso e.Control AndAlso e.KeyCode = Keys.N AndAlso BtnNew.Visible AndAlso BtnNew.Enabled Then
            BtnNew_Click(BtnNew, EventArgs.Empty)
            Exit Sub
        End If

        ' Escape closes the form only when VelratoEscClose.ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso VelratoEscClose.ShouldClose(Me) Then
            Close()
        End If
    End Sub

    ''' <summary>
    ''' A history record is written only when there is a sequence number and the date is not blank.
    ''' The settlement refresh below runs either way.
    ''' </summary>
    Private Sub DocumentDate_Leave(sender As Object, e As EventArgs) Handles DocumentDate.Leave
        If OBJ.ToDec(QaidMalyID.Text) <> 0 And DocumentDate.Text.Trim <> "" Then
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "تغيير تاريخ القيد",
                           "تغيير تاريخ القيد المالي [ " & QaidNote.Text.Trim & " ]  رقم تسلسل رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]  إلى: [ " & DocumentDate.Text & " ]  عند الساعة: " & Now & " ")
        End If
        RefreshQaidTaswyaMelsavel("")
    End Sub

    ''' <summary>
    ''' Works only in settlement date mode. The time editor starts at the current settlement
    ''' date-time, and a cancelled box returns Nothing, which leaves SaveTime unchanged.
    ''' </summary>
    Private Sub SaveTime_DoubleClick(sender As Object, e As EventArgs) Handles SaveTime.DoubleClick
        If Not IsQaidTaswyaDateMode() Then Return

        Dim lArgs As New XtraInputBoxArgs

        lArgs.Caption = "اختيار الساعة"
        lArgs.Prompt = "الرجاء اختيار الساعة المطلوبة:"
        lArgs.DefaultButtonIndex = 0

        Dim timeEditor As New TimeEdit
        timeEditor.Properties.EditMask = "HH:mm"
        timeEditor.Properties.Mask.UseMaskAsDisplayFormat = True
        timeEditor.EditValue = GetQaidTaswyaDateTime()
        lArgs.Editor = timeEditor

        Dim vResult As Object = XtraInputBox.Show(lArgs)
        If vResult IsNot Nothing Then
            Dim selectedDateTime As DateTime = Convert.ToDateTime(vResult)
            ' Formatting through "HH:mm" drops the seconds. For example, a picked 14:05:37 is
            ' written as "14:05" before it is normalized.
            Dim selectedTime As New DateTimeOffset(selectedDateTime)

            SaveTime.Text = selectedTime.ToString("HH:mm")
            NormalizeQaidTaswyaSaveTime()
            RefreshQaidTaswyaMelsavel("")
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while SkipQaidTaswyaSaveTimeChanged is set or outside date mode. In date mode,
    ''' every edit normalizes the time and refreshes the settlement.
    ''' </summary>
    Private Sub SaveTime_TextChanged(sender As Object, e As EventArgs) Handles SaveTime.TextChanged
        If SkipQaidTaswyaSaveTimeChanged OrElse Not IsQaidTaswyaDateMode() Then Return

        NormalizeQaidTaswyaSaveTime()
        RefreshQaidTaswyaMelsavel("")
    End Sub

    ''' <summary>
    ''' Normalizes and refreshes again when focus leaves, so a partly typed time is settled before
    ''' the user moves on.
    ''' </summary>
    Private Sub SaveTime_Leave(sender As Object, e As EventArgs) Handles SaveTime.Leave
        If Not IsQaidTaswyaDateMode() Then Return

        NormalizeQaidTaswyaSaveTime()
        RefreshQaidTaswyaMelsavel("")
    End Sub

    ''' <summary>
    ''' Ignored unless BarQaidTaswya is set. Entering date mode normalizes the existing time.
    ''' </summary>
    Private Sub ChKhazenaQemaDate_CheckedChanged(sender As Object, e As EventArgs) Handles ChKhazenaQemaDate.CheckedChanged
        If Not BarQaidTaswya Then Return

        If IsQaidTaswyaDateMode() Then
            NormalizeQaidTaswyaSaveTime()
        Else
            ' Leaving date mode resets SaveTime to the current clock time with seconds. The
            ' TextChanged handler this triggers returns at once, because date mode is now off.
            SaveTime.Text = Format(Now, "HH:mm:ss")
        End If
        RefreshQaidTaswyaMelsavel("")
    End Sub

    ''' <summary>
    ''' Clicking the deleted-document label runs the same action as BtnQaidDon, with null arguments.
    ''' </summary>
    Private Sub DeletedDocumentLable_Click(sender As Object, e As EventArgs) Handles DeletedDocumentLable.Click
        BtnQaidDon_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The confirmation appears only when event args are passed, so a call with Nothing clears the
    ''' table without asking.
    ''' </summary>
    Private Sub BtnClearTalabyaNo_Click(sender As Object, e As EventArgs) Handles BtnClearTalabyaNo.Click
        If Not IsNothing(e) AndAlso XtraMessageBox.Show("سيتم تصفير أرقام الطلبيـــات, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo,
                               MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub
        ' TRUNCATE removes every row of TblTalabyaNo. A non-blank ERR string means the command
        ' failed, and the error details are shown instead of the success message.
        ERR = OBJ.SqlCommand("TRUNCATE TABLE TblTalabyaNo", False)
        If Not ERR.Trim = "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.BtnClearTalabyaNo_Click", Me, ERR, "")
            Exit Sub
        End If
        XtraMessageBox.Show("تم تصفير أرقام الطلبيـــات بنجـاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Uses the DocumentType text box, not DocumentType_Sheet, as the archive document type. An
    ''' entry ID of 0 means no entry is loaded, so nothing opens.
    ''' </summary>
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim vQaidID = OBJ.ToDec(QaidID.Text)
        If vQaidID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me,
            OBJ.ToDec(DocumentType.Text),
            vQaidID,
            "القيـد المالي",
            "",
            False,
            "إضـافـة مـسـتند | القيـد المالي رقم : " & vQaidID)
    End Sub


    ''' <summary>
    ''' The delete button is routed to CurrName_KeyDown as a Delete key press. When the field is
    ''' editable, a currency is picked from the non-deleted rows of TblCurrency. When it is
    ''' read-only, only the rate of the current CurrID is refreshed.
    ''' </summary>
    Private Sub CurrName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim lTmp = OBJ.ToDec(0)
        Dim CurrNameTmp As String = CurrName.Text.Trim
        If Not CurrName.ReadOnly Then
            Dim vFrmSearch = New FrmSearch
            vFrmSearch.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            vFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            vFrmSearch.GridView1.Columns.ColumnByName("colCol5").Visible = True
            vFrmSearch.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            vFrmSearch.GridView1.Columns.ColumnByName("colCol5").Width = 80
            vFrmSearch.GridView1.Columns.ColumnByName("colCol6").Visible = True
            vFrmSearch.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            vFrmSearch.GridView1.Columns.ColumnByName("colCol6").Width = 80
            vFrmSearch.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            vFrmSearch.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            Try
                vFrmSearch.ShowDialog()
                ' A ReturnedNo of 0 means the dialog closed without a choice. Exiting here skips
                ' the currency completion step.
                If vFrmSearch.ReturnedNo = 0 Then Exit Sub
                lTmp = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(vFrmSearch.ReturnedNo), "CurrCost"))
                If lTmp = 0 Then lTmp = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(vFrmSearch.ReturnedNo), "CurrSarf"))
                ' A currency that is not the system currency has its rate confirmed through
                ' ResolveDocumentCurrencyRate, with False for a new pick and True in the read-only
                ' branch below. A Nothing result cancels the change. The system currency always
                ' uses a rate of 1.
                If IsSystemCurrency(vFrmSearch.ReturnedNo) = False Then
                    lTmp = ResolveDocumentCurrencyRate(Me, vFrmSearch.ReturnedNo, vFrmSearch.ReturnedName, OBJ.ToDec(lTmp), False)
                    If IsNothing(lTmp) Then Exit Sub
                Else
                    lTmp = 1
                End If
                ' The rate is stored with four decimals, and the same value is appended to the
                ' display name. For example, a pick named "Y" with rate 0.5 shows as "Y - 0.5000".
                CurrSarf.Text = OBJ.ToDec(lTmp, "n4")
                CurrID.Text = vFrmSearch.ReturnedNo
                CurrName.Text = vFrmSearch.ReturnedName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
            Finally
                vFrmSearch.Dispose()
            End Try
        Else
            ' The read-only branch keeps the chosen currency and reloads only its rate from
            ' TblCurrency.
            lTmp = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text), "CurrSarf"), "n4")
            If IsSystemCurrency(CurrID.Text) = False Then
                lTmp = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, OBJ.ToDec(lTmp), True)
                If IsNothing(lTmp) Then Exit Sub
            Else
                lTmp = 1
            End If
            CurrSarf.Text = OBJ.ToDec(lTmp, "n4")
            ' This relies on CurrName holding "name - rate" as set when a currency is picked. For
            ' example, "X - 3.7500" keeps "X" and appends the new rate.
            CurrName.Text = QaidGridCurrencyDisplay(CurrName.Text, OBJ.ToDec(CurrSarf.Text, Nothing))
        End If
        ' Runs after both branches, unless an earlier exit cancelled the change.
        CompleteQaidCurrencyChange()
    End Sub

    ''' <summary>
    ''' Reruns the Currma and Currda change handlers so the amounts are recomputed with the new
    ''' rate. When both are still 0, focus goes to Currma if ma is 0 and to Currda otherwise. Next
    ''' comes the cost centre if it is editable, then TreeName if no TreeID is set, and otherwise
    ''' Note.
    ''' </summary>
    Private Sub CompleteQaidCurrencyChange()
        Currma_TextChanged(Nothing, Nothing)
        Currda_TextChanged(Nothing, Nothing)
        If OBJ.ToDec(Currma.Text) = 0 And OBJ.ToDec(Currda.Text) = 0 Then
            If OBJ.ToDec(ma.Text) = 0 Then
                Currma.Select()
                Currma.SelectAll()
            Else
                Currda.Select()
                Currda.SelectAll()
            End If
            Exit Sub
        End If
        If Not TreeCostName.ReadOnly Then
            TreeCostName.Select() : Exit Sub
        End If
        If OBJ.ToDec(TreeID.Text) = 0 Then
            TreeName.Select()
        Else
            Note.Select() : Note.SelectAll()
        End If
    End Sub

End Class
