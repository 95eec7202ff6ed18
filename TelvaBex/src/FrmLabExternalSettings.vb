' Lets a user with laboratory-configuration permission view and change the company's Lab to Lab
' billing, journal-posting and price-source settings. Once the form is shown, the settings are
' read from ConnectionString into the three editors, and the hint is refreshed. Whenever the
' journal or price editor changes, the hint is rebuilt. Saving writes all three values, plus the
' current user number, and closes the form.
Imports DevExpress.XtraEditors
''' <summary>
''' تهيئة Lab to Lab للشركة: تفوتر قابل للتفعيل ولا ينشئ فاتورة خدمة في المرحلة الحالية.
''' تسعير فقط عند تفعيل القيد: القيد يرحّل مدينًا حساب المصدر ودائنًا حساب قسم المختبر بإجمالي أسعار التحاليل من مصدر السعر.
''' </summary>
Public Class FrmLabExternalSettings

    Public Property ConnectionString As String = ""

    Private Sub LoadSettings(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' The permission check runs before any read, so a user without permission sees the
            ' error and the form closes without loading values.
            If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Throw New UnauthorizedAccessException("لا توجد صلاحية إعداد المختبر.")

            Dim values As LabExternalRequestService.Settings = LabExternalRequestService.ReadSettings(ConnectionString)

            Me.BillingEditor.Checked = values.Billing
            Me.JournalEditor.Checked = values.PostJournal
            Me.PriceEditor.SelectedIndex = values.PriceSource

            UpdateHint()

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabExternalSettings.LoadSettings", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Me.Close()
        End Try
    End Sub

    Private Sub UpdateHint()
        ' Selecting index 0 counts the same as having no selection (-1), so with journal posting
        ' on, either case shows a warning. Any higher index shows the posting rule as info.
        SilaLabChrome.SetGuidance(
            Me.HintLabel,
            If(Not Me.JournalEditor.Checked, "لا يُرحَّل أي قيد لحالات Lab to Lab (الوضع الافتراضي).", If(Me.PriceEditor.SelectedIndex <= 0, "القيد مفعّل بلا مصدر سعر: لن يُرحَّل قيد حتى يُختار «الأول» أو «الثاني».", "عند تسجيل كل حالة Lab to Lab يُرحَّل قيد: مدين حساب المصدر ودائن حساب قسم المختبر، بإجمالي أسعار تحاليلها.")),
            If(Me.JournalEditor.Checked AndAlso Me.PriceEditor.SelectedIndex <= 0, LabGuidanceKind.Warning, LabGuidanceKind.Info))
    End Sub

    ''' <summary>
    ''' BillingEditor is not handled here because the hint text does not depend on it.
    ''' </summary>
    Private Sub SettingChanged(sender As Object, e As EventArgs) Handles JournalEditor.EditValueChanged, PriceEditor.SelectedIndexChanged
        UpdateHint()
    End Sub

    Private Sub SaveSettings(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            LabExternalRequestService.SaveSettings(Me.ConnectionString, Me.BillingEditor.Checked, Me.JournalEditor.Checked,
                                                   CByte(Math.Max(0, Me.PriceEditor.SelectedIndex)), MedicalClinicalSql.UserNo())
            Me.Close()

        Catch ex As Exception
            ' On failure the form stays open, and the error is also shown in the hint as danger.
            SilaLabChrome.SetGuidance(Me.HintLabel, ex.Message, LabGuidanceKind.Danger)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabExternalSettings.SaveSettings", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
