' Discharge dialog for one admission file. On load it reads the admission, its attached services
' and the admission-fee item, fills the patient, room, entry and exit fields, and decides whether
' days, price and total may be edited. Changes to the exit date or time go through Recalculate,
' which refreshes units and total. Edits to days, price and total feed each other, and the syncing
' and loadingValues flags stop programmatic writes from re-triggering the handlers. Confirming
' calls the discharge service, logs history and exposes corrected days and price through
' ChargeDays and ChargePrice, which the caller reads after an OK result. EnterNo must be set
' before the form loads.
Imports System.Globalization

Partial Public Class FrmAdmissionDischarge

    ''' <summary>رقم ملف الدخول المراد إثبات خروجه (يُعبأ قبل الفتح).</summary>
    Public Property EnterNo As Long

    ''' <summary>True بعد التأكيد وكتابة وقت الخروج.</summary>
    Public ReadOnly Property Discharged As Boolean
        Get
            ' Set only in ConfirmClicked, after the discharge service returns an empty message.
            Return dischargedValue
        End Get
    End Property

    ''' <summary>الأيام/وحدات الفترة المحاسبة الحالية (قبل أي تعديل) — لتعديل شهادة الخروج.</summary>
    Public ReadOnly Property PreviousDays As Integer
        Get
            ' Filled only when the admission was already closed and both stored times exist, by
            ' running ComputeUnits over the old entry and exit; otherwise it stays 0.
            Return previousDaysValue
        End Get
    End Property

    ''' <summary>الأيام المصحَّحة التي اختارها المستخدم (0 = تبقى كما هي) لكتابة فاتورة التصحيح بعد الخروج.</summary>
    Public ReadOnly Property ChargeDays As Integer
        Get
            ' Set at confirm only in editable mode. For example, computed 3 and typed 4 gives 4,
            ' while typed 3 gives 0.
            Return chargeDaysValue
        End Get
    End Property

    ''' <summary>السعر الجديد للوحدة الذي اختاره المستخدم (0 = يبقى كما هو) لكتابة فاتورة/إشعار فرق سعر.</summary>
    Public ReadOnly Property ChargePrice As Decimal
        Get
            ' Set at confirm only when price editing is permitted, the price is positive and it
            ' differs from the room price rounded to three places.
            Return chargePriceValue
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the read failed or found nothing; the handlers test this and return early.
    ''' </summary>
    Private info As AdmissionInfo
    Private dischargedValue As Boolean
    Private previousDaysValue As Integer

    ''' <summary>معطّل أثناء تعبئة القيم دفعة واحدة.</summary>
    Private loadingValues As Boolean

    Private chargeDaysValue As Integer
    Private chargePriceValue As Decimal

    ''' <summary>الأيام المحسوبة من وقتي الدخول والخروج المحددين.</summary>
    Private computedDays As Integer

    ''' <summary>True إذا غيّر المستخدم عدد الأيام يدويًا عن القيمة المحسوبة.</summary>
    Private daysOverridden As Boolean

    ''' <summary>يمنع إعادة دخول أحداث التغيير أثناء تحديث القيم برمجيًا.</summary>
    Private syncing As Boolean

    ''' <summary>True إذا كان التعديل مسموحًا (أول إثبات خروج والفاتورة لم تُكتب).</summary>
    Private editable As Boolean

    ''' <summary>True إذا كان يجوز تغيير السعر/القيمة يدويًا.</summary>
    Private priceEditable As Boolean

    ''' <summary>الخدمات المرفقة وأيامها لسعر اليوم (تُجمع وتُحسب تلقائيًا).</summary>
    Private attachedServices As DataTable

    ''' <summary>سلعة رسم ملف الدخول (بند ثابت يُحصّل كبند مستقل ويضاف لقيمة الغرفة).</summary>
    Private admissionFeeItemId As Long
    ''' <summary>
    ''' Added to every total along with the room and attached amounts. It is 0 when no fee item is
    ''' set or its price cannot be read.
    ''' </summary>
    Private admissionFeeAmount As Decimal

Private Sub FormLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skips database access while the form is hosted by the designer.
        If DesignMode Then Return

        Try
            ' A read error becomes a status message instead of an exception, leaving info Nothing
            ' so the dialog stays open but cannot confirm.
            info = AdmissionRoomChargeService.ReadAdmission(MedicalClinicalSql.ConnectionString(), EnterNo)
        Catch ex As Exception
            info = Nothing
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, NameOf(FrmAdmissionDischarge) & "." & NameOf(FormLoaded), ex.Message)
        End Try

        If info Is Nothing Then
            BtnConfirm.Enabled = False
            ' The generic message is used only when the catch did not already write a failure
            ' message.
            If StatusLabel.Text = "" Then StatusLabel.Text = "ملف الدخول غير موجود أو محذوف."
            Return
        End If

        ' Care type 1 switches the labels to hours; any other value is shown as days.
        Dim careType As Integer = info.EffectiveCareType
        DaysLabel.Text = If(careType = 1, "ساعات الغرفة :", "أيام الغرفة :")
        PriceLabel.Text = If(careType = 1, "سعر الساعة :", "سعر اليوم :")
        DaysText.ToolTip = If(careType = 1,
            "ساعات الغرفة؛ تُحسب من الدخول إلى الخروج (أي جزء من ساعة = ساعة) ويمكن تعديلها",
            "أيام الغرفة؛ تُحسب من الدخول إلى الخروج (أي جزء من يوم = يوم) ويمكن تعديلها")

        Try
            ' A failure here is tolerated; Nothing simply makes the attached amount 0.
            attachedServices = AdmissionRoomChargeService.ReadAttachedServices(MedicalClinicalSql.ConnectionString(), info.RoomItemID)
        Catch
            attachedServices = Nothing
        End Try

        ' The id must be set first because ReadFeeAmount reads admissionFeeItemId.
        admissionFeeItemId = HospitalInpatientSettings.AdmissionFileFeeItemID()
        admissionFeeAmount = ReadFeeAmount()

        ' Keeps the change handlers and Recalculate idle while fields are filled, so totals are
        ' computed once at the end.
        loadingValues = True
        Try
            PatientText.Text = info.SickName & If(info.SickBarcode = "", "", "  (" & info.SickBarcode & ")")
            RoomText.Text = info.RoomName & If(info.BedNo = "", "", " | " & info.BedNo)
            EnterText.Text = If(info.EnterAt Is Nothing, "", info.EnterAt.Value.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
            PriceText.EditValue = Math.Round(info.RoomPrice, 3)

            ' Uses the stored exit when correcting a closed admission, otherwise the current time.
            ' The time editor keeps only hour and minute, on a fixed placeholder date.
            Dim defaultExit As Date = If(info.ExitAt, Date.Now)
            ExitDate.EditValue = defaultExit.Date
            ExitTime.EditValue = New Date(2000, 1, 1, defaultExit.Hour, defaultExit.Minute, 0)
            If info.IsClosed Then
                HeaderLabel.Text = "تصحيح وقت خروج المريض"
                BtnConfirm.Text = "حفظ وقت الخروج"
                If info.EnterAt IsNot Nothing AndAlso info.ExitAt IsNot Nothing Then
                    previousDaysValue = AdmissionRoomChargeService.ComputeUnits(info.EnterAt.Value, info.ExitAt.Value, careType)
                End If
            End If

            ' Editing is allowed only on a first discharge, with no room invoice yet and automatic
            ' room invoices enabled. Price and total also need the ChangeSarPay permission.
            editable = Not info.IsClosed AndAlso info.RoomInvoiceID = 0 AndAlso HospitalInpatientSettings.AutoRoomInvoiceEnabled()
            priceEditable = editable AndAlso HospitalAdmissionUi.HasPermission("ChangeSarPay")
            DaysText.Properties.ReadOnly = Not editable
            PriceText.Properties.ReadOnly = Not priceEditable
            TotalText.Properties.ReadOnly = Not priceEditable
            DaysText.TabStop = editable
            PriceText.TabStop = priceEditable
            TotalText.TabStop = priceEditable
            BtnRecalc.Visible = editable
            If editable AndAlso Not priceEditable Then
                PriceText.ToolTip = "تعديل السعر والقيمة لمن يملك صلاحية «تغيير سعر البيع في الفواتير»."
                TotalText.ToolTip = PriceText.ToolTip
            End If
        Finally
            loadingValues = False
        End Try

        ' Runs after Finally has reset loadingValues; called inside the Try, it would return
        ' immediately.
        Recalculate()
    End Sub

    ''' <summary>قراءة رقم من محرر بأمان (فارغ/مفقود = 0).</summary>
    Private Shared Function ReadNumber(editor As DevExpress.XtraEditors.TextEdit) As Decimal
        ' Any conversion error yields 0 instead of throwing, so a half-typed value counts as zero
        ' in totals.
        Try
            If editor.EditValue Is Nothing OrElse TypeOf editor.EditValue Is DBNull Then Return 0D
            Return Convert.ToDecimal(editor.EditValue, CultureInfo.CurrentCulture)
        Catch
            Return 0D
        End Try
    End Function

    Private Function CurrentDays() As Integer
        ' Negative values clamp to 0. Math.Round on a Decimal rounds halves to even, so 2.5
        ' becomes 2.
        Return CInt(Math.Max(0D, Math.Round(DaysText.Value)))
    End Function

    Private Sub SetNumber(editor As DevExpress.XtraEditors.TextEdit, value As Decimal)
        ' The flag makes the EditValueChanged handler fired by this write return at once, and
        ' Finally clears it even if the write throws.
        syncing = True
        Try
            editor.EditValue = value
        Finally
            syncing = False
        End Try
    End Sub

    Private Sub ClearAmounts()
        syncing = True
        Try
            ' Empties days and total under the syncing guard; the price is left untouched.
            DaysText.EditValue = Nothing
            TotalText.EditValue = Nothing
        Finally
            syncing = False
        End Try
    End Sub

    ''' <summary>دمج تاريخ وساعة الخروج المختارين.</summary>
    Private Function SelectedExitAt() As Date?
        ' Returns Nothing when either editor is empty. The date comes from the date editor and
        ' hour and minute from the time editor, with seconds set to zero, so 14:37:52 becomes
        ' 14:37:00.
        If ExitDate.EditValue Is Nothing OrElse ExitTime.EditValue Is Nothing Then Return Nothing
        Dim datePart As Date = Convert.ToDateTime(ExitDate.EditValue, CultureInfo.CurrentCulture).Date
        Dim timeValue As Date = Convert.ToDateTime(ExitTime.EditValue, CultureInfo.CurrentCulture)
        Return datePart.Add(New TimeSpan(timeValue.Hour, timeValue.Minute, 0))
    End Function

    ''' <summary>يحسب الأيام من وقتي الدخول والخروج ويعيد القيم المحسوبة.</summary>
    Private Sub Recalculate()
        If loadingValues OrElse info Is Nothing Then Return

        Dim exitAt = SelectedExitAt()
        ' Without both times no amount can be computed, so the amounts are cleared and confirm is
        ' disabled.
        If Not exitAt.HasValue OrElse info.EnterAt Is Nothing Then
            ClearAmounts()
            StatusLabel.Text = "حدد تاريخ وساعة الخروج."
            BtnConfirm.Enabled = False
            Return
        End If
        ' Only a strictly earlier exit is rejected; equal times pass through to ComputeUnits.
        If exitAt.Value < info.EnterAt.Value Then
            ClearAmounts()
            StatusLabel.Text = "وقت الخروج قبل وقت الدخول؛ صحّحه."
            BtnConfirm.Enabled = False
            Return
        End If

        computedDays = AdmissionRoomChargeService.ComputeUnits(info.EnterAt.Value, exitAt.Value, info.EffectiveCareType)
        ' A manual days override survives exit changes, and only the total is rebuilt from the
        ' typed days.
        If Not daysOverridden Then SetNumber(DaysText, computedDays)
        ' Example: 3 days × 50 + attached 10 per day × 3 days + fee 5 = 185.
        SetNumber(TotalText, RoomOnlyTotal() + AttachedTotal() + admissionFeeAmount)
        BtnConfirm.Enabled = True
        ShowStatus()
    End Sub

    ''' <summary>قيمة الغرفة وحدها = الأيام × سعر اليوم (بدون الخدمات المرفقة).</summary>
    Private Function RoomOnlyTotal() As Decimal
        ' Uses the days currently in the editor, which may be overridden, not computedDays.
        Return CurrentDays() * ReadNumber(PriceText)
    End Function

    ''' <summary>مجموع سعر يوم كل الخدمات المرفقة (كمية × سعر لكل بند).</summary>
    Private Function AttachedPerDayAmount() As Decimal
        Dim sum As Decimal = 0D
        If attachedServices IsNot Nothing Then
            For Each row As DataRow In attachedServices.Rows
                ' Example: rows (2 × 7.5) and (1 × 4) give 19 per day.
                sum += Convert.ToDecimal(row("QtyPerDay"), CultureInfo.InvariantCulture) * Convert.ToDecimal(row("ItemSar"), CultureInfo.InvariantCulture)
            Next
        End If
        Return sum
    End Function

    ''' <summary>أيام الخدمات المرفقة: مدة المكوث بين الدخول والخروج (يوم = أو جزء منه).</summary>
    Private Function AttachedDaysCount() As Integer
        If attachedServices Is Nothing OrElse attachedServices.Rows.Count = 0 Then Return 0
        Dim exitAt = SelectedExitAt()
        If info Is Nothing OrElse info.EnterAt Is Nothing OrElse Not exitAt.HasValue Then Return 0
        ' Attached days come from ComputeDays, which is not given the care type. For hourly care
        ' the room counts hours while attached services still count days, and a manual days
        ' override does not change them.
        Return AdmissionRoomChargeService.ComputeDays(info.EnterAt.Value, exitAt.Value, Nothing)
    End Function

    ''' <summary>مبلغ الخدمات المرفقة = سعر اليوم الكلي × أيام المكوث (وفق مدة الإقامة).</summary>
    Private Function AttachedTotal() As Decimal
        Return AttachedPerDayAmount() * AttachedDaysCount()
    End Function

    ''' <summary>سعر بند رسم ملف الدخول؛ عند الخلل يُرجع 0 دون إيقاف العملية.</summary>
    Private Function ReadFeeAmount() As Decimal
        ' A non-positive id means no fee. Any failure in the lookup or conversion also returns 0
        ' so discharge can continue.
        If admissionFeeItemId <= 0 Then Return 0D
        Try
            Dim s As String = OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & admissionFeeItemId.ToString(CultureInfo.InvariantCulture), "ItemSar")
            Return Convert.ToDecimal(OBJ.ToDec(s, Nothing), CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    Private Sub ShowStatus(Optional extra As String = "")
        If info Is Nothing Then Return
        Dim days = CurrentDays()
        Dim price = ReadNumber(PriceText)
        Dim unitWord As String = AdmissionRoomChargeService.CareUnitName(info.EffectiveCareType)
        ' An existing invoice takes priority over the other messages and warns that it will not
        ' follow the new exit.
        If info.RoomInvoiceID > 0 Then
            StatusLabel.Text = "لهذا الدخول فاتورة إيواء برقم " & info.RoomInvoiceID.ToString(CultureInfo.InvariantCulture) &
                "؛ تغيير الخروج لا يعدّلها تلقائيًا."
        ElseIf HospitalInpatientSettings.AutoRoomInvoiceEnabled() Then
            StatusLabel.Text = "عند التأكيد يُغلق ملف الدخول، ثم تُفتح فاتورة الإيواء جاهزة (" &
                days.ToString(CultureInfo.CurrentCulture) & " " & unitWord & " × " & price.ToString("N3", CultureInfo.CurrentCulture) &
                If(AttachedPerDayAmount() > 0D, " + خدمات مرفقة " & AttachedPerDayAmount().ToString("N3", CultureInfo.CurrentCulture) & " لليوم", "") &
                If(admissionFeeAmount > 0D, " + رسم ملف الدخول " & admissionFeeAmount.ToString("N3", CultureInfo.CurrentCulture), "") &
                ") لتضغط «تخزين»."
            ' Notes both values so the user sees that the invoice will use the typed days instead
            ' of the computed ones.
            If daysOverridden Then
                StatusLabel.Text &= " ال" & If(info.EffectiveCareType = 1, "ساعات", "أيام") &
                    " المحسوبة " & computedDays.ToString(CultureInfo.CurrentCulture) & " والمكتوبة " & days.ToString(CultureInfo.CurrentCulture) & "."
            End If
            ' A zero or negative price replaces the whole message, including any override note.
            If price <= 0D Then
                StatusLabel.Text = "سعر الوحدة صفر؛ اكتب السعر أو حدده في شاشة الغرف، وإلا يُغلق الملف دون فاتورة إيواء."
            End If
        Else
            StatusLabel.Text = "عند التأكيد يُغلق ملف الدخول فقط؛ فاتورة الإيواء من زرها في ملف الدخول."
        End If
        ' Extra text is appended whichever branch ran.
        If extra <> "" Then StatusLabel.Text &= " " & extra
    End Sub

    Private Sub DaysChanged(sender As Object, e As EventArgs) Handles DaysText.EditValueChanged
        If syncing OrElse loadingValues OrElse info Is Nothing Then Return
        ' Recomputed on every edit, so typing the computed value back clears the override.
        daysOverridden = (CurrentDays() <> computedDays)
        SetNumber(TotalText, RoomOnlyTotal() + AttachedTotal() + admissionFeeAmount)
        ShowStatus()
    End Sub

    Private Sub PriceChanged(sender As Object, e As EventArgs) Handles PriceText.EditValueChanged
        If syncing OrElse loadingValues OrElse info Is Nothing Then Return
        SetNumber(TotalText, RoomOnlyTotal() + AttachedTotal() + admissionFeeAmount)
        ShowStatus()
    End Sub

    Private Sub TotalChanged(sender As Object, e As EventArgs) Handles TotalText.EditValueChanged
        If syncing OrElse loadingValues OrElse info Is Nothing Then Return
        Dim days = CurrentDays()
        ' Back-solving the price needs positive days; this also avoids dividing by zero.
        If days <= 0 Then Return
        ' Example: total 200, attached 30, fee 5 and 3 days give 165 / 3 = 55.000. A room-only 100
        ' over 3 days gives 33.333.
        Dim roomOnlyTotal = ReadNumber(TotalText) - AttachedTotal() - admissionFeeAmount
        ' Written through SetNumber so PriceChanged does not overwrite the total just typed.
        SetNumber(PriceText, Math.Round(roomOnlyTotal / days, 3, MidpointRounding.AwayFromZero))
        ShowStatus()
    End Sub

    ''' <summary>عند خروج المؤشر من القيمة، يعيد احتسابها من السعر المُقرّب بحيث تطابق الفاتورة الناتجة.</summary>
    Private Sub TotalLeft(sender As Object, e As EventArgs) Handles TotalText.Leave
        ' After the price is rounded, the typed total can drift. For example, room-only 100 over 3
        ' days becomes 33.333 × 3 = 99.999, and on leaving the total snaps to that amount plus the
        ' attached part and fee.
        If info Is Nothing OrElse TotalText.Properties.ReadOnly Then Return
        Dim shown = ReadNumber(TotalText)
        Dim consistent = RoomOnlyTotal() + AttachedTotal() + admissionFeeAmount
        If shown <> consistent Then
            SetNumber(TotalText, consistent)
            ShowStatus("القيمة صارت " & consistent.ToString("N3", CultureInfo.CurrentCulture) & " لأن سعر الوحدة قُرّب لثلاث خانات.")
        End If
    End Sub

    Private Sub RecalcClicked(sender As Object, e As EventArgs) Handles BtnRecalc.Click
        If info Is Nothing Then Return
        ' Drops the manual days and restores the room price. Recalculate then resets days to the
        ' computed value and rebuilds the total.
        daysOverridden = False
        SetNumber(PriceText, Math.Round(info.RoomPrice, 3))
        Recalculate()
    End Sub

    Private Sub ValuesChanged(sender As Object, e As EventArgs) Handles ExitDate.EditValueChanged, ExitTime.EditValueChanged
        ' Any change of exit date or time reruns the full calculation.
        Recalculate()
    End Sub

    Private Sub ConfirmClicked(sender As Object, e As EventArgs) Handles BtnConfirm.Click
        ' Enabled is checked here too because the F10 shortcut calls this method directly.
        If info Is Nothing OrElse Not BtnConfirm.Enabled Then Return
        Dim exitAt = SelectedExitAt()
        If Not exitAt.HasValue Then Return

        ' When F10 fires while the total still has focus, Leave has not run yet. Applying it first
        ' makes price and total agree before they are read.
        If TotalText.Focused Then TotalLeft(TotalText, EventArgs.Empty)

        Dim cnNo As String = AdmissionRoomChargeService.Discharge(MedicalClinicalSql.ConnectionString(), EnterNo, exitAt.Value, MedicalClinicalSql.UserNo(), info.IsClosed)
        ' A non-empty result is treated as an error message; the dialog stays open and nothing
        ' else is recorded.
        If cnNo <> "" Then
            StatusLabel.Text = cnNo
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, cnNo, "إثبات الخروج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' History failures are swallowed so they cannot undo a discharge that already succeeded.
        Try
            SetUserHistory(0, EnterNo,
                If(info.IsClosed, "تصحيح خروج ملف دخول", "إثبات خروج ملف دخول"),
                "خروج ملف دخول رقم [ " & EnterNo & " ] للحالة [ " & info.SickName & " ] بوقت " & exitAt.Value.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) & " عند الساعة: " & Now & " ")
        Catch
        End Try

        ' Outside editable mode both charge values stay 0, so the caller keeps the stored days and
        ' price.
        If editable Then
            Dim days = CurrentDays()
            Dim price = ReadNumber(PriceText)
            chargeDaysValue = If(days <> computedDays, days, 0)
            chargePriceValue = If(priceEditable AndAlso price > 0D AndAlso price <> Math.Round(info.RoomPrice, 3), price, 0D)
            If chargeDaysValue > 0 OrElse chargePriceValue > 0D Then
                Try
                    SetUserHistory(0, EnterNo,
                        "تعديل أيام/سعر الإيواء",
                        "ملف دخول رقم [ " & EnterNo & " ] الأيام " & days & " (المحسوب " & computedDays & ") وسعر اليوم " & price.ToString("N3", CultureInfo.InvariantCulture) &
                        " (سعر الغرفة " & info.RoomPrice.ToString("N3", CultureInfo.InvariantCulture) & ") عند الساعة: " & Now & " ")
                Catch
                End Try
            End If
        End If

        ' Setting DialogResult closes the modal dialog with OK; callers then read Discharged,
        ' ChargeDays and ChargePrice.
        dischargedValue = True
        DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Escape cancels and F10 confirms; all other keys get default handling.
        Select Case keyData
            Case Keys.Escape
                DialogResult = DialogResult.Cancel
                Return True
            Case Keys.F10
                ConfirmClicked(BtnConfirm, EventArgs.Empty)
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
