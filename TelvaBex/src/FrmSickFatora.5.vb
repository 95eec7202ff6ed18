' Adds two features to the invoice form: a preview of approved lab results for the current
' invoice, and an admission room-charge mode that locks the form to one prepared credit invoice.
' In room-charge mode, the caller sets AdmissionRoomChargeMode before the handle exists. The Shown
' handler then locks the UI and snapshots whether the grid matches the admission context into
' roomChargeContextReady. VerifyAdmissionRoomChargeContext, AdmissionRoomChargeAlreadyExists,
' MarkAdmissionRoomChargeHeader and CompleteAdmissionRoomCharge all read that same form state.
' Admission data is loaded lazily by EnsureRoomChargeAccommodation and cached in the roomCharge
' fields that the helper functions share.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Card.ViewInfo
Imports ZaldaTor.Core
Imports System.CodeDom


Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns False only when no service filter was given and the invoice has no lab report at
    ''' all, so the caller can take another path. It returns True whenever it handled the request
    ''' itself, whether by message, preview or error dialog.
    ''' </summary>
    Friend Function ShowApprovedLabResults(Optional serviceId As Guid? = Nothing) As Boolean
        Dim reportId As Long = 0
        Dim hasReports As Boolean

        ' One round trip yields two values. The first is the lowest IDNumber of a current report
        ' with an approval that is not revoked or deleted, or 0 if there is none. The second is an
        ' invoice-wide flag that is 1 if any report exists, ignoring status, cancellation and the
        ' service filter. If either table is absent, it returns 0,0, which reads as no reports.
        Using connection As New SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString())
            connection.Open()
            Using command As New SqlClient.SqlCommand(
                "IF OBJECT_ID(N'dbo.TblLabResultReport',N'U') IS NULL OR OBJECT_ID(N'dbo.TblLabResultApproval',N'U') IS NULL SELECT CAST(0 AS bigint),0 ELSE SELECT ISNULL((SELECT TOP(1) r.IDNumber FROM dbo.TblLabResultReport r JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.Status<>N'Cancelled' AND r.ReportStatus=N'Current' AND (@service IS NULL OR e.MedicalServiceID=@service) AND EXISTS(SELECT 1 FROM dbo.TblLabResultApproval a WHERE a.ReportID=r.IDNumber AND a.RevokedAt IS NULL AND a.Del=0) ORDER BY r.IDNumber),0),CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultReport r JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID WHERE e.FatoraID=@bill AND e.DocumentType=@type) THEN 1 ELSE 0 END",
                connection)
                ' Bill and document type together identify the invoice, and CheckSavedArchiveLine
                ' binds the same pair.
                command.Parameters.Add("@bill", SqlDbType.BigInt).Value = Convert.ToInt64(OBJ.ToDec(FatoraID.Text, Nothing))
                command.Parameters.Add("@type", SqlDbType.BigInt).Value = Convert.ToInt64(DocumentType_Sheet, Globalization.CultureInfo.InvariantCulture)
                ' DBNull makes the @service IS NULL branch true, so every service line of the
                ' invoice qualifies.
                command.Parameters.Add("@service", SqlDbType.UniqueIdentifier).Value = If(serviceId.HasValue, CObj(serviceId.Value), DBNull.Value)
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' Both query branches select scalar expressions, so exactly one row comes back
                    ' and Read is not checked.
                    reader.Read()
                    reportId = Convert.ToInt64(reader(0), Globalization.CultureInfo.InvariantCulture)
                    hasReports = Convert.ToInt32(reader(1), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        End Using

        ' hasReports is invoice-wide. With a service given and no reports, the code goes on and
        ' shows the message instead of returning False.
        If Not serviceId.HasValue AndAlso Not hasReports Then Return False

        ' No approved report for this service line: fall back to the whole invoice.
        If reportId <= 0 AndAlso serviceId.HasValue AndAlso hasReports Then
            Return ShowApprovedLabResults(Nothing)
        End If

        ' Reached when reports exist but none is approved, or when a service was given on an
        ' invoice without reports.
        If reportId <= 0 Then
            XtraMessageBox.Show(
                Me,
                "لا توجد نتائج مختبر مصادق عليها بعد لهذه الفاتورة.",
                "نتائج المختبر",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Return True
        End If

        MedicalServicePermissions.Configure()
        Try
            ' Only InvalidOperationException is caught and shown here; any other exception from
            ' the preview propagates to the caller.
            LabResultPrinting.PreviewGroupedReadOnly(MedicalClinicalSql.ConnectionString(), reportId, MedicalClinicalSql.UserNo(), Me)
        Catch printError As InvalidOperationException
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                printError,
                "FrmSickFatora.ShowApprovedLabResults",
                Me,
                printError.Message,
                MessageBoxIcon.Information,
                "")
        End Try
        ' True even after a failed preview, because the user has already been shown the failure
        ' dialog.
        Return True
    End Function

    ' Returns an empty string when the saved service line may open its
    ' archive, otherwise the user-facing reason.
    Private Function CheckSavedArchiveLine(serviceId As Guid) As String
        ' The checks run in order and the first failure wins. The line must exist for this bill
        ' and type as a visible 'fat_khedma' row. Then the invoice state must not be publishing.
        ' Then an execution row must be linked. Only the first returned row is read.
        Using connection As New SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString())
            connection.Open()
            Using command As New SqlClient.SqlCommand(
                "SELECT h.MedicalServiceID,ISNULL(p.IsPublishing,1) IsPublishing,CASE WHEN e.MedicalServiceID IS NULL THEN 0 ELSE 1 END HasExecution FROM dbo.TblFatoraHaraka h LEFT JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=h.FatoraID AND p.DocumentType=h.DocumentType LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=h.MedicalServiceID WHERE h.MedicalServiceID=@id AND h.FatoraID=@bill AND h.DocumentType=@type AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0",
                connection)
                command.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = serviceId
                command.Parameters.Add("@bill", SqlDbType.BigInt).Value = Convert.ToInt64(OBJ.ToDec(FatoraID.Text, Nothing))
                command.Parameters.Add("@type", SqlDbType.BigInt).Value = Convert.ToInt64(DocumentType_Sheet, Globalization.CultureInfo.InvariantCulture)
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then
                        Return "هذه الخدمة غير محفوظة في الفاتورة الحالية. احفظ الفاتورة ثم أعد المحاولة."
                    End If
                    ' ISNULL(...,1) treats a missing invoice-state row as still publishing, so the
                    ' archive stays closed until that row exists with the flag cleared.
                    If Convert.ToBoolean(reader("IsPublishing"), Globalization.CultureInfo.InvariantCulture) Then
                        Return "حفظ خدمات الفاتورة لم يكتمل. أعد محاولة الحفظ قبل فتح الأرشيف."
                    End If
                    If Convert.ToInt32(reader("HasExecution"), Globalization.CultureInfo.InvariantCulture) = 0 Then
                        Return "سطر الخدمة محفوظ لكن سجل تنفيذه غير مرتبط. أعد حفظ الفاتورة لإكمال الربط؛ لن يُنشأ أرشيف من زر الفتح."
                    End If
                End Using
            End Using
        End Using

        Return String.Empty
    End Function

    ''' <summary>
    ''' Yields False instead of throwing when the column is absent or DBNull. Example: a cell
    ''' holding 5D with expected 5 converts to 5L and matches.
    ''' </summary>
    Private Shared Function ArchiveLineMatches(row As DataRow, column As String, expected As Long) As Boolean
        Return row.Table.Columns.Contains(column) AndAlso
               Not row.IsNull(column) AndAlso
               Convert.ToInt64(row(column), Globalization.CultureInfo.InvariantCulture) = expected
    End Function

    Private Sub ShowSaveServiceFirst()
        XtraMessageBox.Show(
            "اختر خدمة محفوظة من الفاتورة، ثم احفظ الفاتورة قبل فتح أرشيفها.",
            "أرشيف الخدمة",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
    End Sub

    ' =================================================================== '
    ' == Admission room-charge (fatoret iwaaa) mode                     == '
    ' =================================================================== '
    Public Property SavedRoomInvoiceID As Long

    ' Caller sets this True before ShowDialog to open the invoice in the
    ' admission room-charge flavour: pre-fill the admission context, lock to
    ' a credit (differed) invoice of one line, and block unrelated edits.
    Public Property AdmissionRoomChargeMode As Boolean
        Get
            Return roomChargeMode
        End Get
        Set(value As Boolean)
            ' Once the handle exists, the Shown-time locks have already been applied or skipped
            ' for the current value, so switching is refused. Re-assigning the same value is
            ' allowed.
            If IsHandleCreated AndAlso value <> roomChargeMode Then
                Throw New InvalidOperationException("لا يمكن تغيير وضع الفاتورة بعد فتحها.")
            End If

            roomChargeMode = value
        End Set
    End Property

    Private Sub EnsureRoomChargeAccommodation()
        ' The guard tests only roomChargeAdmission, so if the admission read failed, every later
        ' call repeats all three reads.
        If roomChargeAdmission IsNot Nothing Then Exit Sub

        ' Each read swallows its own failure and stores Nothing or 0, so callers fall back to
        ' their defaults rather than failing.
        Try
            roomChargeAdmission = AdmissionRoomChargeService.ReadAdmission(MedicalClinicalSql.ConnectionString(), SelectedEnterNo)
        Catch
            roomChargeAdmission = Nothing
        End Try

        Try
            roomChargeAttached = AdmissionRoomChargeService.ReadAttachedServices(MedicalClinicalSql.ConnectionString(), RoomId)
        Catch
            roomChargeAttached = Nothing
        End Try

        Try
            roomChargeFeeItem = HospitalInpatientSettings.AdmissionFileFeeItemID()
        Catch
            roomChargeFeeItem = 0
        End Try
    End Sub

    ''' <summary>
    ''' Keeps table order and any duplicates. A DBNull ServiceItemID would make CLng throw.
    ''' </summary>
    Private Function RoomChargeAttachedServiceItems() As List(Of Long)
        EnsureRoomChargeAccommodation()
        Dim items As New List(Of Long)()
        If roomChargeAttached IsNot Nothing Then
            For Each row As DataRow In roomChargeAttached.Rows
                items.Add(CLng(row("ServiceItemID")))
            Next
        End If

        Return items
    End Function

    ''' <summary>
    ''' The first row with a matching item wins. It returns 0 when the table is unavailable or the
    ''' item is not attached.
    ''' </summary>
    Private Function RoomChargeAttachedQtyPerDay(itemId As Long) As Decimal
        EnsureRoomChargeAccommodation()
        If roomChargeAttached Is Nothing Then Return 0D

        For Each row As DataRow In roomChargeAttached.Rows
            If CLng(row("ServiceItemID")) = itemId Then
                Return Convert.ToDecimal(row("QtyPerDay"), Globalization.CultureInfo.InvariantCulture)
            End If
        Next

        Return 0D
    End Function

    Private Function RoomChargeAttachedDays() As Integer
        EnsureRoomChargeAccommodation()
        ' Falls back to one day when the admission or its entry time is unknown. An open admission
        ' counts up to the current time.
        If roomChargeAdmission Is Nothing OrElse Not roomChargeAdmission.EnterAt.HasValue Then Return 1

        Dim endAt As DateTime = If(roomChargeAdmission.ExitAt, DateTime.Now)
        Return AdmissionRoomChargeService.ComputeDays(roomChargeAdmission.EnterAt.Value, endAt, Nothing)
    End Function

    Private Function RoomChargeFileFeeItem() As Long
        EnsureRoomChargeAccommodation()
        ' Negative ids clamp to 0, which RoomChargeLineIsReady reads as no fee row expected.
        Return Math.Max(0L, roomChargeFeeItem)
    End Function

    Private Function RoomChargeUnitWord() As String
        EnsureRoomChargeAccommodation()
        ' Uses a fixed unit word when the admission could not be read; otherwise the word follows
        ' the effective care type.
        If roomChargeAdmission Is Nothing Then Return "يوم"
        Return AdmissionRoomChargeService.CareUnitName(roomChargeAdmission.EffectiveCareType)
    End Function

    ' Called when the dialog is first shown, so the locks take effect for
    ' this window.
    Private Sub InitializeAdmissionRoomCharge(sender As Object, e As EventArgs) Handles Me.Shown
        ' The roomChargeInitialized flag makes the locks and the readiness snapshot happen at most
        ' once per form.
        If Not AdmissionRoomChargeMode OrElse roomChargeInitialized Then Exit Sub

        roomChargeInitialized = True

        ' Differed (credit) invoice: never a physical payment.
        If PayMethod.SelectedIndex <> 1 Then PayMethod.SelectedIndex = 1
        ' Disabling the selector after forcing index 1 stops the user switching back, and the save
        ' check tests index 1 again.
        PayMethod.Enabled = False
        ' A default shift text is written only when the field is blank, so a value passed in by
        ' the caller is kept.
        If VisitFatra.Text.Trim = "" Then VisitFatra.Text = "مناوبة"

        ' This snapshot is taken once, before any user interaction; the save check needs both it
        ' and a fresh check to pass.
        roomChargeContextReady = RoomChargeLineIsReady()

        ' The grid row (bed/sheet + daily rate) is already loaded from the
        ' doctor's admission; data entry is closed. Hide every control that
        ' could add or change a row, so the tampering surface is gone.
        For Each control As SimpleButton In {btn_search_khedma, btn_search_item, btn_kashf, btn_morajaa, btn_hajez_mabdaie, BtnNew, BtnDelete}
            If control IsNot Nothing Then control.Visible = False
        Next
        If QuickServicePanel IsNot Nothing Then QuickServicePanel.Visible = False

        ' Lock the quantity cell: AllowFocus=False blocks the mouse path, and
        ' the committed value is re-checked on save against the context
        ' loaded from the admission.
        Dim qtyColumn As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName("G_kmia")
        ' If no G_kmia column exists, no focus lock is applied, but a changed quantity still fails
        ' RoomChargeLineIsReady at save.
        If qtyColumn IsNot Nothing Then qtyColumn.OptionsColumn.AllowFocus = False

        If roomChargeContextReady Then
            ' Example: RoomKmia 3 and price 150 give a title reading 3, the unit word, × 150.00 =
            ' 450.00.
            Dim total As Decimal = CDec(RoomKmia) * RoomLinePrice()
            Me.Text = "فاتورة إيواء — " & "اضغط «تخزين» لإثباتها: " & RoomKmia.ToString(Globalization.CultureInfo.CurrentCulture) & " " & RoomChargeUnitWord() & " × " & RoomLinePrice().ToString("N2", Globalization.CultureInfo.CurrentCulture) & " = " & total.ToString("N2", Globalization.CultureInfo.CurrentCulture)
        Else
            Me.Text = "فاتورة إيواء — تعذر تجهيز سطر الغرفة"
            ' Save stays disabled for the whole window, because readiness is not re-evaluated
            ' after Shown.
            BtnSave.Enabled = False
            XtraMessageBox.Show(
                Me,
                "تعذر تجهيز سطر الغرفة لهذا الدخول (الغرفة أو سعرها أو القسم). " &
                "أغلق النافذة وأكمل فاتورة الإيواء من ملف الدخول.",
                "فاتورة إيواء",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Rules: enter, room and quantity are positive, and the EnterNo and SickNo fields still equal
    ''' the selected admission. The invoice is unsaved, with FatoraID 0. Row 0 is the room item with
    ''' DocNo 0, quantity RoomKmia and a positive price.
    ''' </summary>
    Private Function RoomChargeLineIsReady() As Boolean
        If SelectedEnterNo <= 0 OrElse RoomId <= 0 OrElse RoomKmia <= 0 Then Return False
        If CLng(OBJ.ToDec(EnterNo.Text, Nothing)) <> SelectedEnterNo OrElse CLng(OBJ.ToDec(SickNo.Text, Nothing)) <> SelectedSickNo Then Return False
        If CLng(OBJ.ToDec(FatoraID.Text, Nothing)) <> 0 Then Return False

        Dim attachedItems As List(Of Long) = RoomChargeAttachedServiceItems()
        Dim feeItem As Long = RoomChargeFileFeeItem()
        ' One room row, plus every attached service, plus an optional fee row. Example: two
        ' attached items and fee item 40 expect four rows.
        Dim expectedRows As Integer = 1 + attachedItems.Count + If(feeItem > 0, 1, 0)
        If GridView1.DataRowCount <> expectedRows Then Return False

        Dim row As DataRow = GridView1.GetDataRow(0)
        If row Is Nothing Then Return False
        If CLng(OBJ.ToDec(row("ItemID"), Nothing)) <> RoomId OrElse CLng(OBJ.ToDec(row("DocNo"), Nothing)) <> 0 Then Return False
        If CDec(OBJ.ToDec(row("Kmia"), Nothing)) <> RoomKmia OrElse CDec(OBJ.ToDec(row("ItemSar"), Nothing)) <= 0D Then Return False

        ' Extra rows are checked only for membership in the attached list or the fee id; their
        ' quantities and prices are not compared.
        For r As Integer = 1 To GridView1.DataRowCount - 1
            Dim attachmentRow As DataRow = GridView1.GetDataRow(r)
            If attachmentRow Is Nothing Then Return False

            Dim itemId As Long = CLng(OBJ.ToDec(attachmentRow("ItemID"), Nothing))
            If Not attachedItems.Contains(itemId) AndAlso itemId <> feeItem Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Price of row 0, the room line, or 0 when the grid is empty or the row is missing.
    ''' </summary>
    Private Function RoomLinePrice() As Decimal
        If GridView1.DataRowCount = 0 Then Return 0
        Dim row As DataRow = GridView1.GetDataRow(0)
        If row Is Nothing Then Return 0
        Return CDec(OBJ.ToDec(row("ItemSar"), Nothing))
    End Function

    ' Runs at the save entry point. Commits any in-grid edit, then refuses
    ' the save outright if the billing context no longer matches what was
    ' preloaded (for example a corrupted quantity/price cell).
    Private Function VerifyAdmissionRoomChargeContext() As Boolean
        If Not AdmissionRoomChargeMode Then Return True

        ' Pushes any open cell edit into its DataRow first, so RoomChargeLineIsReady reads the
        ' committed values.
        GridView1.CloseEditor()
        GridView1.UpdateCurrentRow()

        ' All three must hold: the Shown snapshot, a fresh recheck of the grid, and the credit pay
        ' method.
        If roomChargeContextReady AndAlso
           RoomChargeLineIsReady() AndAlso
           PayMethod.SelectedIndex = 1 Then
            Return True
        End If

        XtraMessageBox.Show(
            Me,
            "بيانات فاتورة الإيواء تغيرت عما جُهّز من ملف الدخول؛ لم يتم الحفظ. " &
            "أغلق النافذة وأعد المحاولة.",
            "فاتورة إيواء",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
        Return False
    End Function

    ' The doctor switches hosting and re-approves repeatedly; a second room
    ' invoice must never follow. One link row exists per (enter, room).
    Private Function AdmissionRoomChargeAlreadyExists() As Boolean
        ' Outside room-charge mode it never blocks. When a link exists, its FatoraID is stored in
        ' SavedRoomInvoiceID so the caller can open or report the existing invoice.
        If Not AdmissionRoomChargeMode Then Return False
        Dim link As AdmissionRoomInvoiceLink = AdmissionRoomChargeService.FindRoomInvoice(
            MedicalClinicalSql.ConnectionString(), SelectedEnterNo, RoomId)
        If link Is Nothing Then Return False

        XtraMessageBox.Show(
            Me,
            "توجد فاتورة إيواء لهذا الدخول برقم " & link.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
            "؛ لم تُنشأ فاتورة ثانية.",
            "فاتورة إيواء",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
        SavedRoomInvoiceID = link.FatoraID
        Return True
    End Function

    ' Stamp the room-charge flavour on the header right after its first save,
    ' via an independent best-effort write — the generic invoice store path is
    ' left untouched. Also closes the cross-window race: if the admission
    ' workspace already saved a room invoice, this (second) one is cancelled
    ' instead of left dangling. Returns a user-facing warning on conflict.
    Private Function MarkAdmissionRoomChargeHeader() As String
        ' An empty result means success, or that the form is not in room-charge mode. Only
        ' duplicate-key errors, SQL Server numbers 2601 and 2627, are handled; other errors
        ' propagate.
        If Not AdmissionRoomChargeMode Then Return ""

        ' The bill id is read from the form, so the header must already be saved and FatoraID
        ' filled.
        Dim bill As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Try
            Using connection As New SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString())
                connection.Open()
                Using updateCommand As New SqlClient.SqlCommand(
                    "UPDATE dbo.TblKhedma SET RoomChargeEnterNo=@enter WHERE FatoraID=@bill",
                    connection)
                    updateCommand.Parameters.Add("@enter", SqlDbType.BigInt).Value = SelectedEnterNo
                    updateCommand.Parameters.Add("@bill", SqlDbType.BigInt).Value = bill
                    updateCommand.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch sqlError As SqlClient.SqlException When sqlError.Number = 2601 OrElse sqlError.Number = 2627
            ' Another invoice for this enter got in first (admission workspace
            ' or a concurrent desk). The unique link row is the authority;
            ' cancel this duplicate so only one room invoice survives.
            Try
                ' A soft cancel on a new connection: it sets Del, the cancelling user, the date
                ' and time, and a note, and leaves the rows in place.
                Using connection As New SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString())
                    connection.Open()
                    Using cancelCommand As New SqlClient.SqlCommand(
                        "UPDATE dbo.TblKhedma SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE())," &
                        "DeleteTime=CONVERT(time(7),GETDATE()),Note=N'ملغاة: فاتورة إيواء مكررة لنفس الدخول' " &
                        "WHERE FatoraID=@bill",
                        connection)
                        cancelCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = MedicalClinicalSql.UserNo()
                        cancelCommand.Parameters.Add("@bill", SqlDbType.BigInt).Value = bill
                        cancelCommand.ExecuteNonQuery()
                    End Using
                End Using
            Catch
                ' If the cancel itself fails, the duplicate stays live and the message asks for
                ' manual cancellation.
                Return "حُفظت فاتورة إيواء لهذا الدخول من نافذة أخرى، وتعذر إلغاء هذه الفاتورة المكررة؛ راجعها وألغها يدوياً."
            End Try
            Return "حُفظت فاتورة إيواء لهذا الدخول من نافذة أخرى؛ لم تُنشأ فاتورة ثانية."
        End Try
    End Function

    Private Sub CompleteAdmissionRoomCharge()
        If Not AdmissionRoomChargeMode Then Exit Sub

        ' Taken from the saved header, so this must run after the save has assigned FatoraID.
        SavedRoomInvoiceID = CLng(OBJ.ToDec(FatoraID.Text, Nothing))

        ' LinkRoomInvoice and SetUserHistory share one Try, so a link failure also skips the
        ' history entry, and both failures are silently ignored.
        Try
            AdmissionRoomChargeService.LinkRoomInvoice(
                MedicalClinicalSql.ConnectionString(),
                SelectedEnterNo,
                SavedRoomInvoiceID,
                CLng(DocumentType_Sheet),
                CInt(RoomKmia),
                MedicalClinicalSql.UserNo())

            SetUserHistory(CLng(DocumentType_Sheet),
                           SavedRoomInvoiceID,
                           "إنشاء فاتورة إيواء",
                           "فاتورة إيواء رقم [ " & SavedRoomInvoiceID & " ] لملف الدخول [ " & SelectedEnterNo & " ] بعدد أيام [ " & RoomKmia & " ] عند الساعة: " & Now & " ")
        Catch
        End Try

        ' Setting DialogResult on a modal form closes it and reports OK even if linking failed;
        ' callers read SavedRoomInvoiceID for the invoice id.
        DialogResult = DialogResult.OK
    End Sub

    ' The partner stock/pharmacy invoice vanished: the admission may be
    ' re-approved again, so free the (enter, room) link for a fresh attempt.
    Private Sub ClearAdmissionRoomChargeLink(bill As Long)
        ' Best effort: any failure is swallowed, so a link row may remain after this call.
        Try
            AdmissionRoomChargeService.ClearRoomInvoiceLink(MedicalClinicalSql.ConnectionString(), bill)
        Catch
        End Try
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the designer components container is disposed here, and only on explicit disposal;
        ' the base form releases the rest.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
