' Code behind an inpatient admission screen that prints the admission file, lists admissions in a
' register grid, prepares a new admission for a preselected department, checks patient details,
' fills the free beds of a room, shows the admission status, runs discharge and queues the
' admission form to the treating doctor over WhatsApp. The text in EnterNo is the shared key. The
' printing, status, discharge and WhatsApp paths read it and then load the stored record through
' AdmissionRoomChargeService.ReadAdmission. Unsaved edits are tracked by a joined-text snapshot
' held in draftSnapshot. The snapshot is retaken after fields are filled from code, as
' ApplyInitialDepartment does, so that filling does not count as an edit.
Imports DevExpress.XtraEditors

Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Private Sub BtnPrintFile_Click(sender As Object, e As EventArgs) Handles BtnPrintFile.Click
        ' A zero or negative entry number means the admission has no stored record yet, so
        ' printing stops with a prompt to save first.
        Dim enterNoValue As Long = OBJ.ToDec(EnterNo.Text, Nothing)
        If enterNoValue <= 0 Then
            StatusLabel.Text = "احفظ ملف الدخول أولًا (F10) ثم اطبع ملف الإيواء."
            Exit Sub
        End If
        Try
            ' If the user answers Yes, the save handler is called with Nothing for sender and
            ' arguments. If the user answers No, the printout reflects the stored record, not the
            ' unsaved values on screen.
            If IsDraftDirty() Then
                If XtraMessageBox.Show("في ملف الدخول تعديلات غير محفوظة؛ هل تريد حفظها قبل طباعة ملف الإيواء؟",
                                       "ملف الإيواء", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    BtnSave_Click(Nothing, Nothing)
                End If
            End If
            ' The report is built only from the database. Nothing means no admission row matched
            ' this entry number.
            Dim report As RptAdmissionFile = BuildAdmissionFileReport(enterNoValue)
            If report Is Nothing Then
                StatusLabel.Text = "ملف الدخول غير موجود؛ تأكد من حفظه أولًا."
                Exit Sub
            End If
            ' The pages are generated before the report is handed to the shared viewer, which
            ' opens modally. The history entry is written only after the viewer closes, and only
            ' when nothing has thrown.
            report.CreateDocument()
            FrmReport.docViewer.DocumentSource = report
            FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()
            SetUserHistory(0, enterNoValue, "طباعة ملف إيواء",
                           "معاينة ملف الإيواء رقم [ " & enterNoValue & " ]  عند الساعة: " & Now() & " ")
        Catch ex As Exception
            ' Any failure here, including one raised inside the save handler, goes to the error
            ' details dialog with this method's name as its context.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickEwa.BtnPrintFile_Click", Me, ex.Message(), MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ' إعداد نموذج ملف الإيواء ببيانات الدخول والغرفة والفاتورة، وملاحظات التمريض المسجلة لهذا الدخول.
    Friend Function BuildAdmissionFileReport(enterNoValue As Long) As RptAdmissionFile
        ' Collects the admission, room, diagnosis, facility titles, printing user and, for closed
        ' admissions, stay and invoice details into one values object. Returns Nothing when the
        ' admission is missing so that each caller can show its own message.
        Dim cnn As String = MedicalClinicalSql.ConnectionString()
        Dim admission As AdmissionInfo = AdmissionRoomChargeService.ReadAdmission(cnn, enterNoValue)
        If admission Is Nothing Then
            Return Nothing
        End If

        ' Times use the invariant yyyy-MM-dd HH:mm format, so a missing entry time prints as empty
        ' text. The state wording depends only on IsClosed.
        Dim values As New RptAdmissionFile.AdmissionFileValues With {
            .EnterNo = admission.EnterNo.ToString(Globalization.CultureInfo.InvariantCulture),
            .SickName = admission.SickName, .SickBarcode = admission.SickBarcode, .EiadaName = admission.EiadaName,
            .EiadaTypeName = admission.EiadaTypeName, .DocName = admission.DocName,
            .RoomName = admission.RoomName, .BedNo = admission.BedNo, .IsDischarged = admission.IsClosed,
            .EnterText = If(admission.EnterAt Is Nothing, "", admission.EnterAt.Value.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture)),
            .StateText = If(admission.IsClosed, "مغلق بالخروج", "مفتوح")
        }
        ' The diagnosis comes from the Note column of TblEwa for this entry. The facility title
        ' and subtitle come from TblInfo.
        values.Diagnosis = OBJ.GetValue("SELECT Note FROM TblEwa WHERE EnterNo=" & enterNoValue, "Note")
        values.Facility = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
        values.FacilitySub = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
        ' User is parsed as a number to look up the user's name. If the name found is blank after
        ' trimming, the raw User text is printed instead.
        Dim printedByName As String = OBJ.GetValue("SELECT TOP(1) UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName")
        values.PrintedBy = If(printedByName.Trim() <> "", printedByName.Trim(), User)

        ' Exit time, stay length and invoice fields are filled only for a closed admission. For an
        ' open one they keep their defaults.
        If admission.IsClosed Then
            values.ExitText = If(admission.ExitAt Is Nothing, "", admission.ExitAt.Value.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
            ' Stay days are computed only when both times exist and the exit is not earlier than
            ' the entry; otherwise StayText is left unset.
            If admission.EnterAt IsNot Nothing AndAlso admission.ExitAt IsNot Nothing AndAlso admission.ExitAt.Value >= admission.EnterAt.Value Then
                values.StayText = AdmissionRoomChargeService.ComputeDays(admission.EnterAt.Value, admission.ExitAt.Value, Nothing).ToString(Globalization.CultureInfo.CurrentCulture) & " يوم"
            End If
            ' The room invoice is matched by entry number and by the admission's room item.
            ' Convert.ToInt32 rounds any fractional day count to a whole number.
            Dim invoice As AdmissionRoomInvoiceLink = AdmissionRoomChargeService.FindRoomInvoice(cnn, enterNoValue, admission.RoomItemID)
            values.InvoiceText = If(invoice Is Nothing, "لم تُنشأ", "رقم " & invoice.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture))
            values.InvoiceDaysText = If(invoice Is Nothing, "", Convert.ToInt32(invoice.Days).ToString(Globalization.CultureInfo.CurrentCulture))
        End If

        ' The nursing notes for this entry are passed alongside the values, and the footer
        ' branding is applied last.
        Dim report As New RptAdmissionFile()
        report.ConfigureReport(values, VelratoNursingNoteService.ListNotes(enterNoValue))
        VelratoReportBranding.ApplyFooter(report)
        Return report
    End Function

    ''' <summary>
    ''' تحميل سجل ملفات الدخول: ملفات المريض المحدد، أو ملفات الدخول المفتوحة كلها عند عدم تحديد مريض،
    ''' مع تحديد صف ملف الدخول الحالي إن وُجد.
    ''' </summary>
    Friend Sub BindRegister(sickNoValue As Long)
        Try
            ' A zero or negative patient number loads the open-admissions list. The patient-name
            ' column appears only then, at position 1, because a single-patient list already names
            ' the patient in the title.
            Dim register As DataTable = AdmissionRoomChargeService.ReadAdmissionRegister(MedicalClinicalSql.ConnectionString(), sickNoValue)
            GridControl1.DataSource = register
            colSickName.Visible = sickNoValue <= 0
            If sickNoValue <= 0 Then
                colSickName.VisibleIndex = 1
                RegisterTitle.Text = "ملفات الدخول المفتوحة الآن: " & register.Rows.Count.ToString(Globalization.CultureInfo.CurrentCulture)
            Else
                RegisterTitle.Text = "ملفات دخول المريض «" & SickName.Text.Trim() & "»: " & register.Rows.Count.ToString(Globalization.CultureInfo.CurrentCulture)
            End If
            ' After rebinding, the row for the current entry is focused and scrolled into view. A
            ' negative handle from LocateByValue means the row is absent, and focus is then left
            ' as the grid placed it.
            Dim enterNoValue As Long = OBJ.ToDec(EnterNo.Text, Nothing)
            If enterNoValue > 0 Then
                Dim rowHandle As Integer = GridView1.LocateByValue("EnterNo", enterNoValue)
                If rowHandle >= 0 Then
                    GridView1.FocusedRowHandle = rowHandle
                    GridView1.MakeRowVisible(rowHandle)
                End If
            End If
        Catch ex As Exception
            ' If the read fails, the title shows the message and the grid keeps the data source it
            ' had before.
            RegisterTitle.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSickEwa.BindRegister", "تعذر تحميل سجل ملفات الدخول: " & ex.Message)
        End Try
    End Sub

#Region "Admission from department"

    ''' <summary>
    ''' تجهيز ملف الدخول لقسم مسبق الاختيار: يُقرأ القسم ونوعه من رقمه (InitialEiadaNo) ويُعرضان في الشاشة،
    ''' ثم يُحدد المريض والطبيب والغرفة والسرير بعد ذلك في الشاشة.
    ''' </summary>
    Private Sub ApplyInitialDepartment()
        ' Does nothing when no department number was supplied.
        If InitialEiadaNo <= 0 Then Exit Sub
        Try
            ' The LEFT JOIN still returns a department that has no matching type. Its null type
            ' name becomes empty text.
            Dim dt As DataTable = OBJ.GetDataTable("SELECT TOP(1) a.EiadaNo, a.EiadaName, a.EiadaTypeNo, t.EiadaTypeName FROM TblEiada a LEFT JOIN TblEiadaType t ON t.EiadaTypeNo=a.EiadaTypeNo WHERE a.EiadaNo=" & InitialEiadaNo)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
            Dim dr As DataRow = dt.Rows(0)
            EiadaTypeNo.Text = OBJ.ToDec(dr("EiadaTypeNo"), Nothing)
            EiadaTypeName.Text = If(IsDBNull(dr("EiadaTypeName")), "", dr("EiadaTypeName").ToString())
            EiadaNo.Text = OBJ.ToDec(dr("EiadaNo"), Nothing)
            EiadaName.Text = If(IsDBNull(dr("EiadaName")), "", dr("EiadaName").ToString())
            ' The department name is copied into alqesm_name only when that box is empty, so a
            ' value already typed there is kept.
            If alqesm_name.Text.Trim() = "" Then alqesm_name.Text = EiadaName.Text
            ' The snapshot is taken after the programmatic fill, so the preset department alone
            ' does not mark the draft as dirty.
            TakeDraftSnapshot()
            StatusLabel.Text = "دخول جديد في قسم «" & EiadaName.Text.Trim() & "»: اختر المريض (F3) ثم الطبيب والغرفة والسرير، ثم التخزين (F10)."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSickEwa.ApplyInitialDepartment", "تعذر تجهيز القسم المختار: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' يتحقق من استكمال بيانات المريض اللازمة لملف الدخول (مكان الإقامة، هاتفه، اسم الأم، اسم الكفيل
    ''' وهاتفه)، ويعرض الناقص منها.
    ''' </summary>
    Private Function PatientDataComplete(patient As DataRow) As Boolean
        ' Each row of requiredColumns pairs a column name with the label shown to the user. A
        ' column counts as missing when the table lacks it, when its value is DBNull or when it
        ' holds only spaces. For example, blank MotherName and KafilMobile produce a message
        ' listing those two labels, and the method returns False.
        Dim missing As New List(Of String)
        Dim requiredColumns As String(,) = {{"SickPlace", "مكان الإقامة"}, {"Mobile", "رقم هاتف المريض"}, {"MotherName", "اسم الأم"},
                                           {"KafilName", "اسم الكفيل"}, {"KafilMobile", "رقم هاتف الكفيل"}}
        For c As Integer = 0 To requiredColumns.GetLength(0) - 1
            Dim columnName As String = requiredColumns(c, 0)
            If Not patient.Table.Columns.Contains(columnName) OrElse IsDBNull(patient(columnName)) OrElse patient(columnName).ToString().Trim() = "" Then
                missing.Add(requiredColumns(c, 1))
            End If
        Next
        If missing.Count = 0 Then Return True
        XtraMessageBox.Show("بيانات المريض ناقصة: " & String.Join("، ", missing) & "." & Environment.NewLine &
                            "أكملها من بطاقة الحالة ثم اختر المريض مرة أخرى.",
                            "بيانات المريض", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

#End Region

    Private Sub FillFreeBeds()
        ' The list is cleared first so that beds from a previously selected room never remain.
        ' When ItemID parses to zero, the list stays empty.
        bed_no.Properties.Items.Clear()

        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
            Exit Sub
        End If

        Try
            ' Each bed number returned for the room is added as a text item. If the read fails,
            ' the list stays empty and the reason appears in the status label.
            For Each free_bed_no As String In AdmissionRoomChargeService.ReadFreeBeds(MedicalClinicalSql.ConnectionString(),
                                                 OBJ.ToDec(ItemID.Text, Nothing), OBJ.ToDec(EnterNo.Text, Nothing))
                bed_no.Properties.Items.Add(free_bed_no)
            Next
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSickEwa.FillFreeBeds", "تعذر قراءة الأسرة الشاغرة للغرفة: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' لقطة لقيم بطاقة الدخول المعروضة؛ إذا اختلفت القيم الحالية عن اللقطة يُعتبر الملف به تعديلات
    ''' غير محفوظة، ويُعرض حفظه قبل طباعة ملف الإيواء.
    ''' </summary>
    Friend Sub TakeDraftSnapshot()
        ' Stores the current joined field values. IsDraftDirty compares later values against this
        ' stored text.
        draftSnapshot = DraftValues()
    End Sub

    Private Function DraftValues() As String
        ' Ten display values are joined with "|" in a fixed order. Changing any one of them, for
        ' example bed_no from "3" to "4", changes the whole string.
        Return String.Join("|", New String() {SickNo.Text, EiadaTypeNo.Text, EiadaNo.Text, DocNo.Text, ItemID.Text,
                                              bed_no.Text, alqesm_name.Text, enter_date.Text, txt_enter_time.Text, note.Text})
    End Function

    Friend Function IsDraftDirty() As Boolean
        ' بطاقة فارغة بلا مريض ولا رقم دخول لا تُعد بها تعديلات.
        If OBJ.ToDec(SickNo.Text, Nothing) = 0 AndAlso OBJ.ToDec(EnterNo.Text, Nothing) = 0 Then Return False
        ' The comparison is ordinal, so even a change in letter case or spacing in any field
        ' counts as an unsaved edit.
        Return Not String.Equals(draftSnapshot, DraftValues(), StringComparison.Ordinal)
    End Function

#Region "Admission status line"
    ''' <summary>
    ''' عرض حالة ملف الدخول الحالي في شريط الحالة: رقم الدخول وحالته ومدة الإقامة وفاتورة الإيواء
    ''' المرتبطة بهذا الدخول.
    ''' </summary>
    Friend Sub UpdateAdmissionStatusLine()
        ' Exits quietly if the label does not exist yet. The nursing tab is then refreshed with
        ' False before anything else, even for a new, unsaved file.
        If StatusLabel Is Nothing Then Exit Sub
        RefreshNursingTab(False)
        Dim enterNoValue As Long = OBJ.ToDec(EnterNo.Text, Nothing)
        If enterNoValue <= 0 Then
            StatusLabel.Text = "ملف دخول جديد: اختر المريض ثم القسم والطبيب والغرفة والسرير، ثم التخزين (F10)."
            AdmissionStrip.Text = "ملف جديد لم يُحفظ بعد"
            Exit Sub
        End If

        Try
            ' When no record is found, or when anything throws, both labels fall back to showing
            ' only the entry number, so no error text reaches the status line.
            Dim admission As AdmissionInfo = AdmissionRoomChargeService.ReadAdmission(MedicalClinicalSql.ConnectionString(), enterNoValue)
            If admission Is Nothing Then
                StatusLabel.Text = "ملف الدخول رقم " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
                AdmissionStrip.Text = "رقم الدخول: " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
                Exit Sub
            End If

            Dim invoice As AdmissionRoomInvoiceLink = AdmissionRoomChargeService.FindRoomInvoice(MedicalClinicalSql.ConnectionString(), enterNoValue, admission.RoomItemID)
            ' The invoice is described twice: a full sentence for the status label and a short
            ' form for the admission strip.
            Dim invoiceText As String = If(invoice Is Nothing,
                                           "فاتورة الإيواء: لم تُنشأ بعد.",
                                           "فاتورة الإيواء رقم " & invoice.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & " (" & Convert.ToInt32(invoice.Days).ToString(Globalization.CultureInfo.CurrentCulture) & " يوم).")
            Dim invoiceShort As String = If(invoice Is Nothing,
                                            "لم تُنشأ", "رقم " & invoice.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & " (" & Convert.ToInt32(invoice.Days).ToString(Globalization.CultureInfo.CurrentCulture) & " يوم)")

            If admission.IsClosed Then
                Dim exitText As String = If(admission.ExitAt Is Nothing, "", admission.ExitAt.Value.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
                StatusLabel.Text = "ملف الدخول رقم " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture) & " مغلق بالخروج " & exitText & ". " & invoiceText
                AdmissionStrip.Text = "رقم الدخول: " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture) & "   |   الخروج: " & exitText & "   |   فاتورة الإيواء: " & invoiceShort
            Else
                ' For an open admission, the days are counted from the entry time to now through
                ' ComputeDays. A missing entry time gives 0.
                Dim currentDays As Integer = If(admission.EnterAt Is Nothing, 0, AdmissionRoomChargeService.ComputeDays(admission.EnterAt.Value, Date.Now, Nothing))
                StatusLabel.Text = "ملف الدخول رقم " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture) & " مفتوح منذ " & currentDays.ToString(Globalization.CultureInfo.CurrentCulture) & " يوم. " & invoiceText &
                                   "  الخروج من «إثبات الخروج» (F6)."
                AdmissionStrip.Text = "رقم الدخول: " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture) & "   |   مقيم منذ " & currentDays.ToString(Globalization.CultureInfo.CurrentCulture) & " يوم   |   فاتورة الإيواء: " & invoiceShort
            End If
        Catch ex As Exception
            StatusLabel.Text = "ملف الدخول رقم " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
            AdmissionStrip.Text = "رقم الدخول: " & enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
        End Try
    End Sub
#End Region

#Region "Discharge dialog"
    ''' <summary>
    ''' إثبات الخروج من داخل شاشة الدخول: يفتح نافذة الخروج لملف الدخول الحالي، ثم يعيد تحميل الملف
    ''' ويحدّث شريط الحالة.
    ''' </summary>
    Private Sub OpenDischargeDialog()
        Dim enterNoValue As Long = OBJ.ToDec(EnterNo.Text, Nothing)
        If enterNoValue <= 0 Then
            XtraMessageBox.Show(Me, "احفظ ملف الدخول أولًا أو اختره من السجل.", "إثبات الخروج", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The discharge results are copied out inside the Using block because the dialog is
        ' disposed at End Using.
        Dim dischargedPreviousDays As Integer
        Dim dischargedChargeDays As Integer
        Dim dischargedChargePrice As Decimal
        Using frm As New FrmAdmissionDischarge()
            frm.EnterNo = enterNoValue
            ' If the dialog is cancelled or closed without a discharge, the screen is left
            ' unchanged.
            If frm.ShowDialog(Me) <> DialogResult.OK OrElse Not frm.Discharged Then Exit Sub
            dischargedPreviousDays = frm.PreviousDays
            dischargedChargeDays = frm.ChargeDays
            dischargedChargePrice = frm.ChargePrice
        End Using

        ' The record is reloaded by setting EnterNo and calling its KeyDown handler with Nothing
        ' arguments. AfterDischarge then receives the charge figures from the dialog, and finally
        ' the status line is rebuilt.
        EnterNo.Text = enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
        EnterNo_KeyDown(Nothing, Nothing)
        HospitalAdmissionUi.AfterDischarge(Me, enterNoValue, dischargedPreviousDays, dischargedChargeDays, dischargedChargePrice)
        UpdateAdmissionStatusLine()
    End Sub
#End Region

#Region "WhatsApp notifications"
    ''' <summary>
    ''' يسأل عن إرسال نموذج ملف الدخول إلى الطبيب المعالج عبر واتساب، وعند القبول يُضاف التقرير مع
    ''' رسالة إلى قائمة الإرسال؛ ويقتصر الأمر على المستخدمين المصرح لهم بالواتساب.
    ''' </summary>
    Friend Sub OfferAdmissionWhatsApp(enterNoValue As Long)
        Try
            ' Three checks end the method without a message: a valid entry number, access to the
            ' WhatsApp screen and the current user's bar permission.
            If enterNoValue <= 0 Then Exit Sub
            If Not GlobalVariables.FormAccess("الواتساب", False) Then Exit Sub
            If Not VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) Then Exit Sub

            Dim admission As AdmissionInfo = AdmissionRoomChargeService.ReadAdmission(MedicalClinicalSql.ConnectionString(), enterNoValue)
            ' A doctor number and a non-blank doctor name are both required before the user is
            ' asked anything.
            If admission Is Nothing OrElse admission.DocNo <= 0 Then Exit Sub
            Dim docName As String = admission.DocName.Trim()
            If docName = "" Then Exit Sub
            ' A TreeID of zero or below skips the account-phone lookup. The recipient number then
            ' starts empty and is resolved below.
            Dim treeItemNo As Long = OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(TreeID,0) AS TreeID FROM TblDoctor WHERE ISNULL(Del,0)<>1 AND DocNo=" & admission.DocNo, "TreeID"), Nothing)
            Dim question As String = "هل تريد إرسال نموذج ملف الدخول إلى الطبيب المعالج «" & docName & "» عبر واتساب؟"
            ' The second button, No, is the default, so pressing Enter by accident sends nothing.
            If XtraMessageBox.Show(Me, question, "إرسال عبر واتساب", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

            Dim runtimeResult As SilaWhatsAppRuntimeCreateResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
            If Not runtimeResult.Succeeded Then
                XtraMessageBox.Show(Me, runtimeResult.UserMessageArabic, "إرسال عبر واتساب", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The runtime is disposed when this block ends, whether or not the send is queued.
            Using runtime = runtimeResult.Runtime
                Dim queueIntent As New FrmAdmissionWhatsAppQueueIntent(runtime, enterNoValue)
                Dim countryCode As String = String.Empty
                Dim mobileNo As String = String.Empty
                Dim recipientName As String = "الطبيب المعالج «" & docName & "»"
                If treeItemNo > 0 Then
                    Dim accountPhone As SilaWhatsAppAccountPhone = queueIntent.Runtime.ReadAccountPhone(treeItemNo)
                    countryCode = accountPhone.CountryCode : mobileNo = accountPhone.MobileNo
                End If
                Dim recipientValidationError As String = String.Empty
                ' TryResolve may call the recipient editor to ask for a phone number by name. A
                ' False result ends the method without a message, and recipientValidationError is
                ' passed on to the preview.
                If Not SilaWhatsAppRecipientPhoneWorkflow.TryResolve(countryCode, mobileNo, recipientName,
                                                                     Function(name As String) FrmWhatsAppRecipientEditor.RequestAccountPhone(Me, name),
                                                                     recipientValidationError) Then Exit Sub

                ' The document is generated before the preview is written, and DataNo carries the
                ' entry number as invariant text.
                queueIntent.DataReport = BuildAdmissionFormReport(enterNoValue)
                If queueIntent.DataReport Is Nothing Then Exit Sub
                queueIntent.DataReport.CreateDocument()
                queueIntent.DataNo = enterNoValue.ToString(Globalization.CultureInfo.InvariantCulture)
                ' Preview files are written under the temp folder, in TelvaBex\WhatsApp\Reports.
                Dim preview As SilaWhatsAppReportPreview = SilaWhatsAppReportSendWorkflow.CreatePreview(
                    IO.Path.Combine(IO.Path.GetTempPath(), "TelvaBex", "WhatsApp", "Reports"),
                    "نموذج ملف دخول", queueIntent.DataNo, recipientValidationError, VelratoHospitalAdmissionWhatsApp.BuildMessage(admission), AddressOf queueIntent.SaveDocument)
                ' The doctor's tree item is stored as a nullable value: Nothing when there is no
                ' positive TreeID.
                queueIntent.dataDocName = If(treeItemNo <= 0, CType(Nothing, Long?), treeItemNo)
                ' The confirmation callback always returns True, so the preview goes straight to
                ' queueIntent.Save without a further prompt.
                Dim sendResult = SilaWhatsAppReportSendWorkflow.Execute(preview, Function(previewSent As SilaWhatsAppReportPreview) True, AddressOf queueIntent.Save)
                If sendResult.Queued Then
                    ' The background worker is started only after a successful queue. If it is not
                    ' running, its message is appended to the status text.
                    Dim workerStart As SilaWhatsAppApplicationWorkerStartResult = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                    Dim workerStatus As String = If(workerStart.IsRunning, String.Empty, " " & workerStart.UserMessageArabic)
                    StatusLabel.Text = "أُضيف نموذج ملف الدخول إلى قائمة إرسال واتساب للطبيب «" & docName & "»." & workerStatus
                End If
            End Using
        Catch
            ' Every failure in this method ends with the same fixed message, noting that the
            ' admission file itself is saved. The exception details are not shown.
            StatusLabel.Text = "تعذر تجهيز إرسال واتساب لنموذج الدخول؛ ملف الدخول محفوظ."
        End Try
    End Sub
#End Region

#Region "Disposed"
    ''' <summary>
    ''' The designer components are disposed only when disposing is True. The base Dispose always
    ''' runs in Finally, even if disposing the components throws.
    ''' </summary>
    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

End Class
