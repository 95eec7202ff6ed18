' Posts the accounting journal entry for a receipt: SaveTblQaid fills the header controls, then
' updates the existing header in TblQaidNo or creates a new one and links its QaidID back to
' TblEsal. It then writes the debit and credit lines into TblQaid, with a layout chosen by
' FormType_Number. Next it syncs project and branch tags and settles currency differences. Last,
' it refreshes account balances for both the accounts on the old lines and those on the new lines.
' The shared ERR field carries each step's error text, and any non-empty result stops the save
' through the failure dialog.
Imports DevExpress.Spreadsheet.Commands.Internal
Imports DevExpress.XtraEditors

Imports DevExpress.Data.ExpressionEditor.ListField
Imports DevExpress.XtraEditors.Repository
Imports System.Math
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraEditors.DXErrorProvider
Imports Telegram.Bot.Types
Imports DevExpress.XtraEditors.Controls
Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads EsalID and writes QaidID back into TblEsal, so the receipt row must already be saved.
    ''' Stops at once when PrepareShiftForExistingReceiptSave returns False.
    ''' </summary>
    Sub SaveTblQaid()
        If PrepareShiftForExistingReceiptSave() = False Then Exit Sub

        ' The form itself is passed to the header write helpers below, so these header controls
        ' are filled before any database call.
        DocumentID.Text = OBJ.ToDec(EsalID.Text, Nothing)

        QaidNote.Text = LblTitel.Text & " " & "رقم: " & EsalID.Text

        ' An existing SaveUser is kept on re-save. This value matters again below, where the new
        ' QaidID is looked up by SaveUser.
        If OBJ.ToDec(SaveUser.Text, Nothing) = 0 Then SaveUser.Text = User

        Del.Text = 0

        ' The Temp* members give the invoice, expense and item links; they are copied into
        ' controls here so they go into the header with the rest.
        FatoraID.Text = OBJ.ToDec(TempFatoraID, Nothing)

        FatoraType.Text = OBJ.ToDec(TempFatoraType, Nothing)
        FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID, Nothing)
        ItemID.Text = OBJ.ToDec(TempItemID, Nothing)

        ' With no currency chosen, the entry falls back to the system currency at an exchange rate
        ' of 1.
        If OBJ.ToDec(CurrID.Text, Nothing) = 0 Then
            CurrID.Text = SysCurrID
            CurrSarf.Text = 1
        End If

        Dim dt As DataTable

        ' Captured before any delete or rewrite, so dt holds the accounts of the entry's old
        ' lines. The balance refresh at the end needs those accounts even when this save moves the
        ' amounts elsewhere.
        dt = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing))


        If OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then


            ' A header that still exists is updated in place and keeps its QaidID. Lines whose
            ' header is gone are removed instead, and QaidID is reset to 0 so the next block
            ' builds a fresh header.
            If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing)) = True Then
                ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), Me)
                If ERR.Trim() <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmEsal.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            Else
                ' Both tables are cleared for this QaidID before the reset, so no orphan lines
                ' stay under the old number.
                OBJ.SqlCommand("DELETE FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & "", False)
                OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & "", False)
                QaidID.Text = 0
            End If
        End If

        If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then

            ' Before a new header is created, any entry already tied to this receipt and document
            ' type is removed. Rows with DocumentID 0 are removed too, so a re-save does not leave
            ' an older entry beside the new one.
            OBJ.SqlCommand("DELETE FROM TblQaid WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0", False)
            OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0", False)

            ERR = OBJ.AddNewRowByTableName("TblQaidNo", Me, False, Nothing)
            ' The new QaidID is read back as the highest QaidID stored under this header's SaveUser.
            QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & OBJ.ToDec(SaveUser.Text, Nothing))
            ' A header insert that reported no error but left QaidID at 0 is treated as a failure
            ' as well, because every line below is keyed on QaidID.
            If ERR <> "" OrElse OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                FrmVelratoErrorDetails.ShowFailure(
                    "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                    New InvalidOperationException(ERR),
                    "FrmEsal.SaveTblQaid",
                    Me,
                    ERR,
                    "")
                Exit Sub
            End If

            ' Stores the new QaidID on the receipt, so the next save of this receipt enters the
            ' update path above.
            ERR = OBJ.SqlCommand("UPDATE TblEsal SET QaidID=" & QaidID.Text & " WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & "", False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowFailure(
                    "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                    New InvalidOperationException(ERR),
                    "FrmEsal.SaveTblQaid",
                    Me,
                    ERR,
                    "")
                Exit Sub
            End If

        End If

        Dim Currma As Decimal = Nothing

        ' Currma and Currda hold the value and discount in the receipt currency; the ma and da
        ' columns take EsalAlQema and EsalAlkhasm.
        Currma = CDec(OBJ.ToDec(CurrEsalAlQema.Text, Nothing))

        Dim Currda As Object = OBJ.ToDec(CurrEsalAlkhasm.Text, Nothing)

        ' This EnterNo fragment is passed only in the FormType_Number 8 and 12 branches; branch 9
        ' sends the dimension fragment alone.
        Dim EnterNoText As Object = ", EnterNo=" & OBJ.ToDec(EnterNo.Text, Nothing)

        Dim AutoDiscountNote As String = "خصم من [ " & LblTitel.Text & " ] رقم: " & EsalID.Text
        Dim QaidDimensions As String =
            SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

        ' When a GarmetraAmalID is linked, its row is set to state 1, limited to the fixed
        ' document type in the WHERE clause.
        If OBJ.ToDec(GarmetraAmalID.Text, Nothing) <> 0 Then
            ERR = OBJ.SqlCommand("UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & " AND DocumentType=7777", False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowFailure(
                    "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                    New InvalidOperationException(ERR),
                    "FrmEsal.SaveTblQaid",
                    Me,
                    ERR,
                    "")
                Exit Sub
            End If
        End If



        ' Types 8 and 12 put the discount debit on the TreeID_AlKhasmAlMasmoh account and the
        ' discount credit on TreeID_da. Any other FormType_Number writes no lines, but the header
        ' and the steps after this block still run.
        If FormType_Number = 8 Or FormType_Number = 12 Then

            ' Worked example: value 1000 and discount 50 give debits of 1000 on TreeID_ma and 50
            ' on the discount account, and credits of 1000 and 50 on TreeID_da. Both sides total
            ' 1050.
            Dim SaveConvertInfo = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From
            {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
                {"TreeID", TreeID_ma.Text},
                {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text, Nothing)},
                {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                {"Currma", Currma},
                {"Currda", 0},
                {"ma", OBJ.ToDec(EsalAlQema.Text, Nothing)},
                {"da", 0},
                {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
                {"Note", EsalNote.Text.Trim()},
                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                {"Del", OBJ.ToDec(Del.Text, Nothing)}
            }, New String() {QaidDimensions, EnterNoText})

            ' Only this first line is written with ReplaceFieldRow keyed on QaidID. The other
            ' lines are appended with AddFieldRow, so this line has to be written first.
            ERR = OBJ.ReplaceFieldRow("TblQaid", "QaidID=" & QaidID.Text, SaveConvertInfo)


            ' A nonzero Currda is what adds the discount lines; with no discount the entry has one
            ' debit and one credit line.
            If Currda <> 0 Then
                ' اسطر رصيد الخصم
                Dim SaveConvertInfo1 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
                    {"TreeID", TreeDr("TreeID_AlKhasmAlMasmoh")},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text, Nothing)},
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                    {"Currma", Currda},
                    {"Currda", 0},
                    {"ma", OBJ.ToDec(EsalAlkhasm.Text, Nothing)},
                    {"da", 0},
                    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
                    {"Note", AutoDiscountNote},
                    {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                    {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    }, New String() {QaidDimensions, EnterNoText})

                ' ERR is appended to rather than overwritten, so this check also reports a failed
                ' ReplaceFieldRow above.
                ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo1)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmEsal.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If



            ' اسطر رصيد المبيعات
            Dim SaveConvertInfo2 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
                {"TreeID", TreeID_da.Text},
                {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text, Nothing)},
                {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                {"Currma", 0},
                {"Currda", Currma},
                {"ma", 0},
                {"da", OBJ.ToDec(EsalAlQema.Text, Nothing)},
                {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
                {"Note", EsalNote.Text.Trim()},
                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                {"Del", OBJ.ToDec(Del.Text, Nothing)}
            }, New String() {QaidDimensions, EnterNoText})

            ' An error from this line is caught by the discount check just below, or by the
            ' general check after the branches when there is no discount.
            ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo2)

            If Currda <> 0 Then
                ' اسطر رصيد الخصم
                Dim SaveConvertInfo3 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
                {"TreeID", TreeID_da.Text},
                {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text, Nothing)},
                {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                {"Currma", 0},
                {"Currda", Currda},
                {"ma", 0},
                {"da", OBJ.ToDec(EsalAlkhasm.Text, Nothing)},
                {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
                {"Note", AutoDiscountNote},
                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    }, New String() {QaidDimensions, EnterNoText})


                ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo3)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmEsal.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If


        ElseIf FormType_Number = 9 Then


            ' Type 9 mirrors the layout above but swaps the discount accounts. The discount debit
            ' goes to TreeID_ma, and the discount credit goes to the TreeID_AlKhasmAlMoktasab
            ' account.
            Dim SaveConvertInfo = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
    {"QaidID", QaidID.Text},
    {"DocumentType", DocumentType_Sheet},
    {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
    {"TreeID", TreeID_ma.Text},
    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text, Nothing)},
    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
    {"Currma", Currma},
    {"Currda", 0},
    {"ma", OBJ.ToDec(EsalAlQema.Text, Nothing)},
    {"da", 0},
    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
    {"Note", EsalNote.Text.Trim()},
    {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
    {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
    {"Del", OBJ.ToDec(Del.Text, Nothing)}
}, New String() {QaidDimensions})


            ' As in the other branch, the replacing write comes first and the remaining lines are
            ' appended to it.
            ERR = OBJ.ReplaceFieldRow("TblQaid", "QaidID=" & QaidID.Text, SaveConvertInfo)

            If Currda <> 0 Then
                ' اسطر رصيد الخصم
                Dim SaveConvertInfo1 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
        {"QaidID", QaidID.Text},
        {"DocumentType", DocumentType_Sheet},
        {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
        {"TreeID", TreeID_ma.Text},
        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text, Nothing)},
        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
        {"Currma", Currda},
        {"Currda", 0},
        {"ma", OBJ.ToDec(EsalAlkhasm.Text, Nothing)},
        {"da", 0},
        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
        {"Note", AutoDiscountNote},
        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    }, New String() {QaidDimensions})


                ' Appending to ERR lets this check report an earlier ReplaceFieldRow failure as
                ' well.
                ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo1)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmEsal.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If

            Dim SaveConvertInfo2 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
    {"QaidID", QaidID.Text},
    {"DocumentType", DocumentType_Sheet},
    {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
    {"TreeID", TreeID_da.Text},
    {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text, Nothing)},
    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
    {"Currma", 0},
    {"Currda", Currma},
    {"ma", 0},
    {"da", OBJ.ToDec(EsalAlQema.Text, Nothing)},
    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
    {"Note", EsalNote.Text.Trim()},
    {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
    {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
    {"Del", OBJ.ToDec(Del.Text, Nothing)}
}, New String() {QaidDimensions})


            ' With a zero discount, this line's error is caught only by the general check after
            ' the branches.
            ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo2)

            ' The discount credit comes from TreeDr, while the value credit above uses TreeID_da.
            ' With value 1000 and discount 50, TreeID_da gets 1000 and the discount account gets
            ' 50.
            If Currda <> 0 Then
                ' اسطر رصيد الخصم
                Dim SaveConvertInfo3 = SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
        {"QaidID", QaidID.Text},
        {"DocumentType", DocumentType_Sheet},
        {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
        {"TreeID", TreeDr("TreeID_AlKhasmAlMoktasab")},
        {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text, Nothing)},
        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
        {"Currma", 0},
        {"Currda", Currda},
        {"ma", 0},
        {"da", OBJ.ToDec(EsalAlkhasm.Text, Nothing)},
        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
        {"Note", AutoDiscountNote},
        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    }, New String() {QaidDimensions})


                ERR = ERR & OBJ.AddFieldRow("TblQaid", SaveConvertInfo3)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmEsal.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If

        End If

        ' Catches errors from any line not covered by a discount check, including every line when
        ' Currda is zero.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                New InvalidOperationException(ERR),
                "FrmEsal.SaveTblQaid",
                Me,
                ERR,
                "")
            Exit Sub
        End If
        ' Project and branch tags are synced onto the header only after all lines are written, and
        ' each sync stops the save on error.
        ERR = SilaDimensionTags.SyncQaidNoProject(QaidID.Text, ProjectID.Text, ProjectItemID.Text)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                New InvalidOperationException(ERR),
                "FrmEsal.SaveTblQaid",
                Me,
                ERR,
                "")
            Exit Sub
        End If
        ERR = SilaDimensionTags.SyncQaidBranch(QaidID.Text, 0, 0, BranchID.Text)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                New InvalidOperationException(ERR),
                "FrmEsal.SaveTblQaid",
                Me,
                ERR,
                "")
            Exit Sub
        End If

        ' Currency difference settlement runs after the lines and tags exist; its error text comes
        ' back as a string, as with the other steps.
        ERR = SaveReceiptCurrencyDifferenceSettlementByCost()
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                New InvalidOperationException(ERR),
                "FrmEsal.SaveTblQaid",
                Me,
                ERR,
                "")
            Exit Sub
        End If
        'كود تعديل الرصيد
        CalcCurrCost(CInt(OBJ.ToDec(CurrID.Text, Nothing)))
        ' CalcCurrCost above runs before any account balance is refreshed.
        Dim IsTWMelsavel As Integer = 0
        ' A failed read of the old lines stops the save here, after the entry is written but
        ' before any balance refresh runs, including the one for the new lines.
        If IsNothing(dt) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else


            ' Refreshes balances of the accounts on the old lines, including accounts this save
            ' may no longer use. The new lines are covered by SetTreeMelsavelByQaidSync below.
            For X As Integer = 0 To dt.Rows.Count - 1
                ' A line with account 0 sets IsTWMelsavel. For a nonzero User this shows the
                ' accounts-file warning after the loop.
                If dt.Rows(X)("TreeID") = 0 Then IsTWMelsavel = 1
                ' Each old line's account is refreshed once per line, so an account used on
                ' several lines is refreshed several times.
                SetTreeMelsavel(dt.Rows(X)("TreeID"))
            Next
            ' When User is 0, no warning is shown even if an old line had account 0.
            If OBJ.ToDec(User, Nothing) <> 0 Then
                If IsNothing(dt) OrElse IsTWMelsavel = 1 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If

        ' Refreshes balances for the accounts on the lines just written, the counterpart of the
        ' loop over the old lines above.
        SetTreeMelsavelByQaidSync(CLng(OBJ.ToDec(QaidID.Text, Nothing)))
        ' The waiting notice is hidden only when every step succeeds; any early exit above leaves
        ' it as it was.
        Me.BtnWaithigEsalMesg.Visible = False
    End Sub

End Class
