' Builds the patient part of the doctor card form in code. The first method creates a hidden
' patient panel made of a two-line header, a strip of three check buttons, and a body that holds
' three views. Of those three views, only the scrollable sheet starts visible.
' InitializeConsultationSheet then fills five table grids with label and memo pairs for complaint,
' history, examination, assessment and plan, plus info labels that span whole rows. In both
' methods, Fill-docked children are added before their Top-docked siblings so that the Top strips
' are laid out first.
Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The resource manager is used only to pass it on to ConfigureViewButton along with each
    ''' button's resource key.
    ''' </summary>
    Private Sub InitializePatientArea(ByVal resources As System.ComponentModel.ComponentResourceManager)
        Me.PatientPanel = New DevExpress.XtraEditors.PanelControl()
        Me.PatientHeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.PatientIdentityLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ClinicalContextLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PatientViewSwitch = New Windows.Forms.FlowLayoutPanel()
        Me.ViewSheetButton = New DevExpress.XtraEditors.CheckButton()
        Me.ViewOrdersButton = New DevExpress.XtraEditors.CheckButton()
        Me.ViewHistoryButton = New DevExpress.XtraEditors.CheckButton()
        Me.PatientBody = New DevExpress.XtraEditors.PanelControl()
        Me.SheetScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.PatientOrdersInbox = New UcMedicalServiceInbox()
        Me.PatientFile = New UcMedicalPatientFile()
        '
        'PatientPanel
        '
        Me.PatientPanel.Name = "PatientPanel"
        Me.PatientPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PatientPanel.Dock = Windows.Forms.DockStyle.Fill
        Me.PatientPanel.Padding = New Windows.Forms.Padding(6, 0, 6, 2)
        ' The whole patient area starts hidden, and nothing in this method makes it visible.
        Me.PatientPanel.Visible = False
        '
        'PatientHeaderPanel
        '
        Me.PatientHeaderPanel.Name = "PatientHeaderPanel"
        Me.PatientHeaderPanel.Dock = Windows.Forms.DockStyle.Top
        ' A height of 58 minus the 4 + 4 vertical padding leaves 50 px inside. The identity label
        ' takes 28 px of that and the context label fills the remaining 22.
        Me.PatientHeaderPanel.Height = 58
        Me.PatientHeaderPanel.Padding = New Windows.Forms.Padding(10, 4, 10, 4)
        '
        'PatientIdentityLabel
        '
        Me.PatientIdentityLabel.Name = "PatientIdentityLabel"
        Me.PatientIdentityLabel.Dock = Windows.Forms.DockStyle.Top
        Me.PatientIdentityLabel.Height = 28
        Me.PatientIdentityLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        ' DevExpress applies the bold 11-point font only when UseFont is True. In the same way,
        ' the vertical centering below needs UseTextOptions set to True.
        Me.PatientIdentityLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.PatientIdentityLabel.Appearance.Options.UseFont = True
        Me.PatientIdentityLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PatientIdentityLabel.Appearance.Options.UseTextOptions = True
        '
        'ClinicalContextLabel
        '
        Me.ClinicalContextLabel.Name = "ClinicalContextLabel"
        Me.ClinicalContextLabel.Dock = Windows.Forms.DockStyle.Fill
        Me.ClinicalContextLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.ClinicalContextLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ClinicalContextLabel.Appearance.Options.UseTextOptions = True

        ' WinForms docks the last-added child first, so the Fill label is added before the Top
        ' label. In the reverse order the Fill label would take the whole header and overlap the
        ' identity label.
        Me.PatientHeaderPanel.Controls.Add(Me.ClinicalContextLabel)
        Me.PatientHeaderPanel.Controls.Add(Me.PatientIdentityLabel)

        '
        'PatientViewSwitch
        '
        Me.PatientViewSwitch.Name = "PatientViewSwitch"
        Me.PatientViewSwitch.Dock = Windows.Forms.DockStyle.Top
        Me.PatientViewSwitch.Height = 40
        Me.PatientViewSwitch.Padding = New Windows.Forms.Padding(4, 4, 4, 2)
        ' With wrapping off, the three buttons stay on one row of the 40 px strip and are clipped
        ' rather than pushed into a second row that the height can't show.
        Me.PatientViewSwitch.WrapContents = False

        ' Each call passes the button, its control name, its Arabic caption and an image resource
        ' key.
        ConfigureViewButton(Me.ViewSheetButton, "ViewSheetButton", "ورقة المقابلة", "MedicalSheetSvg", resources)
        ConfigureViewButton(Me.ViewOrdersButton, "ViewOrdersButton", "الطلبات والنتائج", "MedicalOrdersSvg", resources)
        ConfigureViewButton(Me.ViewHistoryButton, "ViewHistoryButton", "السجل السابق", "MedicalHistorySvg", resources)
        ' The sheet button starts checked to match the body, where SheetScroll is the only one of
        ' the three views not set hidden.
        Me.ViewSheetButton.Checked = True

        Me.PatientViewSwitch.Controls.Add(Me.ViewSheetButton)
        Me.PatientViewSwitch.Controls.Add(Me.ViewOrdersButton)
        Me.PatientViewSwitch.Controls.Add(Me.ViewHistoryButton)

        '
        'PatientBody
        '
        Me.PatientBody.Name = "PatientBody"
        Me.PatientBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PatientBody.Dock = Windows.Forms.DockStyle.Fill

        Me.SheetScroll.Name = "SheetScroll"
        Me.SheetScroll.Dock = Windows.Forms.DockStyle.Fill
        Me.SheetScroll.AutoScroll = True
        ' RightToLeft is ambient in WinForms, so this forces left-to-right layout inside the sheet
        ' whatever its parent uses. This matches the sheet's English labels.
        Me.SheetScroll.RightToLeft = Windows.Forms.RightToLeft.No
        Me.SheetScroll.Padding = New Windows.Forms.Padding(10, 4, 10, 12)

        Me.PatientOrdersInbox.Name = "PatientOrdersInbox"
        Me.PatientOrdersInbox.Dock = Windows.Forms.DockStyle.Fill
        Me.PatientOrdersInbox.Visible = False

        Me.PatientFile.Name = "PatientFile"
        Me.PatientFile.Dock = Windows.Forms.DockStyle.Fill
        Me.PatientFile.Visible = False

        ' All three views dock Fill in the same body and overlap each other, so which one shows
        ' depends only on their Visible flags.
        Me.PatientBody.Controls.Add(Me.SheetScroll)
        Me.PatientBody.Controls.Add(Me.PatientOrdersInbox)
        Me.PatientBody.Controls.Add(Me.PatientFile)
        ' Docking runs from the last-added child first. The header therefore takes the top 58 px,
        ' the view switch the next 40 px, and the body fills the rest.
        Me.PatientPanel.Controls.Add(Me.PatientBody)
        Me.PatientPanel.Controls.Add(Me.PatientViewSwitch)
        Me.PatientPanel.Controls.Add(Me.PatientHeaderPanel)

    End Sub

    ''' <summary>
    ''' For each grid, the children are configured and then placed with Controls.Add(control,
    ''' column, row), where the column comes before the row. Most rows follow a label, memo, label,
    ''' memo pattern across columns 0 to 3.
    ''' </summary>
    Private Sub InitializeConsultationSheet()
        Me.ComplaintGrid = New Windows.Forms.TableLayoutPanel()
        Me.HistoryGrid = New Windows.Forms.TableLayoutPanel()
        Me.ExaminationGrid = New Windows.Forms.TableLayoutPanel()
        Me.AssessmentGrid = New Windows.Forms.TableLayoutPanel()
        Me.PlanGrid = New Windows.Forms.TableLayoutPanel()

        Me.ComplaintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.HpiLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PastMedicalHistoryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CurrentMedicationsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DrugAllergiesLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExaminationLabel = New DevExpress.XtraEditors.LabelControl()
        Me.VitalsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AssessmentLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AdviceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PrescriptionLabel = New DevExpress.XtraEditors.LabelControl()

        Me.MainComplain = New DevExpress.XtraEditors.MemoEdit()
        Me.HistoryOfPresentIllness = New DevExpress.XtraEditors.MemoEdit()
        Me.PastMedicalHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.CurrentMedications = New DevExpress.XtraEditors.MemoEdit()
        Me.DrugAllergies = New DevExpress.XtraEditors.MemoEdit()
        Me.Examination = New DevExpress.XtraEditors.MemoEdit()
        Me.UltraSound = New DevExpress.XtraEditors.MemoEdit()
        Me.Advice = New DevExpress.XtraEditors.MemoEdit()
        Me.Prescription = New DevExpress.XtraEditors.MemoEdit()
        Me.HistorySummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProfileSourceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExaminationSummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PlanSummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ConsultationVitalsSummary = New DevExpress.XtraEditors.LabelControl()

        ' Each Single array has one entry per row this method fills. ComplaintGrid and
        ' AssessmentGrid use only row 0, HistoryGrid uses rows 0 to 2, and ExaminationGrid and
        ' PlanGrid use rows 0 and 1.
        ConfigureSheetGrid(Me.ComplaintGrid, "ComplaintGrid", New Single() {100.0F})
        ConfigureSheetLabel(Me.ComplaintLabel, "ComplaintLabel", "Chief complaint:")
        ConfigureSheetMemo(Me.MainComplain, "MainComplain")
        ConfigureSheetLabel(Me.HpiLabel, "HpiLabel", "History of present illness:")
        ConfigureSheetMemo(Me.HistoryOfPresentIllness, "HistoryOfPresentIllness")
        Me.ComplaintGrid.Controls.Add(Me.ComplaintLabel, 0, 0)
        Me.ComplaintGrid.Controls.Add(Me.MainComplain, 1, 0)
        Me.ComplaintGrid.Controls.Add(Me.HpiLabel, 2, 0)
        Me.ComplaintGrid.Controls.Add(Me.HistoryOfPresentIllness, 3, 0)

        ConfigureSheetGrid(Me.HistoryGrid, "HistoryGrid", New Single() {26.0F, 84.0F, 84.0F})
        ConfigureInfoLabel(Me.HistorySummaryLabel, "HistorySummaryLabel")
        Me.HistoryGrid.Controls.Add(Me.HistorySummaryLabel, 0, 0)
        ' A column span of 4 stretches the summary across columns 0 to 3, the full label, memo,
        ' label, memo width.
        Me.HistoryGrid.SetColumnSpan(Me.HistorySummaryLabel, 4)

        ConfigureSheetLabel(Me.PastMedicalHistoryLabel, "PastMedicalHistoryLabel", "Past medical history:")
        ConfigureSheetMemo(Me.PastMedicalHistory, "PastMedicalHistory")
        ConfigureSheetLabel(Me.CurrentMedicationsLabel, "CurrentMedicationsLabel", "Current medications:")
        ConfigureSheetMemo(Me.CurrentMedications, "CurrentMedications")
        Me.HistoryGrid.Controls.Add(Me.PastMedicalHistoryLabel, 0, 1)
        Me.HistoryGrid.Controls.Add(Me.PastMedicalHistory, 1, 1)
        Me.HistoryGrid.Controls.Add(Me.CurrentMedicationsLabel, 2, 1)
        Me.HistoryGrid.Controls.Add(Me.CurrentMedications, 3, 1)

        ConfigureSheetLabel(Me.DrugAllergiesLabel, "DrugAllergiesLabel", "Drug allergies:")
        ConfigureSheetMemo(Me.DrugAllergies, "DrugAllergies")
        ConfigureInfoLabel(Me.ProfileSourceLabel, "ProfileSourceLabel")
        Me.HistoryGrid.Controls.Add(Me.DrugAllergiesLabel, 0, 2)
        Me.HistoryGrid.Controls.Add(Me.DrugAllergies, 1, 2)
        Me.HistoryGrid.Controls.Add(Me.ProfileSourceLabel, 2, 2)
        ' Row 2 holds only one label and memo pair, so the profile source label spans columns 2
        ' and 3 to fill the place of the second pair.
        Me.HistoryGrid.SetColumnSpan(Me.ProfileSourceLabel, 2)

        ConfigureSheetGrid(Me.ExaminationGrid, "ExaminationGrid", New Single() {26.0F, 104.0F})
        ConfigureInfoLabel(Me.ExaminationSummaryLabel, "ExaminationSummaryLabel")
        Me.ExaminationGrid.Controls.Add(Me.ExaminationSummaryLabel, 0, 0)
        Me.ExaminationGrid.SetColumnSpan(Me.ExaminationSummaryLabel, 4)

        ConfigureSheetLabel(Me.ExaminationLabel, "ExaminationLabel", "Focused examination:")
        ConfigureSheetMemo(Me.Examination, "Examination")
        ConfigureSheetLabel(Me.VitalsLabel, "VitalsLabel", "Vital signs:")
        ' Vitals are shown in a label rather than a memo, so unlike the other fields on the sheet
        ' they can't be typed here.
        ConfigureVitalsSummary(Me.ConsultationVitalsSummary)
        Me.ExaminationGrid.Controls.Add(Me.ExaminationLabel, 0, 1)
        Me.ExaminationGrid.Controls.Add(Me.Examination, 1, 1)
        Me.ExaminationGrid.Controls.Add(Me.VitalsLabel, 2, 1)
        Me.ExaminationGrid.Controls.Add(Me.ConsultationVitalsSummary, 3, 1)

        ConfigureSheetGrid(Me.AssessmentGrid, "AssessmentGrid", New Single() {96.0F})
        ConfigureSheetLabel(Me.AssessmentLabel, "AssessmentLabel", "Assessment and diagnosis:")
        ' The memo named UltraSound holds the assessment and diagnosis text. It spans columns 1 to
        ' 3 because this row has no second pair.
        ConfigureSheetMemo(Me.UltraSound, "UltraSound")
        Me.AssessmentGrid.Controls.Add(Me.AssessmentLabel, 0, 0)
        Me.AssessmentGrid.Controls.Add(Me.UltraSound, 1, 0)
        Me.AssessmentGrid.SetColumnSpan(Me.UltraSound, 3)

        ConfigureSheetGrid(Me.PlanGrid, "PlanGrid", New Single() {100.0F, 26.0F})
        ConfigureSheetLabel(Me.AdviceLabel, "AdviceLabel", "Plan and patient advice:")
        ConfigureSheetMemo(Me.Advice, "Advice")
        ConfigureSheetLabel(Me.PrescriptionLabel, "PrescriptionLabel", "Prescription:")
        ConfigureSheetMemo(Me.Prescription, "Prescription")
        ' Prescriptions are ONLY managed by the "الوصفة" (F9) control
        Me.Prescription.Properties.ReadOnly = True
        ' With TabStop off, keyboard tabbing skips the read-only box. The NullValuePrompt text
        ' shows only while the memo is empty.
        Me.Prescription.TabStop = False
        Me.Prescription.Properties.NullValuePrompt = "Use «الوصفة» (F9) to prescribe."
        Me.PlanGrid.Controls.Add(Me.AdviceLabel, 0, 0)
        Me.PlanGrid.Controls.Add(Me.Advice, 1, 0)
        Me.PlanGrid.Controls.Add(Me.PrescriptionLabel, 2, 0)
        Me.PlanGrid.Controls.Add(Me.Prescription, 3, 0)
        ConfigureInfoLabel(Me.PlanSummaryLabel, "PlanSummaryLabel")
        ' The plan summary takes row 1 across all four columns, below the advice and prescription
        ' pair.
        Me.PlanGrid.Controls.Add(Me.PlanSummaryLabel, 0, 1)
        Me.PlanGrid.SetColumnSpan(Me.PlanSummaryLabel, 4)

    End Sub

End Class
