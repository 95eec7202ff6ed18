' Posts the journal entries for one surgical operation sheet into TblQaid, then refreshes the
' balances of the accounts those entries touch. save_qaid takes the operation amount, company,
' clinic and patient from the form, and the participating doctors from GridView1. It first records
' the accounts of the entries already stored for this document, then deletes those entries and
' writes a fresh set. The first grid row also writes the operation-level lines: the main line, the
' company line and a clinic balancing line. Each processed row then adds its doctor's line, and
' afterwards SetTreeMelsavel runs once per distinct account, for both the old and the new entries.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json

Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The entries balance "ma" against "da". With alqema 200, a 20% company share and doctors
    ''' totalling 150, the main line gets ma 160, the company line ma 40, the doctors da 150 and the
    ''' clinic da 50, so both sides total 200. Nothing here wraps the commands in one transaction,
    ''' so an early exit or an exception leaves in place whatever was already deleted or written.
    ''' </summary>
    Public Sub save_qaid()
        Try
            ' Matches this document's entries by document type and operation number, plus any row
            ' already carrying this QaidID. The same filter serves both the snapshot and the
            ' delete.
            Dim str As Object = "((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(AmalyaNo.Text) & ") " _
                & "OR QaidID=" & OBJ.ToDec(QaidID.Text) & ") "
            ' Taken before the delete so that accounts whose entries are removed can still have
            ' their balances refreshed after the loop.
            Dim dt As DataTable = OBJ.GetDataTable("SELECT TreeID, TreeCostID FROM TblQaid WHERE " & str)
            ' Clinic account, used only for the balancing line when the doctors' shares differ
            ' from the operation amount. Like the other lookups, it ignores records with Del=1.
            Dim mytreeid = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text), "TreeID"))
            ' With an empty grid the loop body never runs, so no delete, Almadfo update or new
            ' entry happens and only the checks after the loop run.
            For row As Integer = 0 To GridView1.RowCount - 1

                Dim docdoctorID = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblDoctor WHERE ISNULL(Del,0)<>1 AND DocNo=" & OBJ.ToDec(GridView1.GetRowCellDisplayText(row, colDocNo)), "TreeID"))
                ' Company account for the company line; it depends only on ComNo, so every row
                ' gets the same value.
                Dim my_comid = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblCompany WHERE ISNULL(Del,0)<>1 AND ComNo=" & OBJ.ToDec(ComNo.Text), "TreeID"))


                ' Reset per row so that the check at the end of the loop reports only the failures
                ' from this row's writes.
                ERR = ""
                ' Operation-level work happens once, on the first grid row; later rows only add
                ' their doctor's line.
                If row = 0 Then
                    ' almadfo is the company's share. It stays 0 unless a company and a priced
                    ' exam both apply, in which case the main line carries the whole amount.
                    Dim almadfo As Object = OBJ.ToDec(0, "n3")
                    If OBJ.ToDec(ComNo.Text) <> 0 Then

                        ' The item decides whether a price list applies: a non-zero ExamNo means
                        ' the company share comes from TblPriceExam.
                        Dim MyItem As DataTable = OBJ.GetDataTable("SELECT ExamNo, ItemName, ItemSar FROM TblItem WHERE ItemID=" & OBJ.ToDec(ItemID.Text))
                        Dim ExamNo As Integer = 0
                        Dim ydek As String = ""
                        Dim EiadaTypeNo_ As Object = OBJ.ToDec(EiadaTypeNo.Text)
                        Dim EiadaNo_ As Object = OBJ.ToDec(EiadaNo.Text)
                        Dim docNO As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(row, colDocNo))
                        If MyItem.Rows.Count > 0 Then
                            ' A null ExamNo is treated as 0, meaning no price-list lookup.
                            If IsDBNull(MyItem.Rows(0)("ExamNo")) = True Then MyItem.Rows(0)("ExamNo") = 0
                            ExamNo = OBJ.ToDec(MyItem.Rows(0)("ExamNo"))

                            ydek = OBJ.ToDec(MyItem.Rows(0)("ItemSar"))
                            If ExamNo <> 0 Then
                                Dim PriceExamNo = OBJ.ToDec(OBJ.GetValue("SELECT PriceExamNo FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(SickNo.Text), "PriceExamNo"))
                                ' Both exits below happen before any update or delete, so the
                                ' stored entries stay as they were.
                                If PriceExamNo = 0 Then
                                    XtraMessageBox.Show("عـذراً... لا تـوجد قائمة سعرية لهذه الـحالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
                                End If

                                ' Only confirms that the exam is priced for this clinic on the
                                ' patient's price list; the value is replaced by the operation
                                ' amount right after.
                                ydek = OBJ.GetValue("SELECT ItemSar FROM TblPriceExam WHERE ISNULL(Del,0)<>1 AND PriceExamNo=" & OBJ.ToDec(PriceExamNo) & _
                                                    " AND EiadaNo=" & EiadaNo_ & " AND ExamNo=" & ExamNo, "ItemSar")
                                If ydek.Trim = "" Then
                                    XtraMessageBox.Show("عـذراً... هـذه الـخـدمـة غـيـر مـدعـومـة لـشـركـة التـأمـيـن الـمحـددة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
                                End If

                                ydek = OBJ.ToDec(alqema.Text)
                                ' The percentage is stored as text such as "20%", and only the
                                ' part before the sign is kept.
                                Dim CallNisba As String = OBJ.GetValue("SELECT ComNisba FROM TblPriceExam WHERE ISNULL(Del,0)<>1 AND PriceExamNo=" & OBJ.ToDec(PriceExamNo) & _
                                                    " AND EiadaNo=" & EiadaNo_ & " AND ExamNo=" & ExamNo, "ComNisba").ToString.Split("%")(0)
                                Dim DocNisba As String = OBJ.GetValue("SELECT CallNisba FROM TblDoctor WHERE ISNULL(Del,0)<>1 AND DocNo=" & docNO & " ", "CallNisba").ToString.Split("%")(0)

                                ' Net amount after the company percentage: alqema 200 with
                                ' ComNisba 20 gives 200 - 40 = 160, which is written to Almadfo.
                                Dim nasbaShareTotal As String = Format(ydek - (OBJ.ToDec(ydek) * (OBJ.ToDec(CallNisba) / 100)), "n3")

                                ' Company share is the amount minus the net, 40 in that example.
                                almadfo = OBJ.ToDec((alqema.Text - nasbaShareTotal))

                                'updete alamalia 
                                OBJ.SqlCommand("UPDATE TblAlamalyat SET Almadfo=" & OBJ.ToDec(nasbaShareTotal) & " WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text), False)

                            Else
                                ' Without a priced exam, a matching item or a company, Almadfo
                                ' gets the full amount and almadfo stays 0.
                                OBJ.SqlCommand("UPDATE TblAlamalyat SET Almadfo=" & OBJ.ToDec(alqema.Text) & " WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text), False)
                            End If
                        Else
                            OBJ.SqlCommand("UPDATE TblAlamalyat SET Almadfo=" & OBJ.ToDec(alqema.Text) & " WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text), False)
                        End If
                    Else

                        OBJ.SqlCommand("UPDATE TblAlamalyat SET Almadfo=" & OBJ.ToDec(alqema.Text) & " WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text), False)
                    End If


                    'insert or updat qaid
                    Dim SQL As Object = "DELETE From TblQaid Where " & str
                    ' Removes the document's previous entries so that a re-save replaces them
                    ' instead of doubling them.
                    OBJ.SqlCommand(SQL, False)
                    ' Main line on the account in TreeID, for the part not covered by the company:
                    ' 160 in the example, or the whole amount when almadfo is 0.
                    Dim MyCols As New Dictionary(Of String, Object) From {
                            {"QaidID", QaidID.Text},
                            {"DocumentType", DocumentType_Sheet},
                            {"DocumentID", OBJ.ToDec(AmalyaNo.Text)},
                            {"TreeID", OBJ.ToDec(TreeID.Text)},
                            {"TreeCostID", 0},
                            {"SickNo", OBJ.ToDec(SickNo.Text)},
                            {"EnterNo", OBJ.ToDec(EnterNo.Text)},
                            {"EiadaNo", OBJ.ToDec(EiadaNo.Text)},
                            {"DocNo", 0},
                            {"ma", OBJ.ToDec(alqema.Text - almadfo)},
                            {"da", 0},
                            {"Currma", OBJ.ToDec(alqema.Text - almadfo)},
                            {"Currda", 0},
                            {"CurrSarf", 1},
                            {"DocumentWait", 0},
                            {"Note", "عملية جراحية"},
                            {"CurrID", OBJ.ToDec(SysCurrID)},
                            {"Del", 0}
                        }
                    ' Error text returned by the helper is appended to ERR; a non-blank result
                    ' stops the save at the end of this row.
                    ERR &= " " & OBJ.ReplaceFieldRow("TblQaid", "QaidID", QaidID.Text, MyCols, False)

                    'jihat moatamna 
                    If OBJ.ToDec(ComNo.Text) <> 0 Then

                        ' Company line on the company account for almadfo. When a company is set
                        ' but no priced exam applied, this line is written with 0.
                        Dim bc As New Dictionary(Of String, Object) From {
                            {"QaidID", QaidID.Text},
                            {"DocumentType", DocumentType_Sheet},
                            {"DocumentID", OBJ.ToDec(AmalyaNo.Text)},
                            {"TreeID", my_comid},
                            {"TreeCostID", 0},
                            {"SickNo", OBJ.ToDec(SickNo.Text)},
                            {"EnterNo", OBJ.ToDec(EnterNo.Text)},
                            {"EiadaNo", OBJ.ToDec(EiadaNo.Text)},
                            {"DocNo", 0},
                            {"ma", OBJ.ToDec(almadfo)},
                            {"da", 0},
                            {"Currma", OBJ.ToDec(almadfo)},
                            {"Currda", 0},
                            {"CurrSarf", 1},
                            {"DocumentWait", 0},
                            {"Note", "عملية جراحية"},
                            {"CurrID", OBJ.ToDec(SysCurrID)},
                            {"Del", 0}
                        }
                        ERR &= " " & OBJ.AddFieldRow("TblQaid", bc)

                    End If

                    'tamam tasgil al qued al madini

                    'jihat aidrat 
                    Dim total_Doctor_alqema As Double = 0
                    ' MyDt holds the doctors' shares in DocAlqema. When it is Nothing or empty the
                    ' total stays 0, so the whole amount goes to the clinic line.
                    If IsNothing(MyDt) = False Then
                        If MyDt.Rows.Count <> 0 Then
                            total_Doctor_alqema = OBJ.ToDec(MyDt.AsEnumerable.Sum(Function(x) Convert.ToDecimal(x("DocAlqema"))), "n3")
                        End If
                    End If
                    ' No clinic line is written when the shares add up exactly to the operation
                    ' amount.
                    If OBJ.ToDec(alqema.Text) <> total_Doctor_alqema Then
                        Dim dif_q = OBJ.ToDec(total_Doctor_alqema - OBJ.ToDec(alqema.Text))
                        ' Shares below the amount, such as 150 against 200, give -50, which is
                        ' written as da 50 on the clinic account together with the first row's
                        ' DocNo.
                        If dif_q < 0 Then
                            Dim ab As New Dictionary(Of String, Object)
                            ab.Add("QaidID", QaidID.Text)
                            ab.Add("DocumentType", DocumentType_Sheet)
                            ab.Add("DocumentID", OBJ.ToDec(AmalyaNo.Text))
                            ab.Add("TreeID", mytreeid)
                            ab.Add("TreeCostID", 0)
                            ab.Add("SickNo", OBJ.ToDec(SickNo.Text))
                            ab.Add("EnterNo", OBJ.ToDec(EnterNo.Text))
                            ab.Add("EiadaNo", OBJ.ToDec(EiadaNo.Text))
                            ab.Add("DocNo", OBJ.ToDec(GridView1.GetRowCellDisplayText(row, colDocNo)))
                            ab.Add("ma", 0)
                            ab.Add("da", Math.Abs(dif_q))
                            ab.Add("Currma", 0)
                            ab.Add("Currda", Math.Abs(dif_q))
                            ab.Add("CurrSarf", 1)
                            ab.Add("DocumentWait", 0)
                            ab.Add("Note", "عملية جراحية")
                            ab.Add("CurrID", OBJ.ToDec(SysCurrID))
                            ab.Add("Del", 0)
                            ERR &= " " & OBJ.AddFieldRow("TblQaid", ab)

                        ElseIf dif_q > 0 Then
                            Dim ax As New Dictionary(Of String, Object)
                            ax.Add("QaidID", QaidID.Text)
                            ax.Add("DocumentType", DocumentType_Sheet)
                            ax.Add("DocumentID", OBJ.ToDec(AmalyaNo.Text))
                            ax.Add("TreeID", mytreeid)
                            ax.Add("TreeCostID", 0)
                            ax.Add("SickNo", OBJ.ToDec(SickNo.Text))
                            ax.Add("EnterNo", OBJ.ToDec(EnterNo.Text))
                            ax.Add("EiadaNo", OBJ.ToDec(EiadaNo.Text))
                            ax.Add("DocNo", OBJ.ToDec(GridView1.GetRowCellDisplayText(row, colDocNo)))
                            ax.Add("ma", Math.Abs(dif_q))
                            ax.Add("da", 0)
                            ax.Add("Currma", Math.Abs(dif_q))
                            ax.Add("Currda", 0)
                            ax.Add("CurrSarf", 1)
                            ax.Add("DocumentWait", 0)
                            ax.Add("Note", "عملية جراحية")
                            ax.Add("CurrID", OBJ.ToDec(SysCurrID))
                            ax.Add("Del", 0)
                            ERR &= " " & OBJ.AddFieldRow("TblQaid", ax)
                        End If

                    End If


                End If

                ' Each grid row credits its doctor's account with the amount shown in that row's
                ' G_doc_alqema cell.
                Dim add_doc_qaid As New Dictionary(Of String, Object) From {
                            {"QaidID", QaidID.Text},
                            {"DocumentType", DocumentType_Sheet},
                            {"DocumentID", OBJ.ToDec(AmalyaNo.Text)},
                            {"TreeID", docdoctorID},
                            {"TreeCostID", 0},
                            {"SickNo", OBJ.ToDec(SickNo.Text)},
                            {"EnterNo", OBJ.ToDec(EnterNo.Text)},
                            {"EiadaNo", OBJ.ToDec(EiadaNo.Text)},
                            {"DocNo", OBJ.ToDec(GridView1.GetRowCellDisplayText(row, colDocNo))},
                            {"ma", 0},
                            {"da", OBJ.ToDec(GridView1.GetRowCellDisplayText(row, G_doc_alqema))},
                            {"Currma", 0},
                            {"Currda", OBJ.ToDec(GridView1.GetRowCellDisplayText(row, G_doc_alqema))},
                            {"CurrSarf", 1},
                            {"DocumentWait", 0},
                            {"Note", "عملية جراحية"},
                            {"CurrID", OBJ.ToDec(SysCurrID)},
                            {"Del", 0}
                        }

                ERR &= " " & OBJ.AddFieldRow("TblQaid", add_doc_qaid)


                ' On any error the loop stops after this row, and the delete and the entries from
                ' earlier rows remain.
                If Trim(ERR) <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "خطأ في حفظ القيد المالي" & vbCrLf & ERR,
                        "FrmAlamalyat.save_qaid",
                        Me,
                        MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next

            Dim txt As String = "يـوجـد خـطـأ في مـلـف الـحـسـابـات, الرجاء الإتصال بمشرف النظام"

            ' Refreshes the accounts from the snapshot taken before the delete, each distinct
            ' TreeID once through the HashSet. A TreeID of 0 marks an entry without an account and
            ' raises the warning only after all accounts are refreshed.
            If dt.Rows.Count > 0 Then
                Dim TreeOK As Integer = 0
                Dim seenTrees1 As New HashSet(Of Long)()

                For i As Integer = 0 To dt.Rows.Count - 1
                    If dt.Rows(i)("TreeID") = 0 Then TreeOK = 1
                    If seenTrees1.Add(OBJ.ToDec(dt.Rows(i)("TreeID"))) Then
                        Call SetTreeMelsavel(" " & dt.Rows(i)("TreeID") & " ")
                    End If
                Next
                If TreeOK = 1 Then
                    XtraMessageBox.Show(txt, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

            ' Re-reads the entries now stored under this QaidID that are not marked deleted. If
            ' there are none the user is warned and no new balances are refreshed.
            Dim dt2 = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID= " & OBJ.ToDec(QaidID.Text) & " AND Del<>1 ")

            Dim txt2 As String = "خــطــأ فـي تـعـديـل رصـيد الـحسـاب"
            If dt2.Rows.Count = 0 Then XtraMessageBox.Show(txt2, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            Dim TreeOK1 As Integer = 0
            If dt2.Rows.Count = 0 Then XtraMessageBox.Show(txt2, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            Dim seenTrees As New HashSet(Of Long)()

            ' Same refresh for the new entries. This set is separate from the first one, so an
            ' account already refreshed from the snapshot is refreshed again.
            For i As Integer = 0 To dt2.Rows.Count - 1
                If dt2.Rows(i)("TreeID") = 0 Then TreeOK1 = 1
                If seenTrees.Add(OBJ.ToDec(dt2.Rows(i)("TreeID"))) Then
                    Call SetTreeMelsavel(" " & dt2.Rows(i)("TreeID") & " ")
                End If
            Next
            If TreeOK1 = 1 Then
                XtraMessageBox.Show(txt, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If


        Catch ex As Exception
            ' Any exception ends the save with a failure dialog; statements already executed are
            ' not undone here.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmAlamalyat.save_qaid", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

End Class
