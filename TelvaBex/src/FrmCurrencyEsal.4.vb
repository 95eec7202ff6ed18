' Writes the TblQaid rows and their TblQaidNo header for the TblEsal document in EsalID, reading
' every amount, account and currency from the form's controls. SaveTblQaid first reuses, rebuilds
' or creates the header and stores its id back on TblEsal. It then writes one set of rows when
' FormType_Number is 20 and a shorter set when it is 19, and appends any pending charge legs. Row
' errors collect in the shared ERR string and are checked once, before project and branch tags are
' synced. It ends by recomputing currency costs and the balances of every account touched before
' and after the save.
Imports System.Data.SqlClient

Imports ZaldaTor

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository


Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub SaveTblQaid()

        ' Nothing is written, header included, unless PrepareShiftForSave returns True.
        If Not PrepareShiftForSave() Then Exit Sub

        ' These controls are set before the header is written, since the header calls below are
        ' given the form itself (Me) rather than explicit values. SaveUser falls back to User only
        ' when it reads as zero, and Del is forced to 0 and copied into every row below.
        DocumentID.Text = OBJ.ToDec(EsalID.Text)
        QaidNote.Text = LblTitel.Text & " رقم: " & EsalID.Text
        If OBJ.ToDec(SaveUser.Text) = 0 Then SaveUser.Text = User
        Del.Text = 0

        Dim Dr_Treedetails As DataTable
        ' The TreeIDs of the rows about to be replaced are read before anything is deleted. This
        ' lets accounts that drop out of the entry still have their balances recomputed at the
        ' end.
        Dr_Treedetails = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text))

        ' An existing id is kept only while its header row still exists. Otherwise its leftover
        ' rows and header are deleted and the id reset to 0, so the next block creates a fresh
        ' header.
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text)) Then
                ' The existing header is overwritten from the form, and a non-empty ERR stops the
                ' save before any row is touched.
                ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), Me)
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "لم يتم تعديل السجل" & vbCrLf & ERR.Trim,
                        "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                ' Rows are deleted before the header so no TblQaid row is left pointing at a
                ' missing QaidID.
                OBJ.SqlCommand("DELETE FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & "")
                OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & "")
                QaidID.Text = 0
            End If
        End If

        If OBJ.ToDec(QaidID.Text) = 0 Then
            ' Rows tied to this document and type are removed first, along with any whose
            ' DocumentID is 0, so the header added next is the only one for this document.
            OBJ.SqlCommand("DELETE FROM TblQaid WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0")
            OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0")
            ERR = OBJ.AddNewRowByTableName("TblQaidNo", Me)
            ' The new id is the highest QaidID with this header's SaveUser, so it depends on the row
            ' just added being that user's newest.
            QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & OBJ.ToDec(SaveUser.Text))
            ' A zero id from GetMaxID means no header was found for this SaveUser, which is
            ' handled the same as an insert error.
            If ERR <> "" OrElse OBJ.ToDec(QaidID.Text) = 0 Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    "لم يتم حفظ السجل" & vbCrLf & ERR.Trim,
                    "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The new header id is stored on the TblEsal row. A later save of the same document
            ' then finds a non-zero QaidID and takes the update path above instead.
            ERR = OBJ.SqlCommand("UPDATE TblEsal SET QaidID=" & OBJ.ToDec(QaidID.Text) & " WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & "")
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    "لم يتم حفظ السجل" & vbCrLf & ERR.Trim,
                    "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' وسوم المشروع/التفرع/البند على القيد والحركات
        Dim QaidTagsFragment As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

        ' Legs are built only when _pendingChargeLines has lines. Otherwise loadedChargeLegs stays
        ' Nothing and chargePartyTreeId stays 0, and both are passed on to AppendChargeLegRows as
        ' they are.
        Dim loadedChargeLegs As SilaCurrencyEsalChargeLegs = Nothing
        Dim chargePartyTreeId As Decimal = 0D
        If _pendingChargeLines IsNot Nothing AndAlso _pendingChargeLines.Count > 0 Then
            ' The second argument is True only for form type 19. chargePartyTreeId takes
            ' TreeCostID_ma for type 20 and TreeCostID_da for any other type.
            loadedChargeLegs = SilaCurrencyEsalChargeService.BuildLegs(_pendingChargeLines, FormType_Number = 19, OBJ.ToDec(SysCurrID))
            chargePartyTreeId = OBJ.ToDec(If(FormType_Number = 20, TreeCostID_ma.Text, TreeCostID_da.Text))
        End If

        ' Both start as the unadjusted ma values. For type 20, or when there is no charge
        ' adjustment, the rows below therefore use the figures as typed.
        Dim esalAlqemaAdjusted As Decimal = OBJ.ToDec(EsalAlQema_ma.Text)
        Dim currSarfAdjusted As Decimal = OBJ.ToDec(CurrSarf_ma.Text)
        ' For type 19, a non-zero LoadedAdjustment is added to the ma value and the rate is
        ' derived again from it. For example, 1000 plus an adjustment of 20 over a
        ' CurrEsalAlQema_ma of 250 gives 1020 / 250 = 4.08, rounded to four places.
        If FormType_Number = 19 AndAlso loadedChargeLegs IsNot Nothing AndAlso loadedChargeLegs.LoadedAdjustment <> 0D Then
            esalAlqemaAdjusted = OBJ.ToDec(EsalAlQema_ma.Text) + loadedChargeLegs.LoadedAdjustment
            ' A result of zero or less, or a zero divisor, stops the save with a warning. By this
            ' point the header is already written and linked, but no rows have been written yet.
            If esalAlqemaAdjusted <= 0D OrElse OBJ.ToDec(CurrEsalAlQema_ma.Text) = 0D Then
                DevExpress.XtraEditors.XtraMessageBox.Show("قيمة شراء العملة بعد تحميل العمولات على التكلفة صفر أو سالبة؛ راجع السطور أو ألغِ التحميل.", "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            currSarfAdjusted = OBJ.ToDec(Math.Round(esalAlqemaAdjusted / OBJ.ToDec(CurrEsalAlQema_ma.Text), 4))
        End If

        If FormType_Number = 20 Then
            ' Type 20 needs both TreeID_CurrencyRebah and TreeID_CurrencyKhasara in TreeDr,
            ' because one of them receives the difference row further down. The check runs before
            ' the first row is written.
            If OBJ.ToDec(TreeDr("TreeID_CurrencyRebah")) = 0 OrElse OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara")) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("خطـأ في إعدادات دليل الحسـبات", "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim Diffma As Double = OBJ.ToDec(CurrCost_da.Text)

            ' Each row is a field dictionary that WithNumericDimensionFields combines with
            ' QaidTagsFragment. QaidID, DocumentType, DocumentID, DocumentWait and Del repeat on
            ' every row, so all rows of the entry share them.
            Dim Val As IEnumerable(Of KeyValuePair(Of String, Object)) = SilaDataAccess.WithNumericDimensionFields(
                New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeID_ma.Text},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                    {"Currma", OBJ.ToDec(CurrEsalAlQema_ma.Text)},
                    {"Currda", 0},
                    {"ma", OBJ.ToDec(EsalAlQema_ma.Text)},
                    {"da", 0},
                    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                    {"Note", EsalNote.Text.Trim},
                    {"CurrID", CInt(OBJ.ToDec(CurrID_ma.Text))},
                    {"CurrSarf", OBJ.ToDec(CurrSarf_ma.Text)},
                    {"CurrCost", OBJ.ToDec(CurrCost_ma.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }, {QaidTagsFragment})

            ' The first row goes through ReplaceFieldRow on the QaidID condition and assigns ERR,
            ' discarding earlier text. Every later row is appended with AddFieldRow and
            ' concatenated onto ERR, so this call must stay first.
            ERR = OBJ.ReplaceFieldRow("TblQaid", "QaidID=" & OBJ.ToDec(QaidID.Text), Val)

            ' The da-side row carries SumCurrCost_da, not EsalAlQema_da, in its da column. The gap
            ' between the two is written separately as the difference row.
            Val = SilaDataAccess.WithNumericDimensionFields(
                New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeID_da.Text},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text)},
                    {"Currma", 0},
                    {"Currda", OBJ.ToDec(CurrEsalAlQema_da.Text)},
                    {"ma", 0},
                    {"da", OBJ.ToDec(SumCurrCost_da.Text)},
                    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                    {"Note", EsalNote.Text.Trim},
                    {"CurrID", CInt(OBJ.ToDec(CurrID_da.Text))},
                    {"CurrSarf", OBJ.ToDec(CurrSarf_da.Text)},
                    {"CurrCost", OBJ.ToDec(CurrCost_da.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }, {QaidTagsFragment})

            ERR &= OBJ.AddFieldRow("TblQaid", Val)

            ' When IsReEnterQema_ma is off, two extra rows in the da currency are added. The da
            ' account gets SumCurrCost_da in ma and the ma account gets the same amount in da, so
            ' the pair adds equal totals to both columns.
            If Not IsReEnterQema_ma.IsOn Then
                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", TreeID_da.Text},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text)},
                        {"Currma", OBJ.ToDec(CurrEsalAlQema_da.Text)},
                        {"Currda", 0},
                        {"ma", OBJ.ToDec(SumCurrCost_da.Text)},
                        {"da", 0},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", "دخول مبلغ إلى الحساب"},
                        {"CurrID", CInt(OBJ.ToDec(CurrID_da.Text))},
                        {"CurrSarf", OBJ.ToDec(CurrSarf_da.Text)},
                        {"CurrCost", OBJ.ToDec(CurrCost_da.Text)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)

                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", TreeID_ma.Text},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", 0},
                        {"Currda", OBJ.ToDec(CurrEsalAlQema_da.Text)},
                        {"ma", 0},
                        {"da", OBJ.ToDec(SumCurrCost_da.Text)},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", "دخول مبلغ إلى الحساب"},
                        {"CurrID", CInt(OBJ.ToDec(CurrID_da.Text))},
                        {"CurrSarf", OBJ.ToDec(CurrSarf_da.Text)},
                        {"CurrCost", OBJ.ToDec(CurrCost_da.Text)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)
            End If

            ' When TreeID_Customer is non-zero, the customer account gets two rows: EsalAlQema_da
            ' in ma in the da currency, and EsalAlQema_ma in da in the ma currency. A value of 0
            ' skips both rows.
            If OBJ.ToDec(TreeID_Customer.Text) <> 0 Then
                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", TreeID_Customer.Text},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text)},
                        {"Currma", OBJ.ToDec(CurrEsalAlQema_da.Text)},
                        {"Currda", 0},
                        {"ma", OBJ.ToDec(EsalAlQema_da.Text)},
                        {"da", 0},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", EsalNote.Text.Trim},
                        {"CurrID", CInt(OBJ.ToDec(CurrID_da.Text))},
                        {"CurrSarf", OBJ.ToDec(CurrSarf_da.Text)},
                        {"CurrCost", OBJ.ToDec(CurrCost_da.Text)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)

                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", TreeID_Customer.Text},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", 0},
                        {"Currda", OBJ.ToDec(CurrEsalAlQema_ma.Text)},
                        {"ma", 0},
                        {"da", OBJ.ToDec(EsalAlQema_ma.Text)},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", EsalNote.Text.Trim},
                        {"CurrID", CInt(OBJ.ToDec(CurrID_ma.Text))},
                        {"CurrSarf", OBJ.ToDec(CurrSarf_ma.Text)},
                        {"CurrCost", OBJ.ToDec(CurrCost_ma.Text)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)
            End If

            ' DiffFinde is EsalAlQema_da minus SumCurrCost_da. For example, 1050 - 1000 = 50
            ' writes 50 in da on TreeID_CurrencyRebah, while 980 - 1000 = -20 writes 20 in ma on
            ' TreeID_CurrencyKhasara. Both rows use SysCurrID with rate and cost 1, and an exact 0
            ' writes no row.
            Dim DiffFinde As Object = OBJ.ToDec(EsalAlQema_da.Text) - OBJ.ToDec(SumCurrCost_da.Text)
            If DiffFinde > 0 Then
                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", OBJ.ToDec(TreeDr("TreeID_CurrencyRebah"))},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", 0},
                        {"Currda", OBJ.ToDec(Math.Abs(DiffFinde))},
                        {"ma", 0},
                        {"da", OBJ.ToDec(Math.Abs(DiffFinde))},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", EsalNote.Text.Trim},
                        {"CurrID", OBJ.ToDec(SysCurrID)},
                        {"CurrSarf", OBJ.ToDec(1)},
                        {"CurrCost", OBJ.ToDec(1)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)
            ElseIf DiffFinde < 0 Then
                Val = SilaDataAccess.WithNumericDimensionFields(
                    New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara"))},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", OBJ.ToDec(Math.Abs(DiffFinde))},
                        {"Currda", 0},
                        {"ma", OBJ.ToDec(Math.Abs(DiffFinde))},
                        {"da", 0},
                        {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                        {"Note", EsalNote.Text.Trim},
                        {"CurrID", OBJ.ToDec(SysCurrID)},
                        {"CurrSarf", OBJ.ToDec(1)},
                        {"CurrCost", OBJ.ToDec(1)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }, {QaidTagsFragment})

                ERR &= OBJ.AddFieldRow("TblQaid", Val)

            End If

            ' Charge legs are appended last, after every other type-20 row, using the party
            ' account chosen earlier.
            AppendChargeLegRows(loadedChargeLegs, chargePartyTreeId, QaidTagsFragment)
        ElseIf FormType_Number = 19 Then
            Dim TotalSarf As Double = OBJ.ToDec(CurrSarf_da.Text)
            ' Type 19 writes only two rows. The ma row uses esalAlqemaAdjusted and stores
            ' currSarfAdjusted as CurrCost, while CurrSarf keeps the typed rate. With no
            ' adjustment, CurrCost therefore equals CurrSarf_ma, unlike type 20, which uses
            ' CurrCost_ma.
            Dim Val As IEnumerable(Of KeyValuePair(Of String, Object)) = SilaDataAccess.WithNumericDimensionFields(
                New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeID_ma.Text},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                    {"Currma", OBJ.ToDec(CurrEsalAlQema_ma.Text)},
                    {"Currda", 0},
                    {"ma", esalAlqemaAdjusted},
                    {"da", 0},
                    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                    {"Note", EsalNote.Text.Trim},
                    {"CurrID", CInt(OBJ.ToDec(CurrID_ma.Text))},
                    {"CurrCost", currSarfAdjusted},
                    {"CurrSarf", OBJ.ToDec(CurrSarf_ma.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }, {QaidTagsFragment})

            ' As in type 20, this replace runs first and resets ERR before the appended rows add
            ' to it.
            ERR = OBJ.ReplaceFieldRow("TblQaid", "QaidID=" & OBJ.ToDec(QaidID.Text), Val)

            ' The da row carries EsalAlQema_da unchanged. Type 19 writes no difference row.
            Val = SilaDataAccess.WithNumericDimensionFields(
                New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeID_da.Text},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_da.Text)},
                    {"Currma", 0},
                    {"Currda", OBJ.ToDec(CurrEsalAlQema_da.Text)},
                    {"ma", 0},
                    {"da", OBJ.ToDec(EsalAlQema_da.Text)},
                    {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text))},
                    {"Note", EsalNote.Text.Trim},
                    {"CurrID", CInt(OBJ.ToDec(CurrID_da.Text))},
                    {"CurrSarf", OBJ.ToDec(CurrSarf_da.Text)},
                    {"CurrCost", OBJ.ToDec(CurrCost_da.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }, {QaidTagsFragment})

            ERR &= OBJ.AddFieldRow("TblQaid", Val)

            ' Charge legs for type 19 are appended after its two rows. When there is a non-zero
            ' LoadedAdjustment, that adjustment is also already folded into the ma row.
            AppendChargeLegRows(loadedChargeLegs, chargePartyTreeId, QaidTagsFragment)
        End If

        ' ERR now holds every row error joined together. Any of them stops the save, but nothing
        ' already written is removed here.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                "لم يتم حفظ السجل" & vbCrLf & ERR.Trim,
                "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Project and item tags are synced onto the header only after all rows are saved, and
        ' branch tags after that. A failure in either stops the save before currency costs and
        ' balances are recalculated.
        ERR = SilaDimensionTags.SyncQaidNoProject(QaidID.Text, ProjectID.Text, ProjectItemID.Text)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                "لم يتم حفظ السجل" & vbCrLf & ERR.Trim,
                "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        ERR = SilaDimensionTags.SyncQaidBranch(QaidID.Text, 0, 0, BranchID.Text)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                "لم يتم حفظ السجل" & vbCrLf & ERR.Trim,
                "FrmCurrencyEsal.SaveTblQaid", Me, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Costs are recalculated for both currencies of the document.
        ' ChargesRecalculateOtherCurrencies then gets the same _pendingChargeLines used for the
        ' legs, which may be Nothing.
        TelvaBexModule.CalcCurrCost(CInt(OBJ.ToDec(CurrID_ma.Text)))
        TelvaBexModule.CalcCurrCost(CInt(OBJ.ToDec(CurrID_da.Text)))

        ChargesRecalculateOtherCurrencies(_pendingChargeLines)

        Dim SSTreeMelsavel As Integer = 0
        ' Without the captured table, no old account can be recomputed, so the save stops with a
        ' warning. The rows and header are already stored by then.
        If IsNothing(Dr_Treedetails) Then
            XtraMessageBox.Show("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Each account that was on the entry before this save has its balance recomputed. A row
        ' with TreeID 0 sets SSTreeMelsavel, which raises the warning below when User is non-zero.
        For i As Integer = 0 To Dr_Treedetails.Rows.Count - 1 Step 1
            If Dr_Treedetails.Rows(i)("TreeID") = 0 Then SSTreeMelsavel = 1
            TelvaBexModule.SetTreeMelsavel(CLng(Dr_Treedetails.Rows(i)("TreeID")))
        Next

        If OBJ.ToDec(User) <> 0 Then
            If IsNothing(Dr_Treedetails) OrElse SSTreeMelsavel = 1 Then
                XtraMessageBox.Show("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            End If
        End If

        ' Accounts on the rows just written are recomputed by QaidID. Together with the loop
        ' above, this covers accounts that were on the entry before the save as well as after it.
        TelvaBexModule.SetTreeMelsavelByQaid(CLng(OBJ.ToDec(QaidID.Text)))
    End Sub


End Class
