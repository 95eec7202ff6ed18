' Drives the hospital and inpatient settings tab. It checks whether the company database schema is
' ready, shows the pharmacy catalog import status, lets the user pick a pharmacy order sheet and
' an admission-fee service, saves those choices, and runs the catalog import.
' ShowHospitalSchemaState sets the shared hospitalMedicationReady flag, which
' RefreshPharmacyCatalogState reads to enable the import button, so the schema check must run
' first. Picked IDs stay in hospitalPharmacySheetId and hospitalAdmissionFeeItemId until
' SaveHospitalInpatientSettings writes them. The import handler checks the schema again, runs the
' import under a progress dialog, writes a report file, and then refreshes the status.
Imports System.Globalization
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ShowHospitalSchemaState()
        Dim summaries As New List(Of String)
        Dim details As New List(Of String)
        ' The flag is cleared before the Try, so if the first inspection throws, the flag stays
        ' False and the import remains unavailable.
        hospitalMedicationReady = False
        Try
            Dim connectionString = MedicalClinicalSql.ConnectionString()
            ' Medication is inspected and recorded before the room-invoice check. If
            ' InspectRoomInvoice throws, the flag still holds the medication result.
            Dim medication = HospitalInpatientSchema.InspectMedication(connectionString)
            hospitalMedicationReady = medication.IsReady
            Dim results = {HospitalInpatientSchema.InspectRoomInvoice(connectionString),
                           medication}
            For Each it In results
                If it.IsReady Then Continue For
                Dim summary = HospitalInpatientSchema.MissingSummary(it)
                ' When MissingSummary returns an empty string, the result's own UserMessage is
                ' shown instead.
                summaries.Add(If(summary.Length > 0, summary, it.UserMessage))
                details.Add(it.TechnicalDetails)
            Next
        Catch ex As Exception
            ' Any failure during inspection becomes a single summary entry, and the exception text
            ' goes into the tooltip details.
            summaries.Add("تعذر فحص قاعدة الشركة")
            details.Add(ex.Message)
        End Try

        ' No summaries means every inspected part is ready, so the default note is restored and
        ' any old tooltip is cleared.
        If summaries.Count = 0 Then
            HospitalNoteLabel.Text = HospitalDefaultNote
            HospitalNoteLabel.ToolTip = ""
            Return
        End If

        ' Missing parts are joined with the Arabic comma into one note. The technical details go
        ' into the tooltip, one per line.
        HospitalNoteLabel.Text = "قاعدة الشركة تحتاج تحديثًا قبل هذه الإعدادات؛ " +
                                 "الناقص: " + String.Join("، ", summaries) +
                                 ". أغلق البرنامج وأعد تسجيل الدخول ليُطبَّق التحديث تلقائيًا؛ " +
                                 "لم يتغير شيء في بياناتك."
        HospitalNoteLabel.ToolTip = String.Join(vbCrLf, details)
    End Sub

    ''' <summary>
    ''' isGlobal is True when the form is in the general (non-group) context; it decides whether the
    ''' import button can be enabled.
    ''' </summary>
    Private Sub RefreshPharmacyCatalogState(ByVal isGlobal As Boolean)
        Try
            Dim state = HospitalPharmacyImportService.GetState(MedicalClinicalSql.ConnectionString())
            ' Three cases are handled. A completed import shows the item count. Pharmacy items
            ' without a full import show a partial count, for example 1234 items shown with N0 in
            ' the current culture. A null state or zero items shows "not imported yet".
            If state IsNot Nothing AndAlso state.AlreadyImported Then
                HospitalCatalogStatus.Text =
                    "مستورد: " & state.PharmacyItems.ToString("N0", CultureInfo.CurrentCulture) &
                    " صنفًا تحت فئة «الصيدلية»."
            ElseIf state IsNot Nothing AndAlso state.PharmacyItems > 0 Then
                HospitalCatalogStatus.Text =
                    "فئة «الصيدلية» فيها " &
                    state.PharmacyItems.ToString("N0", CultureInfo.CurrentCulture) &
                    " صنفًا؛ الكتالوج الكامل لم يُستورد بعد."
            Else
                HospitalCatalogStatus.Text = "لم يُستورد بعد (نحو 14 ألف دواء بأسعارها وباركوداتها)."
            End If
        Catch
            ' A failed state read only changes the text; the button logic below still runs.
            HospitalCatalogStatus.Text = "تعذر قراءة حالة الكتالوج."
        End Try

        ' زر الاستيراد يعمل في السياق العام فقط.
        BtnHospitalPharmacyCatalog.Enabled = isGlobal AndAlso btn_save.Enabled AndAlso hospitalMedicationReady
        ' This overwrites whatever status text was set above, so the schema message takes
        ' priority.
        If Not hospitalMedicationReady Then
            HospitalCatalogStatus.Text = "يُتاح الاستيراد بعد تحديث قاعدة الشركة (انظر الملاحظة أعلاه)."
        End If
    End Sub

    Private Sub HospitalPharmacySheetName_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) _
        Handles HospitalPharmacySheetName.ButtonClick
        ' Clicks are ignored while the editor is disabled.
        If Not HospitalPharmacySheetName.Enabled Then Return

        ' The Delete button clears the choice by setting the ID to 0, which is the value saved for
        ' "no sheet".
        If e.Button.Kind = ButtonPredefines.Delete Then
            hospitalPharmacySheetId = 0
            HospitalPharmacySheetName.Text = ""
            Return
        End If

        Using frm As New FrmSearch
            ' Only non-deleted sheets with DocumentType 1 are listed; SheetID fills both the i and
            ' no columns.
            frm.Query =
                "SELECT SheetID AS i, SheetID AS no, SheetName AS name, " &
                "TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=1"
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            frm.Height = 400
            frm.Text = "دفتر طلبات الصيدلية (فواتير المبيعات)"
            frm.ShowDialog(Me)
            ' A zero ReturnedNo leaves the current choice unchanged.
            If Not OBJ.ToDec(frm.ReturnedNo, Nothing) = 0 Then
                hospitalPharmacySheetId = OBJ.ToDec(frm.ReturnedNo, Nothing)
                HospitalPharmacySheetName.Text = Convert.ToString(frm.ReturnedName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same pick-or-clear pattern as the pharmacy sheet editor, but stores a service
    ''' item ID.
    ''' </summary>
    Private Sub HospitalAdmissionFeeName_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) _
        Handles HospitalAdmissionFeeName.ButtonClick
        If Not HospitalAdmissionFeeName.Enabled Then Return

        If e.Button.Kind = ButtonPredefines.Delete Then
            hospitalAdmissionFeeItemId = 0
            HospitalAdmissionFeeName.Text = ""
            Return
        End If

        Using frm As New FrmSearch
            ' Lists ItemType 1 items; a NULL Del counts as not deleted. The price is formatted
            ' with three decimals in Col5.
            frm.Query =
                "SELECT ItemID AS i, ItemID AS no, ItemName AS name, " &
                "FORMAT(ItemSar, 'n3') AS Col5 FROM TblItem WHERE ItemType=1 AND ISNULL(Del,0)<>1"
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الخدمـة"
            ' Col5 is normally hidden in the search grid; here it is shown, labelled as the price,
            ' and pinned to the right.
            frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
            frm.GridView1.Columns.ColumnByName("colCol5").Caption = "السعر"
            frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            frm.Height = 400
            frm.Text = "رسم ملف الدخول (خدمة المستشفى)"
            frm.ShowDialog(Me)
            If Not OBJ.ToDec(frm.ReturnedNo, Nothing) = 0 Then
                hospitalAdmissionFeeItemId = OBJ.ToDec(frm.ReturnedNo, Nothing)
                HospitalAdmissionFeeName.Text = Convert.ToString(frm.ReturnedName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when there is nothing to save or the save succeeded. Returns False only after a
    ''' save error has been shown.
    ''' </summary>
    Private Function SaveHospitalInpatientSettings() As Boolean
        ' Skipped outside the general context (nonzero ProgGroupNo) or when the hospital tab is
        ' hidden.
        If OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 OrElse Not XtraTabPageHospital.PageVisible Then
            Return True
        End If
        ' When all three editors are disabled, nothing on the tab could have been edited.
        If Not HospitalAutoRoomInvoiceToggle.Enabled AndAlso
           Not HospitalStructuredPrescriptionToggle.Enabled AndAlso
           Not HospitalAdmissionFeeName.Enabled Then
            Return True
        End If
        ' An empty result string means success. The overdue-minutes spin value is converted with
        ' CInt, which rounds to the nearest integer.
        Dim result = HospitalInpatientSettings.Save(
            HospitalAutoRoomInvoiceToggle.IsOn,
            HospitalStructuredPrescriptionToggle.IsOn,
            hospitalPharmacySheetId,
            CInt(HospitalOverdueMinutesSpin.Value))
        ' The admission fee is written only after the main settings saved successfully and only if
        ' its editor is enabled.
        If result = "" AndAlso HospitalAdmissionFeeName.Enabled Then
            result = HospitalInpatientSettings.SaveAdmissionFileFeeItemID(hospitalAdmissionFeeItemId)
        End If
        If Not result = "" Then
            XtraMessageBox.Show(Me, "تعذر حفظ إعدادات المستشفى والإيواء: " & result,
                                "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub BtnHospitalPharmacyCatalog_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnHospitalPharmacyCatalog.Click
        ' Uses the same guard as the button's Enabled rule, in case the click arrives while those
        ' conditions no longer hold.
        If OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 OrElse Not btn_save.Enabled Then Return

        Dim connectionString As String = ""
        Dim userID As Long
        ' The connection string and user ID come from the current session; without both, the
        ' import cannot run.
        If Not HospitalBootstrapUi.TryGetCurrentContext(connectionString, userID) Then
            XtraMessageBox.Show(Me, "تعذر تحديد الشركة أو المستخدم الحالي. أعد فتح الشركة ثم الإعدادات.",
                                "كتالوج الصيدلية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Medication readiness is checked again at click time, not taken from
        ' hospitalMedicationReady.
        Dim medReady = HospitalInpatientSchema.InspectMedication(connectionString)
        If Not medReady.IsReady Then
            Dim readySummary = HospitalInpatientSchema.MissingSummary(medReady)
            XtraMessageBox.Show(Me, "قاعدة الشركة تحتاج تحديثًا قبل استيراد الكتالوج" &
                                If(readySummary.Length > 0, "؛ الناقص: " & readySummary, "") & "." & vbCrLf &
                                "أغلق البرنامج وأعد تسجيل الدخول ليُطبَّق التحديث تلقائيًا، ثم أعد المحاولة. لم يتغير شيء.",
                                "كتالوج الصيدلية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' No is the default button, and any answer other than Yes cancels before anything changes.
        If XtraMessageBox.Show(Me, "سيُستورد كتالوج الأدوية (نحو 14 ألف صنف بأسعار البيع والشراء " &
                               "والباركود) تحت فئة «الصيدلية»." & vbCrLf &
                               "الأصناف الموجودة بنفس الاسم لا تُعدَّل، والتشغيل مرة ثانية لا يكرر شيئًا. " &
                               "قد يستغرق دقيقة." & vbCrLf & "هل تريد المتابعة؟",
                               "كتالوج الصيدلية", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

        ' The button is disabled during the run; the Finally block recomputes its state whatever
        ' the outcome.
        BtnHospitalPharmacyCatalog.Enabled = False
        Try
            Dim result = HospitalBootstrapUi.RunWithProgress(Of HospitalPharmacyImportResult)(
                Me, "جار استيراد كتالوج الصيدلية...", Function() HospitalPharmacyImportService.Apply(connectionString, userID))
            ' A report is written whenever the result carries report text, including for
            ' unsuccessful results.
            Dim reportPath = SaveCatalogReport(result)
            ' A Nothing result is reported as an incomplete import.
            Dim message = If(result Is Nothing, "لم يكتمل الاستيراد.", result.Message)
            If result IsNot Nothing AndAlso result.Success Then
                message &= vbCrLf & "أصناف الصيدلية الآن: " & result.PharmacyItems.ToString("N0", CultureInfo.CurrentCulture) & "."
                ' User history is recorded only on success, with the number of new items and the
                ' current time.
                SetUserHistory(0, 0, "كتالوج الصيدلية",
                               "استيراد كتالوج الصيدلية: " & CStr(result.ImportedItems) & " صنفًا جديدًا عند الساعة: " & CStr(Now) & " ")
            End If
            If Not reportPath = "" Then
                message &= vbCrLf & "التقرير الكامل: " & reportPath
            End If
            XtraMessageBox.Show(Me, message, "كتالوج الصيدلية", MessageBoxButtons.OK,
                                If(result IsNot Nothing AndAlso result.Success, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر استيراد الكتالوج؛ لم يتغير شيء.", ex,
                "FrmSetting.BtnHospitalPharmacyCatalog_Click", Me,
                "تعذر استيراد الكتالوج؛ لم يتغير شيء. " & ex.Message,
                MessageBoxIcon.Warning, "")
        Finally
            ' This runs after both success and exception, so the status text and button always
            ' reflect the database afterwards.
            RefreshPharmacyCatalogState(OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of the written report, or an empty string when there is no report or
    ''' writing fails.
    ''' </summary>
    Private Shared Function SaveCatalogReport(ByVal result As HospitalPharmacyImportResult) As String
        If result Is Nothing OrElse String.IsNullOrWhiteSpace(result.Report) Then Return ""

        Try
            ' Reports go to Local\Reports under the application's startup folder; CreateDirectory
            ' does nothing if the folder already exists.
            Dim reportDirectory = Path.Combine(Application.StartupPath, "Local", "Reports")
            Directory.CreateDirectory(reportDirectory)
            ' The invariant-culture timestamp (yyyyMMdd-HHmmss) gives one file name per second, so
            ' two imports in the same second share a file.
            Dim reportPath = Path.Combine(reportDirectory,
                                          "PharmacyCatalog-" &
                                          DateTime.Now.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) &
                                          ".txt")
            ' Encoding.UTF8 writes a byte-order mark, so the Arabic text reads correctly in common
            ' editors.
            File.WriteAllText(reportPath, result.Report, System.Text.Encoding.UTF8)
            Return reportPath
        Catch
            Return ""
        End Try
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is disposed only on explicit disposal, not during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
