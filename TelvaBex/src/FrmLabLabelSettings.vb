' Lets a user with laboratory configuration rights pick a label printer and choose whether labels
' print at reception, then saves both. On Shown it checks that right, lists a blank entry plus the
' installed printers, and loads the saved values; each printer change re-runs UpdateHint. Saving
' passes ConnectionString, a public property that is empty by default.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Public Class FrmLabLabelSettings
    Public Property ConnectionString As String = ""

    Private Sub LoadSettings(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Without the right this throws, so the catch reports it and closes the form before
            ' any setting is shown.
            If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
                Throw New UnauthorizedAccessException("لا توجد صلاحية إعداد المختبر.")
            End If
            PrinterEditor.Properties.Items.Clear()
            ' The blank first item lets the user clear the printer choice.
            PrinterEditor.Properties.Items.Add("")
            For Each printerName As String In LabLabelPrinting.InstalledPrinters()
                PrinterEditor.Properties.Items.Add(printerName)
            Next

            PrinterEditor.Text = LabLabelPrinting.ConfiguredPrinter()
            ReceptionEditor.Checked = LabLabelPrinting.LabelsAtReception()
            UpdateHint()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabLabelSettings.LoadSettings", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Me.Close()
        End Try
    End Sub

    Private Sub UpdateHint()
        ' Outside Direct mode, a blank name means no printer was chosen and any other name is one
        ' not installed here; both hints say labels go to a preview.
        Dim mode = LabLabelPrinting.ResolveMode(PrinterEditor.Text, LabLabelPrinting.InstalledPrinters())
        SilaLabChrome.SetGuidance(HintLabel, If(
            mode = LabLabelPrintMode.Direct,
            "الملصقات تُطبع مباشرة على هذه الطابعة بلا معاينة.",
            If(
                String.IsNullOrWhiteSpace(PrinterEditor.Text),
                "لا طابعة محددة: تُعرض الملصقات في معاينة ويطبعها المستخدم.",
                "الطابعة غير مثبتة على هذا الجهاز: تُعرض الملصقات في معاينة هنا."
            )),
            LabGuidanceKind.Normal)
    End Sub

    Private Sub PrinterChanged(sender As Object, e As EventArgs) Handles PrinterEditor.EditValueChanged
        UpdateHint()
    End Sub

    Private Sub SaveSettings(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            LabLabelPrinting.SaveSettings(ConnectionString, PrinterEditor.Text, ReceptionEditor.Checked, MedicalClinicalSql.UserNo())
            ' The form closes only on success; on failure it stays open with the error shown in
            ' the hint label.
            Me.Close()
        Catch ex As Exception
            SilaLabChrome.SetGuidance(HintLabel, ex.Message, LabGuidanceKind.Danger)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabLabelSettings.SaveSettings", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
