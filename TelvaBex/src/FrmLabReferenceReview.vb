' Lists reference-range suggestions for one lab template and lets the user approve chosen ones. On
' Shown it checks the laboratory-configuration permission and closes the form if that check fails;
' otherwise it loads suggestions into the grid with a ready/total count. Approval requires at
' least one checked row, every checked row in the ready status, and a Yes confirmation. It then
' sends the checked FieldKey values to the service and reloads. ConnectionString and TemplateID
' must be set before the form is shown.
Imports System.Data
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors

Partial Public Class FrmLabReferenceReview
    Public Property ConnectionString As String = String.Empty
    Public Property TemplateID As Long
    ''' <summary>
    ''' Stays Nothing until a load succeeds, which ApproveClicked checks before reading rows.
    ''' </summary>
    Private suggestions As DataTable

    Private Sub ReviewShown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Me.Close() : Exit Sub
        RefreshSuggestions()
    End Sub

    Private Sub RefreshSuggestions()
        Try
            suggestions = LabTemplateSettingsService.ReadReferenceSuggestions(ConnectionString, TemplateID, MedicalClinicalSql.UserNo())
            Grid.DataSource = suggestions
            ' Counts rows whose Status exactly equals the ready text; for example, 3 such rows out
            ' of 5 shows "3/5".
            Dim ready = suggestions.AsEnumerable().Count(Function(row) Convert.ToString(row("Status"), Globalization.CultureInfo.CurrentCulture) = "جاهز للمراجعة")
            SilaLabChrome.SetGuidance(StatusLabel, "مقترحات قابلة للمراجعة: " & ready.ToString(Globalization.CultureInfo.CurrentCulture) & "/" & suggestions.Rows.Count.ToString(Globalization.CultureInfo.CurrentCulture) & ". راجع الجهاز والطريقة والسكان؛ المراجع الرقمية للبالغين فقط، وPT/INR لغير مستخدمي مضادات التخثر. لا تُعدل النتائج السابقة.", LabGuidanceKind.Normal)
        Catch ex As Exception
            Grid.DataSource = Nothing
            ' Approval is turned off once a load fails.
            BtnApprove.Enabled = False
            SilaLabChrome.SetGuidance(StatusLabel, "تعذر تحميل المقترحات: " & ex.Message, LabGuidanceKind.Danger)
        End Try
    End Sub

    Private Sub ApproveClicked(sender As Object, e As EventArgs) Handles BtnApprove.Click
        If suggestions Is Nothing Then Exit Sub
        ' Commits an in-progress checkbox edit so the Selected values read below include the
        ' user's last click.
        View.CloseEditor()
        View.UpdateCurrentRow()
        Dim selected = suggestions.AsEnumerable().Where(Function(row) row.Field(Of Boolean)("Selected")).ToArray()
        If selected.Length = 0 Then
            XtraMessageBox.Show(Me, "حدد الحقول التي راجعت وحداتها ومجالاتها أولاً.", "المقترحات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' One checked row that is not ready blocks the whole batch instead of being skipped.
        If selected.Any(Function(row) Convert.ToString(row("Status"), Globalization.CultureInfo.CurrentCulture) <> "جاهز للمراجعة") Then
            XtraMessageBox.Show(Me, "بعض الحقول المحددة تحتاج إعداداً يدوياً أو لها مرجع موجود؛ أزل تحديدها.", "المقترحات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim labels = String.Join("، ", selected.Select(Function(row) Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture)))
        If XtraMessageBox.Show(Me, "هل راجع مسؤول المختبر هذه الوحدات والمجالات مع الجهاز والطريقة المعتمدين؟" & Environment.NewLine & labels, "اعتماد إعداد المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub
        Try
            ' Keys use invariant culture because they identify fields rather than being shown to
            ' the user.
            Dim approved = LabTemplateSettingsService.ApproveReferenceSuggestions(ConnectionString, TemplateID, selected.Select(Function(row) Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture)), MedicalClinicalSql.UserNo())
            ' Reloading first keeps its guidance text from replacing the success message set next.
            RefreshSuggestions()
            SilaLabChrome.SetGuidance(StatusLabel, "اعتمدت " & approved.ToString(Globalization.CultureInfo.CurrentCulture) & " حقول. النتائج القديمة لم تتغير.", LabGuidanceKind.Success)
        Catch ex As Exception
            SilaLabChrome.SetGuidance(StatusLabel, "لم يعتمد أي حقل: " & ex.Message, LabGuidanceKind.Danger)
            ' Besides the status label, a details dialog shows the exception.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabReferenceReview.ApproveClicked", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

End Class
