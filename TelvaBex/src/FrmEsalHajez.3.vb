' Writes the journal entry behind a booking receipt. SaveTblQaid turns the receipt on the form
' into a header row in TblQaidNo and posting lines in TblQaid, then links the header back to
' TblEsal. An existing header is updated in place. Otherwise any earlier entry for the same
' document is deleted and a new header is inserted. Posting lines are built only for form type 21,
' each tagged with the project, branch and project-item fragment, and the header's project and
' branch tags are synced afterwards. Account balances are refreshed last, both for the accounts
' the old lines used and for those on the new lines.
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Serializing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraScheduler.Utils
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Core

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads EsalID and updates TblEsal by it, so the receipt row must already exist. Every failure
    ''' shows a message and leaves early, with no undo in this method of rows already written, so
    ''' later steps such as tag sync and the balance refresh are skipped.
    ''' </summary>
    Sub SaveTblQaid()
        ' The header's DocumentID mirrors the receipt number. The delete before a fresh insert
        ' finds earlier entries by this number together with DocumentType_Sheet.
        DocumentID.Text = OBJ.ToDec(EsalID.Text)
        QaidNote.Text = LblTitel.Text & " رقم: " & EsalID.Text
        ' A header keeps its original saver; only a SaveUser that reads as 0 is filled with the
        ' current User.
        If OBJ.ToDec(SaveUser.Text) = 0 Then SaveUser.Text = User
        Del.Text = 0 : DocumentWait.Text = 0

        ' Any optional value that OBJ.ToDec reads as 0 is rewritten as a literal 0, so the header
        ' row gets a number rather than empty text.
        If OBJ.ToDec(WelvezoReturnQaidID.Text) = 0 Then WelvezoReturnQaidID.Text = 0
        If OBJ.ToDec(EsalSarfWelvezoDriver.Text) = 0 Then EsalSarfWelvezoDriver.Text = 0
        If OBJ.ToDec(EsalSarfTypeWelvezoDriver.Text) = 0 Then EsalSarfTypeWelvezoDriver.Text = 0
        If OBJ.ToDec(EsalAlQema.Text) = 0 Then EsalAlQema.Text = 0
        If OBJ.ToDec(EsalAlkhasm.Text) = 0 Then EsalAlkhasm.Text = 0
        ' This follows the same rule as the driver dues line at 171, except that it does not check
        ' WelvezoHajezType.
        If WelvezoAlsefa.SelectedIndex = 1 And OBJ.ToDec(TreeID_da.Text) <> 0 Then
            TreeID_DriverNisba.Text = OBJ.ToDec(TreeID_da.Text)
        Else
            TreeID_DriverNisba.Text = OBJ.ToDec(Sheet_TreeID_DriverNisba)
        End If
        ' These Temp values are form-level state, copied into header fields just before the header
        ' row is written from the form.
        FatoraID.Text = OBJ.ToDec(TempFatoraID)
        FatoraType.Text = OBJ.ToDec(TempFatoraType)
        FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
        ItemID.Text = OBJ.ToDec(TempItemID)

        ' Read before anything is deleted or replaced. These are the accounts the previous lines
        ' posted to, and their balances are recalculated at the end even if the new lines no
        ' longer use them. With QaidID 0 this selects lines whose QaidID is 0.
        Dim dt As DataTable = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text))
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            ' A QaidID on the form with no header row behind it leaves only stray lines. These are
            ' deleted and QaidID is reset to 0 so the insert branch below builds a new header.
            If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text)) Then
                ' Existing header: its row is rewritten from the form and QaidID is kept, so the
                ' lines are rewritten under the same ID.
                ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), Me)
                If ERR.Trim() <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                OBJ.SqlCommand("DELETE FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & "")
                OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & "")
                QaidID.Text = 0
            End If
        End If

        If OBJ.ToDec(QaidID.Text) = 0 Then


            ' Before a new header is inserted, any entry left for this receipt, and any with
            ' DocumentID 0, is removed so the receipt does not end up with a second entry.
            OBJ.SqlCommand("DELETE FROM TblQaid WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0")
            OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE (DocumentID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ") OR DocumentID=0")


            ERR = OBJ.AddNewRowByTableName("TblQaidNo", Me)
            ' The new QaidID is taken as the highest one with this header's SaveUser. This assumes the
            ' same user saves no other header between the insert and this read.
            QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & OBJ.ToDec(SaveUser.Text))
            ' A zero QaidID after the insert also counts as failure, since the lines would have no
            ' header to belong to.
            If ERR <> "" OrElse OBJ.ToDec(QaidID.Text) = 0 Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
                Exit Sub
            Else
                ' Links the receipt to its entry. QaidID.Text is numeric here because it came from
                ' GetMaxID.
                ERR = OBJ.SqlCommand("UPDATE TblEsal SET QaidID=" & QaidID.Text & " WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & "")
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

        End If
        Dim TotalCurr As Decimal = 0
        TotalCurr = OBJ.ToDec(EsalAlQema.Text)

        ' CurrKhasm holds a boxed Decimal. When it is nonzero it adds a pair of lines: the amount
        ' in ma on the account in TreeDr("TreeID_AlKhasmAlMasmoh") and the same amount in da on
        ' TreeID_da. Example: a discount of 50 gives ma 50 on one and da 50 on the other.
        Dim CurrKhasm As Object = OBJ.ToDec(EsalAlkhasm.Text)
        ' Every line dictionary is passed through WithNumericDimensionFields with this same
        ' fragment, so all lines of the entry carry the same project, branch and project-item
        ' values.
        Dim QaidFrag As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

        ' Only form type 21 gets posting lines. For any other value the header is saved and tagged
        ' but gets no lines from this method.
        If FormType_Number = 21 Then
            ' Main line: the full receipt value in both ma and Currma, in SysCurrID at rate 1, so
            ' the Curr columns equal the base columns on every line written here. Example:
            ' EsalAlQema 1000 gives Currma 1000 and ma 1000.
            Dim dta As New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text)},
                {"TreeID", TreeID_ma.Text},
                {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                {"Currma", TotalCurr},
                {"Currda", 0},
                {"ma", TotalCurr},
                {"da", 0},
                {"DocumentWait", 0},
                {"Note", EsalNote.Text.Trim},
                {"CurrID", OBJ.ToDec(SysCurrID)},
                {"CurrSarf", OBJ.ToDec(1)},
                {"Del", OBJ.ToDec(Del.Text)}
            }

            ' The only line written with ReplaceFieldRow and a QaidID condition; all other lines
            ' are added after it with AddFieldRow.
            ERR = OBJ.ReplaceFieldRow("TblQaid", "QaidID=" & QaidID.Text & "",
            SilaDataAccess.WithNumericDimensionFields(dta, QaidFrag))

            If CurrKhasm <> 0 Then
                Dim dta1 As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeDr("TreeID_AlKhasmAlMasmoh")},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                    {"Currma", CurrKhasm},
                    {"Currda", 0},
                    {"ma", CurrKhasm},
                    {"da", 0},
                    {"DocumentWait", 0},
                    {"Note", "خصم من [ " & LblTitel.Text & " ] رقم: " & EsalID.Text},
                    {"CurrID", OBJ.ToDec(SysCurrID)},
                    {"CurrSarf", OBJ.ToDec(1)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }

                ' ERR is appended to, not replaced, so this check also catches a failure of the
                ' main line above.
                ERR &= OBJ.AddFieldRow("TblQaid",
                SilaDataAccess.WithNumericDimensionFields(dta1, QaidFrag))

                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If


            ' The NaqabaQema and BaladyQema lines are added on the da side whatever their amounts,
            ' including 0. Their errors are only checked together after the driver and discount
            ' lines.
            Dim dtaNaq As New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text)},
                {"TreeID", Sheet_TreeID_NaqabaNisba},
                {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                {"Currma", 0},
                {"Currda", OBJ.ToDec(NaqabaQema.Text)},
                {"ma", 0},
                {"da", OBJ.ToDec(NaqabaQema.Text)},
                {"DocumentWait", 0},
                {"Note", "عوائد النقابة في إيصال حجز رقم: " & DocumentNo.Text.Trim()},
                {"CurrID", OBJ.ToDec(SysCurrID)},
                {"CurrSarf", OBJ.ToDec(1)},
                {"Del", OBJ.ToDec(Del.Text)}
            }

            ERR &= OBJ.AddFieldRow("TblQaid",
            SilaDataAccess.WithNumericDimensionFields(dtaNaq, QaidFrag))

            Dim dtaBal As New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text)},
                {"TreeID", Sheet_TreeID_BaladyNisba},
                {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                {"Currma", 0},
                {"Currda", OBJ.ToDec(BaladyQema.Text)},
                {"ma", 0},
                {"da", OBJ.ToDec(BaladyQema.Text)},
                {"DocumentWait", 0},
                {"Note", "عوائد البلدي في إيصال حجز رقم: " & DocumentNo.Text.Trim()},
                {"CurrID", OBJ.ToDec(SysCurrID)},
                {"CurrSarf", OBJ.ToDec(1)},
                {"Del", OBJ.ToDec(Del.Text)}
            }

            ERR &= OBJ.AddFieldRow("TblQaid",
            SilaDataAccess.WithNumericDimensionFields(dtaBal, QaidFrag))


            ' A driver line is written only when ChDriverCost is on. It goes to TreeID_da when
            ' WelvezoHajezType and WelvezoAlsefa are both at index 1 and TreeID_da is set,
            ' otherwise to Sheet_TreeID_DriverNisba. Example: with Alsefa at 1, HajezType at 0 and
            ' TreeID_da set, DriverQema posts to Sheet_TreeID_DriverNisba, while the header's
            ' TreeID_DriverNisba was set from TreeID_da.
            If ChDriverCost.IsOn Then
                If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1 And OBJ.ToDec(TreeID_da.Text) <> 0 Then

                    Dim dtaDrv As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", OBJ.ToDec(TreeID_da.Text)},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", 0},
                        {"Currda", OBJ.ToDec(DriverQema.Text)},
                        {"ma", 0},
                        {"da", OBJ.ToDec(DriverQema.Text)},
                        {"DocumentWait", 0},
                        {"Note", "مستحقات السائق في إيصال حجز رقم: " & DocumentNo.Text.Trim()},
                        {"CurrID", OBJ.ToDec(SysCurrID)},
                        {"CurrSarf", OBJ.ToDec(1)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }

                    ERR &= OBJ.AddFieldRow("TblQaid",
                    SilaDataAccess.WithNumericDimensionFields(dtaDrv, QaidFrag))

                Else
                    Dim dtaDrv1 As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(EsalID.Text)},
                        {"TreeID", Sheet_TreeID_DriverNisba},
                        {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                        {"Currma", 0},
                        {"Currda", OBJ.ToDec(DriverQema.Text)},
                        {"ma", 0},
                        {"da", OBJ.ToDec(DriverQema.Text)},
                        {"DocumentWait", 0},
                        {"Note", "مستحقات السائق في إيصال حجز رقم: " & DocumentNo.Text.Trim()},
                        {"CurrID", OBJ.ToDec(SysCurrID)},
                        {"CurrSarf", OBJ.ToDec(1)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }

                    ERR &= OBJ.AddFieldRow("TblQaid",
                    SilaDataAccess.WithNumericDimensionFields(dtaDrv1, QaidFrag))
                End If
            End If

            ' Second half of the discount pair, on TreeID_da taken from the text box as it stands.
            If CurrKhasm <> 0 Then
                Dim dta2 As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(EsalID.Text)},
                    {"TreeID", TreeID_da.Text},
                    {"TreeCostID", OBJ.ToDec(TreeCostID_ma.Text)},
                    {"Currma", 0},
                    {"Currda", CurrKhasm},
                    {"ma", 0},
                    {"da", CurrKhasm},
                    {"DocumentWait", 0},
                    {"Note", "خصم من [ " & LblTitel.Text & " ] رقم: " & EsalID.Text},
                    {"CurrID", OBJ.ToDec(SysCurrID)},
                    {"CurrSarf", OBJ.ToDec(1)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }

                ERR &= OBJ.AddFieldRow("TblQaid",
                SilaDataAccess.WithNumericDimensionFields(dta2, QaidFrag))

                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        End If

        ' Catches failures of the NaqabaQema, BaladyQema and driver lines, which have no check of
        ' their own.
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Tags are synced on the header only after all lines are in place. A failure here stops
        ' the method before any balance is refreshed.
        ERR = SilaDimensionTags.SyncQaidNoProject(QaidID.Text, ProjectID.Text, ProjectItemID.Text)
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
            Exit Sub
        End If
        ERR = SilaDimensionTags.SyncQaidBranch(QaidID.Text, 0, 0, BranchID.Text)
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & Microsoft.VisualBasic.vbCrLf & ERR.Trim(), "FrmEsalHajez.SaveTblQaid", Me, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim ChkZero As Integer = 0
        ' dt is the earlier read of the old lines' accounts. Without it the old balances cannot be
        ' refreshed, so the method stops here with the entry already written.
        If IsNothing(dt) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Each account from the old lines is recalculated. A zero TreeID is still passed on but
        ' sets ChkZero.
        For i As Integer = 0 To dt.Rows.Count - 1
            If dt.Rows(i)("TreeID") = 0 Then
                ChkZero = 1
            End If
            SetTreeMelsavel(CLng(dt.Rows(i)("TreeID")))
        Next
        ' The warning about a zero account is shown only when User is nonzero.
        If OBJ.ToDec(User) <> 0 Then
            If IsNothing(dt) OrElse ChkZero = 1 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End If
        ' The accounts on the new lines are then recalculated by QaidID, so both accounts dropped
        ' from the entry and accounts added to it get fresh balances.
        SetTreeMelsavelByQaid(CLng(OBJ.ToDec(QaidID.Text)))
        ' Reached only when every step above succeeded; any early exit leaves the button as it
        ' was.
        Me.BtnWaithigEsalMesg.Visible = False
    End Sub

End Class
