' Builds the form's scrolling clinical sheet, an invisible holder group and two popup menus in
' code, setting each control's name, text, look and starting visibility. InitializeSheetLayout
' creates the section and specialty headers and hides every specialty header and block, plus the
' four blocks under the collapsible headers. It then fills SheetScroll in bottom-to-top order and
' snapshots that order in SheetDesignOrder. InitializeHiddenFields places key edits, labels and
' buttons inside an invisible group, and InitializeMenus registers seven bar items on one
' BarManager, split across a print popup and a settings popup. The shared Configure helpers give
' headers and view buttons a consistent size, font and icon; the sheet method uses grids and
' blocks it does not create, so it relies on them existing first.
Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Works in three phases: create every header label, style the labels while hiding all
    ''' specialty content, then hand the whole sheet to SheetScroll in one AddRange, which fixes the
    ''' docking order. The resources argument is read only when a collapsible section header loads
    ''' its expand icon.
    ''' </summary>
    Private Sub InitializeSheetLayout(resources As System.ComponentModel.ComponentResourceManager)
        ' All 31 labels (9 section headers and 22 specialty headers) are created before any is
        ' configured, because the Configure calls and the final AddRange below read them through
        ' these fields.
        SectionComplaintHeader = New DevExpress.XtraEditors.LabelControl()
        SectionHistoryHeader = New DevExpress.XtraEditors.LabelControl()
        SectionExaminationHeader = New DevExpress.XtraEditors.LabelControl()
        SectionSpecialtyHeader = New DevExpress.XtraEditors.LabelControl()
        SectionAssessmentHeader = New DevExpress.XtraEditors.LabelControl()
        SectionPlanHeader = New DevExpress.XtraEditors.LabelControl()
        SectionStructuredHeader = New DevExpress.XtraEditors.LabelControl()
        SectionDetailedHistoryHeader = New DevExpress.XtraEditors.LabelControl()
        SectionNotesHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyEyeHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyOrthopedicHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyGynecologyObstetricsHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyEntHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyDentalHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyPediatricsHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyDermatologyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyGeneralMedicineHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyGeneralSurgeryHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyUrologyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyVascularHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyNeurosurgeryHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyCardiorespiratoryHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyOperationsHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyPathologyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyRadiologyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyEmergencyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyIntensiveCareHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyInpatientHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyPhysiotherapyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyEndoscopyHeader = New DevExpress.XtraEditors.LabelControl()
        SpecialtyHomeCareHeader = New DevExpress.XtraEditors.LabelControl()

        ' The six numbered headers pass False for collapsible, so they get no hand cursor, icon,
        ' tooltip or "collapsed" tag; their numbers give the on-screen order, which the AddRange
        ' list below must reproduce in reverse.
        ConfigureSectionHeader(SectionComplaintHeader, "SectionComplaintHeader", "1. Chief complaint and history of present illness", False, resources)
        ConfigureSectionHeader(SectionHistoryHeader, "SectionHistoryHeader", "2. Past history, medications and allergies", False, resources)
        ConfigureSectionHeader(SectionExaminationHeader, "SectionExaminationHeader", "3. Examination and vital signs", False, resources)
        ConfigureSectionHeader(SectionSpecialtyHeader, "SectionSpecialtyHeader", "4. Specialty", False, resources)
        ConfigureSectionHeader(SectionAssessmentHeader, "SectionAssessmentHeader", "5. Assessment and diagnosis", False, resources)
        ConfigureSectionHeader(SectionPlanHeader, "SectionPlanHeader", "6. Plan, advice and prescription", False, resources)
        ' These three pass True, so each starts tagged "collapsed" with the expand icon; this
        ' agrees with the blocks under them (GeneralPhysicalChecklist; GeneralHistoryChecklist and
        ' ClinicalProfileGrid; SoapGrid) being hidden in the loop further down.
        ConfigureSectionHeader(SectionStructuredHeader, "SectionStructuredHeader", "Structured history and physical examination", True, resources)
        ConfigureSectionHeader(SectionDetailedHistoryHeader, "SectionDetailedHistoryHeader", "Detailed medical, family and social history", True, resources)
        ConfigureSectionHeader(SectionNotesHeader, "SectionNotesHeader", "SOAP, procedure and consent notes", True, resources)

        ' The numbered section 4 header is hidden just like every specialty header and block below
        ' it, so the whole specialty section starts invisible even though this header is not
        ' collapsible.
        SectionSpecialtyHeader.Visible = False

        ' Each specialty follows the same three steps: style its header, run its block through
        ' ConfigureSheetBlock, then hide the block. ConfigureSpecialtyHeader already hides the
        ' header, so both halves of every pair start invisible.
        ConfigureSpecialtyHeader(SpecialtyEyeHeader, "SpecialtyEyeHeader", "Eye")
        ConfigureSheetBlock(EyeGrid)
        EyeGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyOrthopedicHeader, "SpecialtyOrthopedicHeader", "Orthopedics")
        ConfigureSheetBlock(OrthopedicGrid)
        OrthopedicGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyGynecologyObstetricsHeader, "SpecialtyGynecologyObstetricsHeader", "Gynecology and obstetrics")
        ConfigureSheetBlock(GynecologyObstetricsGrid)
        GynecologyObstetricsGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyEntHeader, "SpecialtyEntHeader", "Ear, nose and throat")
        ConfigureSheetBlock(EntGrid)
        EntGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyDentalHeader, "SpecialtyDentalHeader", "Dental")
        ConfigureSheetBlock(DentalGrid)
        DentalGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyPediatricsHeader, "SpecialtyPediatricsHeader", "Pediatrics")
        ConfigureSheetBlock(PediatricsGrid)
        PediatricsGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyDermatologyHeader, "SpecialtyDermatologyHeader", "Dermatology")
        ConfigureSheetBlock(DermatologyGrid)
        DermatologyGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyGeneralMedicineHeader, "SpecialtyGeneralMedicineHeader", "General medicine")
        ConfigureSheetBlock(GeneralMedicineGrid)
        GeneralMedicineGrid.Visible = False
        ConfigureSpecialtyHeader(SpecialtyGeneralSurgeryHeader, "SpecialtyGeneralSurgeryHeader", "General surgery")
        ' From here the block fields carry the specialty name without a Grid suffix, so a block
        ' and its header differ only by the trailing Header, as in SpecialtyUrology and
        ' SpecialtyUrologyHeader.
        ConfigureSheetBlock(SpecialtyGeneralSurgery)
        SpecialtyGeneralSurgery.Visible = False
        ConfigureSpecialtyHeader(SpecialtyUrologyHeader, "SpecialtyUrologyHeader", "Urology")
        ConfigureSheetBlock(SpecialtyUrology)
        SpecialtyUrology.Visible = False
        ConfigureSpecialtyHeader(SpecialtyVascularHeader, "SpecialtyVascularHeader", "Vascular")
        ConfigureSheetBlock(SpecialtyVascular)
        SpecialtyVascular.Visible = False
        ConfigureSpecialtyHeader(SpecialtyNeurosurgeryHeader, "SpecialtyNeurosurgeryHeader", "Neurosurgery")
        ConfigureSheetBlock(SpecialtyNeurosurgery)
        SpecialtyNeurosurgery.Visible = False
        ConfigureSpecialtyHeader(SpecialtyCardiorespiratoryHeader, "SpecialtyCardiorespiratoryHeader", "Cardiorespiratory")
        ConfigureSheetBlock(SpecialtyCardiorespiratory)
        SpecialtyCardiorespiratory.Visible = False
        ConfigureSpecialtyHeader(SpecialtyOperationsHeader, "SpecialtyOperationsHeader", "Operation record")
        ConfigureSheetBlock(SpecialtyOperations)
        SpecialtyOperations.Visible = False
        ConfigureSpecialtyHeader(SpecialtyPathologyHeader, "SpecialtyPathologyHeader", "Pathology")
        ConfigureSheetBlock(SpecialtyPathology)
        SpecialtyPathology.Visible = False
        ConfigureSpecialtyHeader(SpecialtyRadiologyHeader, "SpecialtyRadiologyHeader", "Radiology")
        ConfigureSheetBlock(SpecialtyRadiology)
        SpecialtyRadiology.Visible = False
        ConfigureSpecialtyHeader(SpecialtyEmergencyHeader, "SpecialtyEmergencyHeader", "Emergency and observation")
        ConfigureSheetBlock(SpecialtyEmergency)
        SpecialtyEmergency.Visible = False
        ConfigureSpecialtyHeader(SpecialtyIntensiveCareHeader, "SpecialtyIntensiveCareHeader", "Intensive care")
        ConfigureSheetBlock(SpecialtyIntensiveCare)
        SpecialtyIntensiveCare.Visible = False
        ConfigureSpecialtyHeader(SpecialtyInpatientHeader, "SpecialtyInpatientHeader", "Inpatient")
        ConfigureSheetBlock(SpecialtyInpatient)
        SpecialtyInpatient.Visible = False
        ConfigureSpecialtyHeader(SpecialtyPhysiotherapyHeader, "SpecialtyPhysiotherapyHeader", "Physiotherapy")
        ConfigureSheetBlock(SpecialtyPhysiotherapy)
        SpecialtyPhysiotherapy.Visible = False
        ConfigureSpecialtyHeader(SpecialtyEndoscopyHeader, "SpecialtyEndoscopyHeader", "Endoscopy")
        ConfigureSheetBlock(SpecialtyEndoscopy)
        SpecialtyEndoscopy.Visible = False
        ConfigureSpecialtyHeader(SpecialtyHomeCareHeader, "SpecialtyHomeCareHeader", "Home and transport care")
        ConfigureSheetBlock(SpecialtyHomeCare)
        SpecialtyHomeCare.Visible = False

        ConfigureSheetBlock(GeneralPhysicalChecklist)
        ConfigureSheetBlock(GeneralHistoryChecklist)
        ' The array is typed Object, so each element is converted to Control as the loop takes it;
        ' all four are controls. These are exactly the blocks under the three collapsible headers,
        ' hidden to match those headers' starting "collapsed" tag.
        For Each ctrl As System.Windows.Forms.Control In New Object() {GeneralPhysicalChecklist, GeneralHistoryChecklist, ClinicalProfileGrid, SoapGrid}
            ctrl.Visible = False
        Next

        ' The section and specialty headers dock Top, and WinForms lays out docked controls from
        ' the end of the Controls collection toward its start, so the last Top-docked entry ends
        ' up highest. The list is therefore written bottom to top: SectionComplaintHeader comes
        ' last, so it shows first with ComplaintGrid just under it, down to SoapGrid under
        ' SectionNotesHeader. To insert a block, place it in this list directly before its header,
        ' not after it.
        SheetScroll.Controls.AddRange(New System.Windows.Forms.Control() {
            SoapGrid, SectionNotesHeader,
            ClinicalProfileGrid, GeneralHistoryChecklist, SectionDetailedHistoryHeader,
            GeneralPhysicalChecklist, SectionStructuredHeader,
            PlanGrid, SectionPlanHeader,
            AssessmentGrid, SectionAssessmentHeader,
            SpecialtyHomeCare, SpecialtyHomeCareHeader,
            SpecialtyEndoscopy, SpecialtyEndoscopyHeader,
            SpecialtyPhysiotherapy, SpecialtyPhysiotherapyHeader,
            SpecialtyInpatient, SpecialtyInpatientHeader,
            SpecialtyIntensiveCare, SpecialtyIntensiveCareHeader,
            SpecialtyEmergency, SpecialtyEmergencyHeader,
            SpecialtyRadiology, SpecialtyRadiologyHeader,
            SpecialtyPathology, SpecialtyPathologyHeader,
            SpecialtyOperations, SpecialtyOperationsHeader,
            SpecialtyCardiorespiratory, SpecialtyCardiorespiratoryHeader,
            SpecialtyNeurosurgery, SpecialtyNeurosurgeryHeader,
            SpecialtyVascular, SpecialtyVascularHeader,
            SpecialtyUrology, SpecialtyUrologyHeader,
            SpecialtyGeneralSurgery, SpecialtyGeneralSurgeryHeader,
            GeneralMedicineGrid, SpecialtyGeneralMedicineHeader,
            DermatologyGrid, SpecialtyDermatologyHeader,
            PediatricsGrid, SpecialtyPediatricsHeader,
            DentalGrid, SpecialtyDentalHeader,
            EntGrid, SpecialtyEntHeader,
            GynecologyObstetricsGrid, SpecialtyGynecologyObstetricsHeader,
            OrthopedicGrid, SpecialtyOrthopedicHeader,
            EyeGrid, SpecialtyEyeHeader,
            SectionSpecialtyHeader,
            ExaminationGrid, SectionExaminationHeader,
            HistoryGrid, SectionHistoryHeader,
            ComplaintGrid, SectionComplaintHeader
        })
        ' VB array bounds are upper bounds, so Count - 1 gives exactly Count slots. If SheetScroll
        ' was empty beforehand, the 62 controls above give New Control(61) {}, indexes 0 to 61,
        ' with SoapGrid at 0 and SectionComplaintHeader at 61. CopyTo fills a separate array, so
        ' the order recorded here stays the same even if SheetScroll.Controls is reordered later.
        SheetDesignOrder = New System.Windows.Forms.Control(SheetScroll.Controls.Count - 1) {}
        SheetScroll.Controls.CopyTo(SheetDesignOrder, 0)
    End Sub

    ''' <summary>
    ''' Holds record keys, flags and action buttons as real controls, so code can read and set them
    ''' through their fields, while none of them shows on the sheet.
    ''' </summary>
    Private Sub InitializeHiddenFields(resources As System.ComponentModel.ComponentResourceManager)
        ' All 30 children are created first and get a parent only in the AddRange at the end of
        ' the method.
        HiddenFields = New DevExpress.XtraEditors.GroupControl()
        sick_barcode = New DevExpress.XtraEditors.LabelControl()
        ClinicalDetailsLabel = New DevExpress.XtraEditors.LabelControl()
        SickNo = New DevExpress.XtraEditors.TextEdit()
        DocNo = New DevExpress.XtraEditors.TextEdit()
        EiadaNo = New DevExpress.XtraEditors.TextEdit()
        ComNo = New DevExpress.XtraEditors.TextEdit()
        ComName = New DevExpress.XtraEditors.TextEdit()
        SickName = New DevExpress.XtraEditors.TextEdit()
        FatoraID = New System.Windows.Forms.Label()
        del = New System.Windows.Forms.Label()
        visit_don = New System.Windows.Forms.Label()
        ori_doc = New System.Windows.Forms.Label()
        doc_tree_num = New System.Windows.Forms.Label()
        DocumentType = New System.Windows.Forms.Label()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnPrintHistoryPhysical = New DevExpress.XtraEditors.SimpleButton()
        BtnClinicalReport = New DevExpress.XtraEditors.SimpleButton()
        BtnMedicalModules = New DevExpress.XtraEditors.SimpleButton()
        BtnShowVisits = New DevExpress.XtraEditors.SimpleButton()
        BtnAdmissions = New DevExpress.XtraEditors.SimpleButton()
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        btn_scan = New DevExpress.XtraEditors.SimpleButton()
        btn_kashf_hesab = New DevExpress.XtraEditors.SimpleButton()
        btn_visit_doc_count = New DevExpress.XtraEditors.SimpleButton()
        BtnToggleWorklist = New DevExpress.XtraEditors.SimpleButton()
        BtnClinicalDetails = New DevExpress.XtraEditors.SimpleButton()
        BtnComplaintDetails = New DevExpress.XtraEditors.SimpleButton()
        BtnHistoryDetails = New DevExpress.XtraEditors.SimpleButton()
        BtnExaminationDetails = New DevExpress.XtraEditors.SimpleButton()
        BtnPlanDetails = New DevExpress.XtraEditors.SimpleButton()

        ' Visible False on the group keeps every child off screen whatever the child's own Visible
        ' says; the Bottom dock and 30-pixel height matter only if the group is ever shown.
        HiddenFields.Name = "HiddenFields"
        HiddenFields.ShowCaption = False
        HiddenFields.Visible = False
        HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        HiddenFields.Height = 30

        ConfigureHiddenEdit(SickNo, "SickNo")
        ConfigureHiddenEdit(DocNo, "DocNo")
        ConfigureHiddenEdit(EiadaNo, "EiadaNo")
        ConfigureHiddenEdit(ComNo, "ComNo")
        ConfigureHiddenEdit(ComName, "ComName")
        ConfigureHiddenEdit(SickName, "SickName")
        ' These assignments run after ConfigureHiddenEdit, so "CLEAR" replaces any Tag that helper
        ' may have set. Among the six edits, only EiadaNo and DocNo carry it, so code testing Tag
        ' can tell them apart from SickNo, ComNo, ComName and SickName.
        EiadaNo.Tag = "CLEAR"
        DocNo.Tag = "CLEAR"

        ' Plain WinForms labels and the two DevExpress LabelControls created above both go through
        ' ConfigureHiddenLabel, so its parameter must accept both kinds.
        ConfigureHiddenLabel(FatoraID, "FatoraID")
        ConfigureHiddenLabel(del, "del")
        ConfigureHiddenLabel(visit_don, "visit_don")
        ConfigureHiddenLabel(ori_doc, "ori_doc")
        ConfigureHiddenLabel(doc_tree_num, "doc_tree_num")
        ConfigureHiddenLabel(DocumentType, "DocumentType")
        ConfigureHiddenLabel(sick_barcode, "sick_barcode")
        ConfigureHiddenLabel(ClinicalDetailsLabel, "ClinicalDetailsLabel")

        ' Each button gets only a Name and Visible False here, with no text, size or handler;
        ' inside the hidden group it never shows, yet it is still a real control whose events can
        ' be wired.
        BtnPrint.Name = "BtnPrint"
        BtnPrint.Visible = False
        BtnPrintHistoryPhysical.Name = "BtnPrintHistoryPhysical"
        BtnPrintHistoryPhysical.Visible = False
        BtnClinicalReport.Name = "BtnClinicalReport"
        BtnClinicalReport.Visible = False
        BtnMedicalModules.Name = "BtnMedicalModules"
        BtnMedicalModules.Visible = False
        BtnShowVisits.Name = "BtnShowVisits"
        BtnShowVisits.Visible = False
        BtnAdmissions.Name = "BtnAdmissions"
        BtnAdmissions.Visible = False
        BtnNew.Name = "BtnNew"
        BtnNew.Visible = False
        btn_scan.Name = "btn_scan"
        btn_scan.Visible = False
        btn_kashf_hesab.Name = "btn_kashf_hesab"
        btn_kashf_hesab.Visible = False
        btn_visit_doc_count.Name = "btn_visit_doc_count"
        btn_visit_doc_count.Visible = False
        BtnToggleWorklist.Name = "BtnToggleWorklist"
        BtnToggleWorklist.Visible = False
        BtnClinicalDetails.Name = "BtnClinicalDetails"
        BtnClinicalDetails.Visible = False
        BtnComplaintDetails.Name = "BtnComplaintDetails"
        BtnComplaintDetails.Visible = False
        BtnHistoryDetails.Name = "BtnHistoryDetails"
        BtnHistoryDetails.Visible = False
        BtnExaminationDetails.Name = "BtnExaminationDetails"
        BtnExaminationDetails.Visible = False
        BtnPlanDetails.Name = "BtnPlanDetails"
        BtnPlanDetails.Visible = False

        ' This is the only place these controls get a parent. A new hidden control must be added
        ' to this list as well as created and configured above, or it ends up outside
        ' HiddenFields.
        HiddenFields.Controls.AddRange(New System.Windows.Forms.Control() {SickNo, DocNo, EiadaNo, ComNo, ComName, SickName, FatoraID, del, visit_don, ori_doc, doc_tree_num, DocumentType, sick_barcode, ClinicalDetailsLabel, BtnPrint, BtnPrintHistoryPhysical, BtnClinicalReport, BtnMedicalModules, BtnShowVisits, BtnAdmissions, BtnNew, btn_scan, btn_kashf_hesab, btn_visit_doc_count, BtnToggleWorklist, BtnClinicalDetails, BtnComplaintDetails, BtnHistoryDetails, BtnExaminationDetails, BtnPlanDetails})
    End Sub

    ''' <summary>
    ''' One BarManager owns all seven items and both popups draw from it. Each item goes into the
    ''' manager's Items before it is added to a popup, so every entry a popup shows is registered
    ''' with the manager that serves it.
    ''' </summary>
    Private Sub InitializeMenus(resources As System.ComponentModel.ComponentResourceManager)
        ' Passing components places the manager and both popups in the form's component container,
        ' so they are disposed along with the form.
        MedicalMenuManager = New DevExpress.XtraBars.BarManager(components)
        MedicalPrintPopup = New DevExpress.XtraBars.PopupMenu(components)
        MedicalSettingsPopup = New DevExpress.XtraBars.PopupMenu(components)
        MenuClinicalReport = New DevExpress.XtraBars.BarButtonItem()
        MenuHistoryPhysical = New DevExpress.XtraBars.BarButtonItem()
        MenuLegacyReport = New DevExpress.XtraBars.BarButtonItem()
        MenuPatientFileReport = New DevExpress.XtraBars.BarButtonItem()
        MenuMedicalModules = New DevExpress.XtraBars.BarButtonItem()
        MenuInvoiceAttachments = New DevExpress.XtraBars.BarButtonItem()
        MenuSchemaDetails = New DevExpress.XtraBars.BarButtonItem()

        ' Form = Me binds the manager to this form; the popups take this manager rather than
        ' holding items of their own.
        MedicalMenuManager.Form = Me
        MedicalPrintPopup.Manager = MedicalMenuManager
        MedicalSettingsPopup.Manager = MedicalMenuManager

        ' Ids run 0 to 6 in creation order and must stay unique within MedicalMenuManager. A new
        ' item takes the next free Id, and MaxItemId at the end must move up with it.
        MenuClinicalReport.Id = 0
        MenuClinicalReport.Name = "MenuClinicalReport"
        MenuClinicalReport.Caption = "التقرير السريري / متابعة الدخول"
        MenuClinicalReport.ImageOptions.SvgImage = LoadSvg(resources, "MedicalReportSvg")
        MenuClinicalReport.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuClinicalReport)
        ' Ids 0 through 3 go on MedicalPrintPopup; Ids 4 through 6 go on MedicalSettingsPopup
        ' below, and each item sits in exactly one popup.
        MedicalPrintPopup.AddItem(MenuClinicalReport)

        MenuHistoryPhysical.Id = 1
        MenuHistoryPhysical.Name = "MenuHistoryPhysical"
        MenuHistoryPhysical.Caption = "التاريخ المرضي والفحص العام"
        MenuHistoryPhysical.ImageOptions.SvgImage = LoadSvg(resources, "MedicalExamSvg")
        MenuHistoryPhysical.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuHistoryPhysical)
        MedicalPrintPopup.AddItem(MenuHistoryPhysical)

        MenuLegacyReport.Id = 2
        MenuLegacyReport.Name = "MenuLegacyReport"
        MenuLegacyReport.Caption = "معاينة تقرير الزيارة"
        MenuLegacyReport.ImageOptions.SvgImage = LoadSvg(resources, "MedicalPrintSvg")
        MenuLegacyReport.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuLegacyReport)
        MedicalPrintPopup.AddItem(MenuLegacyReport)

        MenuPatientFileReport.Id = 3
        MenuPatientFileReport.Name = "MenuPatientFileReport"
        MenuPatientFileReport.Caption = "ملخص ملف الحالة"
        MenuPatientFileReport.ImageOptions.SvgImage = LoadSvg(resources, "MedicalHistorySvg")
        MenuPatientFileReport.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuPatientFileReport)
        MedicalPrintPopup.AddItem(MenuPatientFileReport)

        MenuMedicalModules.Id = 4
        MenuMedicalModules.Name = "MenuMedicalModules"
        MenuMedicalModules.Caption = "ربط القسم بالنماذج الطبية"
        MenuMedicalModules.ImageOptions.SvgImage = LoadSvg(resources, "MedicalSettingsSvg")
        MenuMedicalModules.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuMedicalModules)
        MedicalSettingsPopup.AddItem(MenuMedicalModules)

        MenuInvoiceAttachments.Id = 5
        MenuInvoiceAttachments.Name = "MenuInvoiceAttachments"
        MenuInvoiceAttachments.Caption = "مرفقات الفاتورة"
        MenuInvoiceAttachments.ImageOptions.SvgImage = LoadSvg(resources, "MedicalAttachmentSvg")
        MenuInvoiceAttachments.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuInvoiceAttachments)
        MedicalSettingsPopup.AddItem(MenuInvoiceAttachments)

        MenuSchemaDetails.Id = 6
        MenuSchemaDetails.Name = "MenuSchemaDetails"
        MenuSchemaDetails.Caption = "تفاصيل جاهزية قاعدة البيانات"
        MenuSchemaDetails.ImageOptions.SvgImage = LoadSvg(resources, "MedicalDetailsSvg")
        MenuSchemaDetails.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        MedicalMenuManager.Items.Add(MenuSchemaDetails)
        MedicalSettingsPopup.AddItem(MenuSchemaDetails)

        ' MaxItemId is one more than the highest Id used (6 + 1 = 7), so any item the manager
        ' numbers by itself starts at 7 and cannot collide with the seven above.
        MedicalMenuManager.MaxItemId = 7
    End Sub

    ''' <summary>
    ''' Styles a CheckButton as one of a set of view toggles. Every button given GroupIndex 1 joins
    ''' one group in which checking one button unchecks the others, and AllowAllUnchecked False
    ''' keeps one of them checked at all times.
    ''' </summary>
    Private Shared Sub ConfigureViewButton(button As DevExpress.XtraEditors.CheckButton, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.Text = caption
        ' AccessibleName repeats the caption, so screen readers announce the same text the user
        ' sees.
        button.AccessibleName = caption
        button.GroupIndex = 1
        button.AllowAllUnchecked = False
        ' A fixed 150 by 32 size with 2-pixel side margins gives neighbouring buttons an even
        ' 4-pixel gap when the parent container honours margins.
        button.Size = New System.Drawing.Size(150, 32)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        ' The 18 by 18 SVG placed top right matches the menu icon size; TabStop False keeps
        ' keyboard tabbing on the sheet's editors rather than the toggles.
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Sets up one Top-docked header of fixed 36-pixel height. AutoSizeMode None is what lets the
    ''' Height hold; an auto-sizing label would resize to fit its text.
    ''' </summary>
    Private Shared Sub ConfigureSectionHeader(label As DevExpress.XtraEditors.LabelControl, name As String, text As String, collapsible As Boolean, resources As System.ComponentModel.ComponentResourceManager)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Top
        label.Height = 36
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ' The 10-pixel top padding, against 2 at the bottom, sets the text below the middle of the
        ' 36 pixels and leaves space above each title; the bottom line draws a rule under it.
        label.Padding = New System.Windows.Forms.Padding(2, 10, 2, 2)
        label.LineVisible = True
        label.LineLocation = DevExpress.XtraEditors.LineLocation.Bottom
        label.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        ' DevExpress applies an appearance setting only when its matching Use option is True, so
        ' UseFont and UseTextOptions are needed for the bold font and vertical centring to take
        ' effect.
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
        ' Only collapsible headers get the hand cursor, expand icon, a tooltip offering to show or
        ' hide the section, and the "collapsed" Tag. Other headers keep the default Tag of
        ' Nothing, so Tag alone tells the two kinds apart.
        If collapsible Then
            label.Cursor = System.Windows.Forms.Cursors.Hand
            label.ImageOptions.SvgImage = LoadSvg(resources, "MedicalExpandSvg")
            label.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
            label.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
            label.ToolTip = "إظهار القسم أو إخفاؤه"
            label.Tag = "collapsed"
        End If
    End Sub

    ''' <summary>
    ''' A lighter sub-header for one specialty: 28 pixels high against 36, 9.5-point bold against
    ''' 10.5, with no bottom rule and no collapse icon. It starts hidden, so a specialty appears
    ''' only once both this header and its block are made visible.
    ''' </summary>
    Private Shared Sub ConfigureSpecialtyHeader(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Top
        label.Height = 28
        label.Visible = False
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ' Left padding of 4, against 2 for section headers, indents the specialty name slightly;
        ' zero bottom padding keeps the name close to the block under it.
        label.Padding = New System.Windows.Forms.Padding(4, 6, 2, 0)
        label.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

End Class
