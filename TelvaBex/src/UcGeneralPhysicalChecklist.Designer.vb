Partial Class UcGeneralPhysicalChecklist
    Inherits DevExpress.XtraEditors.XtraUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        ChecklistLayout = New TableLayoutPanel()
        Section1 = New TableLayoutPanel()
        Title1 = New DevExpress.XtraEditors.LabelControl()
        LabelHpVisitType = New DevExpress.XtraEditors.LabelControl()
        HpVisitType = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpInformationSource = New DevExpress.XtraEditors.LabelControl()
        HpInformationSource = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpInformationReliability = New DevExpress.XtraEditors.LabelControl()
        HpInformationReliability = New DevExpress.XtraEditors.ComboBoxEdit()
        Section2 = New TableLayoutPanel()
        Title2 = New DevExpress.XtraEditors.LabelControl()
        LabelHpComplaintDuration = New DevExpress.XtraEditors.LabelControl()
        HpComplaintDuration = New DevExpress.XtraEditors.MemoEdit()
        Section3 = New TableLayoutPanel()
        Title3 = New DevExpress.XtraEditors.LabelControl()
        LabelHpOnset = New DevExpress.XtraEditors.LabelControl()
        HpOnset = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpCourse = New DevExpress.XtraEditors.LabelControl()
        HpCourse = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpHpiSeverity = New DevExpress.XtraEditors.LabelControl()
        HpHpiSeverity = New DevExpress.XtraEditors.SpinEdit()
        LabelHpHpiSite = New DevExpress.XtraEditors.LabelControl()
        HpHpiSite = New DevExpress.XtraEditors.MemoEdit()
        LabelHpCharacter = New DevExpress.XtraEditors.LabelControl()
        HpCharacter = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpCharacterOther = New DevExpress.XtraEditors.LabelControl()
        HpCharacterOther = New DevExpress.XtraEditors.MemoEdit()
        LabelHpRadiation = New DevExpress.XtraEditors.LabelControl()
        HpRadiation = New DevExpress.XtraEditors.MemoEdit()
        LabelHpAggravatingFactors = New DevExpress.XtraEditors.LabelControl()
        HpAggravatingFactors = New DevExpress.XtraEditors.MemoEdit()
        LabelHpRelievingFactors = New DevExpress.XtraEditors.LabelControl()
        HpRelievingFactors = New DevExpress.XtraEditors.MemoEdit()
        LabelHpAssociatedSymptoms = New DevExpress.XtraEditors.LabelControl()
        HpAssociatedSymptoms = New DevExpress.XtraEditors.MemoEdit()
        LabelHpPreviousEpisodesTreatmentResponse = New DevExpress.XtraEditors.LabelControl()
        HpPreviousEpisodesTreatmentResponse = New DevExpress.XtraEditors.MemoEdit()
        Section9 = New TableLayoutPanel()
        Title9 = New DevExpress.XtraEditors.LabelControl()
        LabelHpRosGeneral = New DevExpress.XtraEditors.LabelControl()
        HpRosGeneral = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosHeent = New DevExpress.XtraEditors.LabelControl()
        HpRosHeent = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosRespiratory = New DevExpress.XtraEditors.LabelControl()
        HpRosRespiratory = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosCardiovascular = New DevExpress.XtraEditors.LabelControl()
        HpRosCardiovascular = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosGastrointestinal = New DevExpress.XtraEditors.LabelControl()
        HpRosGastrointestinal = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosGenitourinary = New DevExpress.XtraEditors.LabelControl()
        HpRosGenitourinary = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosMusculoskeletal = New DevExpress.XtraEditors.LabelControl()
        HpRosMusculoskeletal = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosNeurological = New DevExpress.XtraEditors.LabelControl()
        HpRosNeurological = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosSkin = New DevExpress.XtraEditors.LabelControl()
        HpRosSkin = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpRosPsychiatric = New DevExpress.XtraEditors.LabelControl()
        HpRosPsychiatric = New DevExpress.XtraEditors.CheckedListBoxControl()
        Section10 = New TableLayoutPanel()
        Title10 = New DevExpress.XtraEditors.LabelControl()
        LabelHpGeneralAppearance = New DevExpress.XtraEditors.LabelControl()
        HpGeneralAppearance = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpConsciousness = New DevExpress.XtraEditors.LabelControl()
        HpConsciousness = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpNutrition = New DevExpress.XtraEditors.LabelControl()
        HpNutrition = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpPallor = New DevExpress.XtraEditors.LabelControl()
        HpPallor = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpJaundice = New DevExpress.XtraEditors.LabelControl()
        HpJaundice = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpCyanosis = New DevExpress.XtraEditors.LabelControl()
        HpCyanosis = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpClubbing = New DevExpress.XtraEditors.LabelControl()
        HpClubbing = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpEdema = New DevExpress.XtraEditors.LabelControl()
        HpEdema = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpLymphNodes = New DevExpress.XtraEditors.LabelControl()
        HpLymphNodes = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpSystolicBp = New DevExpress.XtraEditors.LabelControl()
        HpSystolicBp = New DevExpress.XtraEditors.SpinEdit()
        LabelHpDiastolicBp = New DevExpress.XtraEditors.LabelControl()
        HpDiastolicBp = New DevExpress.XtraEditors.SpinEdit()
        LabelHpHeartRate = New DevExpress.XtraEditors.LabelControl()
        HpHeartRate = New DevExpress.XtraEditors.SpinEdit()
        LabelHpRespiratoryRate = New DevExpress.XtraEditors.LabelControl()
        HpRespiratoryRate = New DevExpress.XtraEditors.SpinEdit()
        LabelHpTemperature = New DevExpress.XtraEditors.LabelControl()
        HpTemperature = New DevExpress.XtraEditors.SpinEdit()
        LabelHpSpo2 = New DevExpress.XtraEditors.LabelControl()
        HpSpo2 = New DevExpress.XtraEditors.SpinEdit()
        LabelHpWeightKg = New DevExpress.XtraEditors.LabelControl()
        HpWeightKg = New DevExpress.XtraEditors.SpinEdit()
        LabelHpHeightCm = New DevExpress.XtraEditors.LabelControl()
        HpHeightCm = New DevExpress.XtraEditors.SpinEdit()
        LabelHpBmi = New DevExpress.XtraEditors.LabelControl()
        HpBmi = New DevExpress.XtraEditors.SpinEdit()
        Section11 = New TableLayoutPanel()
        Title11 = New DevExpress.XtraEditors.LabelControl()
        LabelHpExamRespiratory = New DevExpress.XtraEditors.LabelControl()
        HpExamRespiratory = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamCardiovascular = New DevExpress.XtraEditors.LabelControl()
        HpExamCardiovascular = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamAbdomen = New DevExpress.XtraEditors.LabelControl()
        HpExamAbdomen = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamNeurological = New DevExpress.XtraEditors.LabelControl()
        HpExamNeurological = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamMusculoskeletal = New DevExpress.XtraEditors.LabelControl()
        HpExamMusculoskeletal = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamSkin = New DevExpress.XtraEditors.LabelControl()
        HpExamSkin = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpExamHeadNeck = New DevExpress.XtraEditors.LabelControl()
        HpExamHeadNeck = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpExamHeadNeckNotes = New DevExpress.XtraEditors.LabelControl()
        HpExamHeadNeckNotes = New DevExpress.XtraEditors.MemoEdit()
        LabelHpExamRespiratoryOther = New DevExpress.XtraEditors.LabelControl()
        HpExamRespiratoryOther = New DevExpress.XtraEditors.MemoEdit()
        Section12 = New TableLayoutPanel()
        Title12 = New DevExpress.XtraEditors.LabelControl()
        LabelHpPainPresent = New DevExpress.XtraEditors.LabelControl()
        HpPainPresent = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelHpPainSite = New DevExpress.XtraEditors.LabelControl()
        HpPainSite = New DevExpress.XtraEditors.MemoEdit()
        LabelHpPainScore = New DevExpress.XtraEditors.LabelControl()
        HpPainScore = New DevExpress.XtraEditors.SpinEdit()
        LabelHpMobility = New DevExpress.XtraEditors.LabelControl()
        HpMobility = New DevExpress.XtraEditors.ComboBoxEdit()
        Section14 = New TableLayoutPanel()
        Title14 = New DevExpress.XtraEditors.LabelControl()
        LabelHpPlanActions = New DevExpress.XtraEditors.LabelControl()
        HpPlanActions = New DevExpress.XtraEditors.CheckedListBoxControl()
        LabelHpPlanOther = New DevExpress.XtraEditors.LabelControl()
        HpPlanOther = New DevExpress.XtraEditors.MemoEdit()
        CType(HpVisitType.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpInformationSource.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpInformationReliability.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpComplaintDuration.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpOnset.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpCourse.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpHpiSeverity.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpHpiSite.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpCharacter.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpCharacterOther.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRadiation.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpAggravatingFactors.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRelievingFactors.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpAssociatedSymptoms.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPreviousEpisodesTreatmentResponse.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosGeneral, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosHeent, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosRespiratory, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosCardiovascular, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosGastrointestinal, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosGenitourinary, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosMusculoskeletal, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosNeurological, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosSkin, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRosPsychiatric, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpGeneralAppearance.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpConsciousness.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpNutrition.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPallor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpJaundice.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpCyanosis.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpClubbing.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpEdema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpLymphNodes.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpSystolicBp.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpDiastolicBp.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpHeartRate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpRespiratoryRate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpTemperature.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpSpo2.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpWeightKg.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpHeightCm.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpBmi.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamRespiratory, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamCardiovascular, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamAbdomen, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamNeurological, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamMusculoskeletal, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamSkin, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamHeadNeck.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamHeadNeckNotes.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpExamRespiratoryOther.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPainPresent.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPainSite.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPainScore.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpMobility.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPlanActions, ComponentModel.ISupportInitialize).BeginInit()
        CType(HpPlanOther.Properties, ComponentModel.ISupportInitialize).BeginInit()
        ChecklistLayout.SuspendLayout()
        Section1.SuspendLayout()
        Section2.SuspendLayout()
        Section3.SuspendLayout()
        Section9.SuspendLayout()
        Section10.SuspendLayout()
        Section11.SuspendLayout()
        Section12.SuspendLayout()
        Section14.SuspendLayout()
        SuspendLayout()
        ' 
        ' ChecklistLayout
        ' 
        ChecklistLayout.AutoSize = True
        ChecklistLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ChecklistLayout.ColumnCount = 1
        ChecklistLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ChecklistLayout.Dock = DockStyle.Top
        ChecklistLayout.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        ChecklistLayout.Name = "ChecklistLayout"
        ChecklistLayout.Padding = New Padding(8)
        ChecklistLayout.MinimumSize = New Size(700, 0)
        ChecklistLayout.RowCount = 8
        ChecklistLayout.Size = New Size(1100, 0)
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section1, 0, 0)
        ' 
        ' Section1
        ' 
        Section1.AutoSize = True
        Section1.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section1.ColumnCount = 2
        Section1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section1.Dock = DockStyle.Top
        Section1.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section1.Margin = New Padding(0, 0, 0, 12)
        Section1.Name = "Section1"
        Section1.RowCount = 5
        Section1.TabIndex = 0
        Section1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section1.Controls.Add(Title1, 0, 0)
        Section1.SetColumnSpan(Title1, 2)
        ' 
        ' Title1
        ' 
        Title1.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title1.Appearance.Options.UseFont = True
        Title1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title1.Dock = DockStyle.Fill
        Title1.Margin = New Padding(6, 8, 6, 8)
        Title1.Name = "Title1"
        Title1.Text = "1. Identity and visit information"
        Section1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section1.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section1.Controls.Add(LabelHpVisitType, 0, 1)
        Section1.Controls.Add(HpVisitType, 0, 2)
        ' 
        ' LabelHpVisitType
        ' 
        LabelHpVisitType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpVisitType.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpVisitType.Appearance.Options.UseTextOptions = True
        LabelHpVisitType.Dock = DockStyle.Fill
        LabelHpVisitType.Margin = New Padding(6, 5, 6, 3)
        LabelHpVisitType.Name = "LabelHpVisitType"
        LabelHpVisitType.Text = "Visit type"
        LabelHpVisitType.TabIndex = 0
        ' 
        ' HpVisitType
        ' 
        HpVisitType.Name = "HpVisitType"
        HpVisitType.Dock = DockStyle.Fill
        HpVisitType.Margin = New Padding(6, 0, 6, 8)
        HpVisitType.Size = New Size(500, 28)
        HpVisitType.TabIndex = 1
        HpVisitType.EditValue = Nothing
        HpVisitType.Properties.NullText = ""
        HpVisitType.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpVisitType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpVisitType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpVisitType.Properties.Items.AddRange(New Object() {"New", "Follow-up", "Emergency", "Inpatient"})
        Section1.Controls.Add(LabelHpInformationSource, 1, 1)
        Section1.Controls.Add(HpInformationSource, 1, 2)
        ' 
        ' LabelHpInformationSource
        ' 
        LabelHpInformationSource.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpInformationSource.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpInformationSource.Appearance.Options.UseTextOptions = True
        LabelHpInformationSource.Dock = DockStyle.Fill
        LabelHpInformationSource.Margin = New Padding(6, 5, 6, 3)
        LabelHpInformationSource.Name = "LabelHpInformationSource"
        LabelHpInformationSource.Text = "Information source"
        LabelHpInformationSource.TabIndex = 2
        ' 
        ' HpInformationSource
        ' 
        HpInformationSource.Name = "HpInformationSource"
        HpInformationSource.Dock = DockStyle.Fill
        HpInformationSource.Margin = New Padding(6, 0, 6, 8)
        HpInformationSource.Size = New Size(500, 28)
        HpInformationSource.TabIndex = 3
        HpInformationSource.EditValue = Nothing
        HpInformationSource.Properties.NullText = ""
        HpInformationSource.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpInformationSource.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpInformationSource.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpInformationSource.Properties.Items.AddRange(New Object() {"Patient", "Relative", "Records", "Other"})
        Section1.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section1.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section1.Controls.Add(LabelHpInformationReliability, 0, 3)
        Section1.Controls.Add(HpInformationReliability, 0, 4)
        Section1.SetColumnSpan(LabelHpInformationReliability, 2)
        Section1.SetColumnSpan(HpInformationReliability, 2)
        ' 
        ' LabelHpInformationReliability
        ' 
        LabelHpInformationReliability.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpInformationReliability.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpInformationReliability.Appearance.Options.UseTextOptions = True
        LabelHpInformationReliability.Dock = DockStyle.Fill
        LabelHpInformationReliability.Margin = New Padding(6, 5, 6, 3)
        LabelHpInformationReliability.Name = "LabelHpInformationReliability"
        LabelHpInformationReliability.Text = "Information reliability"
        LabelHpInformationReliability.TabIndex = 4
        ' 
        ' HpInformationReliability
        ' 
        HpInformationReliability.Name = "HpInformationReliability"
        HpInformationReliability.Dock = DockStyle.Fill
        HpInformationReliability.Margin = New Padding(6, 0, 6, 8)
        HpInformationReliability.Size = New Size(500, 28)
        HpInformationReliability.TabIndex = 5
        HpInformationReliability.EditValue = Nothing
        HpInformationReliability.Properties.NullText = ""
        HpInformationReliability.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpInformationReliability.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpInformationReliability.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpInformationReliability.Properties.Items.AddRange(New Object() {"Reliable", "Partial", "Unreliable"})
        ' 
        ' Section2
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section2, 0, 1)
        Section2.AutoSize = True
        Section2.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section2.ColumnCount = 2
        Section2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section2.Dock = DockStyle.Top
        Section2.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section2.Margin = New Padding(0, 0, 0, 12)
        Section2.Name = "Section2"
        Section2.RowCount = 3
        Section2.TabIndex = 1
        Section2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section2.Controls.Add(Title2, 0, 0)
        Section2.SetColumnSpan(Title2, 2)
        ' 
        ' Title2
        ' 
        Title2.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title2.Appearance.Options.UseFont = True
        Title2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title2.Dock = DockStyle.Fill
        Title2.Margin = New Padding(6, 8, 6, 8)
        Title2.Name = "Title2"
        Title2.Text = "2. Chief complaint"
        Section2.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section2.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section2.Controls.Add(LabelHpComplaintDuration, 0, 1)
        Section2.Controls.Add(HpComplaintDuration, 0, 2)
        Section2.SetColumnSpan(LabelHpComplaintDuration, 2)
        Section2.SetColumnSpan(HpComplaintDuration, 2)
        ' 
        ' LabelHpComplaintDuration
        ' 
        LabelHpComplaintDuration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpComplaintDuration.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpComplaintDuration.Appearance.Options.UseTextOptions = True
        LabelHpComplaintDuration.Dock = DockStyle.Fill
        LabelHpComplaintDuration.Margin = New Padding(6, 5, 6, 3)
        LabelHpComplaintDuration.Name = "LabelHpComplaintDuration"
        LabelHpComplaintDuration.Text = "Complaint duration"
        LabelHpComplaintDuration.TabIndex = 0
        ' 
        ' HpComplaintDuration
        ' 
        HpComplaintDuration.Name = "HpComplaintDuration"
        HpComplaintDuration.Dock = DockStyle.Fill
        HpComplaintDuration.Margin = New Padding(6, 0, 6, 8)
        HpComplaintDuration.Size = New Size(500, 52)
        HpComplaintDuration.TabIndex = 1
        HpComplaintDuration.EditValue = Nothing
        HpComplaintDuration.Properties.NullText = ""
        HpComplaintDuration.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' Section3
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section3, 0, 2)
        Section3.AutoSize = True
        Section3.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section3.ColumnCount = 2
        Section3.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section3.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section3.Dock = DockStyle.Top
        Section3.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section3.Margin = New Padding(0, 0, 0, 12)
        Section3.Name = "Section3"
        Section3.RowCount = 13
        Section3.TabIndex = 2
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.Controls.Add(Title3, 0, 0)
        Section3.SetColumnSpan(Title3, 2)
        ' 
        ' Title3
        ' 
        Title3.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title3.Appearance.Options.UseFont = True
        Title3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title3.Dock = DockStyle.Fill
        Title3.Margin = New Padding(6, 8, 6, 8)
        Title3.Name = "Title3"
        Title3.Text = "3. History of present illness"
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section3.Controls.Add(LabelHpOnset, 0, 1)
        Section3.Controls.Add(HpOnset, 0, 2)
        ' 
        ' LabelHpOnset
        ' 
        LabelHpOnset.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpOnset.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpOnset.Appearance.Options.UseTextOptions = True
        LabelHpOnset.Dock = DockStyle.Fill
        LabelHpOnset.Margin = New Padding(6, 5, 6, 3)
        LabelHpOnset.Name = "LabelHpOnset"
        LabelHpOnset.Text = "Onset"
        LabelHpOnset.TabIndex = 0
        ' 
        ' HpOnset
        ' 
        HpOnset.Name = "HpOnset"
        HpOnset.Dock = DockStyle.Fill
        HpOnset.Margin = New Padding(6, 0, 6, 8)
        HpOnset.Size = New Size(500, 28)
        HpOnset.TabIndex = 1
        HpOnset.EditValue = Nothing
        HpOnset.Properties.NullText = ""
        HpOnset.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpOnset.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpOnset.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpOnset.Properties.Items.AddRange(New Object() {"Sudden", "Gradual"})
        Section3.Controls.Add(LabelHpCourse, 1, 1)
        Section3.Controls.Add(HpCourse, 1, 2)
        ' 
        ' LabelHpCourse
        ' 
        LabelHpCourse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpCourse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpCourse.Appearance.Options.UseTextOptions = True
        LabelHpCourse.Dock = DockStyle.Fill
        LabelHpCourse.Margin = New Padding(6, 5, 6, 3)
        LabelHpCourse.Name = "LabelHpCourse"
        LabelHpCourse.Text = "Course"
        LabelHpCourse.TabIndex = 2
        ' 
        ' HpCourse
        ' 
        HpCourse.Name = "HpCourse"
        HpCourse.Dock = DockStyle.Fill
        HpCourse.Margin = New Padding(6, 0, 6, 8)
        HpCourse.Size = New Size(500, 28)
        HpCourse.TabIndex = 3
        HpCourse.EditValue = Nothing
        HpCourse.Properties.NullText = ""
        HpCourse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpCourse.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpCourse.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpCourse.Properties.Items.AddRange(New Object() {"Improving", "Worsening", "Stable", "Intermittent"})
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section3.Controls.Add(LabelHpHpiSeverity, 0, 3)
        Section3.Controls.Add(HpHpiSeverity, 0, 4)
        ' 
        ' LabelHpHpiSeverity
        ' 
        LabelHpHpiSeverity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpHpiSeverity.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpHpiSeverity.Appearance.Options.UseTextOptions = True
        LabelHpHpiSeverity.Dock = DockStyle.Fill
        LabelHpHpiSeverity.Margin = New Padding(6, 5, 6, 3)
        LabelHpHpiSeverity.Name = "LabelHpHpiSeverity"
        LabelHpHpiSeverity.Text = "Severity (/10)"
        LabelHpHpiSeverity.TabIndex = 4
        ' 
        ' HpHpiSeverity
        ' 
        HpHpiSeverity.Name = "HpHpiSeverity"
        HpHpiSeverity.Dock = DockStyle.Fill
        HpHpiSeverity.Margin = New Padding(6, 0, 6, 8)
        HpHpiSeverity.Size = New Size(500, 28)
        HpHpiSeverity.TabIndex = 5
        HpHpiSeverity.EditValue = Nothing
        HpHpiSeverity.Properties.NullText = ""
        HpHpiSeverity.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpHpiSeverity.Properties.IsFloatValue = True
        HpHpiSeverity.Properties.Mask.EditMask = "0.##"
        HpHpiSeverity.Properties.Mask.UseMaskAsDisplayFormat = True
        HpHpiSeverity.Properties.MinValue = Decimal.Zero
        HpHpiSeverity.Properties.MaxValue = New Decimal(10L)
        HpHpiSeverity.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section3.Controls.Add(LabelHpHpiSite, 1, 3)
        Section3.Controls.Add(HpHpiSite, 1, 4)
        ' 
        ' LabelHpHpiSite
        ' 
        LabelHpHpiSite.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpHpiSite.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpHpiSite.Appearance.Options.UseTextOptions = True
        LabelHpHpiSite.Dock = DockStyle.Fill
        LabelHpHpiSite.Margin = New Padding(6, 5, 6, 3)
        LabelHpHpiSite.Name = "LabelHpHpiSite"
        LabelHpHpiSite.Text = "Site"
        LabelHpHpiSite.TabIndex = 6
        ' 
        ' HpHpiSite
        ' 
        HpHpiSite.Name = "HpHpiSite"
        HpHpiSite.Dock = DockStyle.Fill
        HpHpiSite.Margin = New Padding(6, 0, 6, 8)
        HpHpiSite.Size = New Size(500, 52)
        HpHpiSite.TabIndex = 7
        HpHpiSite.EditValue = Nothing
        HpHpiSite.Properties.NullText = ""
        HpHpiSite.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section3.Controls.Add(LabelHpCharacter, 0, 5)
        Section3.Controls.Add(HpCharacter, 0, 6)
        ' 
        ' LabelHpCharacter
        ' 
        LabelHpCharacter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpCharacter.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpCharacter.Appearance.Options.UseTextOptions = True
        LabelHpCharacter.Dock = DockStyle.Fill
        LabelHpCharacter.Margin = New Padding(6, 5, 6, 3)
        LabelHpCharacter.Name = "LabelHpCharacter"
        LabelHpCharacter.Text = "Character"
        LabelHpCharacter.TabIndex = 8
        ' 
        ' HpCharacter
        ' 
        HpCharacter.Name = "HpCharacter"
        HpCharacter.Dock = DockStyle.Fill
        HpCharacter.Margin = New Padding(6, 0, 6, 8)
        HpCharacter.Size = New Size(500, 28)
        HpCharacter.TabIndex = 9
        HpCharacter.EditValue = Nothing
        HpCharacter.Properties.NullText = ""
        HpCharacter.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpCharacter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpCharacter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpCharacter.Properties.Items.AddRange(New Object() {"Sharp", "Dull", "Burning", "Pressure", "Colicky", "Other"})
        Section3.Controls.Add(LabelHpCharacterOther, 1, 5)
        Section3.Controls.Add(HpCharacterOther, 1, 6)
        ' 
        ' LabelHpCharacterOther
        ' 
        LabelHpCharacterOther.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpCharacterOther.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpCharacterOther.Appearance.Options.UseTextOptions = True
        LabelHpCharacterOther.Dock = DockStyle.Fill
        LabelHpCharacterOther.Margin = New Padding(6, 5, 6, 3)
        LabelHpCharacterOther.Name = "LabelHpCharacterOther"
        LabelHpCharacterOther.Text = "Other character"
        LabelHpCharacterOther.TabIndex = 10
        ' 
        ' HpCharacterOther
        ' 
        HpCharacterOther.Name = "HpCharacterOther"
        HpCharacterOther.Dock = DockStyle.Fill
        HpCharacterOther.Margin = New Padding(6, 0, 6, 8)
        HpCharacterOther.Size = New Size(500, 52)
        HpCharacterOther.TabIndex = 11
        HpCharacterOther.EditValue = Nothing
        HpCharacterOther.Properties.NullText = ""
        HpCharacterOther.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section3.Controls.Add(LabelHpRadiation, 0, 7)
        Section3.Controls.Add(HpRadiation, 0, 8)
        ' 
        ' LabelHpRadiation
        ' 
        LabelHpRadiation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRadiation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRadiation.Appearance.Options.UseTextOptions = True
        LabelHpRadiation.Dock = DockStyle.Fill
        LabelHpRadiation.Margin = New Padding(6, 5, 6, 3)
        LabelHpRadiation.Name = "LabelHpRadiation"
        LabelHpRadiation.Text = "Radiation"
        LabelHpRadiation.TabIndex = 12
        ' 
        ' HpRadiation
        ' 
        HpRadiation.Name = "HpRadiation"
        HpRadiation.Dock = DockStyle.Fill
        HpRadiation.Margin = New Padding(6, 0, 6, 8)
        HpRadiation.Size = New Size(500, 52)
        HpRadiation.TabIndex = 13
        HpRadiation.EditValue = Nothing
        HpRadiation.Properties.NullText = ""
        HpRadiation.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' LabelHpAggravatingFactors
        ' 
        Section3.Controls.Add(LabelHpAggravatingFactors, 1, 7)
        Section3.Controls.Add(HpAggravatingFactors, 1, 8)
        LabelHpAggravatingFactors.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpAggravatingFactors.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpAggravatingFactors.Appearance.Options.UseTextOptions = True
        LabelHpAggravatingFactors.Dock = DockStyle.Fill
        LabelHpAggravatingFactors.Margin = New Padding(6, 5, 6, 3)
        LabelHpAggravatingFactors.Name = "LabelHpAggravatingFactors"
        LabelHpAggravatingFactors.Text = "Aggravating factors"
        LabelHpAggravatingFactors.TabIndex = 14

        HpAggravatingFactors.Name = "HpAggravatingFactors"
        HpAggravatingFactors.Dock = DockStyle.Fill
        HpAggravatingFactors.Margin = New Padding(6, 0, 6, 8)
        HpAggravatingFactors.Size = New Size(500, 52)
        HpAggravatingFactors.TabIndex = 15
        HpAggravatingFactors.EditValue = Nothing
        HpAggravatingFactors.Properties.NullText = ""
        HpAggravatingFactors.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section3.Controls.Add(LabelHpRelievingFactors, 0, 9)
        Section3.Controls.Add(HpRelievingFactors, 0, 10)
        ' 
        ' LabelHpRelievingFactors
        ' 
        LabelHpRelievingFactors.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRelievingFactors.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRelievingFactors.Appearance.Options.UseTextOptions = True
        LabelHpRelievingFactors.Dock = DockStyle.Fill
        LabelHpRelievingFactors.Margin = New Padding(6, 5, 6, 3)
        LabelHpRelievingFactors.Name = "LabelHpRelievingFactors"
        LabelHpRelievingFactors.Text = "Relieving factors"
        LabelHpRelievingFactors.TabIndex = 16
        ' 
        ' HpRelievingFactors
        ' 
        HpRelievingFactors.Name = "HpRelievingFactors"
        HpRelievingFactors.Dock = DockStyle.Fill
        HpRelievingFactors.Margin = New Padding(6, 0, 6, 8)
        HpRelievingFactors.Size = New Size(500, 52)
        HpRelievingFactors.TabIndex = 17
        HpRelievingFactors.EditValue = Nothing
        HpRelievingFactors.Properties.NullText = ""
        HpRelievingFactors.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' LabelHpAssociatedSymptoms
        ' 
        Section3.Controls.Add(LabelHpAssociatedSymptoms, 1, 9)
        Section3.Controls.Add(HpAssociatedSymptoms, 1, 10)
        LabelHpAssociatedSymptoms.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpAssociatedSymptoms.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpAssociatedSymptoms.Appearance.Options.UseTextOptions = True
        LabelHpAssociatedSymptoms.Dock = DockStyle.Fill
        LabelHpAssociatedSymptoms.Margin = New Padding(6, 5, 6, 3)
        LabelHpAssociatedSymptoms.Name = "LabelHpAssociatedSymptoms"
        LabelHpAssociatedSymptoms.Text = "Associated symptoms"
        LabelHpAssociatedSymptoms.TabIndex = 18

        HpAssociatedSymptoms.Name = "HpAssociatedSymptoms"
        HpAssociatedSymptoms.Dock = DockStyle.Fill
        HpAssociatedSymptoms.Margin = New Padding(6, 0, 6, 8)
        HpAssociatedSymptoms.Size = New Size(500, 52)
        HpAssociatedSymptoms.TabIndex = 19
        HpAssociatedSymptoms.EditValue = Nothing
        HpAssociatedSymptoms.Properties.NullText = ""
        HpAssociatedSymptoms.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section3.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section3.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section3.Controls.Add(LabelHpPreviousEpisodesTreatmentResponse, 0, 11)
        Section3.Controls.Add(HpPreviousEpisodesTreatmentResponse, 0, 12)
        Section3.SetColumnSpan(LabelHpPreviousEpisodesTreatmentResponse, 2)
        Section3.SetColumnSpan(HpPreviousEpisodesTreatmentResponse, 2)
        ' 
        ' LabelHpPreviousEpisodesTreatmentResponse
        ' 
        LabelHpPreviousEpisodesTreatmentResponse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPreviousEpisodesTreatmentResponse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPreviousEpisodesTreatmentResponse.Appearance.Options.UseTextOptions = True
        LabelHpPreviousEpisodesTreatmentResponse.Dock = DockStyle.Fill
        LabelHpPreviousEpisodesTreatmentResponse.Margin = New Padding(6, 5, 6, 3)
        LabelHpPreviousEpisodesTreatmentResponse.Name = "LabelHpPreviousEpisodesTreatmentResponse"
        LabelHpPreviousEpisodesTreatmentResponse.Text = "Previous episodes, investigations, treatment and response"
        LabelHpPreviousEpisodesTreatmentResponse.TabIndex = 20
        ' 
        ' HpPreviousEpisodesTreatmentResponse
        ' 
        HpPreviousEpisodesTreatmentResponse.Name = "HpPreviousEpisodesTreatmentResponse"
        HpPreviousEpisodesTreatmentResponse.Dock = DockStyle.Fill
        HpPreviousEpisodesTreatmentResponse.Margin = New Padding(6, 0, 6, 8)
        HpPreviousEpisodesTreatmentResponse.Size = New Size(500, 52)
        HpPreviousEpisodesTreatmentResponse.TabIndex = 21
        HpPreviousEpisodesTreatmentResponse.EditValue = Nothing
        HpPreviousEpisodesTreatmentResponse.Properties.NullText = ""
        HpPreviousEpisodesTreatmentResponse.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' Section9
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section9, 0, 3)
        Section9.AutoSize = True
        Section9.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section9.ColumnCount = 2
        Section9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section9.Dock = DockStyle.Top
        Section9.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section9.Margin = New Padding(0, 0, 0, 12)
        Section9.Name = "Section9"
        Section9.RowCount = 11
        Section9.TabIndex = 3
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.Controls.Add(Title9, 0, 0)
        Section9.SetColumnSpan(Title9, 2)
        ' 
        ' Title9
        ' 
        Title9.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title9.Appearance.Options.UseFont = True
        Title9.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title9.Dock = DockStyle.Fill
        Title9.Margin = New Padding(6, 8, 6, 8)
        Title9.Name = "Title9"
        Title9.Text = "9. Review of systems"
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.RowStyles.Add(New RowStyle(SizeType.Absolute, 66F))
        Section9.Controls.Add(LabelHpRosGeneral, 0, 1)
        Section9.Controls.Add(HpRosGeneral, 0, 2)
        ' 
        ' LabelHpRosGeneral
        ' 
        LabelHpRosGeneral.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosGeneral.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosGeneral.Appearance.Options.UseTextOptions = True
        LabelHpRosGeneral.Dock = DockStyle.Fill
        LabelHpRosGeneral.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosGeneral.Name = "LabelHpRosGeneral"
        LabelHpRosGeneral.Text = "General"
        LabelHpRosGeneral.TabIndex = 0
        ' 
        ' HpRosGeneral
        ' 
        HpRosGeneral.Name = "HpRosGeneral"
        HpRosGeneral.Dock = DockStyle.Fill
        HpRosGeneral.Margin = New Padding(6, 0, 6, 8)
        HpRosGeneral.Size = New Size(500, 58)
        HpRosGeneral.TabIndex = 1
        HpRosGeneral.CheckOnClick = True
        HpRosGeneral.MultiColumn = True
        HpRosGeneral.ColumnWidth = 235
        HpRosGeneral.ItemHeight = 24
        HpRosGeneral.SelectionMode = SelectionMode.One
        HpRosGeneral.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Fever", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Weight loss", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Fatigue", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Night sweats", CheckState.Unchecked)})
        Section9.Controls.Add(LabelHpRosHeent, 1, 1)
        Section9.Controls.Add(HpRosHeent, 1, 2)
        ' 
        ' LabelHpRosHeent
        ' 
        LabelHpRosHeent.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosHeent.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosHeent.Appearance.Options.UseTextOptions = True
        LabelHpRosHeent.Dock = DockStyle.Fill
        LabelHpRosHeent.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosHeent.Name = "LabelHpRosHeent"
        LabelHpRosHeent.Text = "HEENT"
        LabelHpRosHeent.TabIndex = 2
        ' 
        ' HpRosHeent
        ' 
        HpRosHeent.Name = "HpRosHeent"
        HpRosHeent.Dock = DockStyle.Fill
        HpRosHeent.Margin = New Padding(6, 0, 6, 8)
        HpRosHeent.Size = New Size(500, 58)
        HpRosHeent.TabIndex = 3
        HpRosHeent.CheckOnClick = True
        HpRosHeent.MultiColumn = True
        HpRosHeent.ColumnWidth = 235
        HpRosHeent.ItemHeight = 24
        HpRosHeent.SelectionMode = SelectionMode.One
        HpRosHeent.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Headache", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Vision", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Hearing", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Sore throat", CheckState.Unchecked)})
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.RowStyles.Add(New RowStyle(SizeType.Absolute, 66F))
        Section9.Controls.Add(LabelHpRosRespiratory, 0, 3)
        Section9.Controls.Add(HpRosRespiratory, 0, 4)
        ' 
        ' LabelHpRosRespiratory
        ' 
        LabelHpRosRespiratory.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosRespiratory.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosRespiratory.Appearance.Options.UseTextOptions = True
        LabelHpRosRespiratory.Dock = DockStyle.Fill
        LabelHpRosRespiratory.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosRespiratory.Name = "LabelHpRosRespiratory"
        LabelHpRosRespiratory.Text = "Respiratory"
        LabelHpRosRespiratory.TabIndex = 4
        ' 
        ' HpRosRespiratory
        ' 
        HpRosRespiratory.Name = "HpRosRespiratory"
        HpRosRespiratory.Dock = DockStyle.Fill
        HpRosRespiratory.Margin = New Padding(6, 0, 6, 8)
        HpRosRespiratory.Size = New Size(500, 58)
        HpRosRespiratory.TabIndex = 5
        HpRosRespiratory.CheckOnClick = True
        HpRosRespiratory.MultiColumn = True
        HpRosRespiratory.ColumnWidth = 235
        HpRosRespiratory.ItemHeight = 24
        HpRosRespiratory.SelectionMode = SelectionMode.One
        HpRosRespiratory.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Cough", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Dyspnea", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Sputum", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Hemoptysis", CheckState.Unchecked)})
        Section9.Controls.Add(LabelHpRosCardiovascular, 1, 3)
        Section9.Controls.Add(HpRosCardiovascular, 1, 4)
        ' 
        ' LabelHpRosCardiovascular
        ' 
        LabelHpRosCardiovascular.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosCardiovascular.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosCardiovascular.Appearance.Options.UseTextOptions = True
        LabelHpRosCardiovascular.Dock = DockStyle.Fill
        LabelHpRosCardiovascular.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosCardiovascular.Name = "LabelHpRosCardiovascular"
        LabelHpRosCardiovascular.Text = "Cardiovascular"
        LabelHpRosCardiovascular.TabIndex = 6
        ' 
        ' HpRosCardiovascular
        ' 
        HpRosCardiovascular.Name = "HpRosCardiovascular"
        HpRosCardiovascular.Dock = DockStyle.Fill
        HpRosCardiovascular.Margin = New Padding(6, 0, 6, 8)
        HpRosCardiovascular.Size = New Size(500, 58)
        HpRosCardiovascular.TabIndex = 7
        HpRosCardiovascular.CheckOnClick = True
        HpRosCardiovascular.MultiColumn = True
        HpRosCardiovascular.ColumnWidth = 235
        HpRosCardiovascular.ItemHeight = 24
        HpRosCardiovascular.SelectionMode = SelectionMode.One
        HpRosCardiovascular.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Chest pain", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Palpitations", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Syncope", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Edema", CheckState.Unchecked)})
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.RowStyles.Add(New RowStyle(SizeType.Absolute, 90F))
        Section9.Controls.Add(LabelHpRosGastrointestinal, 0, 5)
        Section9.Controls.Add(HpRosGastrointestinal, 0, 6)
        ' 
        ' LabelHpRosGastrointestinal
        ' 
        LabelHpRosGastrointestinal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosGastrointestinal.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosGastrointestinal.Appearance.Options.UseTextOptions = True
        LabelHpRosGastrointestinal.Dock = DockStyle.Fill
        LabelHpRosGastrointestinal.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosGastrointestinal.Name = "LabelHpRosGastrointestinal"
        LabelHpRosGastrointestinal.Text = "Gastrointestinal"
        LabelHpRosGastrointestinal.TabIndex = 8
        ' 
        ' HpRosGastrointestinal
        ' 
        HpRosGastrointestinal.Name = "HpRosGastrointestinal"
        HpRosGastrointestinal.Dock = DockStyle.Fill
        HpRosGastrointestinal.Margin = New Padding(6, 0, 6, 8)
        HpRosGastrointestinal.Size = New Size(500, 82)
        HpRosGastrointestinal.TabIndex = 9
        HpRosGastrointestinal.CheckOnClick = True
        HpRosGastrointestinal.MultiColumn = True
        HpRosGastrointestinal.ColumnWidth = 235
        HpRosGastrointestinal.ItemHeight = 24
        HpRosGastrointestinal.SelectionMode = SelectionMode.One
        HpRosGastrointestinal.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Pain", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Nausea", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Vomiting", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Diarrhea", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Constipation", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Bleeding", CheckState.Unchecked)})
        Section9.Controls.Add(LabelHpRosGenitourinary, 1, 5)
        Section9.Controls.Add(HpRosGenitourinary, 1, 6)
        ' 
        ' LabelHpRosGenitourinary
        ' 
        LabelHpRosGenitourinary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosGenitourinary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosGenitourinary.Appearance.Options.UseTextOptions = True
        LabelHpRosGenitourinary.Dock = DockStyle.Fill
        LabelHpRosGenitourinary.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosGenitourinary.Name = "LabelHpRosGenitourinary"
        LabelHpRosGenitourinary.Text = "Genitourinary"
        LabelHpRosGenitourinary.TabIndex = 10
        ' 
        ' HpRosGenitourinary
        ' 
        HpRosGenitourinary.Name = "HpRosGenitourinary"
        HpRosGenitourinary.Dock = DockStyle.Fill
        HpRosGenitourinary.Margin = New Padding(6, 0, 6, 8)
        HpRosGenitourinary.Size = New Size(500, 58)
        HpRosGenitourinary.TabIndex = 11
        HpRosGenitourinary.CheckOnClick = True
        HpRosGenitourinary.MultiColumn = True
        HpRosGenitourinary.ColumnWidth = 235
        HpRosGenitourinary.ItemHeight = 24
        HpRosGenitourinary.SelectionMode = SelectionMode.One
        HpRosGenitourinary.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Dysuria", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Frequency", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Hematuria", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Discharge", CheckState.Unchecked)})
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.RowStyles.Add(New RowStyle(SizeType.Absolute, 66F))
        Section9.Controls.Add(LabelHpRosMusculoskeletal, 0, 7)
        Section9.Controls.Add(HpRosMusculoskeletal, 0, 8)
        ' 
        ' LabelHpRosMusculoskeletal
        ' 
        LabelHpRosMusculoskeletal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosMusculoskeletal.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosMusculoskeletal.Appearance.Options.UseTextOptions = True
        LabelHpRosMusculoskeletal.Dock = DockStyle.Fill
        LabelHpRosMusculoskeletal.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosMusculoskeletal.Name = "LabelHpRosMusculoskeletal"
        LabelHpRosMusculoskeletal.Text = "Musculoskeletal"
        LabelHpRosMusculoskeletal.TabIndex = 12
        ' 
        ' HpRosMusculoskeletal
        ' 
        HpRosMusculoskeletal.Name = "HpRosMusculoskeletal"
        HpRosMusculoskeletal.Dock = DockStyle.Fill
        HpRosMusculoskeletal.Margin = New Padding(6, 0, 6, 8)
        HpRosMusculoskeletal.Size = New Size(500, 58)
        HpRosMusculoskeletal.TabIndex = 13
        HpRosMusculoskeletal.CheckOnClick = True
        HpRosMusculoskeletal.MultiColumn = True
        HpRosMusculoskeletal.ColumnWidth = 235
        HpRosMusculoskeletal.ItemHeight = 24
        HpRosMusculoskeletal.SelectionMode = SelectionMode.One
        HpRosMusculoskeletal.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Pain", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Swelling", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Weakness", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Stiffness", CheckState.Unchecked)})
        Section9.Controls.Add(LabelHpRosNeurological, 1, 7)
        Section9.Controls.Add(HpRosNeurological, 1, 8)
        ' 
        ' LabelHpRosNeurological
        ' 
        LabelHpRosNeurological.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosNeurological.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosNeurological.Appearance.Options.UseTextOptions = True
        LabelHpRosNeurological.Dock = DockStyle.Fill
        LabelHpRosNeurological.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosNeurological.Name = "LabelHpRosNeurological"
        LabelHpRosNeurological.Text = "Neurological"
        LabelHpRosNeurological.TabIndex = 14
        ' 
        ' HpRosNeurological
        ' 
        HpRosNeurological.Name = "HpRosNeurological"
        HpRosNeurological.Dock = DockStyle.Fill
        HpRosNeurological.Margin = New Padding(6, 0, 6, 8)
        HpRosNeurological.Size = New Size(500, 58)
        HpRosNeurological.TabIndex = 15
        HpRosNeurological.CheckOnClick = True
        HpRosNeurological.MultiColumn = True
        HpRosNeurological.ColumnWidth = 235
        HpRosNeurological.ItemHeight = 24
        HpRosNeurological.SelectionMode = SelectionMode.One
        HpRosNeurological.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Weakness", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Numbness", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Seizure", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Dizziness", CheckState.Unchecked)})
        Section9.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section9.RowStyles.Add(New RowStyle(SizeType.Absolute, 66F))
        Section9.Controls.Add(LabelHpRosSkin, 0, 9)
        Section9.Controls.Add(HpRosSkin, 0, 10)
        ' 
        ' LabelHpRosSkin
        ' 
        LabelHpRosSkin.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosSkin.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosSkin.Appearance.Options.UseTextOptions = True
        LabelHpRosSkin.Dock = DockStyle.Fill
        LabelHpRosSkin.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosSkin.Name = "LabelHpRosSkin"
        LabelHpRosSkin.Text = "Skin"
        LabelHpRosSkin.TabIndex = 16
        ' 
        ' HpRosSkin
        ' 
        HpRosSkin.Name = "HpRosSkin"
        HpRosSkin.Dock = DockStyle.Fill
        HpRosSkin.Margin = New Padding(6, 0, 6, 8)
        HpRosSkin.Size = New Size(500, 58)
        HpRosSkin.TabIndex = 17
        HpRosSkin.CheckOnClick = True
        HpRosSkin.MultiColumn = True
        HpRosSkin.ColumnWidth = 235
        HpRosSkin.ItemHeight = 24
        HpRosSkin.SelectionMode = SelectionMode.One
        HpRosSkin.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Rash", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Itching", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Ulcer", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Lesion", CheckState.Unchecked)})
        Section9.Controls.Add(LabelHpRosPsychiatric, 1, 9)
        Section9.Controls.Add(HpRosPsychiatric, 1, 10)
        ' 
        ' LabelHpRosPsychiatric
        ' 
        LabelHpRosPsychiatric.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRosPsychiatric.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRosPsychiatric.Appearance.Options.UseTextOptions = True
        LabelHpRosPsychiatric.Dock = DockStyle.Fill
        LabelHpRosPsychiatric.Margin = New Padding(6, 5, 6, 3)
        LabelHpRosPsychiatric.Name = "LabelHpRosPsychiatric"
        LabelHpRosPsychiatric.Text = "Psychiatric"
        LabelHpRosPsychiatric.TabIndex = 18
        ' 
        ' HpRosPsychiatric
        ' 
        HpRosPsychiatric.Name = "HpRosPsychiatric"
        HpRosPsychiatric.Dock = DockStyle.Fill
        HpRosPsychiatric.Margin = New Padding(6, 0, 6, 8)
        HpRosPsychiatric.Size = New Size(500, 58)
        HpRosPsychiatric.TabIndex = 19
        HpRosPsychiatric.CheckOnClick = True
        HpRosPsychiatric.MultiColumn = True
        HpRosPsychiatric.ColumnWidth = 235
        HpRosPsychiatric.ItemHeight = 24
        HpRosPsychiatric.SelectionMode = SelectionMode.One
        HpRosPsychiatric.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Anxiety", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Depression", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Sleep problem", CheckState.Unchecked)})
        ' 
        ' Section10
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section10, 0, 4)
        Section10.AutoSize = True
        Section10.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section10.ColumnCount = 2
        Section10.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section10.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section10.Dock = DockStyle.Top
        Section10.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section10.Margin = New Padding(0, 0, 0, 12)
        Section10.Name = "Section10"
        Section10.RowCount = 19
        Section10.TabIndex = 4
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.Controls.Add(Title10, 0, 0)
        Section10.SetColumnSpan(Title10, 2)
        ' 
        ' Title10
        ' 
        Title10.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title10.Appearance.Options.UseFont = True
        Title10.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title10.Dock = DockStyle.Fill
        Title10.Margin = New Padding(6, 8, 6, 8)
        Title10.Name = "Title10"
        Title10.Text = "10. General examination and vital signs"
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpGeneralAppearance, 0, 1)
        Section10.Controls.Add(HpGeneralAppearance, 0, 2)
        ' 
        ' LabelHpGeneralAppearance
        ' 
        LabelHpGeneralAppearance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpGeneralAppearance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpGeneralAppearance.Appearance.Options.UseTextOptions = True
        LabelHpGeneralAppearance.Dock = DockStyle.Fill
        LabelHpGeneralAppearance.Margin = New Padding(6, 5, 6, 3)
        LabelHpGeneralAppearance.Name = "LabelHpGeneralAppearance"
        LabelHpGeneralAppearance.Text = "General appearance"
        LabelHpGeneralAppearance.TabIndex = 0
        ' 
        ' HpGeneralAppearance
        ' 
        HpGeneralAppearance.Name = "HpGeneralAppearance"
        HpGeneralAppearance.Dock = DockStyle.Fill
        HpGeneralAppearance.Margin = New Padding(6, 0, 6, 8)
        HpGeneralAppearance.Size = New Size(500, 28)
        HpGeneralAppearance.TabIndex = 1
        HpGeneralAppearance.EditValue = Nothing
        HpGeneralAppearance.Properties.NullText = ""
        HpGeneralAppearance.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpGeneralAppearance.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpGeneralAppearance.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpGeneralAppearance.Properties.Items.AddRange(New Object() {"Well", "Ill", "Distressed"})
        Section10.Controls.Add(LabelHpConsciousness, 1, 1)
        Section10.Controls.Add(HpConsciousness, 1, 2)
        ' 
        ' LabelHpConsciousness
        ' 
        LabelHpConsciousness.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpConsciousness.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpConsciousness.Appearance.Options.UseTextOptions = True
        LabelHpConsciousness.Dock = DockStyle.Fill
        LabelHpConsciousness.Margin = New Padding(6, 5, 6, 3)
        LabelHpConsciousness.Name = "LabelHpConsciousness"
        LabelHpConsciousness.Text = "Consciousness"
        LabelHpConsciousness.TabIndex = 2
        ' 
        ' HpConsciousness
        ' 
        HpConsciousness.Name = "HpConsciousness"
        HpConsciousness.Dock = DockStyle.Fill
        HpConsciousness.Margin = New Padding(6, 0, 6, 8)
        HpConsciousness.Size = New Size(500, 28)
        HpConsciousness.TabIndex = 3
        HpConsciousness.EditValue = Nothing
        HpConsciousness.Properties.NullText = ""
        HpConsciousness.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpConsciousness.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpConsciousness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpConsciousness.Properties.Items.AddRange(New Object() {"Conscious", "Drowsy"})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpNutrition, 0, 3)
        Section10.Controls.Add(HpNutrition, 0, 4)
        ' 
        ' LabelHpNutrition
        ' 
        LabelHpNutrition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpNutrition.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpNutrition.Appearance.Options.UseTextOptions = True
        LabelHpNutrition.Dock = DockStyle.Fill
        LabelHpNutrition.Margin = New Padding(6, 5, 6, 3)
        LabelHpNutrition.Name = "LabelHpNutrition"
        LabelHpNutrition.Text = "Nutrition"
        LabelHpNutrition.TabIndex = 4
        ' 
        ' HpNutrition
        ' 
        HpNutrition.Name = "HpNutrition"
        HpNutrition.Dock = DockStyle.Fill
        HpNutrition.Margin = New Padding(6, 0, 6, 8)
        HpNutrition.Size = New Size(500, 28)
        HpNutrition.TabIndex = 5
        HpNutrition.EditValue = Nothing
        HpNutrition.Properties.NullText = ""
        HpNutrition.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpNutrition.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpNutrition.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpNutrition.Properties.Items.AddRange(New Object() {"Normal", "Underweight", "Overweight", "Cachectic"})
        Section10.Controls.Add(LabelHpPallor, 1, 3)
        Section10.Controls.Add(HpPallor, 1, 4)
        ' 
        ' LabelHpPallor
        ' 
        LabelHpPallor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPallor.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPallor.Appearance.Options.UseTextOptions = True
        LabelHpPallor.Dock = DockStyle.Fill
        LabelHpPallor.Margin = New Padding(6, 5, 6, 3)
        LabelHpPallor.Name = "LabelHpPallor"
        LabelHpPallor.Text = "Pallor"
        LabelHpPallor.TabIndex = 6
        ' 
        ' HpPallor
        ' 
        HpPallor.Name = "HpPallor"
        HpPallor.Dock = DockStyle.Fill
        HpPallor.Margin = New Padding(6, 0, 6, 8)
        HpPallor.Size = New Size(500, 28)
        HpPallor.TabIndex = 7
        HpPallor.EditValue = Nothing
        HpPallor.Properties.NullText = ""
        HpPallor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpPallor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpPallor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpPallor.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpJaundice, 0, 5)
        Section10.Controls.Add(HpJaundice, 0, 6)
        ' 
        ' LabelHpJaundice
        ' 
        LabelHpJaundice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpJaundice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpJaundice.Appearance.Options.UseTextOptions = True
        LabelHpJaundice.Dock = DockStyle.Fill
        LabelHpJaundice.Margin = New Padding(6, 5, 6, 3)
        LabelHpJaundice.Name = "LabelHpJaundice"
        LabelHpJaundice.Text = "Jaundice"
        LabelHpJaundice.TabIndex = 8
        ' 
        ' HpJaundice
        ' 
        HpJaundice.Name = "HpJaundice"
        HpJaundice.Dock = DockStyle.Fill
        HpJaundice.Margin = New Padding(6, 0, 6, 8)
        HpJaundice.Size = New Size(500, 28)
        HpJaundice.TabIndex = 9
        HpJaundice.EditValue = Nothing
        HpJaundice.Properties.NullText = ""
        HpJaundice.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpJaundice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpJaundice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpJaundice.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section10.Controls.Add(LabelHpCyanosis, 1, 5)
        Section10.Controls.Add(HpCyanosis, 1, 6)
        ' 
        ' LabelHpCyanosis
        ' 
        LabelHpCyanosis.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpCyanosis.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpCyanosis.Appearance.Options.UseTextOptions = True
        LabelHpCyanosis.Dock = DockStyle.Fill
        LabelHpCyanosis.Margin = New Padding(6, 5, 6, 3)
        LabelHpCyanosis.Name = "LabelHpCyanosis"
        LabelHpCyanosis.Text = "Cyanosis"
        LabelHpCyanosis.TabIndex = 10
        ' 
        ' HpCyanosis
        ' 
        HpCyanosis.Name = "HpCyanosis"
        HpCyanosis.Dock = DockStyle.Fill
        HpCyanosis.Margin = New Padding(6, 0, 6, 8)
        HpCyanosis.Size = New Size(500, 28)
        HpCyanosis.TabIndex = 11
        HpCyanosis.EditValue = Nothing
        HpCyanosis.Properties.NullText = ""
        HpCyanosis.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpCyanosis.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpCyanosis.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpCyanosis.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpClubbing, 0, 7)
        Section10.Controls.Add(HpClubbing, 0, 8)
        ' 
        ' LabelHpClubbing
        ' 
        LabelHpClubbing.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpClubbing.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpClubbing.Appearance.Options.UseTextOptions = True
        LabelHpClubbing.Dock = DockStyle.Fill
        LabelHpClubbing.Margin = New Padding(6, 5, 6, 3)
        LabelHpClubbing.Name = "LabelHpClubbing"
        LabelHpClubbing.Text = "Clubbing"
        LabelHpClubbing.TabIndex = 12
        ' 
        ' HpClubbing
        ' 
        HpClubbing.Name = "HpClubbing"
        HpClubbing.Dock = DockStyle.Fill
        HpClubbing.Margin = New Padding(6, 0, 6, 8)
        HpClubbing.Size = New Size(500, 28)
        HpClubbing.TabIndex = 13
        HpClubbing.EditValue = Nothing
        HpClubbing.Properties.NullText = ""
        HpClubbing.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpClubbing.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpClubbing.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpClubbing.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section10.Controls.Add(LabelHpEdema, 1, 7)
        Section10.Controls.Add(HpEdema, 1, 8)
        ' 
        ' LabelHpEdema
        ' 
        LabelHpEdema.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpEdema.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpEdema.Appearance.Options.UseTextOptions = True
        LabelHpEdema.Dock = DockStyle.Fill
        LabelHpEdema.Margin = New Padding(6, 5, 6, 3)
        LabelHpEdema.Name = "LabelHpEdema"
        LabelHpEdema.Text = "Edema"
        LabelHpEdema.TabIndex = 14
        ' 
        ' HpEdema
        ' 
        HpEdema.Name = "HpEdema"
        HpEdema.Dock = DockStyle.Fill
        HpEdema.Margin = New Padding(6, 0, 6, 8)
        HpEdema.Size = New Size(500, 28)
        HpEdema.TabIndex = 15
        HpEdema.EditValue = Nothing
        HpEdema.Properties.NullText = ""
        HpEdema.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpEdema.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpEdema.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpEdema.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpLymphNodes, 0, 9)
        Section10.Controls.Add(HpLymphNodes, 0, 10)
        ' 
        ' LabelHpLymphNodes
        ' 
        LabelHpLymphNodes.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpLymphNodes.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpLymphNodes.Appearance.Options.UseTextOptions = True
        LabelHpLymphNodes.Dock = DockStyle.Fill
        LabelHpLymphNodes.Margin = New Padding(6, 5, 6, 3)
        LabelHpLymphNodes.Name = "LabelHpLymphNodes"
        LabelHpLymphNodes.Text = "Lymph nodes"
        LabelHpLymphNodes.TabIndex = 16
        ' 
        ' HpLymphNodes
        ' 
        HpLymphNodes.Name = "HpLymphNodes"
        HpLymphNodes.Dock = DockStyle.Fill
        HpLymphNodes.Margin = New Padding(6, 0, 6, 8)
        HpLymphNodes.Size = New Size(500, 28)
        HpLymphNodes.TabIndex = 17
        HpLymphNodes.EditValue = Nothing
        HpLymphNodes.Properties.NullText = ""
        HpLymphNodes.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpLymphNodes.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpLymphNodes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpLymphNodes.Properties.Items.AddRange(New Object() {"Normal", "Enlarged"})
        Section10.Controls.Add(LabelHpSystolicBp, 1, 9)
        Section10.Controls.Add(HpSystolicBp, 1, 10)
        ' 
        ' LabelHpSystolicBp
        ' 
        LabelHpSystolicBp.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpSystolicBp.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpSystolicBp.Appearance.Options.UseTextOptions = True
        LabelHpSystolicBp.Dock = DockStyle.Fill
        LabelHpSystolicBp.Margin = New Padding(6, 5, 6, 3)
        LabelHpSystolicBp.Name = "LabelHpSystolicBp"
        LabelHpSystolicBp.Text = "Systolic BP (mmHg)"
        LabelHpSystolicBp.TabIndex = 18
        ' 
        ' HpSystolicBp
        ' 
        HpSystolicBp.Name = "HpSystolicBp"
        HpSystolicBp.Dock = DockStyle.Fill
        HpSystolicBp.Margin = New Padding(6, 0, 6, 8)
        HpSystolicBp.Size = New Size(500, 28)
        HpSystolicBp.TabIndex = 19
        HpSystolicBp.EditValue = Nothing
        HpSystolicBp.Properties.NullText = ""
        HpSystolicBp.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpSystolicBp.Properties.IsFloatValue = True
        HpSystolicBp.Properties.Mask.EditMask = "0.##"
        HpSystolicBp.Properties.Mask.UseMaskAsDisplayFormat = True
        HpSystolicBp.Properties.MinValue = 0D
        HpSystolicBp.Properties.MaxValue = Decimal.MaxValue
        HpSystolicBp.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpDiastolicBp, 0, 11)
        Section10.Controls.Add(HpDiastolicBp, 0, 12)
        ' 
        ' LabelHpDiastolicBp
        ' 
        LabelHpDiastolicBp.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpDiastolicBp.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpDiastolicBp.Appearance.Options.UseTextOptions = True
        LabelHpDiastolicBp.Dock = DockStyle.Fill
        LabelHpDiastolicBp.Margin = New Padding(6, 5, 6, 3)
        LabelHpDiastolicBp.Name = "LabelHpDiastolicBp"
        LabelHpDiastolicBp.Text = "Diastolic BP (mmHg)"
        LabelHpDiastolicBp.TabIndex = 20
        ' 
        ' HpDiastolicBp
        ' 
        HpDiastolicBp.Name = "HpDiastolicBp"
        HpDiastolicBp.Dock = DockStyle.Fill
        HpDiastolicBp.Margin = New Padding(6, 0, 6, 8)
        HpDiastolicBp.Size = New Size(500, 28)
        HpDiastolicBp.TabIndex = 21
        HpDiastolicBp.EditValue = Nothing
        HpDiastolicBp.Properties.NullText = ""
        HpDiastolicBp.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpDiastolicBp.Properties.IsFloatValue = True
        HpDiastolicBp.Properties.Mask.EditMask = "0.##"
        HpDiastolicBp.Properties.Mask.UseMaskAsDisplayFormat = True
        HpDiastolicBp.Properties.MinValue = 0D
        HpDiastolicBp.Properties.MaxValue = Decimal.MaxValue
        HpDiastolicBp.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.Controls.Add(LabelHpHeartRate, 1, 11)
        Section10.Controls.Add(HpHeartRate, 1, 12)
        ' 
        ' LabelHpHeartRate
        ' 
        LabelHpHeartRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpHeartRate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpHeartRate.Appearance.Options.UseTextOptions = True
        LabelHpHeartRate.Dock = DockStyle.Fill
        LabelHpHeartRate.Margin = New Padding(6, 5, 6, 3)
        LabelHpHeartRate.Name = "LabelHpHeartRate"
        LabelHpHeartRate.Text = "Heart rate (/min)"
        LabelHpHeartRate.TabIndex = 22
        ' 
        ' HpHeartRate
        ' 
        HpHeartRate.Name = "HpHeartRate"
        HpHeartRate.Dock = DockStyle.Fill
        HpHeartRate.Margin = New Padding(6, 0, 6, 8)
        HpHeartRate.Size = New Size(500, 28)
        HpHeartRate.TabIndex = 23
        HpHeartRate.EditValue = Nothing
        HpHeartRate.Properties.NullText = ""
        HpHeartRate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpHeartRate.Properties.IsFloatValue = True
        HpHeartRate.Properties.Mask.EditMask = "0.##"
        HpHeartRate.Properties.Mask.UseMaskAsDisplayFormat = True
        HpHeartRate.Properties.MinValue = 0D
        HpHeartRate.Properties.MaxValue = Decimal.MaxValue
        HpHeartRate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpRespiratoryRate, 0, 13)
        Section10.Controls.Add(HpRespiratoryRate, 0, 14)
        ' 
        ' LabelHpRespiratoryRate
        ' 
        LabelHpRespiratoryRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpRespiratoryRate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpRespiratoryRate.Appearance.Options.UseTextOptions = True
        LabelHpRespiratoryRate.Dock = DockStyle.Fill
        LabelHpRespiratoryRate.Margin = New Padding(6, 5, 6, 3)
        LabelHpRespiratoryRate.Name = "LabelHpRespiratoryRate"
        LabelHpRespiratoryRate.Text = "Respiratory rate (/min)"
        LabelHpRespiratoryRate.TabIndex = 24
        ' 
        ' HpRespiratoryRate
        ' 
        HpRespiratoryRate.Name = "HpRespiratoryRate"
        HpRespiratoryRate.Dock = DockStyle.Fill
        HpRespiratoryRate.Margin = New Padding(6, 0, 6, 8)
        HpRespiratoryRate.Size = New Size(500, 28)
        HpRespiratoryRate.TabIndex = 25
        HpRespiratoryRate.EditValue = Nothing
        HpRespiratoryRate.Properties.NullText = ""
        HpRespiratoryRate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpRespiratoryRate.Properties.IsFloatValue = True
        HpRespiratoryRate.Properties.Mask.EditMask = "0.##"
        HpRespiratoryRate.Properties.Mask.UseMaskAsDisplayFormat = True
        HpRespiratoryRate.Properties.MinValue = 0D
        HpRespiratoryRate.Properties.MaxValue = Decimal.MaxValue
        HpRespiratoryRate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.Controls.Add(LabelHpTemperature, 1, 13)
        Section10.Controls.Add(HpTemperature, 1, 14)
        ' 
        ' LabelHpTemperature
        ' 
        LabelHpTemperature.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpTemperature.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpTemperature.Appearance.Options.UseTextOptions = True
        LabelHpTemperature.Dock = DockStyle.Fill
        LabelHpTemperature.Margin = New Padding(6, 5, 6, 3)
        LabelHpTemperature.Name = "LabelHpTemperature"
        LabelHpTemperature.Text = "Temperature (C)"
        LabelHpTemperature.TabIndex = 26
        ' 
        ' HpTemperature
        ' 
        HpTemperature.Name = "HpTemperature"
        HpTemperature.Dock = DockStyle.Fill
        HpTemperature.Margin = New Padding(6, 0, 6, 8)
        HpTemperature.Size = New Size(500, 28)
        HpTemperature.TabIndex = 27
        HpTemperature.EditValue = Nothing
        HpTemperature.Properties.NullText = ""
        HpTemperature.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpTemperature.Properties.IsFloatValue = True
        HpTemperature.Properties.Mask.EditMask = "0.##"
        HpTemperature.Properties.Mask.UseMaskAsDisplayFormat = True
        HpTemperature.Properties.MinValue = -273.15D
        HpTemperature.Properties.MaxValue = Decimal.MaxValue
        HpTemperature.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpSpo2, 0, 15)
        Section10.Controls.Add(HpSpo2, 0, 16)
        ' 
        ' LabelHpSpo2
        ' 
        LabelHpSpo2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpSpo2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpSpo2.Appearance.Options.UseTextOptions = True
        LabelHpSpo2.Dock = DockStyle.Fill
        LabelHpSpo2.Margin = New Padding(6, 5, 6, 3)
        LabelHpSpo2.Name = "LabelHpSpo2"
        LabelHpSpo2.Text = "SpO2 (%)"
        LabelHpSpo2.TabIndex = 28
        ' 
        ' HpSpo2
        ' 
        HpSpo2.Name = "HpSpo2"
        HpSpo2.Dock = DockStyle.Fill
        HpSpo2.Margin = New Padding(6, 0, 6, 8)
        HpSpo2.Size = New Size(500, 28)
        HpSpo2.TabIndex = 29
        HpSpo2.EditValue = Nothing
        HpSpo2.Properties.NullText = ""
        HpSpo2.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpSpo2.Properties.IsFloatValue = True
        HpSpo2.Properties.Mask.EditMask = "0.##"
        HpSpo2.Properties.Mask.UseMaskAsDisplayFormat = True
        HpSpo2.Properties.MinValue = 0D
        HpSpo2.Properties.MaxValue = 100D
        HpSpo2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.Controls.Add(LabelHpWeightKg, 1, 15)
        Section10.Controls.Add(HpWeightKg, 1, 16)
        ' 
        ' LabelHpWeightKg
        ' 
        LabelHpWeightKg.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpWeightKg.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpWeightKg.Appearance.Options.UseTextOptions = True
        LabelHpWeightKg.Dock = DockStyle.Fill
        LabelHpWeightKg.Margin = New Padding(6, 5, 6, 3)
        LabelHpWeightKg.Name = "LabelHpWeightKg"
        LabelHpWeightKg.Text = "Weight (kg)"
        LabelHpWeightKg.TabIndex = 30
        ' 
        ' HpWeightKg
        ' 
        HpWeightKg.Name = "HpWeightKg"
        HpWeightKg.Dock = DockStyle.Fill
        HpWeightKg.Margin = New Padding(6, 0, 6, 8)
        HpWeightKg.Size = New Size(500, 28)
        HpWeightKg.TabIndex = 31
        HpWeightKg.EditValue = Nothing
        HpWeightKg.Properties.NullText = ""
        HpWeightKg.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpWeightKg.Properties.IsFloatValue = True
        HpWeightKg.Properties.Mask.EditMask = "0.##"
        HpWeightKg.Properties.Mask.UseMaskAsDisplayFormat = True
        HpWeightKg.Properties.MinValue = 0.01D
        HpWeightKg.Properties.MaxValue = Decimal.MaxValue
        HpWeightKg.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section10.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section10.Controls.Add(LabelHpHeightCm, 0, 17)
        Section10.Controls.Add(HpHeightCm, 0, 18)
        ' 
        ' LabelHpHeightCm
        ' 
        LabelHpHeightCm.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpHeightCm.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpHeightCm.Appearance.Options.UseTextOptions = True
        LabelHpHeightCm.Dock = DockStyle.Fill
        LabelHpHeightCm.Margin = New Padding(6, 5, 6, 3)
        LabelHpHeightCm.Name = "LabelHpHeightCm"
        LabelHpHeightCm.Text = "Height (cm)"
        LabelHpHeightCm.TabIndex = 32
        ' 
        ' HpHeightCm
        ' 
        HpHeightCm.Name = "HpHeightCm"
        HpHeightCm.Dock = DockStyle.Fill
        HpHeightCm.Margin = New Padding(6, 0, 6, 8)
        HpHeightCm.Size = New Size(500, 28)
        HpHeightCm.TabIndex = 33
        HpHeightCm.EditValue = Nothing
        HpHeightCm.Properties.NullText = ""
        HpHeightCm.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpHeightCm.Properties.IsFloatValue = True
        HpHeightCm.Properties.Mask.EditMask = "0.##"
        HpHeightCm.Properties.Mask.UseMaskAsDisplayFormat = True
        HpHeightCm.Properties.MinValue = 0.01D
        HpHeightCm.Properties.MaxValue = Decimal.MaxValue
        HpHeightCm.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section10.Controls.Add(LabelHpBmi, 1, 17)
        Section10.Controls.Add(HpBmi, 1, 18)
        ' 
        ' LabelHpBmi
        ' 
        LabelHpBmi.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpBmi.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpBmi.Appearance.Options.UseTextOptions = True
        LabelHpBmi.Dock = DockStyle.Fill
        LabelHpBmi.Margin = New Padding(6, 5, 6, 3)
        LabelHpBmi.Name = "LabelHpBmi"
        LabelHpBmi.Text = "BMI (kg/m2)"
        LabelHpBmi.TabIndex = 34
        ' 
        ' HpBmi
        ' 
        HpBmi.Name = "HpBmi"
        HpBmi.Dock = DockStyle.Fill
        HpBmi.Margin = New Padding(6, 0, 6, 8)
        HpBmi.Size = New Size(500, 28)
        HpBmi.TabIndex = 35
        HpBmi.EditValue = Nothing
        HpBmi.Properties.NullText = ""
        HpBmi.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpBmi.Properties.IsFloatValue = True
        HpBmi.Properties.Mask.EditMask = "0.##"
        HpBmi.Properties.Mask.UseMaskAsDisplayFormat = True
        HpBmi.Properties.MinValue = 0D
        HpBmi.Properties.MaxValue = Decimal.MaxValue
        HpBmi.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpBmi.Properties.ReadOnly = True
        HpBmi.TabStop = False
        HpBmi.Properties.Buttons(0).Visible = False
        HpBmi.Properties.Buttons(1).Visible = False
        ' 
        ' Section11
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section11, 0, 5)
        Section11.AutoSize = True
        Section11.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section11.ColumnCount = 2
        Section11.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section11.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section11.Dock = DockStyle.Top
        Section11.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section11.Margin = New Padding(0, 0, 0, 12)
        Section11.Name = "Section11"
        Section11.RowCount = 11
        Section11.TabIndex = 5
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.Controls.Add(Title11, 0, 0)
        Section11.SetColumnSpan(Title11, 2)
        ' 
        ' Title11
        ' 
        Title11.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title11.Appearance.Options.UseFont = True
        Title11.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title11.Dock = DockStyle.Fill
        Title11.Margin = New Padding(6, 8, 6, 8)
        Title11.Name = "Title11"
        Title11.Text = "11. System examination"
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.RowStyles.Add(New RowStyle(SizeType.Absolute, 90F))
        Section11.Controls.Add(LabelHpExamRespiratory, 0, 1)
        Section11.Controls.Add(HpExamRespiratory, 0, 2)
        ' 
        ' LabelHpExamRespiratory
        ' 
        LabelHpExamRespiratory.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamRespiratory.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamRespiratory.Appearance.Options.UseTextOptions = True
        LabelHpExamRespiratory.Dock = DockStyle.Fill
        LabelHpExamRespiratory.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamRespiratory.Name = "LabelHpExamRespiratory"
        LabelHpExamRespiratory.Text = "Respiratory"
        LabelHpExamRespiratory.TabIndex = 0
        ' 
        ' HpExamRespiratory
        ' 
        HpExamRespiratory.Name = "HpExamRespiratory"
        HpExamRespiratory.Dock = DockStyle.Fill
        HpExamRespiratory.Margin = New Padding(6, 0, 6, 8)
        HpExamRespiratory.Size = New Size(500, 82)
        HpExamRespiratory.TabIndex = 1
        HpExamRespiratory.CheckOnClick = True
        HpExamRespiratory.MultiColumn = True
        HpExamRespiratory.ColumnWidth = 235
        HpExamRespiratory.ItemHeight = 24
        HpExamRespiratory.SelectionMode = SelectionMode.One
        HpExamRespiratory.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Normal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Reduced air entry", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Crackles", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Wheeze", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Other", CheckState.Unchecked)})
        Section11.Controls.Add(LabelHpExamCardiovascular, 1, 1)
        Section11.Controls.Add(HpExamCardiovascular, 1, 2)
        ' 
        ' LabelHpExamCardiovascular
        ' 
        LabelHpExamCardiovascular.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamCardiovascular.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamCardiovascular.Appearance.Options.UseTextOptions = True
        LabelHpExamCardiovascular.Dock = DockStyle.Fill
        LabelHpExamCardiovascular.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamCardiovascular.Name = "LabelHpExamCardiovascular"
        LabelHpExamCardiovascular.Text = "Cardiovascular"
        LabelHpExamCardiovascular.TabIndex = 2
        ' 
        ' HpExamCardiovascular
        ' 
        HpExamCardiovascular.Name = "HpExamCardiovascular"
        HpExamCardiovascular.Dock = DockStyle.Fill
        HpExamCardiovascular.Margin = New Padding(6, 0, 6, 8)
        HpExamCardiovascular.Size = New Size(500, 82)
        HpExamCardiovascular.TabIndex = 3
        HpExamCardiovascular.CheckOnClick = True
        HpExamCardiovascular.MultiColumn = True
        HpExamCardiovascular.ColumnWidth = 235
        HpExamCardiovascular.ItemHeight = 24
        HpExamCardiovascular.SelectionMode = SelectionMode.One
        HpExamCardiovascular.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Normal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Murmur", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Irregular rhythm", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Raised JVP", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Edema", CheckState.Unchecked)})
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.RowStyles.Add(New RowStyle(SizeType.Absolute, 114F))
        Section11.Controls.Add(LabelHpExamAbdomen, 0, 3)
        Section11.Controls.Add(HpExamAbdomen, 0, 4)
        ' 
        ' LabelHpExamAbdomen
        ' 
        LabelHpExamAbdomen.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamAbdomen.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamAbdomen.Appearance.Options.UseTextOptions = True
        LabelHpExamAbdomen.Dock = DockStyle.Fill
        LabelHpExamAbdomen.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamAbdomen.Name = "LabelHpExamAbdomen"
        LabelHpExamAbdomen.Text = "Abdomen"
        LabelHpExamAbdomen.TabIndex = 4
        ' 
        ' HpExamAbdomen
        ' 
        HpExamAbdomen.Name = "HpExamAbdomen"
        HpExamAbdomen.Dock = DockStyle.Fill
        HpExamAbdomen.Margin = New Padding(6, 0, 6, 8)
        HpExamAbdomen.Size = New Size(500, 106)
        HpExamAbdomen.TabIndex = 5
        HpExamAbdomen.CheckOnClick = True
        HpExamAbdomen.MultiColumn = True
        HpExamAbdomen.ColumnWidth = 235
        HpExamAbdomen.ItemHeight = 24
        HpExamAbdomen.SelectionMode = SelectionMode.One
        HpExamAbdomen.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Soft", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Tender", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Guarding", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Mass", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Hepatomegaly", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Splenomegaly", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Ascites", CheckState.Unchecked)})
        Section11.Controls.Add(LabelHpExamNeurological, 1, 3)
        Section11.Controls.Add(HpExamNeurological, 1, 4)
        ' 
        ' LabelHpExamNeurological
        ' 
        LabelHpExamNeurological.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamNeurological.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamNeurological.Appearance.Options.UseTextOptions = True
        LabelHpExamNeurological.Dock = DockStyle.Fill
        LabelHpExamNeurological.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamNeurological.Name = "LabelHpExamNeurological"
        LabelHpExamNeurological.Text = "Neurological"
        LabelHpExamNeurological.TabIndex = 6
        ' 
        ' HpExamNeurological
        ' 
        HpExamNeurological.Name = "HpExamNeurological"
        HpExamNeurological.Dock = DockStyle.Fill
        HpExamNeurological.Margin = New Padding(6, 0, 6, 8)
        HpExamNeurological.Size = New Size(500, 82)
        HpExamNeurological.TabIndex = 7
        HpExamNeurological.CheckOnClick = True
        HpExamNeurological.MultiColumn = True
        HpExamNeurological.ColumnWidth = 235
        HpExamNeurological.ItemHeight = 24
        HpExamNeurological.SelectionMode = SelectionMode.One
        HpExamNeurological.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Alert/oriented", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Focal deficit", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Power abnormal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Sensory abnormal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Gait abnormal", CheckState.Unchecked)})
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.RowStyles.Add(New RowStyle(SizeType.Absolute, 90F))
        Section11.Controls.Add(LabelHpExamMusculoskeletal, 0, 5)
        Section11.Controls.Add(HpExamMusculoskeletal, 0, 6)
        ' 
        ' LabelHpExamMusculoskeletal
        ' 
        LabelHpExamMusculoskeletal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamMusculoskeletal.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamMusculoskeletal.Appearance.Options.UseTextOptions = True
        LabelHpExamMusculoskeletal.Dock = DockStyle.Fill
        LabelHpExamMusculoskeletal.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamMusculoskeletal.Name = "LabelHpExamMusculoskeletal"
        LabelHpExamMusculoskeletal.Text = "Musculoskeletal"
        LabelHpExamMusculoskeletal.TabIndex = 8
        ' 
        ' HpExamMusculoskeletal
        ' 
        HpExamMusculoskeletal.Name = "HpExamMusculoskeletal"
        HpExamMusculoskeletal.Dock = DockStyle.Fill
        HpExamMusculoskeletal.Margin = New Padding(6, 0, 6, 8)
        HpExamMusculoskeletal.Size = New Size(500, 82)
        HpExamMusculoskeletal.TabIndex = 9
        HpExamMusculoskeletal.CheckOnClick = True
        HpExamMusculoskeletal.MultiColumn = True
        HpExamMusculoskeletal.ColumnWidth = 235
        HpExamMusculoskeletal.ItemHeight = 24
        HpExamMusculoskeletal.SelectionMode = SelectionMode.One
        HpExamMusculoskeletal.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Normal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Tenderness", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Swelling", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Deformity", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Reduced ROM", CheckState.Unchecked)})
        Section11.Controls.Add(LabelHpExamSkin, 1, 5)
        Section11.Controls.Add(HpExamSkin, 1, 6)
        ' 
        ' LabelHpExamSkin
        ' 
        LabelHpExamSkin.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamSkin.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamSkin.Appearance.Options.UseTextOptions = True
        LabelHpExamSkin.Dock = DockStyle.Fill
        LabelHpExamSkin.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamSkin.Name = "LabelHpExamSkin"
        LabelHpExamSkin.Text = "Skin"
        LabelHpExamSkin.TabIndex = 10
        ' 
        ' HpExamSkin
        ' 
        HpExamSkin.Name = "HpExamSkin"
        HpExamSkin.Dock = DockStyle.Fill
        HpExamSkin.Margin = New Padding(6, 0, 6, 8)
        HpExamSkin.Size = New Size(500, 82)
        HpExamSkin.TabIndex = 11
        HpExamSkin.CheckOnClick = True
        HpExamSkin.MultiColumn = True
        HpExamSkin.ColumnWidth = 235
        HpExamSkin.ItemHeight = 24
        HpExamSkin.SelectionMode = SelectionMode.One
        HpExamSkin.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Normal", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Rash", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Lesion", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Ulcer", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Bruising", CheckState.Unchecked)})
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section11.Controls.Add(LabelHpExamHeadNeck, 0, 7)
        Section11.Controls.Add(HpExamHeadNeck, 0, 8)
        ' 
        ' LabelHpExamHeadNeck
        ' 
        LabelHpExamHeadNeck.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamHeadNeck.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamHeadNeck.Appearance.Options.UseTextOptions = True
        LabelHpExamHeadNeck.Dock = DockStyle.Fill
        LabelHpExamHeadNeck.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamHeadNeck.Name = "LabelHpExamHeadNeck"
        LabelHpExamHeadNeck.Text = "Head / neck"
        LabelHpExamHeadNeck.TabIndex = 12
        ' 
        ' HpExamHeadNeck
        ' 
        HpExamHeadNeck.Name = "HpExamHeadNeck"
        HpExamHeadNeck.Dock = DockStyle.Fill
        HpExamHeadNeck.Margin = New Padding(6, 0, 6, 8)
        HpExamHeadNeck.Size = New Size(500, 28)
        HpExamHeadNeck.TabIndex = 13
        HpExamHeadNeck.EditValue = Nothing
        HpExamHeadNeck.Properties.NullText = ""
        HpExamHeadNeck.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpExamHeadNeck.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpExamHeadNeck.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpExamHeadNeck.Properties.Items.AddRange(New Object() {"Normal", "Abnormal"})
        Section11.Controls.Add(LabelHpExamHeadNeckNotes, 1, 7)
        Section11.Controls.Add(HpExamHeadNeckNotes, 1, 8)
        ' 
        ' LabelHpExamHeadNeckNotes
        ' 
        LabelHpExamHeadNeckNotes.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamHeadNeckNotes.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamHeadNeckNotes.Appearance.Options.UseTextOptions = True
        LabelHpExamHeadNeckNotes.Dock = DockStyle.Fill
        LabelHpExamHeadNeckNotes.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamHeadNeckNotes.Name = "LabelHpExamHeadNeckNotes"
        LabelHpExamHeadNeckNotes.Text = "Head / neck notes"
        LabelHpExamHeadNeckNotes.TabIndex = 14
        ' 
        ' HpExamHeadNeckNotes
        ' 
        HpExamHeadNeckNotes.Name = "HpExamHeadNeckNotes"
        HpExamHeadNeckNotes.Dock = DockStyle.Fill
        HpExamHeadNeckNotes.Margin = New Padding(6, 0, 6, 8)
        HpExamHeadNeckNotes.Size = New Size(500, 52)
        HpExamHeadNeckNotes.TabIndex = 15
        HpExamHeadNeckNotes.EditValue = Nothing
        HpExamHeadNeckNotes.Properties.NullText = ""
        HpExamHeadNeckNotes.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section11.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section11.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section11.Controls.Add(LabelHpExamRespiratoryOther, 0, 9)
        Section11.Controls.Add(HpExamRespiratoryOther, 0, 10)
        Section11.SetColumnSpan(LabelHpExamRespiratoryOther, 2)
        Section11.SetColumnSpan(HpExamRespiratoryOther, 2)
        ' 
        ' LabelHpExamRespiratoryOther
        ' 
        LabelHpExamRespiratoryOther.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpExamRespiratoryOther.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpExamRespiratoryOther.Appearance.Options.UseTextOptions = True
        LabelHpExamRespiratoryOther.Dock = DockStyle.Fill
        LabelHpExamRespiratoryOther.Margin = New Padding(6, 5, 6, 3)
        LabelHpExamRespiratoryOther.Name = "LabelHpExamRespiratoryOther"
        LabelHpExamRespiratoryOther.Text = "Other respiratory findings"
        LabelHpExamRespiratoryOther.TabIndex = 16
        ' 
        ' HpExamRespiratoryOther
        ' 
        HpExamRespiratoryOther.Name = "HpExamRespiratoryOther"
        HpExamRespiratoryOther.Dock = DockStyle.Fill
        HpExamRespiratoryOther.Margin = New Padding(6, 0, 6, 8)
        HpExamRespiratoryOther.Size = New Size(500, 52)
        HpExamRespiratoryOther.TabIndex = 17
        HpExamRespiratoryOther.EditValue = Nothing
        HpExamRespiratoryOther.Properties.NullText = ""
        HpExamRespiratoryOther.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' Section12
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section12, 0, 6)
        Section12.AutoSize = True
        Section12.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section12.ColumnCount = 2
        Section12.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section12.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section12.Dock = DockStyle.Top
        Section12.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section12.Margin = New Padding(0, 0, 0, 12)
        Section12.Name = "Section12"
        Section12.RowCount = 5
        Section12.TabIndex = 6
        Section12.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section12.Controls.Add(Title12, 0, 0)
        Section12.SetColumnSpan(Title12, 2)
        ' 
        ' Title12
        ' 
        Title12.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title12.Appearance.Options.UseFont = True
        Title12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title12.Dock = DockStyle.Fill
        Title12.Margin = New Padding(6, 8, 6, 8)
        Title12.Name = "Title12"
        Title12.Text = "12. Pain and function"
        Section12.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section12.RowStyles.Add(New RowStyle(SizeType.Absolute, 60F))
        Section12.Controls.Add(LabelHpPainPresent, 0, 1)
        Section12.Controls.Add(HpPainPresent, 0, 2)
        ' 
        ' LabelHpPainPresent
        ' 
        LabelHpPainPresent.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPainPresent.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPainPresent.Appearance.Options.UseTextOptions = True
        LabelHpPainPresent.Dock = DockStyle.Fill
        LabelHpPainPresent.Margin = New Padding(6, 5, 6, 3)
        LabelHpPainPresent.Name = "LabelHpPainPresent"
        LabelHpPainPresent.Text = "Pain present"
        LabelHpPainPresent.TabIndex = 0
        ' 
        ' HpPainPresent
        ' 
        HpPainPresent.Name = "HpPainPresent"
        HpPainPresent.Dock = DockStyle.Fill
        HpPainPresent.Margin = New Padding(6, 0, 6, 8)
        HpPainPresent.Size = New Size(500, 28)
        HpPainPresent.TabIndex = 1
        HpPainPresent.EditValue = Nothing
        HpPainPresent.Properties.NullText = ""
        HpPainPresent.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpPainPresent.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpPainPresent.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpPainPresent.Properties.Items.AddRange(New Object() {"No", "Yes"})
        Section12.Controls.Add(LabelHpPainSite, 1, 1)
        Section12.Controls.Add(HpPainSite, 1, 2)
        ' 
        ' LabelHpPainSite
        ' 
        LabelHpPainSite.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPainSite.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPainSite.Appearance.Options.UseTextOptions = True
        LabelHpPainSite.Dock = DockStyle.Fill
        LabelHpPainSite.Margin = New Padding(6, 5, 6, 3)
        LabelHpPainSite.Name = "LabelHpPainSite"
        LabelHpPainSite.Text = "Pain site"
        LabelHpPainSite.TabIndex = 2
        ' 
        ' HpPainSite
        ' 
        HpPainSite.Name = "HpPainSite"
        HpPainSite.Dock = DockStyle.Fill
        HpPainSite.Margin = New Padding(6, 0, 6, 8)
        HpPainSite.Size = New Size(500, 52)
        HpPainSite.TabIndex = 3
        HpPainSite.EditValue = Nothing
        HpPainSite.Properties.NullText = ""
        HpPainSite.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Section12.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section12.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        Section12.Controls.Add(LabelHpPainScore, 0, 3)
        Section12.Controls.Add(HpPainScore, 0, 4)
        ' 
        ' LabelHpPainScore
        ' 
        LabelHpPainScore.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPainScore.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPainScore.Appearance.Options.UseTextOptions = True
        LabelHpPainScore.Dock = DockStyle.Fill
        LabelHpPainScore.Margin = New Padding(6, 5, 6, 3)
        LabelHpPainScore.Name = "LabelHpPainScore"
        LabelHpPainScore.Text = "Pain score (/10)"
        LabelHpPainScore.TabIndex = 4
        ' 
        ' HpPainScore
        ' 
        HpPainScore.Name = "HpPainScore"
        HpPainScore.Dock = DockStyle.Fill
        HpPainScore.Margin = New Padding(6, 0, 6, 8)
        HpPainScore.Size = New Size(500, 28)
        HpPainScore.TabIndex = 5
        HpPainScore.EditValue = Nothing
        HpPainScore.Properties.NullText = ""
        HpPainScore.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpPainScore.Properties.IsFloatValue = True
        HpPainScore.Properties.Mask.EditMask = "0.##"
        HpPainScore.Properties.Mask.UseMaskAsDisplayFormat = True
        HpPainScore.Properties.MinValue = 0D
        HpPainScore.Properties.MaxValue = 10D
        HpPainScore.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Section12.Controls.Add(LabelHpMobility, 1, 3)
        Section12.Controls.Add(HpMobility, 1, 4)
        ' 
        ' LabelHpMobility
        ' 
        LabelHpMobility.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpMobility.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpMobility.Appearance.Options.UseTextOptions = True
        LabelHpMobility.Dock = DockStyle.Fill
        LabelHpMobility.Margin = New Padding(6, 5, 6, 3)
        LabelHpMobility.Name = "LabelHpMobility"
        LabelHpMobility.Text = "Mobility"
        LabelHpMobility.TabIndex = 6
        ' 
        ' HpMobility
        ' 
        HpMobility.Name = "HpMobility"
        HpMobility.Dock = DockStyle.Fill
        HpMobility.Margin = New Padding(6, 0, 6, 8)
        HpMobility.Size = New Size(500, 28)
        HpMobility.TabIndex = 7
        HpMobility.EditValue = Nothing
        HpMobility.Properties.NullText = ""
        HpMobility.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        HpMobility.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HpMobility.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        HpMobility.Properties.Items.AddRange(New Object() {"Independent", "Assisted", "Bedbound"})
        ' 
        ' Section14
        ' 
        ChecklistLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ChecklistLayout.Controls.Add(Section14, 0, 7)
        Section14.AutoSize = True
        Section14.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Section14.ColumnCount = 2
        Section14.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section14.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Section14.Dock = DockStyle.Top
        Section14.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        Section14.Margin = New Padding(0, 0, 0, 12)
        Section14.Name = "Section14"
        Section14.RowCount = 3
        Section14.TabIndex = 7
        Section14.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section14.Controls.Add(Title14, 0, 0)
        Section14.SetColumnSpan(Title14, 2)
        ' 
        ' Title14
        ' 
        Title14.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Title14.Appearance.Options.UseFont = True
        Title14.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Title14.Dock = DockStyle.Fill
        Title14.Margin = New Padding(6, 8, 6, 8)
        Title14.Name = "Title14"
        Title14.Text = "14. Plan"
        Section14.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Section14.RowStyles.Add(New RowStyle(SizeType.Absolute, 90F))
        Section14.Controls.Add(LabelHpPlanActions, 0, 1)
        Section14.Controls.Add(HpPlanActions, 0, 2)
        ' 
        ' LabelHpPlanActions
        ' 
        LabelHpPlanActions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPlanActions.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPlanActions.Appearance.Options.UseTextOptions = True
        LabelHpPlanActions.Dock = DockStyle.Fill
        LabelHpPlanActions.Margin = New Padding(6, 5, 6, 3)
        LabelHpPlanActions.Name = "LabelHpPlanActions"
        LabelHpPlanActions.Text = "Plan actions"
        LabelHpPlanActions.TabIndex = 0
        ' 
        ' HpPlanActions
        ' 
        HpPlanActions.Name = "HpPlanActions"
        HpPlanActions.Dock = DockStyle.Fill
        HpPlanActions.Margin = New Padding(6, 0, 6, 8)
        HpPlanActions.Size = New Size(500, 82)
        HpPlanActions.TabIndex = 1
        HpPlanActions.CheckOnClick = True
        HpPlanActions.MultiColumn = True
        HpPlanActions.ColumnWidth = 235
        HpPlanActions.ItemHeight = 24
        HpPlanActions.SelectionMode = SelectionMode.One
        HpPlanActions.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Investigations", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Treatment", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Referral/Consultation", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Admission", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Follow-up", CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Other", CheckState.Unchecked)})
        Section14.Controls.Add(LabelHpPlanOther, 1, 1)
        Section14.Controls.Add(HpPlanOther, 1, 2)
        ' 
        ' LabelHpPlanOther
        ' 
        LabelHpPlanOther.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        LabelHpPlanOther.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelHpPlanOther.Appearance.Options.UseTextOptions = True
        LabelHpPlanOther.Dock = DockStyle.Fill
        LabelHpPlanOther.Margin = New Padding(6, 5, 6, 3)
        LabelHpPlanOther.Name = "LabelHpPlanOther"
        LabelHpPlanOther.Text = "Other plan"
        LabelHpPlanOther.TabIndex = 2
        ' 
        ' HpPlanOther
        ' 
        HpPlanOther.Name = "HpPlanOther"
        HpPlanOther.Dock = DockStyle.Fill
        HpPlanOther.Margin = New Padding(6, 0, 6, 8)
        HpPlanOther.Size = New Size(500, 52)
        HpPlanOther.TabIndex = 3
        HpPlanOther.EditValue = Nothing
        HpPlanOther.Properties.NullText = ""
        HpPlanOther.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' UcGeneralPhysicalChecklist
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        AutoScroll = True
        AutoSize = False
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dock = DockStyle.Fill
        Font = New Font("Segoe UI", 9F, FontStyle.Regular)
        Name = "UcGeneralPhysicalChecklist"
        RightToLeft = RightToLeft.No
        Size = New Size(1100, 620)
        Controls.Add(ChecklistLayout)
        CType(HpVisitType.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpInformationSource.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpInformationReliability.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpComplaintDuration.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpOnset.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpCourse.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpHpiSeverity.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpHpiSite.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpCharacter.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpCharacterOther.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRadiation.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpAggravatingFactors.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRelievingFactors.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpAssociatedSymptoms.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPreviousEpisodesTreatmentResponse.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosGeneral, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosHeent, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosRespiratory, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosCardiovascular, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosGastrointestinal, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosGenitourinary, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosMusculoskeletal, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosNeurological, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosSkin, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRosPsychiatric, ComponentModel.ISupportInitialize).EndInit()
        CType(HpGeneralAppearance.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpConsciousness.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpNutrition.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPallor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpJaundice.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpCyanosis.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpClubbing.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpEdema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpLymphNodes.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpSystolicBp.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpDiastolicBp.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpHeartRate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpRespiratoryRate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpTemperature.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpSpo2.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpWeightKg.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpHeightCm.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpBmi.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamRespiratory, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamCardiovascular, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamAbdomen, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamNeurological, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamMusculoskeletal, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamSkin, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamHeadNeck.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamHeadNeckNotes.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpExamRespiratoryOther.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPainPresent.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPainSite.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPainScore.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpMobility.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPlanActions, ComponentModel.ISupportInitialize).EndInit()
        CType(HpPlanOther.Properties, ComponentModel.ISupportInitialize).EndInit()
        Section1.ResumeLayout(False)
        Section1.PerformLayout()
        Section2.ResumeLayout(False)
        Section2.PerformLayout()
        Section3.ResumeLayout(False)
        Section3.PerformLayout()
        Section9.ResumeLayout(False)
        Section9.PerformLayout()
        Section10.ResumeLayout(False)
        Section10.PerformLayout()
        Section11.ResumeLayout(False)
        Section11.PerformLayout()
        Section12.ResumeLayout(False)
        Section12.PerformLayout()
        Section14.ResumeLayout(False)
        Section14.PerformLayout()
        ChecklistLayout.ResumeLayout(False)
        ChecklistLayout.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
