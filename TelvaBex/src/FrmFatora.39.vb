' Part of the invoice form: custom grid totals for a percentage column and for cost times
' quantity, the close sequence that guards busy or unsaved documents, Escape handling while an
' editor holds changes, and two database checks tied to the current invoice id. The grid totals
' keep their running sums in the two form fields between the Start, Calculate and Finalize calls
' the grid makes. FormClosing runs its checks in a fixed order, and any failing check cancels the
' close. LinkedExpenseReceiptsCleared loops with the user until no linked expense receipts remain
' or the user stops.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Running sum for the percentage column total; reset on Start and read on Finalize.
    ''' </summary>
    Private hfa As Decimal
    ''' <summary>
    ''' Running sum of cost × quantity for the item cost column total.
    ''' </summary>
    Private hfb As Decimal

#Region "View"

    ''' <summary>
    ''' Builds both custom totals in three phases per summary item. Rows whose value is not a
    ''' string, is empty or does not parse are skipped, not counted as zero.
    ''' </summary>
    Private Sub GridView1_CustomSummaryCalculate(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs)
        If e.IsTotalSummary AndAlso DirectCast(e.Item, GridColumnSummaryItem).FieldName = colMontajItemNisba.FieldName Then
            ' Initialization
            Select Case e.SummaryProcess
                Case CustomSummaryProcess.Start
                    hfa = Decimal.Zero
                Case CustomSummaryProcess.Calculate
                    ' Calculation
                    Dim value As String = TryCast(e.FieldValue, String)
                    If String.IsNullOrEmpty(value) Then
                        Return
                    End If

                    ' Percent text such as "12.5 %" becomes "12.5", which parses with the current
                    ' culture and adds 12.5 to the total.
                    value = value.Replace("%", "").Trim()

                    Dim number As Decimal
                    If Not Decimal.TryParse(value, number) Then
                        Return
                    End If

                    hfa += number


                Case CustomSummaryProcess.Finalize
                    ' Finalization
                    e.TotalValue = hfa
            End Select
        Else
            ' The cost total ignores the cell value passed in the event and reads cost and
            ' quantity from the row, so it is the stock value rather than a plain sum of cost.
            If e.IsTotalSummary AndAlso (DirectCast(e.Item, DevExpress.XtraGrid.GridColumnSummaryItem).FieldName = colItemCost.FieldName) Then
                If e.SummaryProcess = CustomSummaryProcess.Start Then hfb = Decimal.Zero

                If e.SummaryProcess = CustomSummaryProcess.Calculate Then
                    ' Example: cost 2.5 and quantity 4 add 10 to hfb.
                    Dim cost As Decimal = Convert.ToDecimal(GridView1.GetRowCellValue(e.RowHandle, colItemCost))
                    Dim QTY As Decimal = Convert.ToDecimal(GridView1.GetRowCellValue(e.RowHandle, colKmia))
                    hfb += cost * QTY
                End If

                If e.SummaryProcess = CustomSummaryProcess.Finalize Then e.TotalValue = hfb
            End If
        End If
    End Sub


    Private Sub FrmFatora_FormClosing(sender As Object, e As Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' During an outage close the form closes with no checks and no save prompt.
        If _closingForOutage Then Return
        ' When the company link is lost, outage handling runs and the close goes ahead without the
        ' remaining checks.
        If SilaCompanyLinkState.IsLost Then
            PrepareForOutageClose(Convert.ToString(DataBaseName), OBJ.SQLconn.ConnectionString)
            Return
        End If
        ' A close is refused while a save or a manufacturing batch operation is in progress.
        If _integratedDocumentSaving OrElse _manufacturingBatchActionBusy OrElse _manufacturingBatchUiMutating OrElse _manufacturingBatchHeaderCreating Then
            e.Cancel = True
            Return
        End If
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then
            e.Cancel = True
            Return
        End If
        If HasPendingItemEntry() Then
            e.Cancel = True
            Return
        End If
        If Not CompletePendingShortcutEntries() Then
            e.Cancel = True
            Return
        End If

        ' Owned shortcut forms are gathered first, then each finishes its pending entries and is
        ' disposed. The first one that fails cancels the close, and shortcuts not yet reached stay
        ' open.
        Dim shortcuts As New List(Of FrmShortCut)
        For Each owned As Form In OwnedForms
            Dim shortcut As FrmShortCut = TryCast(owned, FrmShortCut)
            If shortcut IsNot Nothing Then shortcuts.Add(shortcut)
        Next
        For Each shortcut As FrmShortCut In shortcuts
            If Not shortcut.CompletePendingEntriesForInvoice(Nothing) Then
                e.Cancel = True
                Return
            End If
            shortcut.Dispose()
        Next

        ' The save prompt appears only for a dirty document that has a nonzero id and at least one
        ' grid row. Form types 5, 13, 17 and 18 are never offered a save here.
        Dim hasDirtyDocument As Boolean = False
        If is_Dirty Then
            ' وجود فاتورة ذات بيانات جديدة فعلاً
            Dim dataExists = OBJ.ToDec(FatoraID.Text, Nothing) <> 0
            Dim hasLines = GridView1.RowCount > 0
            Dim blockSilentSave = FormType_Number = 5 Or FormType_Number = 17 Or
                                  FormType_Number = 13 Or FormType_Number = 18

            hasDirtyDocument = dataExists And hasLines And Not blockSilentSave
        End If

        If hasDirtyDocument Then
            Dim answer As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)

            If answer = DialogResult.Yes Then
                ' Saving without a selected account is allowed for these form types. For any other
                ' type, the user needs AllowFatoraNaqdy and a nonzero KhazenaID.
                Dim PermitNaqdy = FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 6 Or
                                  FormType_Number = 10 Or FormType_Number = 13 Or
                                  FormType_Number = 18 Or FormType_Number = 14
                ' If the check fails, the account picker opens and the close is cancelled, so the
                ' user can choose an account and close again.
                If OBJ.ToDec(TreeID.Text, Nothing) = 0 And Not PermitNaqdy Then
                    If IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowFatoraNaqdy"), Nothing) = 0 OrElse
                    UserDr("KhazenaID") = 0 Then
                        XtraMessageBox.Show("يجب إختيار اسم الحساب أولاً, لايمكن إنشاء فواتير بدون اسم حساب بهذا المستخدم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        TreeName_ButtonClick(Nothing, Nothing)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

                ' A failed save cancels the close. On success, the busy flag is cleared while
                ' FatoraID still holds the saved id, and then the form is reset to a new document.
                ' Every path that reaches the end of the method clears the busy flag for the
                ' current FatoraID once more, including a failed save.
                If Not FatoraDon(False, True) Then
                    e.Cancel = True
                Else
                    ' ✅ وضع الفاتورة/المستند المحفوظ كـ "غير قيد الاستخدام"
                    SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False)
                    BtnNewFatore_Click(Nothing, Nothing)
                End If

            ElseIf answer = DialogResult.No Then
            ElseIf answer = DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' ✅ وضع الفاتورة/المستند المحفوظ كـ "غير قيد الاستخدام"
        SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False)
    End Sub

    ''' <summary>
    ''' Walks from the focused control up through its parents. A grid anywhere in that chain returns
    ''' True at once, with the key left unhandled. Otherwise the nearest editor is reverted if it is
    ''' modified, or if it is one of the two quantity boxes with non-blank text. True means Escape
    ''' was consumed; False lets the caller carry on.
    ''' </summary>
    Private Function HandleEscapeWhileEditing(deepestFocus As Control, e As KeyEventArgs) As Boolean
        Dim gridInActiveCell As Boolean = False
        Dim editingControl As DevExpress.XtraEditors.BaseEdit = Nothing

        Dim node As Control = deepestFocus
        While Not node Is Nothing
            If TypeOf node Is DevExpress.XtraGrid.GridControl Then gridInActiveCell = True
            If editingControl Is Nothing AndAlso TypeOf node Is DevExpress.XtraEditors.BaseEdit Then _
                editingControl = DirectCast(node, DevExpress.XtraEditors.BaseEdit)
            node = node.Parent
        End While

        If gridInActiveCell Then Return True

        If Not editingControl Is Nothing Then
            ' AndAlso binds tighter than OrElse, so the blank-text test applies only to the two
            ' quantity boxes.
            Dim shouldRevert As Boolean = editingControl.IsModified OrElse
                (editingControl Is FatoraKmia OrElse editingControl Is EntajFatoraKmia) AndAlso editingControl.Text.Trim() <> ""
            If shouldRevert Then
                If editingControl Is FatoraKmia Then
                    ClearItemDetails(False)
                Else
                    editingControl.EditValue = editingControl.OldEditValue
                End If
                e.Handled = True
                e.SuppressKeyPress = True
                Return True
            End If
        End If

        Return False
    End Function

    Private Function HasAcceptedManufacturingCorrectionLinks() As Boolean
        ' Returns 0 when the link table does not exist, so older databases report no links. Only
        ' numbers are concatenated into the SQL text.
        Dim sql = "IF OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL SELECT 0 AS HasLinks " &
                  "ELSE SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblInventoryEffectiveMovementLink WHERE OriginFatoraID=" &
                  CLng(OBJ.ToDec(FatoraID.Text, Nothing)) & " AND OriginDocumentType=" & CLng(DocumentType_Sheet) &
                  " AND Accepted=1) THEN 1 ELSE 0 END AS HasLinks"
        Return OBJ.ToDec(OBJ.GetValue(sql, "HasLinks"), Nothing) = 1
    End Function

    Private Function LinkedExpenseReceiptsCleared(invoiceId As Long) As Boolean
        ' An unsaved invoice (id 0 or less) has no receipts to clear.
        If invoiceId <= 0 Then Return True

        Dim esalId As Long
        Dim typeId As Long
        Do
            ' TOP(6) fetches one row more than is listed, and that extra row only triggers the
            ' "and other receipts" line.
            Dim table = OBJ.GetDataTable("SELECT TOP(6) e.EsalID, e.DocumentType, ISNULL(e.EsalAlQema,0) AS EsalAlQema, ISNULL(s.SheetName,N'') AS SheetName " &
                                         "FROM TblEsal e LEFT JOIN TblSheet s ON s.SheetID=e.DocumentType " &
                                         "WHERE e.FatoraMasrofID=" & invoiceId & " AND e.FatoraType=" & CLng(DocumentType_Sheet) &
                                         " AND ISNULL(e.Del,0)<>1 ORDER BY e.EsalID")
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return True

            Dim list As New List(Of String)()
            For Each row As DataRow In table.Rows.Cast(Of DataRow).Take(5)
                Dim receiptTypeName = Convert.ToString(row("SheetName")).Trim()
                If receiptTypeName = "" Then receiptTypeName = "إيصال دفع"
                list.Add("• " & receiptTypeName & " رقم " & CType(row("EsalID"), Long).ToString(Globalization.CultureInfo.InvariantCulture) &
                         " بمبلغ " & Convert.ToDecimal(row("EsalAlQema")).ToString("N3", Globalization.CultureInfo.CurrentCulture))
            Next
            If table.Rows.Count > 5 Then list.Add("• وإيصالات أخرى")
            Dim message = "على هذه الفاتورة إيصالات مصروف ما زالت قائمة:" & Environment.NewLine & String.Join(Environment.NewLine, list) &
                Environment.NewLine & Environment.NewLine & "احذفها أولًا ثم تُحذف الفاتورة. هل تفتح الإيصال الأول الآن؟"
            ' Declining stops the loop with False. Accepting opens the first receipt modally in
            ' form type 9, with the invoice context passed in.
            If XtraMessageBox.Show(Me, message, "حذف الفاتورة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return False

            Dim esalRow = table.Rows(0)
            esalId = CType(esalRow("EsalID"), Long)
            typeId = CType(esalRow("DocumentType"), Long)
            ' Once the dialog closes, the loop condition checks whether that receipt still exists
            ' undeleted. If it was deleted, the query runs again. Example: with two receipts,
            ' deleting each in turn leads to an empty query and True.
            Using f As New FrmEsal()
                f.FormType_Number = 9
                f.DocumentType_Sheet = typeId
                f.SelectedEsalID = esalId
                f.TempFatoraType = DocumentType_Sheet
                f.TempFatoraMasrofID = invoiceId
                f.MinimizeBox = False
                f.ShowDialog(Me)
            End Using
        Loop Until OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS N FROM TblEsal WHERE EsalID=" & esalId & " AND DocumentType=" & typeId & " AND ISNULL(Del,0)<>1", "N"), Nothing) > 0

        ' Reached only when the opened receipt was left undeleted.
        Return False
    End Function

#End Region

End Class
