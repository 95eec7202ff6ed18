' Builds a closing entry: each nonzero balance of the accounts of the filtered type is posted as a
' line in TblQaid under the current QaidID. One offsetting line then goes to the account named by
' that same string, so the ma and da columns of the entry balance. Each line carries the currency
' amount and its system-currency value. Failures returned by AddFieldRow are collected in ERR and
' shown once at the end.
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub QaidLastArbah()

        Dim SQL As String = "SELECT a.TreeID, a.TreeType, b.CurrID, b.TreeCostID, b.TreeCurrMelsavel, b.AvgCurrSarf FROM TblTree a JOIN TblTreeMelsavel b ON a.TreeID=b.TreeID " &
            "WHERE TreeCurrMelsavel<>0 AND a.TreeType=N'أرباح وخسائر' ORDER BY b.TreeCurrMelsavel "
        Dim DT As DataTable = OBJ.GetDataTable(SQL)
        ' A missing table and an empty result are treated the same, and nothing is posted.
        If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
            XtraMessageBox.Show("لا يوجد أرصدة لجلبهـا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim CurrID As Long = 0
        Dim TreeCostID As Long = 0
        Dim TreeID As Long = 0
        Dim ma As Decimal = 0
        Dim da As Decimal = 0
        ' Sarf is 1 for the system currency and the row's average rate otherwise; the closing line
        ' is posted in the system currency with a rate of 1.
        Dim Sarf As Decimal = 1

        ' Sorting the view ascending keeps the largest balance as the last row, whatever order the
        ' query returned.
        DT.DefaultView.Sort = "TreeCurrMelsavel ASC"
        DT = DT.DefaultView.ToTable()
        For I As Integer = 0 To DT.Rows.Count - 1
            TreeID = OBJ.ToDec(DT.Rows(I)("TreeID"))
            CurrID = OBJ.ToDec(DT.Rows(I)("CurrID"))
            TreeCostID = OBJ.ToDec(DT.Rows(I)("TreeCostID"))
            Sarf = If(CurrID = CLng(SysCurrID), 1, OBJ.ToDec(DT.Rows(I)("AvgCurrSarf")))
            ' The sign picks the column: a balance of -250 goes to ma as 250, and +250 goes to da
            ' as 250. Zero rows are skipped, so no empty lines are written.
            If OBJ.ToDec(DT.Rows(I)("TreeCurrMelsavel")) < 0 Then
                ma = Math.Abs(OBJ.ToDec(DT.Rows(I)("TreeCurrMelsavel")))
                da = 0
            ElseIf OBJ.ToDec(DT.Rows(I)("TreeCurrMelsavel")) > 0 Then
                ma = 0
                da = Math.Abs(OBJ.ToDec(DT.Rows(I)("TreeCurrMelsavel")))
            Else
                Continue For
            End If

            ' Currma and Currda keep the currency amount, while ma and da hold the converted
            ' amount; for example, 250 at a rate of 3.5 gives 875.
            Dim VAL As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                        {"TreeID", TreeID},
                        {"TreeCostID", OBJ.ToDec(TreeCostID)},
                        {"Currma", ma},
                        {"Currda", da},
                        {"ma", ma * OBJ.ToDec(Sarf)},
                        {"da", da * OBJ.ToDec(Sarf)},
                        {"DocumentWait", 1},
                        {"Note", QaidNote.Text},
                        {"CurrID", OBJ.ToDec(CurrID)},
                        {"CurrSarf", OBJ.ToDec(Sarf)},
                        {"Del", OBJ.ToDec(Del.Text)}
                        }
            ' Failures do not stop the loop; each result is appended to ERR and posting continues.
            ERR = ERR & vbCrLf & OBJ.AddFieldRow("TblQaid", VAL)
        Next

        ' The sum covers every TblQaid row with this QaidID and DocumentType, including rows that
        ' existed before this call. For example, ma 100 and da 30 give 70.
        SQL = "SELECT SUM(Ma-Da) AS AlfarqAlmaly FROM TblQaid WHERE QaidID=" & Val(QaidID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
        Dim AlfarqAlmaly As Object = OBJ.ToDec(OBJ.GetValue(SQL, "AlfarqAlmaly"))
        Sarf = 1
        CurrID = SysCurrID
        ' A positive difference goes to da and a negative one to ma, so 70 becomes da 70 and both
        ' columns total 100.
        If AlfarqAlmaly < 0 Then
            ma = Math.Abs(AlfarqAlmaly)
            da = "0.000"
        ElseIf AlfarqAlmaly > 0 Then
            da = Math.Abs(AlfarqAlmaly)
            ma = "0.000"
        End If

        TreeID = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'أرباح وخسائر'", "TreeID"))
        ' TreeCostID still holds the last row of the loop. With the ascending sort, that is the
        ' account with the largest balance.
        Dim VAL1 As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TreeID},
                    {"TreeCostID", OBJ.ToDec(TreeCostID)},
                    {"Currma", ma},
                    {"Currda", da},
                    {"ma", ma * OBJ.ToDec(Sarf)},
                    {"da", da * OBJ.ToDec(Sarf)},
                    {"DocumentWait", 1},
                    {"Note", QaidNote.Text},
                    {"CurrID", OBJ.ToDec(CurrID)},
                    {"CurrSarf", OBJ.ToDec(Sarf)},
                    {"Del", OBJ.ToDec(Del.Text)}
                    }

        ' With a zero difference the entry already balances, and ma and da still hold the last
        ' loop values, so nothing is posted.
        If AlfarqAlmaly <> 0 Then
            ERR = ERR & vbCrLf & OBJ.AddFieldRow("TblQaid", VAL1)
        End If

        ' ERR is not cleared here, so text left in it earlier also triggers the failure dialog.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                New InvalidOperationException(ERR),
                "FrmQaidMaly.QaidLastArbah", Me, ERR, "")
        End If
    End Sub


End Class
