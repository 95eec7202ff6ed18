''' <summary>
''' Posts a two-row journal for a saved Lab to Lab request, debiting the request's supplier account
''' and crediting the lab clinic's account by the priced total of the request's non-cancelled
''' executions. Post returns 0 when posting is switched off, the price source is 0 or the total is
''' zero. It returns the existing journal id when the request is already linked to one. All lookups
''' run on the open connection before any write. The header, both rows, the back-link on the request
''' and the tree sync share one writer transaction and are committed together only after every step
''' succeeds.
''' </summary>
Public NotInheritable Class LabExternalJournalPoster
    ''' <summary>
    ''' Used both in the header's QaidNote (followed by the request number) and as the Note on each
    ''' journal row.
    ''' </summary>
    Public Const JournalNote As String = "Lab to Lab"

    Private Sub New()
    End Sub

    Public Shared Function Post(cs As String, requestId As Long, user As Long) As Long
        If requestId <= 0 Then Throw New ArgumentException("اختر حالة Lab to Lab محفوظة.")
        ' Posting is only allowed on behalf of the signed-in user, so a caller cannot record
        ' another user as SaveUser or EditUser.
        If user <> MedicalClinicalSql.UserNo() Then Throw New UnauthorizedAccessException("ترحيل قيد Lab to Lab يتطلب المستخدم الحالي.")
        Dim settings = LabExternalRequestService.ReadSettings(cs)
        ' A return of 0 means nothing was posted and no journal exists for the request.
        If Not settings.PostJournal OrElse settings.PriceSource = 0 Then Return 0
        Using cnPost As New SqlClient.SqlConnection(cs)
            cnPost.Open()
            Dim head As DataRow
            Using c As New SqlClient.SqlCommand("SELECT TOP(1) RequestID,SupplierTreeID,SickNo,EiadaNo,ISNULL(PostedQaidID,0) PostedQaidID FROM dbo.TblLabExternalRequest WHERE RequestID=@request AND ISNULL(Del,0)=0", cnPost)
                MedicalServiceExecutionService.Add(c, "@request", SqlDbType.BigInt, requestId, 0)
                Dim table = MedicalServiceExecutionService.Table(c)
                If table.Rows.Count = 0 Then Throw New InvalidOperationException("حالة Lab to Lab غير موجودة أو حُذفت.")
                head = table.Rows(0)
            End Using
            Dim postedQaid = Convert.ToInt64(head("PostedQaidID"), Globalization.CultureInfo.InvariantCulture)
            ' An already posted request returns its journal id before the permission and amount
            ' checks, so repeated calls never create a second journal.
            If postedQaid > 0 Then Return postedQaid
            ' Permission is checked against the request's clinic, so the right to post depends on
            ' which lab section owns the request.
            If Not MedicalServicePermissions.IsAllowed("Document", user, Convert.ToInt64(head("EiadaNo"), Globalization.CultureInfo.InvariantCulture)) Then Throw New UnauthorizedAccessException("ليس لديك صلاحية إدخال نتائج هذا القسم.")
            Dim supplierTreeId = Convert.ToInt64(head("SupplierTreeID"), Globalization.CultureInfo.InvariantCulture)
            Dim patientNo = Convert.ToInt64(head("SickNo"), Globalization.CultureInfo.InvariantCulture)
            Dim clinicId = Convert.ToInt64(head("EiadaNo"), Globalization.CultureInfo.InvariantCulture)
            Dim clinicTreeId As Long
            Dim currencyId As Long
            ' One round trip returns two values. The clinic's tree id falls back to 0, which is
            ' rejected below. The currency is taken from the lowest IDNumber settings row with
            ' group 0 and falls back to 1 when no such row exists.
            Using c As New SqlClient.SqlCommand("SELECT ISNULL((SELECT TreeID FROM dbo.TblEiada WHERE EiadaNo=@clinic),0),ISNULL((SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1)", cnPost)
                MedicalServiceExecutionService.Add(c, "@clinic", SqlDbType.BigInt, clinicId, 0)
                Dim table = MedicalServiceExecutionService.Table(c)
                clinicTreeId = Convert.ToInt64(table.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
                currencyId = Convert.ToInt64(table.Rows(0)(1), Globalization.CultureInfo.InvariantCulture)
            End Using
            ' Both accounts are validated before the transaction starts, so a missing account
            ' fails with no data changed.
            If supplierTreeId <= 0 Then Throw New InvalidOperationException("حساب الجهة المصدرة غير محدد في الطلب.")
            If clinicTreeId <= 0 Then Throw New InvalidOperationException("قسم المختبر بلا حساب مرتبط؛ راجع بطاقة القسم قبل الترحيل.")
            Dim amount As Decimal
            ' The price column follows PriceSource: 1 uses ItemSar, 2 uses ItemSarJ, and any other
            ' value prices at 0. Each price is multiplied by Quantity. For example, with source 1,
            ' quantity 2 at 15 plus quantity 1 at 20 gives 50.
            Using c As New SqlClient.SqlCommand("SELECT ISNULL(SUM(CASE @source WHEN 1 THEN ISNULL(i.ItemSar,0) WHEN 2 THEN ISNULL(i.ItemSarJ,0) ELSE 0 END * e.Quantity),0) FROM dbo.TblMedicalServiceExecution e JOIN dbo.TblItem i ON i.ItemID=e.ItemID WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.Status<>N'Cancelled'", cnPost)
                MedicalServiceExecutionService.Add(c, "@bill", SqlDbType.BigInt, requestId, 0)
                MedicalServiceExecutionService.Add(c, "@type", SqlDbType.BigInt, 900001L, 0)
                MedicalServiceExecutionService.Add(c, "@source", SqlDbType.TinyInt, settings.PriceSource, 0)
                amount = Convert.ToDecimal(c.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            End Using
            ' A zero total returns before any write and leaves PostedQaidID at 0, so a later call
            ' can still post once priced executions exist.
            If amount = 0 Then Return 0
            ' The invariant format keeps at most three decimals with a period separator, so
            ' 7.12345 becomes "7.123". The same text feeds both rows so they balance exactly.
            Dim amountSql = amount.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
            Dim journal = VelratoHospitalJournalWriter.Begin(cnPost)
            If journal Is Nothing Then Throw New InvalidOperationException("تعذر بدء معاملة قيد Lab to Lab؛ لم يتم تغيير أي بيانات.")
            Try
                Dim qaidId As Long
                ' SCOPE_IDENTITY returns the id of this header insert. That id ties the two rows
                ' and the request back to this journal.
                Using cmd As New SqlClient.SqlCommand("INSERT dbo.TblQaidNo(SaveUser,SaveDate,SaveTime,DocumentDate,DocumentType,DocumentID,DocumentNo,DocumentWait,QaidNote,ShiftID,Del) VALUES(@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),CONVERT(date,GETDATE()),@type,@request,@requestText,0,@note,0,0); SELECT CONVERT(bigint,SCOPE_IDENTITY())", cnPost, journal.Transaction)
                    MedicalServiceExecutionService.Add(cmd, "@user", SqlDbType.BigInt, user, 0)
                    MedicalServiceExecutionService.Add(cmd, "@type", SqlDbType.BigInt, 900001L, 0)
                    MedicalServiceExecutionService.Add(cmd, "@request", SqlDbType.BigInt, requestId, 0)
                    MedicalServiceExecutionService.Add(cmd, "@requestText", SqlDbType.NVarChar, requestId.ToString(Globalization.CultureInfo.InvariantCulture), 30)
                    MedicalServiceExecutionService.Add(cmd, "@note", SqlDbType.NVarChar, JournalNote & " رقم: " & requestId.ToString(Globalization.CultureInfo.InvariantCulture), 300)
                    qaidId = Convert.ToInt64(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                End Using
                ' The shared tail is appended to both rows so they carry the same patient, clinic,
                ' document and currency. It starts with a comma and ends with a space because it
                ' follows the amount fields directly.
                Dim rowMetadata = ", SickNo=" & patientNo.ToString(Globalization.CultureInfo.InvariantCulture) & ", EnterNo=0, EiadaNo=" & clinicId.ToString(Globalization.CultureInfo.InvariantCulture) & ", DocNo=0, CurrSarf=1, Note=" & JournalNote & ", Del= 0, DocumentType=" & 900001L.ToString(Globalization.CultureInfo.InvariantCulture) & ", DocumentID=" & requestId.ToString(Globalization.CultureInfo.InvariantCulture) & ", TreeCostID=0, DocumentWait=0, CurrID=" & currencyId.ToString(Globalization.CultureInfo.InvariantCulture) & " "
                ' InsertRow reports failure as non-empty text and success as an empty string. On
                ' the supplier row the amount goes into ma and Currma.
                Dim debit = journal.InsertRow("TblQaid", "QaidID=" & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & ", TreeID=" & supplierTreeId.ToString(Globalization.CultureInfo.InvariantCulture) & ", ma=" & amountSql & ", da=0, Currma=" & amountSql & ", Currda=0" & rowMetadata)
                If debit <> "" Then Throw New InvalidOperationException("تعذر حفظ سطر المدين: " & debit)
                ' The clinic row puts the same amount into da and Currda, mirroring the debit row.
                Dim credit = journal.InsertRow("TblQaid", "QaidID=" & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & ", TreeID=" & clinicTreeId.ToString(Globalization.CultureInfo.InvariantCulture) & ", ma=0, da=" & amountSql & ", Currma=0, Currda=" & amountSql & rowMetadata)
                If credit <> "" Then Throw New InvalidOperationException("تعذر حفظ سطر الدائن: " & credit)
                ' The PostedQaidID=0 condition lets only one concurrent poster link the request.
                Using linkCmd As New SqlClient.SqlCommand("UPDATE dbo.TblLabExternalRequest SET PostedQaidID=@qaid,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE RequestID=@request AND ISNULL(PostedQaidID,0)=0", cnPost, journal.Transaction)
                    MedicalServiceExecutionService.Add(linkCmd, "@qaid", SqlDbType.BigInt, qaidId, 0)
                    MedicalServiceExecutionService.Add(linkCmd, "@request", SqlDbType.BigInt, requestId, 0)
                    MedicalServiceExecutionService.Add(linkCmd, "@user", SqlDbType.BigInt, user, 0)
                    ' Zero affected rows means another posting linked the request first. The throw
                    ' skips Commit.
                    If linkCmd.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("قيد هذه الحالة رُحّل من مستخدم آخر.")
                End Using
                ' Runs inside the same transaction after both rows exist, so its work commits or
                ' fails with the journal.
                TelvaBexModule.SetTreeMelsavelByQaidSync(qaidId, cnPost, journal.Transaction)
                Dim result = journal.Commit()
                ' Commit reports failure as text in the same way as InsertRow.
                If result <> "" Then Throw New InvalidOperationException("تعذر تثبيت قيد Lab to Lab: " & result)
                Return qaidId
            Finally
                ' Runs on both the success path and the throw path. After a throw, Commit has not
                ' been called.
                journal.Dispose()
            End Try
        End Using
    End Function
End Class
