' Gates hospital admission actions on per-user permission flags and runs the room (lodging)
' invoice workflow for a discharged admission. TryCreateRoomInvoice reads the admission and
' requires both entry and exit times. It reuses an invoice already linked to the admission instead
' of creating a second one. Otherwise it checks the room price, the patient account and the
' service book, then opens FrmSickFatora in room-charge mode and returns the saved invoice id.
' AfterDischarge either offers to open a linked invoice whose day count no longer matches, or
' hands off to TryCreateRoomInvoice when automatic room invoicing is enabled.
Imports DevExpress.XtraEditors

Public NotInheritable Class HospitalAdmissionUi
    ''' <summary>
    ''' Title used by every message box in this class.
    ''' </summary>
    Private Const Caption As String = "فاتورة الإيواء"

    ''' <summary>
    ''' The private constructor blocks instances, so callers use only the shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' User number 0 passes every check. For other users the flag is read from the UserDr row. A
    ''' missing row, table or column, or a DBNull value, denies. A value that converts to a non-zero
    ''' decimal grants, so 1 or "1" gives True and 0 gives False. A value that cannot be converted
    ''' falls into the Catch and denies.
    ''' </summary>
    Public Shared Function HasPermission(ByVal column As String) As Boolean
        If MedicalClinicalSql.UserNo() = 0 Then
            Return True
        End If

        If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(column) OrElse UserDr.IsNull(column) Then
            Return False
        End If

        Try
            Return Convert.ToDecimal(UserDr(column), Globalization.CultureInfo.InvariantCulture) <> 0D
        Catch
            Return False
        End Try
    End Function

    Public Shared Function CanOpenDoctorFollowUp() As Boolean
        ' Both the user-row flag and the module access service must allow the doctor card.
        Return HasPermission("BarHospitalDoctorCard") AndAlso VelratoModuleAccessService.PermissionAvailable("BarHospitalDoctorCard")
    End Function

    Public Shared Sub OpenDoctorFollowUp(ByVal owner As Form, ByVal enterNo As Long)
        ' Non-positive admission numbers are ignored without any message.
        If enterNo <= 0 Then Exit Sub

        ' The first doctor card still open is reused: it is restored if minimized, activated and
        ' given the admission, and the method returns so no second card is created.
        For Each frm As FrmDoctorCard In Application.OpenForms.OfType(Of FrmDoctorCard)()
            If Not frm.IsDisposed Then
                If frm.WindowState = FormWindowState.Minimized Then
                    frm.WindowState = FormWindowState.Normal
                End If
                frm.Activate()
                frm.OpenAdmissionFollowUp(enterNo)
                Return
            End If
        Next

        ' When no card is open, the admission number is stored as pending on the new form instead
        ' of being opened directly.
        Dim doctorForm As New FrmDoctorCard With {
            .PendingFollowUpEnterNo = enterNo
        }
        VelratoFormPlacement.CenterOnOwner(doctorForm, owner, True)
        doctorForm.Show(owner)
    End Sub

    ''' <summary>
    ''' ينشئ فاتورة الإيواء تلقائيًا للملف المنتهي بخروج القبول؛ أيامه تُحسب من الدخول إلى الخروج أو من
    ''' تعديل الخارج يدويًا.إن وُجدت فاتورة مسجلة لهذا الدخول تفتح بدل إنشاء ثانية.
    ''' يُرجع رقم الفاتورة عند الفتح/الإنشاء وإلا صفرًا.
    ''' </summary>
    Public Shared Function TryCreateRoomInvoice(ByVal owner As IWin32Window, ByVal enterNo As Long) As Long
        ' Zero days and zero price mean "no override", so the full overload falls back to computed
        ' units and the room's own price.
        Return TryCreateRoomInvoice(owner, enterNo, 0, 0D)
    End Function

    ''' <summary>
    ''' إنشاء فاتورة الإيواء (وضع غرفة القبول) من البيانات الجاهزة، مع إمكانية تجاوز الأيام
    ''' والسعر – التجاوزات غير المحفوظة من نافذة الإيواء تمرر هنا لتفتح الفاتورة بها مباشرة.
    ''' </summary>
    Public Shared Function TryCreateRoomInvoice(ByVal owner As IWin32Window, ByVal enterNo As Long, ByVal daysOverride As Integer, ByVal priceOverride As Decimal) As Long
        ' The permission is checked before any database read.
        If Not HasPermission("BarHospitalKhedma") Then
            XtraMessageBox.Show(owner, "لـيـس لـديـك صلاحية فاتورة الخدمة؛ اطلبها من مشرف النظام.", Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        Dim admission As AdmissionInfo = AdmissionRoomChargeService.ReadAdmission(connectionString, enterNo)
        If admission Is Nothing Then
            XtraMessageBox.Show(owner, "ملف الدخول غير موجود.", Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        ' Both timestamps are required because the day units are computed from them.
        If Not admission.ExitAt.HasValue OrElse Not admission.EnterAt.HasValue Then
            XtraMessageBox.Show(owner, "أثبت خروج المريض أولًا؛ أيام الغرفة تُحسب من الدخول إلى الخروج.", Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return 0
        End If

        ' The lookup is keyed by the admission and its room item. When a link is found, its id is
        ' returned whether or not the user chooses to open it, so a non-zero result means the
        ' invoice either already existed or was created.
        Dim existing As AdmissionRoomInvoiceLink = AdmissionRoomChargeService.FindRoomInvoice(connectionString, enterNo, admission.RoomItemID)
        If existing IsNot Nothing Then
            If XtraMessageBox.Show(owner, "توجد فاتورة إيواء لهذا الدخول برقم " & existing.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
                                   "؛ لا تُنشأ فاتورة ثانية." & Environment.NewLine & "هل تريد فتحها؟",
                                   Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                OpenInvoice(owner, existing.FatoraID, existing.DocumentType)
            End If
            Return existing.FatoraID
        End If

        ' The room item must be positive in every case. A zero room price is accepted only when a
        ' positive price override is supplied.
        If admission.RoomItemID <= 0 OrElse (admission.RoomPrice <= 0D AndAlso priceOverride <= 0D) Then
            XtraMessageBox.Show(owner, "الغرفة غير محددة أو سعرها صفر في شاشة الغرف؛ حدد السعر ثم أعد المحاولة.",
                                Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        ' A positive daysOverride wins outright: an override of 3 gives 3 whatever the dates are.
        ' An override of 0 lets ComputeUnits derive the days from entry, exit and the effective
        ' care type.
        Dim units As Integer = If(daysOverride > 0, daysOverride, AdmissionRoomChargeService.ComputeUnits(admission.EnterAt.Value, admission.ExitAt.Value, admission.EffectiveCareType))
        Dim accountError As String = ""
        ' A non-positive account result aborts. The service's error text is shown when it is
        ' non-empty, otherwise a generic message.
        If HospitalPatientAccount.EnsurePatientAccount(admission.SickNo, accountError) <= 0 Then
            XtraMessageBox.Show(owner, If(accountError = "", "تعذر تجهيز حساب المريض.", accountError), Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        ' The service book is resolved for the current user and must be positive and pass the
        ' branch check in BookUsableNow.
        Dim serviceBook As Long = AdmissionRoomChargeService.ResolveServiceBook(connectionString, MedicalClinicalSql.UserNo())
        If serviceBook <= 0 OrElse Not BookUsableNow(serviceBook) Then
            XtraMessageBox.Show(owner, "حدد دفتر «فاتورة خدمة» واحدًا مخوّلًا لهذا المستخدم لإنشاء فاتورة الإيواء تلقائيًا، أو أنشئها يدويًا من شاشة فاتورة الخدمة.",
                                Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return 0
        End If

        ' The Using block disposes the form after the dialog closes. The saved id is read inside
        ' the block, before disposal.
        Using sickFatora As New FrmSickFatora()
            sickFatora.AdmissionRoomChargeMode = True
            sickFatora.DocumentType_Sheet = serviceBook
            sickFatora.SelectedSickNo = admission.SickNo
            sickFatora.SelectedEnterNo = enterNo
            sickFatora.SelectedEiadaTypeNo = admission.EiadaTypeNo
            sickFatora.SelectedEiadaNo = admission.EiadaNo
            sickFatora.SelectedDocNo = admission.DocNo
            sickFatora.SelectedEiadaTypeName = admission.EiadaTypeName
            sickFatora.SelectedEiadaName = admission.EiadaName
            sickFatora.SelectedDocName = admission.DocName
            sickFatora.RoomId = admission.RoomItemID
            sickFatora.RoomKmia = units
            ' A non-positive override is normalised to 0, leaving the form to use the room's
            ' price.
            sickFatora.RoomPriceOverride = If(priceOverride > 0D, priceOverride, 0D)
            sickFatora.MinimizeBox = False
            sickFatora.ShowDialog(owner)

            Return sickFatora.SavedRoomInvoiceID
        End Using
    End Function

    ''' <summary>
    ''' Reads the non-deleted sheet row. When no row is returned or the table has no BranchID
    ''' column, the book counts as usable. Otherwise the branch scope decides. Any exception makes
    ''' the book unusable.
    ''' </summary>
    Private Shared Function BookUsableNow(ByVal bookId As Long) As Boolean
        Try
            Dim dt As DataTable = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & bookId.ToString(Globalization.CultureInfo.InvariantCulture))
            If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse Not dt.Columns.Contains("BranchID") Then Return True
            Return VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(dt.Rows(0)("BranchID")))
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub OpenInvoice(ByVal owner As IWin32Window, ByVal fatoraId As Long, ByVal documentType As Long)
        ' Non-positive invoice ids are ignored.
        If fatoraId <= 0 Then Exit Sub
        Using sickFatora As New FrmSickFatora()
            ' The document type is applied only when it is positive; otherwise the form keeps its
            ' own setting.
            If documentType > 0 Then
                sickFatora.DocumentType_Sheet = documentType
            End If
            sickFatora.FatNo = fatoraId
            sickFatora.MinimizeBox = False
            sickFatora.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>طلب حساب الإيواء التلقائي بمجرد إثبات الخروج عند تفعيل «حساب الإيواء من غرف المريض».</summary>
    Public Shared Sub AfterDischarge(ByVal owner As IWin32Window, ByVal enterNo As Long, ByVal previousDays As Integer)
        ' Passes zero days and zero price, so any created invoice uses computed units and the
        ' room's price.
        AfterDischarge(owner, enterNo, previousDays, 0, 0D)
    End Sub

    ''' <summary>
    ''' بعد إثبات الخروج من الإيواء: إن وُجدت فاتورة إيواء مسجلة والأيام
    ''' غيّرت الفترة فلا تعدل الفاتورة تلقائيًا — تُطرح الأيام الجديدة لفتحها يدويًا؛ وإن لم تكن قد
    ''' أنشئت فاتورة (وكان إنشاؤها تلقائيًا مفعلًا) تُنشأ بالأيام والسعر الممررين.
    ''' </summary>
    Public Shared Sub AfterDischarge(ByVal owner As IWin32Window, ByVal enterNo As Long, ByVal previousDays As Integer, ByVal chargeDays As Integer, ByVal chargePrice As Decimal)
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        Dim admission As AdmissionInfo = AdmissionRoomChargeService.ReadAdmission(connectionString, enterNo)
        ' Exits silently when the admission or either timestamp is missing, unlike
        ' TryCreateRoomInvoice, which explains the refusal to the user.
        If admission Is Nothing OrElse Not admission.ExitAt.HasValue OrElse Not admission.EnterAt.HasValue Then Exit Sub

        Dim existing As AdmissionRoomInvoiceLink = AdmissionRoomChargeService.FindRoomInvoice(connectionString, enterNo, admission.RoomItemID)
        If existing IsNot Nothing Then
            ' Recomputes the days from the new exit and compares them with the days stored on the
            ' link. For example, stored 4 against new 5 prompts the user, while equal counts do
            ' nothing. The invoice itself is never edited here.
            Dim newDays As Integer = AdmissionRoomChargeService.ComputeUnits(admission.EnterAt.Value, admission.ExitAt.Value, admission.EffectiveCareType)
            If Convert.ToInt32(existing.Days) <> newDays Then
                If XtraMessageBox.Show(owner, "فاتورة الإيواء رقم " & existing.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
                                       " محسوبة على " & Convert.ToInt32(existing.Days).ToString(Globalization.CultureInfo.CurrentCulture) &
                                       " يوم، والخروج الجديد يعطي " & newDays.ToString(Globalization.CultureInfo.CurrentCulture) & " يوم." & Environment.NewLine &
                                       "لا تتغير الفاتورة تلقائيًا. هل تريد فتحها لتعديل الأيام من شاشتها؟",
                                       Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OpenInvoice(owner, existing.FatoraID, existing.DocumentType)
                End If
                Exit Sub
            End If
        ElseIf HospitalInpatientSettings.AutoRoomInvoiceEnabled() Then
            TryCreateRoomInvoice(owner, enterNo, chargeDays, chargePrice)
        End If
    End Sub
End Class
