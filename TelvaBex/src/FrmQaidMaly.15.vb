' Adds or edits one journal line of the FrmQaidMaly voucher and, in settlement mode
' (BarQaidTaswya), also posts a set of balancing lines for a cashbox count. BtnAddQaidRow_Click
' runs its checks in a fixed order: pending resumes, exchange rate, notes, amounts, account,
' project and budget, then cost center. It then takes one of four write paths: a new cash
' settlement commit, a first-line commit that also creates the voucher, UpdateQaidRow for an
' existing line, or SaveTblQaid for a new line. In settlement mode the add path then writes extra
' TblQaid rows through OBJ.AddFieldRow, reloads the grid, logs history and calls BtnQaidDon_Click.
' Form state shared with the rest of the class steers these branches, including BarQaidTaswya,
' TreeDr, ProgDr and the ID text boxes.
Imports DevExpress.XtraEditors.TextEditController
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraEditors.DXErrorProvider

Partial Public Class FrmQaidMaly
    Inherits XtraForm
#Region "Events"

    ''' <summary>
    ''' Runs from the button and is also called in code with Nothing for e. Each failed check shows
    ''' a message and exits before this method writes any TblQaid row, so the order of the checks
    ''' decides which problem the user hears about first.
    ''' </summary>
    Private Sub BtnAddQaidRow_Click(sender As Object, e As EventArgs) Handles BtnAddQaidRow.Click
        If BarQaidTaswya Then
            ' When a pending revaluation or a cash settlement proposal takes over the click, no
            ' line is added. OrElse means the proposal is not tried when the revaluation already
            ' handled it.
            If QaidResumeRevaluationIfPending() OrElse QaidResumeCashSettlementProposal() Then Exit Sub

            ' A foreign currency must carry a positive rate here. For the system currency a zero
            ' rate passes, and in settlement mode it is replaced by 1 a few steps later.
            If CLng(OBJ.ToDec(CurrID.Text, Nothing)) <> CLng(OBJ.ToDec(SysCurrID, Nothing)) AndAlso
               OBJ.ToDec(CurrSarf.Text, Nothing) <= 0 Then
                XtraMessageBox.Show("حدد سعر الصرف الصحيح قبل إنشاء التسوية.", "رسالة")
                Exit Sub
            End If
        End If

        Dim Note1 As String = ""
        Dim AmountWithoutCurr As Decimal = 0
        Dim AmountWithCurr As Decimal = 0
        Dim AmountAfterSarf As Decimal = 0

        If BarQaidTaswya Then  '************** تساوي_ قيد 
            ' These two calls run before the balance editors are read on the following lines, so
            ' any values they set are the ones the amounts below use.
            NormalizeQaidTaswyaSaveTime()
            RefreshQaidTaswyaMelsavel("")
            Dim SilaTreeID_Erad As Long = 0
            SilaTreeID_Erad = OBJ.ToDec(TreeID_Erad.Text, Nothing)
            ' Both TreeDr("TreeID_AjezFaied") and TreeID_Erad receive rows later in the settlement
            ' path, so either one at zero stops the save early.
            If OBJ.ToDec(TreeDr("TreeID_AjezFaied"), Nothing) = 0 OrElse OBJ.ToDec(SilaTreeID_Erad, Nothing) = 0 Then
                XtraMessageBox.Show("خطـأ في إعدادات دليل الحسـبات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Note1 is captured before Note falls back to QaidNote, so in settlement mode it holds
            ' only what the user typed. Outside settlement mode it stays empty and is passed that
            ' way to QaidCommitNewCashSettlement.
            Note1 = Note.Text.Trim

            ' Replacing a zero rate with 1 keeps the division that derives AmountAfterSarf from
            ' dividing by zero. It also makes ma equal Currma on the settlement rows.
            If OBJ.ToDec(CurrSarf.Text, Nothing) = 0 Then CurrSarf.Text = 1 'استكمال سعر الصرف

            'احتساب المبالغ

            AmountAfterSarf = OBJ.ToDec(Math.Abs((OBJ.ToDec(Currda.Text, Nothing) + OBJ.ToDec(KhazenaMelsavelAlbaky.Text, Nothing)) - OBJ.ToDec(UserKhazenaMelsavel.Text, Nothing)), Nothing) / OBJ.ToDec(CurrSarf.Text, Nothing)
            ' AmountWithCurr is the counted amount plus the remaining cashbox balance, and it is
            ' compared with UserKhazenaMelsavel to choose surplus or deficit. Example: Currda 900,
            ' remaining 50 and user balance 1000 at rate 1 give 950. That is a deficit, with an
            ' AmountAfterSarf of 50.
            AmountWithoutCurr = OBJ.ToDec(Currda.Text, Nothing)
            ' AmountWithoutCurr (Currda alone) is the base for the card fee and for the
            ' TreeID_Erad row, while AmountWithCurr is used only to choose the surplus or deficit
            ' branch.
            AmountWithCurr = OBJ.ToDec(Currda.Text, Nothing) + OBJ.ToDec(KhazenaMelsavelAlbaky.Text, Nothing)


        End If

        ' The line note falls back to the voucher note, and then both notes are required.
        If Note.Text.Trim = "" Then Note.Text = QaidNote.Text.Trim
        If QaidNote.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء التأكد من شرح القيد أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            QaidNote.Select() : QaidNote.SelectAll()
            Exit Sub
        End If
        If Note.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء التأكد من البيـان أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Note.Select() : Note.SelectAll()
            Exit Sub
        End If

        ' The flags test the ma/da pair in local and currency columns. The line is refused when ma
        ' and da are both zero, or when both are non-zero while the currency pair is also both
        ' zero or both non-zero. Example: ma 100 with da 0 passes whatever the currency columns
        ' hold, and ma 100, da 50 with Currma 100 and Currda 0 also passes.
        Dim Empty As Boolean = (OBJ.ToDec(ma.Text, Nothing) = 0 And OBJ.ToDec(da.Text, Nothing) = 0)
        Dim MaFound As Boolean = (OBJ.ToDec(ma.Text, Nothing) <> 0 And OBJ.ToDec(da.Text, Nothing) <> 0)
        Dim currEmpty As Boolean = (OBJ.ToDec(Currma.Text, Nothing) = 0 And OBJ.ToDec(Currda.Text, Nothing) = 0)
        Dim currFound As Boolean = (OBJ.ToDec(Currma.Text, Nothing) <> 0 And OBJ.ToDec(Currda.Text, Nothing) <> 0)

        Dim SilaError As Boolean = currEmpty Or currFound

        If Empty Or (MaFound And SilaError) Then
            XtraMessageBox.Show("الرجـاء التأكد من القيمـة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Currma.Select() : Currma.SelectAll()
            Exit Sub
        End If

        ' While the editor pending state is active, the account comes from
        ' _editorPendingControlTreeID and an empty TreeID editor is accepted. Otherwise the
        ' account must be picked in the editor.
        Dim IsPending As Boolean = QaidEditorPendingActive()
        Dim TreeID As Long = If(IsPending, _editorPendingControlTreeID, CLng(OBJ.ToDec(Me.TreeID.Text, Nothing)))
        If OBJ.ToDec(Me.TreeID.Text, Nothing) = 0 AndAlso Not IsPending Then
            XtraMessageBox.Show("الرجـاء التأكد من إختيار اسم الحسـاب أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TreeName.Select() : Exit Sub
        End If

        ' The project and budget checks use the resolved TreeID, so a pending account is checked
        ' as well.
        If Not SilaDimensionUi.EnsureRequiredProjectFor(TreeID, QaidProjectID, QaidProjectName, QaidProjectItemID) Then Exit Sub
        ' The project item is sent only when a project is chosen. TreeID fills the ma slot if ma
        ' is positive and the da slot if da is positive, and the amount is the larger of the two.
        ' Example: ma 0 with da 250 sends 0, TreeID and 250. IDNumber is non-zero when an existing
        ' line is being edited.
        If Not SilaDimensionUi.ConfirmProjectItemBudgetFor(
                Me,
                If(SilaDimensionTags.ToId(QaidProjectID.Text) > 0, SilaDimensionTags.ToId(QaidProjectItemID.Text), 0),
                If(OBJ.ToDec(ma.Text, Nothing) > 0, TreeID, 0),
                If(OBJ.ToDec(da.Text, Nothing) > 0, TreeID, 0),
                Math.Max(OBJ.ToDec(ma.Text, Nothing), OBJ.ToDec(da.Text, Nothing)),
                0D,
                0,
                0,
                CLng(OBJ.ToDec(IDNumber.Text, Nothing))) Then Exit Sub

        ' Applies only when the settings demand a cost center and none is set. A user without
        ' access to the cost center form, or whose UserDr has ChangeTreeCost 0, gets a warning and
        ' the picker at once. Other users are asked, and answering No lets the line save without a
        ' cost center. Both picker routes exit, so the user must click again.
        If ProgDr("EnterTreeCost") = 1 And OBJ.ToDec(TreeCostID.Text, Nothing) = 0 Then
            If FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                XtraMessageBox.Show("الرجـاء إختـيار مركز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TreeCostName_ButtonClick(Nothing, Nothing)
                Exit Sub
            ElseIf XtraMessageBox.Show("هل تريد إدخال مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                TreeCostName_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If
        End If

        ' QaidCommitNewCashSettlement handles a new cash settlement entirely, so none of the add,
        ' edit or settlement-row logic below runs for it.
        If QaidNewCashSettlementIdentity() Then
            QaidCommitNewCashSettlement(Note1)
            Exit Sub
        End If

        Dim lineCommittedInTransaction As Boolean = False
        ' With no line ID and no voucher ID, QaidCommitLegacyFirstLineFromEditors writes the first
        ' line. A settlement that already has a QaidMalyID skips this and goes to the add path. On
        ' failure an empty error text exits without a message here.
        If OBJ.ToDec(IDNumber.Text, Nothing) = 0 AndAlso OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
            If OBJ.ToDec(QaidMalyID.Text, Nothing) = 0 OrElse BarQaidTaswya = False Then
                Dim legacyError As String = ""
                If Not QaidCommitLegacyFirstLineFromEditors(legacyError) Then
                    If legacyError.Trim = "" Then Exit Sub
                    XtraMessageBox.Show(legacyError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' Marks the line as already stored, so neither UpdateQaidRow nor SaveTblQaid runs
                ' for it below.
                lineCommittedInTransaction = True
            End If
        End If
        ' The settlement rows take QaidMalyID as their DocumentID, so a voucher ID without a
        ' sequence number stops the save.
        If OBJ.ToDec(QaidID.Text, Nothing) > 0 AndAlso OBJ.ToDec(QaidMalyID.Text, Nothing) = 0 Then
            XtraMessageBox.Show("رقم تسلسل القيد غير مثبت. تم إيقاف الحفظ لحماية البيانات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Not lineCommittedInTransaction AndAlso OBJ.ToDec(IDNumber.Text, Nothing) <> 0 Then    'مجموعة تعديل

            ' Only a real click (non-Nothing e) asks for confirmation. Calls made in code with
            ' Nothing update without a prompt.
            If IsNothing(e) = False Then
                If XtraMessageBox.Show("هـل تريد تأكيد تعديل القيـد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
            End If
            UpdateQaidRow(CLng(OBJ.ToDec(Me.IDNumber.Text, Nothing)))
        Else
            'مجموعة إضافة

            If Not lineCommittedInTransaction Then
                ' SaveTblQaid reports its outcome through QaidGridLastSaveSucceeded rather than a
                ' return value. The settlement rows are added only after the main line has saved.
                SaveTblQaid()
                If Not QaidGridLastSaveSucceeded Then Exit Sub
            End If

            ' Settlement rows: a line on TreeID_Erad, an optional card fee line and a pair of
            ' difference lines. They all share the same QaidID and QaidMalyID and carry
            ' DocumentWait 1.
            If BarQaidTaswya Then  '************** تساوي_ قيد 

                Dim SilaTreeID_Erad As Long = 0
                SilaTreeID_Erad = OBJ.ToDec(TreeID_Erad.Text, Nothing)
                ' Tree1 only confirms that TreeID_Erad exists in TblTree, and none of its columns
                ' are read afterwards.
                Dim Tree1 As DataTable = OBJ.GetDataTable("SELECT TreeID, TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & SilaTreeID_Erad)
                If Not IsNothing(Tree1) AndAlso Tree1.Rows.Count = 0 Then
                    XtraMessageBox.Show("لم يتم حفظ السجل" & vbNewLine & "خطـأ في جلـب بيانات الحساب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' Tree2 is the settlement's own account. Its TreeName goes into the surplus and
                ' deficit notes, and its TreeID takes one side of the difference pair.
                Dim Tree2 As DataTable = OBJ.GetDataTable("SELECT TreeID, TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & TreeID_QaidTaswya)
                If IsNothing(Tree2) OrElse Tree2.Rows.Count = 0 Then
                    XtraMessageBox.Show("لم يتم حفظ السجل" & vbNewLine & "خطـأ في جلـب بيانات الحساب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim MasrofNisba As Double = 0
                Dim CurrmaAfterQaidTaswya As Double = 0
                Dim CurrmaForUser As Decimal = AmountWithoutCurr

                ' Only card settlements carry a fee percentage. A stored "%" sign is stripped
                ' before conversion, so "2.5%" becomes 2.5.
                If BarQaidTaswya_Type = "QaidTaswyaCard" Then MasrofNisba = OBJ.ToDec(ProgDr("CardMasrofNisba").ToString.Replace("%", ""), Nothing)

                Dim ZedNote As Object = "زيادة في إيراد " & Tree2.Rows(0)("TreeName") & " يوم " & DocumentDate.EditValue
                Dim IjzNote As Object = "عجز في إيراد " & Tree2.Rows(0)("TreeName") & " يوم " & DocumentDate.EditValue
                ' In date mode both notes use GetQaidTaswyaRetroNote instead of the document date.
                If IsQaidTaswyaDateMode() Then
                    ZedNote = "زيادة في إيراد " & Tree2.Rows(0)("TreeName") & " - " & GetQaidTaswyaRetroNote()
                    IjzNote = "عجز في إيراد " & Tree2.Rows(0)("TreeName") & " - " & GetQaidTaswyaRetroNote()
                End If

                ' The fee is split off only when both a percentage and a fee account exist.
                ' Example: Currda 1000 at 2% gives a fee of 20 on TreeID_CardMasrof and 980 on
                ' TreeID_Erad, so the two rows still add up to Currda.
                If MasrofNisba <> 0 AndAlso OBJ.ToDec(TreeDr("TreeID_CardMasrof"), Nothing) <> 0 Then
                    CurrmaAfterQaidTaswya = OBJ.ToDec((OBJ.ToDec(MasrofNisba, Nothing) / 100) * OBJ.ToDec(AmountWithoutCurr, Nothing), "n3")
                    CurrmaForUser = AmountWithoutCurr - CurrmaAfterQaidTaswya
                End If

                ' Each AddFieldRow result is appended to ERR. In every row here ma is Currma times
                ' the rate, so at a rate of 3.75 a Currma of 100 is stored with ma 375.
                ERR = OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                    {"QaidID", QaidID.Text},
                                    {"DocumentType", DocumentType_Sheet},
                                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                    {"TreeID", OBJ.ToDec(SilaTreeID_Erad, Nothing)},
                                    {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                    {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                    {"Currma", CurrmaForUser},
                                    {"Currda", 0},
                                    {"ma", CurrmaForUser * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                    {"da", 0},
                                    {"DocumentWait", 1},
                                    {"Note", Note1},
                                    {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                    {"Del", OBJ.ToDec(Del.Text, Nothing)}
                                },
                                SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))

                ' The fee row is written only when a fee was computed, which keeps a zero-amount
                ' line out of the voucher.
                If CurrmaAfterQaidTaswya <> 0 Then
                    ERR &= vbNewLine & OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                {"QaidID", QaidID.Text},
                                {"DocumentType", DocumentType_Sheet},
                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                {"TreeID", OBJ.ToDec(TreeDr("TreeID_CardMasrof"), Nothing)},
                                {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                {"Currma", CurrmaAfterQaidTaswya},
                                {"Currda", 0},
                                {"ma", CurrmaAfterQaidTaswya * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                {"da", 0},
                                {"DocumentWait", 1},
                                {"Note", Note1},
                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                {"Del", OBJ.ToDec(Del.Text, Nothing)}
                            },
                            SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))
                End If

                ' Surplus: the counted amount plus the remainder exceeds the user's balance. The
                ' settlement account takes the ma side and TreeDr("TreeID_AjezFaied") takes the da
                ' side, both for AmountAfterSarf. The deficit branch swaps the two accounts, and
                ' equal amounts write no difference rows.
                If AmountWithCurr > OBJ.ToDec(UserKhazenaMelsavel.Text, Nothing) Then 'الحالة الأولى
                    ERR &= vbNewLine & OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                        {"TreeID", OBJ.ToDec(Tree2.Rows(0)("TreeID"), Nothing)},
                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                        {"Currma", AmountAfterSarf},
                        {"Currda", 0},
                        {"ma", AmountAfterSarf * OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"da", 0},
                        {"DocumentWait", 1},
                        {"Note", ZedNote},
                        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    },
                            SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))

                    ' This row's da equals the ma of the row above, which keeps the surplus pair
                    ' balanced in both the currency and local columns.
                    ERR &= vbNewLine & OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                        {"TreeID", OBJ.ToDec(TreeDr("TreeID_AjezFaied"), Nothing)},
                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                        {"Currma", 0},
                        {"Currda", AmountAfterSarf},
                        {"ma", 0},
                        {"da", AmountAfterSarf * OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"DocumentWait", 1},
                        {"Note", ZedNote},
                        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    },
                            SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))

                ElseIf AmountWithCurr < OBJ.ToDec(UserKhazenaMelsavel.Text, Nothing) Then  'الحالة الثانية
                    ' Deficit pair, the mirror of the surplus pair, with IjzNote on both rows.
                    ERR &= vbNewLine & OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                        {"TreeID", OBJ.ToDec(TreeDr("TreeID_AjezFaied"), Nothing)},
                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                        {"Currma", AmountAfterSarf},
                        {"Currda", 0},
                        {"ma", AmountAfterSarf * OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"da", 0},
                        {"DocumentWait", 1},
                        {"Note", IjzNote},
                        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    },
                            SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))

                    ERR &= vbNewLine & OBJ.AddFieldRow("TblQaid",
                                SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                        {"TreeID", OBJ.ToDec(Tree2.Rows(0)("TreeID"), Nothing)},
                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                        {"Currma", 0},
                        {"Currda", AmountAfterSarf},
                        {"ma", 0},
                        {"da", AmountAfterSarf * OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"DocumentWait", 1},
                        {"Note", IjzNote},
                        {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                    },
                            SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text)))

                End If

                ' Each appended part starts with vbNewLine and Trim removes it, so ERR counts as a
                ' failure only when some AddFieldRow returned text. Rows already added are not
                ' removed here, and the message asks the user to reopen the document and check it.
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.BtnAddQaidRow_Click", Me, ERR, "")
                    Exit Sub
                End If

                ' The grid is reloaded for the line ID before the history entry and the follow-up
                ' handlers run.
                FillGrid(CInt(OBJ.ToDec(Me.IDNumber.Text, Nothing)), False)

                Dim MohasabNote As String = "إنشاء قيد تسوية حسـاب [ " & QaidNote.Text.Trim & " ] " & " رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) & " ] " & " عند الساعة:  " & DateAndTime.Now & "  "
                ' The history entry records the voucher note, the sequence number and the current
                ' time under the settlement's document type.
                SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)), "إنشاء قيد", MohasabNote)

                BtnClearQaidRow_Click(Nothing, Nothing)
                ' BtnQaidDon_Click runs in code right after the settlement rows are in, and the
                ' flow then continues to the shared clear below.
                BtnQaidDon_Click(Nothing, Nothing)
            End If

        End If

        ' Every path that reaches this point clears the line editors and marks the form dirty. The
        ' settlement path clears a second time after BtnQaidDon_Click.
        BtnClearQaidRow_Click(Nothing, Nothing)
        is_Dirty = True

    End Sub

#End Region


End Class
