' Validates a cash/card split of a hospital invoice's paid total and writes it to form fields,
' decides whether saving needs an open shift, finds the single debit collection account on an
' invoice's earlier ledger entry, and splits a posted cash collection debit line into cash and
' card lines. PrepareMappedHospitalSettlement and SplitHospitalCollectionDebit both read the
' HospitalSettlement card amount and card account fields held by the class.
' SplitHospitalCollectionDebit works only inside a transaction the caller supplies and returns an
' empty string on success or a message otherwise. It never commits or rolls back, so the caller
' owns the transaction's outcome.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function PrepareMappedHospitalSettlement() As Boolean
        ' Clearing the three fields first keeps them empty when no split is applied or validation
        ' fails, so a stale split is not carried forward.
        HospitalCashAmount.Text = ""
        HospitalCardAmount.Text = ""
        HospitalCardTreeID.Text = ""
        If Not HospitalSettlementApplied Then Return True
        ' ValidateSplit checks the split against the paid total parsed from total_almadfo, and an
        ' empty message means the split is accepted.
        Dim Msg As String = VelratoHospitalSettlement.ValidateSplit(HospitalSettlementCashAmount, HospitalSettlementCardAmount, HospitalSettlementCardTreeID, OBJ.ToDec(total_almadfo.Text))
        If Msg <> "" Then
            XtraMessageBox.Show("خطأ في تفصيلة السداد" & vbCrLf & Msg, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' False tells the caller to stop the save, and the fields are already cleared at this
            ' point.
            Return False
        End If
        HospitalCashAmount.Text = OBJ.ToDec(HospitalSettlementCashAmount, "n3")
        HospitalCardAmount.Text = OBJ.ToDec(HospitalSettlementCardAmount, "n3")
        ' The card account field stays empty when the account ID is zero or negative.
        If HospitalSettlementCardTreeID > 0 Then HospitalCardTreeID.Text = HospitalSettlementCardTreeID.ToString(CultureInfo.InvariantCulture)
        Return True
    End Function

    ' شرط الوردية المفتوحة عند الحفظ:
    ' - الطلب الطبي لا يحتاج وردية.
    ' - المراجعة والحجز المبدئي لا يحتاجان وردية.
    ' - أي فاتورة أخرى تتطلب وردية مفتوحة.
    Private Function HospitalInvoiceSaveRequiresShift() As Boolean
        ' Medical order mode is checked before the visit type, and the visit types are matched by
        ' exact text.
        If MedicalOrderMode Then Return False
        If visit_type.Text = "مراجعة" Then Return False
        If visit_type.Text = "حجز مبدئي" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' يحدد حساب التحصيل المدين الوحيد في القيد السابق للفاتورة (برقم الفاتورة
    ''' أو رقم القيد القديم)، مع استبعاد حسابات العيادات والأطباء والمستثمرين
    ''' ونسبة الطبيب والخصم المسموح. يعيد 0 مع رسالة في reviewError عند تعذر
    ''' القراءة أو وجود أكثر من حساب، ويعيد 0 دون رسالة إن لم يوجد حساب.
    ''' </summary>
    Private Function ResolveLegacyCardCollectionAccount(ByVal fatoraID As Decimal, ByVal oldQaidID As Decimal, ByRef reviewError As String) As Long
        reviewError = ""
        ' DISTINCT collapses several debit lines on the same account into one row, so the count
        ' check below counts distinct accounts rather than lines.
        Dim sql As String = "SELECT DISTINCT q.TreeID FROM TblQaid q WHERE ((q.DocumentType=" & DocumentType_Sheet & " AND q.DocumentID=" & OBJ.ToDec(fatoraID) & ")" &
                            " OR q.QaidID=" & OBJ.ToDec(oldQaidID) & ")" &
                            " AND q.ma>0 AND ISNULL(q.da,0)=0 AND ISNULL(q.Del,0)<>1 AND ISNULL(q.TreeID,0)<>0" &
                            " AND q.TreeID NOT IN (SELECT TreeID FROM TblEiada WHERE ISNULL(TreeID,0)<>0)" &
                            " AND q.TreeID NOT IN (SELECT TreeID FROM TblDoctor WHERE ISNULL(TreeID,0)<>0)" &
                            " AND q.TreeID NOT IN (SELECT MostatmerNum FROM TblEiada WHERE ISNULL(MostatmerNum,0)<>0)" &
                            " AND q.TreeID<>" & OBJ.ToDec(TreeDr("TreeID_HospitalDoctorNisba")) &
                            " AND q.TreeID<>" & OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMasmoh"))
        Dim dt As DataTable = OBJ.GetDataTable(sql)
        ' A Nothing result is treated as a read failure, which is kept separate from an empty
        ' table meaning no account was found.
        If IsNothing(dt) Then
            reviewError = "تعذر قراءة القيد السابق لتحديد حساب تحصيل البطاقة التاريخية" & vbCrLf &
                          "رقم الفاتورة: " & OBJ.ToDec(fatoraID) & vbCrLf &
                          "لم يتم تغيير أي بيانات؛ راجع اتصال قاعدة البيانات ثم أعد الحفظ"
            Return 0
        End If
        If dt.Rows.Count > 1 Then
            reviewError = "القيد السابق لفاتورة البطاقة التاريخية يحمل أكثر من حساب تحصيل مدين" & vbCrLf &
                          "رقم الفاتورة: " & OBJ.ToDec(fatoraID) & vbCrLf &
                          "لا يمكن إعادة ترحيل التحصيل دون مراجعة الحسابات أولاً؛ لم يتم تغيير أي بيانات"
            Return 0
        End If
        ' Exactly one row yields that account, converted through ToDec to the Long return value.
        If dt.Rows.Count = 1 Then Return OBJ.ToDec(dt.Rows(0)("TreeID"))
        Return 0 ' لا يوجد حساب تحصيل مدين في القيد السابق
    End Function

    Private Function SplitHospitalCollectionDebit(ByVal qaidID As Long, ByVal cashTreeID As Long, ByVal sharedTransaction As SqlTransaction) As String
        ' A non-positive entry ID means there is nothing to split, which counts as success.
        If qaidID <= 0 Then Return ""
        Dim cardAmt As Decimal = HospitalSettlementCardAmount
        Dim cardTree As Long = HospitalSettlementCardTreeID
        ' With no card amount or no card account the entry is left unchanged and the method
        ' reports success.
        If cardAmt <= 0D OrElse cardTree <= 0 Then Return ""
        ' Routing the card share into the cash account itself is rejected.
        If cardTree = cashTreeID Then Return "حساب البطاقة يطابق حساب الخزينة؛ لا يمكن توجيه التحويل"
        If sharedTransaction Is Nothing Then Return "معاملة القيد غير متاحة؛ لا يمكن توجيه سداد البطاقة"

        Dim Tr As SqlTransaction = sharedTransaction
        Try
            ' قراءة سطر التحصيل النقدي في القيد بقفل
            Dim qaidKey As Long = 0
            Dim qaidMa As Decimal = 0D
            Dim qaidCurrMa As Decimal = 0D
            Dim rowsFound As Long = 0
            ' UPDLOCK and HOLDLOCK keep the matched collection line locked until the transaction
            ' ends, so no other save can change it between this read and the update.
            Using xcmd As New SqlCommand("SELECT IDNumber, ma, Currma FROM TblQaid WITH (UPDLOCK, HOLDLOCK) WHERE QaidID=@qaid AND TreeID=@tree AND ma>0 AND ISNULL(Del,0)<>1", OBJ.SQLconn, Tr)
                xcmd.Parameters.AddWithValue("@qaid", qaidID)
                xcmd.Parameters.AddWithValue("@tree", cashTreeID)
                Using rd As SqlDataReader = xcmd.ExecuteReader()
                    While rd.Read
                        ' Every matching row is counted rather than only the first, so the check
                        ' below can reject an entry with several cash lines. The variables keep
                        ' the values of the last row read.
                        rowsFound += 1
                        qaidKey = OBJ.ToDec(rd("IDNumber"))
                        qaidMa = OBJ.ToDec(rd("ma"))
                        qaidCurrMa = OBJ.ToDec(rd("Currma"))
                    End While
                End Using
            End Using
            ' يُحدَّث سطر تحصيل واحد محدد فقط؛ وإلا تتوقف العملية ويُعالَج يدوياً.
            If rowsFound <> 1 OrElse qaidKey = 0 OrElse qaidMa <= 0D Then Return "سطر تحصيل القيد غير قابل للتحديد بشكل قاطع (عدد الأسطر=" & rowsFound.ToString(CultureInfo.InvariantCulture) & ")؛ لم يُنفّذ أي تغيير"
            If cardAmt > qaidMa Then Return "مبلغ البطاقة (" & OBJ.ToDec(cardAmt, "n3") & ") أكبر من سطر التحصيل (" & OBJ.ToDec(qaidMa, "n3") & ")؛ لم يُنفّذ أي تغيير"

            ' تخفيض سطر تحصيل القيد وإضافة سطر مستقل جديد لتحصيل البطاقة
            Dim leftMa As Decimal = Math.Round(qaidMa - cardAmt, 3, MidpointRounding.AwayFromZero)
            Dim rateMA_CA As Decimal = 1D
            ' The line's Currma-to-ma ratio is applied to both parts so each new amount keeps the
            ' original line's currency proportion.
            If qaidMa <> 0D Then rateMA_CA = qaidCurrMa / qaidMa
            Dim leftCurr As Decimal = Math.Round(leftMa * rateMA_CA, 3, MidpointRounding.AwayFromZero)
            Dim cardCurr As Decimal = Math.Round(cardAmt * rateMA_CA, 3, MidpointRounding.AwayFromZero)
            ' خصم مبلغ البطاقة من سطر التحصيل الأصلي بمعرّفه IDNumber
            Using xcmd As New SqlCommand("UPDATE TblQaid SET ma=@ma, Currma=@currma WHERE IDNumber=@id", OBJ.SQLconn, Tr)
                xcmd.Parameters.AddWithValue("@ma", leftMa)
                xcmd.Parameters.AddWithValue("@currma", leftCurr)
                xcmd.Parameters.AddWithValue("@id", qaidKey)
                ' A non-empty return after this UPDATE leaves it applied inside the transaction,
                ' so the caller must roll back on any message.
                If xcmd.ExecuteNonQuery() <> 1 Then Return "لم يُحدّث سطر التحصيل النقدي؛ لم يُنفّذ أي تغيير"
            End Using
            ' The new line copies every other column from the original row so it stays in the same
            ' entry and document. Only the account and debit amounts change, and the credit and
            ' Del columns are set to zero.
            Using xcmd As New SqlCommand("INSERT INTO TblQaid (QaidID, TreeID, SickNo, EnterNo, EiadaNo, DocNo, ma, da, Currma, Currda, CurrSarf, CurrCost, Note, RecNote, DocumentType, DocumentID, TreeCostID, GarmetraAmalID, GarmetraAmalHarakaType, DocumentWait, CurrID, Del) SELECT QaidID, @tree, SickNo, EnterNo, EiadaNo, DocNo, @ma, 0, @currma, 0, CurrSarf, CurrCost, Note, RecNote, DocumentType, DocumentID, TreeCostID, GarmetraAmalID, GarmetraAmalHarakaType, DocumentWait, CurrID, 0 FROM TblQaid WHERE IDNumber=@id", OBJ.SQLconn, Tr)
                xcmd.Parameters.AddWithValue("@tree", cardTree)
                xcmd.Parameters.AddWithValue("@ma", Math.Round(cardAmt, 3, MidpointRounding.AwayFromZero))
                xcmd.Parameters.AddWithValue("@currma", cardCurr)
                xcmd.Parameters.AddWithValue("@id", qaidKey)
                If xcmd.ExecuteNonQuery() <> 1 Then Return "لم يُضف سطر تحصيل البطاقة؛ لم يُنفّذ أي تغيير"
            End Using
            ' بعد التوجيه يجب أن يساوي مجموع سطري الخزينة والبطاقة سطر التحصيل الأصلي؛
            ' وإلا تتوقف العملية.
            Using xcmd As New SqlCommand("SELECT SUM(ma) FROM TblQaid WHERE QaidID=@qaid AND TreeID IN (@cash,@card) AND ma>0 AND ISNULL(Del,0)<>1", OBJ.SQLconn, Tr)
                xcmd.Parameters.AddWithValue("@qaid", qaidID)
                xcmd.Parameters.AddWithValue("@cash", cashTreeID)
                xcmd.Parameters.AddWithValue("@card", cardTree)
                Dim sumWithCard As Object = OBJ.ToDec(xcmd.ExecuteScalar)
                If Math.Abs(sumWithCard - qaidMa) > 0.0005D Then Return "مجموع سطري التحصيل بعد التوجيه (" & OBJ.ToDec(sumWithCard, "n3") & ") لا يطابق الأصل (" & OBJ.ToDec(qaidMa, "n3") & ")؛ لم يُنفّذ أي تغيير"
            End Using
            Return ""
        Catch ex As Exception
            ' Exceptions are returned as the message instead of being thrown, leaving the rollback
            ' to the caller.
            Return ex.Message
        End Try
    End Function
End Class
