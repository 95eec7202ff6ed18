' Handles the voucher screen's keyboard shortcuts, printing of the whole voucher or of one line as
' a receipt, the report designer, the movements tab and the opening of documents linked to a
' movement. State such as _txnId, _busy, _dirty, _isPending, _ready, _loading, _qaidId and
' _linePrinting is shared by these routines and decides when each one may act. Printing through
' F12 goes through ApproveThenPrint, which may save first and then hands off to PrintClick. The
' movements list is reloaded by ReloadMovements when its tab is selected or the period changes. A
' movement row is sent to OpenMovementDocument, which opens a receipt, a journal entry or a
' voucher depending on the row's kind.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab

Partial Public Class FrmFinancialVoucher
    Inherits XtraForm

    ' While the grid has focus, Alt+Up / Alt+Down move the focused line and
    ' Ctrl+Delete removes it.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Keys are matched as whole combinations, so Alt+Shift+Up, for example, matches no case. A
        ' branch that acts returns True so the focused control never sees the key. A branch whose
        ' condition fails leaves the Select, and the key goes on to the base handler at the end.
        Select Case keyData
            Case Keys.Alt Or Keys.Up
                If LinesGrid.ContainsFocus Then
                    MoveFocusedLine(-1)
                    Return True
                End If

            Case Keys.Alt Or Keys.Down
                If LinesGrid.ContainsFocus Then
                    MoveFocusedLine(1)
                    Return True
                End If

            ' Enter is offered to HandleGridEnter first, and only while the grid has focus. If it
            ' declines, HandleHeaderEnter gets a turn. If both decline, the key goes on to the
            ' base handler.
            Case Keys.Enter
                If LinesGrid.ContainsFocus AndAlso HandleGridEnter() Then Return True
                If HandleHeaderEnter() Then Return True

            Case Keys.F1
                If BtnNew.Visible Then
                    BtnNew.PerformClick()
                    Return True
                End If

            ' F9, F10 and Ctrl+S all go through SaveShortcut; only a True result consumes the key.
            Case Keys.F9, Keys.F10
                If SaveShortcut() Then Return True

            Case Keys.F11
                If BtnDelete.Visible AndAlso BtnDelete.Enabled Then
                    BtnDelete.PerformClick()
                    Return True
                End If

            ' F12 does not click BtnPrint directly. It goes through ApproveThenPrint, which may
            ' save the document before printing.
            Case Keys.F12
                If BtnPrint.Visible Then
                    ApproveThenPrint()
                    Return True
                End If

            Case Keys.F3
                If BtnSearch.Visible Then
                    BtnSearch.PerformClick()
                    Return True
                End If

            Case Keys.Control Or Keys.S
                If SaveShortcut() Then Return True

            Case Keys.Control Or Keys.N
                If BtnNew.Visible AndAlso BtnNew.Enabled Then
                    BtnNew.PerformClick()
                    Return True
                End If

            Case Keys.Control Or Keys.Delete
                If LinesGrid.ContainsFocus AndAlso DeleteFocusedLine() Then Return True

            ' Page keys, F5 and F4 move between documents only while focus is outside the grid, so
            ' inside the grid they keep their normal row behaviour.
            Case Keys.PageUp, Keys.F5
                If BtnPrevious.Visible AndAlso Not LinesGrid.ContainsFocus Then
                    BtnPrevious.PerformClick()
                    Return True
                End If

            Case Keys.PageDown, Keys.F4
                If BtnNext.Visible AndAlso Not LinesGrid.ContainsFocus Then
                    BtnNext.PerformClick()
                    Return True
                End If

            Case Keys.Escape
                ' Inside a cell editor Escape first cancels the edit (the grid's
                ' own behaviour); with nothing being edited it closes the screen.
                If LinesGrid.ContainsFocus AndAlso LinesView.ActiveEditor IsNot Nothing Then
                    ' Exit Select skips Close and lets the base handler pass Escape to the active
                    ' cell editor.
                    Exit Select
                End If

                Close()
                Return True
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ' Remembered search state of the account lookup.
    Private NotInheritable Class AccountSearchMemory
        Friend Context As String
        Friend Text As String
        ' The branch scope the remembered results belong to.
        Friend Scope As Long?
    End Class

#Region "Day-to-day controls the designer leaves to this file"

    ' Hooks the document history once the screen is shown.
    Private Sub AttachDocumentHistory(sender As Object, e As EventArgs) _
        Handles Me.Shown

        ' The lambdas are evaluated when the history needs them, so a later change of sheet or
        ' loaded voucher is seen without attaching again.
        VelratoDocumentHistory.Attach(Me, Commands, Function() SelectedSheetId(), Function() _txnId,
                                   Function() "سند مالي", SilaDocumentHistoryStamps.FinancialVoucher,
                                   DocumentNoEditor)
    End Sub

    ' In approve mode the document is saved first; a document that did not
    ' save cleanly is never printed with stale figures.
    Private Sub ApproveThenPrint()
        If _busy Then Return

        ' A save is attempted only in approve mode, and only while the posting action button is
        ' visible and enabled.
        If CurrentPostingMode() = PostingMode.Approve AndAlso
           BtnVoucherPostingAction.Visible AndAlso BtnVoucherPostingAction.Enabled Then
            SaveDocument(True)
            ' After the save, printing is abandoned if there is still no saved id, the document is
            ' pending, or unsaved changes remain.
            If _txnId <= 0 OrElse _isPending OrElse _dirty Then Return
        End If

        ' When InterceptPrint reports that it handled the print, the normal print path is skipped.
        If VelratoDocumentKeys.InterceptPrint(Me) Then Return
        PrintClick(BtnPrint, EventArgs.Empty)
    End Sub

    Private Sub PrintClick(sender As Object, e As EventArgs) _
        Handles BtnPrint.Click, PrintVoucherItem.Click
        ' Returns silently unless a saved voucher exists, the user has the print right and no
        ' other operation is running.
        If _txnId <= 0 OrElse Not Rights.Print OrElse _busy Then Return

        Try
            ' ShowDialog is modal, so the Using block disposes the report only after the viewer
            ' has been closed.
            Using rpt = CreatePrintReport()
                FrmReport.docViewer.DocumentSource = rpt
                rpt.CreateDocument()
                FrmReport.docViewer.Refresh()
                FrmReport.DocumentTitel = "سند مالي رقم " & DocumentNoEditor.Text
                ' These three report fields are set to empty for a voucher print.
                FrmReport.DocumentNo = ""
                FrmReport.HesabNum = ""
                FrmReport.reciver_number = ""
                FrmReport.ShowDialog(Me)
            End Using
            ' A failure to write the history entry is swallowed, because the print has already
            ' been shown.
            Try
                SetUserHistory(SelectedSheetId(), _txnId, "طباعة سند مالي", "طباعة السند المحفوظ رقم [ " & DocumentNoEditor.Text & " ]")
            Catch
            End Try
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' Builds the report used for printing and for the report designer.
    Friend Function CreatePrintReport() As RptFinancialVoucher
        ' Throws instead of returning Nothing; both callers catch the exception and route it to
        ' ShowError.
        If Not Rights.Print OrElse SelectedSheetId() <= 0 OrElse _txnId <= 0 Then _
           Throw New InvalidOperationException("اختر سندًا محفوظًا تملك صلاحية طباعته.")

        Return VelratoFinancialVoucherPrintService.Load(ConnectionString, SelectedSheetId(), _txnId, True)
    End Function

    ' Opens the report designer on the voucher layout after the user has
    ' re-entered the password of their account.
    Private Sub DesignReportClick(sender As Object, e As EventArgs) _
        Handles DesignReportItem.Click
        ' Designing needs the print right and a selected sheet, but not a saved voucher.
        If Not Rights.Print OrElse SelectedSheetId() <= 0 OrElse _busy Then Return

        ' The password prompt appears only for a known user number. Otherwise the designer opens
        ' directly.
        If CurrentUserNo > 0 Then
            ' The stored password is read by user number, formatted with the invariant culture. It
            ' is then compared ordinally, so case and every character must match exactly.
            Dim password = Convert.ToString(OBJ.GetValue(
                "SELECT UserPassword FROM TblUser WHERE UserNo=" & CurrentUserNo.ToString(System.Globalization.CultureInfo.InvariantCulture),
                "UserPassword"))
            Using ed As New TextEdit
                ed.Properties.UseSystemPasswordChar = True
                Dim typed = Convert.ToString(XtraInputBox.Show(New XtraInputBoxArgs With {
                                .Caption = "تصميم التقرير",
                                .Prompt = "أدخل كلمة مرور حسابك للمتابعة:",
                                .Editor = ed, .DefaultResponse = ""}))
                ' An empty answer ends the command quietly, without the wrong-password warning.
                If typed = "" Then Return
                If Not String.Equals(typed, password, StringComparison.Ordinal) Then
                    XtraMessageBox.Show(Me, "كلمة المرور غير صحيحة.", Text,
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End Using
        End If
        Try
            Dim rptObj As RptFinancialVoucher
            ' With a saved voucher the designer gets real data. Without one it gets the empty data
            ' schema plus the stored layout for this sheet.
            If _txnId > 0 Then
                rptObj = CreatePrintReport()
            Else
                rptObj = New RptFinancialVoucher With {
                    .DataSource = VelratoFinancialVoucherPrintService.DataSchema()}
                FrmReportsDesigner.ApplyLayoutFromXmlBytes(rptObj,
                    FrmReportsDesigner.LoadLayoutXmlBytesReadOnly("RptFinancialVoucher", SelectedSheetId()))
            End If
            VelratoNumberDisplayHooks.RestoreAuthoredOutputForDesign(rptObj)
            Dim designer As New FrmReportsDesigner With {
                .Rpt = rptObj, .RptName = "RptFinancialVoucher",
                .DocumentType = CInt(SelectedSheetId()), .UserName = CurrentUserNo.ToString(System.Globalization.CultureInfo.InvariantCulture)}
            designer.Show(Me)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' The Open Document button belongs to the movements tab; showing that tab
    ' reloads its movements.
    Private Sub TabChanged(sender As Object, e As TabPageChangedEventArgs) _
        Handles Tabs.SelectedPageChanged
        ' The Open Document button shows only on the movements tab. Selecting that tab reloads its
        ' movements, but only once the screen is ready.
        BtnOpenDocument.Visible = Tabs.SelectedTabPage Is PageMovements
        If Tabs.SelectedTabPage Is PageMovements AndAlso _ready Then ReloadMovements()
    End Sub

    Private Sub PeriodChanged(sender As Object, e As EventArgs) _
        Handles FromDate.EditValueChanged, ToDate.EditValueChanged
        ' A period change is ignored while loading or before the screen is ready. Otherwise it
        ' reloads at once only when the movements tab is showing; if not, TabChanged reloads the
        ' list when the tab is next selected.
        If _loading OrElse Not _ready Then Return
        If Tabs.SelectedTabPage Is PageMovements Then ReloadMovements()
    End Sub

    Private Function PeriodFrom() As Date
        Dim v = FromDate.EditValue
        ' An empty From date means 1 January 2000 and an empty To date means today. The time part
        ' is dropped, so 5 March 14:30 becomes 5 March 00:00.
        Return If(v Is Nothing OrElse IsDBNull(v),
                  New Date(2000, 1, 1), Convert.ToDateTime(v, System.Globalization.CultureInfo.InvariantCulture).Date)
    End Function

    Private Function PeriodTo() As Date
        Dim v = ToDate.EditValue
        Return If(v Is Nothing OrElse IsDBNull(v),
                  Date.Today, Convert.ToDateTime(v, System.Globalization.CultureInfo.InvariantCulture).Date)
    End Function

    ' Lists the main account's movements inside the chosen period, limited to
    ' the branches in scope.
    Friend Sub ReloadMovements()
        Try
            ' Without a main account the grid is cleared and the status line explains where to
            ' choose one.
            If MainAccountId() <= 0 Then
                MovementsGrid.DataSource = Nothing
                StatusLabel.Text = "اختر «الحساب الرئيسي» في تبويب «السند» لتظهر حركاته هنا."
                Return
            End If
            Dim branchCondition As String = ""
            ' If building the branch condition throws, an empty condition is passed and the reload
            ' goes on instead of failing.
            Try : branchCondition = VelratoBranchScope.DocumentCondition("q.BranchID") : Catch : branchCondition = "" : End Try
            Dim dt = VelratoFinancialTxnService.ListMovements(ConnectionString, MainAccountId(),
                                                           PeriodFrom(), PeriodTo(), branchCondition)
            MovementsGrid.DataSource = dt
            ' The row count is formatted with the current culture's group separator, e.g. 1234
            ' shows as "1,234" under en-US.
            StatusLabel.Text = "حركات «" & CleanName(MainAccountEditor.Text) & "»: " &
                dt.Rows.Count.ToString("n0", System.Globalization.CultureInfo.CurrentCulture) &
                ". الأرقام بإشارة جانب الحساب الطبيعي: الموجب زيادة رصيده والسالب نقصانه."
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' Opens the linked journal entry.
    Private Sub OpenLinkedJournal(sender As Object, e As DevExpress.Utils.HyperlinkClickEventArgs) _
        Handles QaidLink.HyperlinkClick
        ' Nothing happens when no journal entry is linked or the journal permission is refused.
        ' Form type 11 is the same journal kind that OpenMovementDocument handles.
        If _qaidId <= 0 Then Return
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarQaidMaly", True) Then Return
        Using qayid As New FrmQaidMaly
            qayid.SelectedQaidID = _qaidId
            qayid.FormType_Number = 11
            qayid.MinimizeBox = False
            qayid.ShowDialog(Me)
        End Using
    End Sub

    ' Movement grid: double click opens that movement's own document, exactly
    ' what the Open Document button does for the focused movement.
    Private Sub MovementsDoubleClick(sender As Object, e As EventArgs) _
        Handles MovementsView.DoubleClick
        ' Hit testing at the mouse position means a double click on headers or empty space opens
        ' nothing. RowHandle >= 0 rejects the grid's negative handles, such as group rows.
        Dim hit As GridHitInfo = MovementsView.CalcHitInfo(MovementsGrid.PointToClient(MousePosition))
        If hit.InRow AndAlso hit.RowHandle >= 0 Then
            OpenMovementDocument(MovementsView.GetDataRow(hit.RowHandle))
        End If
    End Sub

    Private Sub OpenDocumentClick(sender As Object, e As EventArgs) _
        Handles BtnOpenDocument.Click
        Dim row = MovementsView.GetFocusedDataRow()
        If row Is Nothing Then
            StatusLabel.Text = "اختر حركة من الجدول ثم «فتح المستند»."
            Return
        End If
        OpenMovementDocument(row)
    End Sub

    ' Opens the movement's own document; a voucher of this same sheet replaces
    ' the one on screen after the discard check.
    Private Sub OpenMovementDocument(row As DataRow)
        Try
            If row Is Nothing Then Return
            ' A DBNull in any of these four columns makes the conversion throw, and the error ends
            ' in ShowError.
            Dim docKind As Integer = Convert.ToInt32(row("DocKind"), System.Globalization.CultureInfo.InvariantCulture)
            Dim sheet As Long = Convert.ToInt64(row("SheetID"), System.Globalization.CultureInfo.InvariantCulture)
            Dim doc As Long = Convert.ToInt64(row("DocumentID"), System.Globalization.CultureInfo.InvariantCulture)
            Dim journal As Long = Convert.ToInt64(row("QaidID"), System.Globalization.CultureInfo.InvariantCulture)
            Dim mainForm = Windows.Forms.Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
            Select Case docKind
                ' Kinds 8, 9 and 12 open as receipts, 11 as a journal entry and 25 as a financial
                ' voucher. Every other kind only gets a status hint.
                Case 8, 9, 12
                    ' Receipts.
                    If mainForm IsNot Nothing Then
                        mainForm.OpenAccountTransactionReceipt(Me, sheet, doc)
                    Else
                        Dim f As New FrmEsal With {.DocumentType_Sheet = sheet, .SelectedEsalID = doc}
                        VelratoFormPlacement.CenterOnOwner(f, Me, False)
                        f.Show(Me)
                    End If
                Case 11
                    ' Journal entries.
                    If mainForm IsNot Nothing Then
                        mainForm.OpenAccountTransactionJournal(Me, sheet, journal)
                    Else
                        Dim f As New FrmQaidMaly With {
                            .FormType_Number = 11,
                            .DocumentType_Sheet = CInt(sheet), .SelectedQaidID = journal}
                        VelratoFormPlacement.CenterOnOwner(f, Me, False)
                        f.Show(Me)
                    End If
                Case 25
                    ' Financial vouchers.
                    If sheet = SelectedSheetId() Then
                        If Not ConfirmDiscard() Then Return
                        If LoadDocument(doc) Then Tabs.SelectedTabPage = PageVoucher
                    Else
                        OpenFromAnywhere(Me, sheet, doc)
                    End If
                Case Else
                    StatusLabel.Text = "هذا المستند ليس إيصالًا ولا قيدًا ولا سندًا ماليًا؛ افتحه من دفتره في شاشته المعتادة."
            End Select
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' Opens a financial voucher through the main window when it is open,
    ' otherwise as a standalone screen.
    Friend Shared Sub OpenFromAnywhere(owner As Windows.Forms.Form,
                                       sheetId As Long, financialTxnId As Long)
        ' Passing 0 and an empty name means no main account is preset.
        Dim host = Windows.Forms.Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
        If host IsNot Nothing Then
            host.OpenFinancialVoucher(owner, sheetId, financialTxnId, 0, "")
            Return
        End If

        Dim f As New FrmFinancialVoucher With {
            .DocumentType_Sheet = sheetId, .SelectedFinancialTxnID = financialTxnId}
        If owner IsNot Nothing Then
            VelratoFormPlacement.CenterOnOwner(f, owner, False)
            f.Show(owner)
        Else
            f.Show()
        End If
    End Sub

    ' Opens a new voucher whose main account is preset to the given account,
    ' through the main window when it is open.
    Friend Shared Sub OpenForAccount(owner As Windows.Forms.Form,
                                     treeId As Long, treeName As String)
        Dim host = Windows.Forms.Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
        If host IsNot Nothing Then
            ' Zero sheet and voucher ids ask for a new voucher, and a Nothing name is passed on as
            ' an empty string.
            host.OpenFinancialVoucher(owner, 0, 0, treeId, If(treeName, ""))
            Return
        End If

        Dim f As New FrmFinancialVoucher With {
            .PresetMainAccountID = treeId, .PresetMainAccountName = If(treeName, "")}
        If owner IsNot Nothing Then
            VelratoFormPlacement.CenterOnOwner(f, owner, False)
            f.Show(owner)
        Else
            f.Show()
        End If
    End Sub

    ''' <summary>
    ''' The refusal is kept on the status line and also shown as a warning box.
    ''' </summary>
    Private Sub ShowRefusal(message As String)
        StatusLabel.Text = message
        XtraMessageBox.Show(Me, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub ShowError(ex As Exception)
        ' The status line gets a generic message, and the exception details go to the error
        ' window.
        StatusLabel.Text = "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة."
        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex,
                                        "FrmFinancialVoucher.ShowError", Me, "", "")
    End Sub

    ' Prints the focused line of the saved voucher as a receipt. The line is
    ' identified by its amount, its account and how many earlier lines share them.
    Private Async Sub PrintLineAsReceipt()
        ' Refuses while another operation or line print is running, after the form has been
        ' disposed or the document deleted, without rights, or with no sheet selected.
        If _busy OrElse _linePrinting OrElse IsDisposed OrElse _isDeleted OrElse
           _rights Is Nothing OrElse Not Rights.Print OrElse SelectedSheetId() <= 0 Then Return

        ' The flag is set before the first Await, so a second trigger during the build is refused.
        ' The Finally block clears it on every exit.
        _linePrinting = True
        Dim built As VelratoVoucherLineReceiptPrint.Built = Nothing
        Try
            ' A pending cell edit is committed first. If it fails validation, the print stops.
            If LinesView.ActiveEditor IsNot Nothing AndAlso Not LinesView.PostEditor() Then Return
            LinesView.UpdateCurrentRow()
            ' Unsaved changes are auto-saved when editing is allowed. If the voucher is still
            ' unsaved or has no id afterwards, the user is asked to save.
            If _dirty AndAlso CanEditDocument() Then AutoSave()
            If _txnId <= 0 OrElse _dirty Then
                StatusLabel.Text = "احفظ السند ثم اطبع البند."
                Return
            End If

            Dim row As DataRow = LinesView.GetFocusedDataRow()
            If row Is Nothing OrElse IsHeaderRow(row) OrElse IsBlankLine(row) Then Return

            Dim amount As Decimal = AmountOf(row, "Amount")
            Dim treeId As Long = LongOf(row, "TreeID")
            Dim occurrence As Integer = 0
            For Each other As DataRow In UserLines()
                If other Is row Then Exit For
                If Not IsBlankLine(other) AndAlso AmountOf(other, "Amount") = amount Then
                    If treeId <= 0 OrElse LongOf(other, "TreeID") = treeId Then
                        occurrence += 1
                    End If
                End If
            Next

            ' Sheet, id and number are copied before the Await, so the history entry names this
            ' voucher even if the screen changes meanwhile.
            Dim sheetId As Long = SelectedSheetId()
            Dim txnId As Long = _txnId
            Dim documentNo As String = DocumentNoEditor.Text
            built = Await VelratoVoucherLineReceiptPrint.BuildAsync(ConnectionString, sheetId, txnId, treeId, amount, occurrence)
            ' The form may have been closed during the Await; then nothing more is shown.
            If IsDisposed Then Return

            ' Nothing means no saved line matched this amount, account and occurrence.
            If built Is Nothing Then
                XtraMessageBox.Show(Me, "هذا البند غير محفوظ بعد؛ احفظ السند ثم اطبع البند.", Text,
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            VelratoVoucherLineReceiptPrint.ShowPreview(built, Me)
            Try
                SetUserHistory(sheetId, txnId, "طباعة بند سند مالي", "طباعة بند من السند رقم [ " & documentNo & " ] بشكل إيصال")
            Catch
            End Try
        Catch ex As Exception
            If Not IsDisposed Then ShowError(ex)
        Finally
            ' The built receipt is disposed whether the preview was shown or an error occurred.
            If built IsNot Nothing Then built.Dispose()
            _linePrinting = False
        End Try
    End Sub

#End Region

End Class
