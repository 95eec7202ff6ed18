<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPayrollComponentType
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPayrollComponentType))
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.GroupControlData = New DevExpress.XtraEditors.GroupControl()
        Me.TxtDebitTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.CmbDebitTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtNote = New DevExpress.XtraEditors.MemoEdit()
        Me.ChkActive = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkAffectsNet = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkRecurring = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkManualAllowed = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkRequiresAccount = New DevExpress.XtraEditors.CheckEdit()
        Me.TxtCreditTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.CmbCreditTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCreditTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.LblDebitTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.CmbPostMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPostMode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSortNo = New DevExpress.XtraEditors.TextEdit()
        Me.LblSortNo = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDefaultRate = New DevExpress.XtraEditors.TextEdit()
        Me.LblDefaultRate = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDefaultAmount = New DevExpress.XtraEditors.TextEdit()
        Me.LblDefaultAmount = New DevExpress.XtraEditors.LabelControl()
        Me.CmbCalcMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCalcMethod = New DevExpress.XtraEditors.LabelControl()
        Me.CmbCalcBaseMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCalcBaseMode = New DevExpress.XtraEditors.LabelControl()
        Me.CmbDirection = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblDirection = New DevExpress.XtraEditors.LabelControl()
        Me.CmbType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblType = New DevExpress.XtraEditors.LabelControl()
        Me.CmbSource = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSource = New DevExpress.XtraEditors.LabelControl()
        Me.TxtName = New DevExpress.XtraEditors.TextEdit()
        Me.LblName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblCode = New DevExpress.XtraEditors.LabelControl()
        Me.PanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControlGrid = New DevExpress.XtraEditors.GroupControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        CType(Me.GroupControlData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlData.SuspendLayout()
        CType(Me.TxtDebitTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbDebitTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkAffectsNet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkRecurring.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkManualAllowed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkRequiresAccount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCreditTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbCreditTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbPostMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSortNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDefaultRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDefaultAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbCalcMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbCalcBaseMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbDirection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbSource.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        CType(Me.GroupControlGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlGrid.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.GroupControlData)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1180, 184)
        Me.PanelTop.TabIndex = 0
        '
        'GroupControlData
        '
        Me.GroupControlData.Controls.Add(Me.GroupControl1)
        Me.GroupControlData.Controls.Add(Me.TxtDebitTreeID)
        Me.GroupControlData.Controls.Add(Me.CmbDebitTreeName)
        Me.GroupControlData.Controls.Add(Me.LblNote)
        Me.GroupControlData.Controls.Add(Me.TxtNote)
        Me.GroupControlData.Controls.Add(Me.TxtCreditTreeID)
        Me.GroupControlData.Controls.Add(Me.CmbCreditTreeName)
        Me.GroupControlData.Controls.Add(Me.LblCreditTreeID)
        Me.GroupControlData.Controls.Add(Me.LblDebitTreeID)
        Me.GroupControlData.Controls.Add(Me.CmbPostMode)
        Me.GroupControlData.Controls.Add(Me.LblPostMode)
        Me.GroupControlData.Controls.Add(Me.TxtSortNo)
        Me.GroupControlData.Controls.Add(Me.LblSortNo)
        Me.GroupControlData.Controls.Add(Me.TxtDefaultRate)
        Me.GroupControlData.Controls.Add(Me.LblDefaultRate)
        Me.GroupControlData.Controls.Add(Me.TxtDefaultAmount)
        Me.GroupControlData.Controls.Add(Me.LblDefaultAmount)
        Me.GroupControlData.Controls.Add(Me.CmbCalcMethod)
        Me.GroupControlData.Controls.Add(Me.LblCalcMethod)
        Me.GroupControlData.Controls.Add(Me.CmbCalcBaseMode)
        Me.GroupControlData.Controls.Add(Me.LblCalcBaseMode)
        Me.GroupControlData.Controls.Add(Me.CmbDirection)
        Me.GroupControlData.Controls.Add(Me.LblDirection)
        Me.GroupControlData.Controls.Add(Me.CmbType)
        Me.GroupControlData.Controls.Add(Me.LblType)
        Me.GroupControlData.Controls.Add(Me.CmbSource)
        Me.GroupControlData.Controls.Add(Me.LblSource)
        Me.GroupControlData.Controls.Add(Me.TxtName)
        Me.GroupControlData.Controls.Add(Me.LblName)
        Me.GroupControlData.Controls.Add(Me.TxtCode)
        Me.GroupControlData.Controls.Add(Me.LblCode)
        Me.GroupControlData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlData.Location = New System.Drawing.Point(2, 2)
        Me.GroupControlData.Name = "GroupControlData"
        Me.GroupControlData.Size = New System.Drawing.Size(1176, 180)
        Me.GroupControlData.TabIndex = 0
        Me.GroupControlData.Text = "بيانات بند المرتبات"
        '
        'TxtDebitTreeID
        '
        Me.TxtDebitTreeID.Enabled = False
        Me.TxtDebitTreeID.Location = New System.Drawing.Point(648, 86)
        Me.TxtDebitTreeID.Name = "TxtDebitTreeID"
        Me.TxtDebitTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtDebitTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtDebitTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtDebitTreeID.Size = New System.Drawing.Size(14, 22)
        Me.TxtDebitTreeID.TabIndex = 21
        Me.TxtDebitTreeID.TabStop = False
        Me.TxtDebitTreeID.Visible = False
        '
        'CmbDebitTreeName
        '
        Me.CmbDebitTreeName.Location = New System.Drawing.Point(373, 86)
        Me.CmbDebitTreeName.Name = "CmbDebitTreeName"
        Me.CmbDebitTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbDebitTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbDebitTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbDebitTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.CmbDebitTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbDebitTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbDebitTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.CmbDebitTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbDebitTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CmbDebitTreeName.Size = New System.Drawing.Size(289, 22)
        Me.CmbDebitTreeName.TabIndex = 21
        Me.CmbDebitTreeName.ToolTip = "اختيار الحساب المدين"
        '
        'LblNote
        '
        Me.LblNote.Location = New System.Drawing.Point(1125, 126)
        Me.LblNote.Name = "LblNote"
        Me.LblNote.Size = New System.Drawing.Size(40, 13)
        Me.LblNote.TabIndex = 32
        Me.LblNote.Text = "ملاحظة :"
        '
        'TxtNote
        '
        Me.TxtNote.Location = New System.Drawing.Point(9, 121)
        Me.TxtNote.Name = "TxtNote"
        Me.TxtNote.Size = New System.Drawing.Size(1108, 54)
        Me.TxtNote.TabIndex = 31
        '
        'ChkActive
        '
        Me.ChkActive.Location = New System.Drawing.Point(5, 7)
        Me.ChkActive.Name = "ChkActive"
        Me.ChkActive.Properties.AutoWidth = True
        Me.ChkActive.Properties.Caption = "نشط"
        Me.ChkActive.Size = New System.Drawing.Size(46, 20)
        Me.ChkActive.TabIndex = 30
        '
        'ChkAffectsNet
        '
        Me.ChkAffectsNet.Location = New System.Drawing.Point(57, 7)
        Me.ChkAffectsNet.Name = "ChkAffectsNet"
        Me.ChkAffectsNet.Properties.AutoWidth = True
        Me.ChkAffectsNet.Properties.Caption = "يؤثر في الصافي"
        Me.ChkAffectsNet.Size = New System.Drawing.Size(100, 20)
        Me.ChkAffectsNet.TabIndex = 29
        '
        'ChkRecurring
        '
        Me.ChkRecurring.Location = New System.Drawing.Point(163, 7)
        Me.ChkRecurring.Name = "ChkRecurring"
        Me.ChkRecurring.Properties.AutoWidth = True
        Me.ChkRecurring.Properties.Caption = "متكرر"
        Me.ChkRecurring.Size = New System.Drawing.Size(49, 20)
        Me.ChkRecurring.TabIndex = 28
        '
        'ChkManualAllowed
        '
        Me.ChkManualAllowed.Location = New System.Drawing.Point(218, 7)
        Me.ChkManualAllowed.Name = "ChkManualAllowed"
        Me.ChkManualAllowed.Properties.AutoWidth = True
        Me.ChkManualAllowed.Properties.Caption = "يسمح يدوي"
        Me.ChkManualAllowed.Size = New System.Drawing.Size(76, 20)
        Me.ChkManualAllowed.TabIndex = 27
        '
        'ChkRequiresAccount
        '
        Me.ChkRequiresAccount.Location = New System.Drawing.Point(300, 7)
        Me.ChkRequiresAccount.Name = "ChkRequiresAccount"
        Me.ChkRequiresAccount.Properties.AutoWidth = True
        Me.ChkRequiresAccount.Properties.Caption = "يتطلب حساب"
        Me.ChkRequiresAccount.Size = New System.Drawing.Size(86, 20)
        Me.ChkRequiresAccount.TabIndex = 26
        '
        'TxtCreditTreeID
        '
        Me.TxtCreditTreeID.Enabled = False
        Me.TxtCreditTreeID.Location = New System.Drawing.Point(288, 85)
        Me.TxtCreditTreeID.Name = "TxtCreditTreeID"
        Me.TxtCreditTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCreditTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCreditTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCreditTreeID.Size = New System.Drawing.Size(14, 22)
        Me.TxtCreditTreeID.TabIndex = 24
        Me.TxtCreditTreeID.TabStop = False
        Me.TxtCreditTreeID.Visible = False
        '
        'CmbCreditTreeName
        '
        Me.CmbCreditTreeName.Location = New System.Drawing.Point(9, 85)
        Me.CmbCreditTreeName.Name = "CmbCreditTreeName"
        Me.CmbCreditTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbCreditTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbCreditTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbCreditTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.CmbCreditTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbCreditTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbCreditTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.CmbCreditTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbCreditTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CmbCreditTreeName.Size = New System.Drawing.Size(293, 22)
        Me.CmbCreditTreeName.TabIndex = 24
        Me.CmbCreditTreeName.ToolTip = "اختيار الحساب الدائن"
        '
        'LblCreditTreeID
        '
        Me.LblCreditTreeID.Location = New System.Drawing.Point(310, 89)
        Me.LblCreditTreeID.Name = "LblCreditTreeID"
        Me.LblCreditTreeID.Size = New System.Drawing.Size(57, 13)
        Me.LblCreditTreeID.TabIndex = 23
        Me.LblCreditTreeID.Text = "حساب دائن :"
        '
        'LblDebitTreeID
        '
        Me.LblDebitTreeID.Location = New System.Drawing.Point(670, 91)
        Me.LblDebitTreeID.Name = "LblDebitTreeID"
        Me.LblDebitTreeID.Size = New System.Drawing.Size(60, 13)
        Me.LblDebitTreeID.TabIndex = 20
        Me.LblDebitTreeID.Text = "حساب مدين :"
        '
        'CmbPostMode
        '
        Me.CmbPostMode.Location = New System.Drawing.Point(182, 54)
        Me.CmbPostMode.Name = "CmbPostMode"
        Me.CmbPostMode.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbPostMode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbPostMode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbPostMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbPostMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbPostMode.Size = New System.Drawing.Size(120, 22)
        Me.CmbPostMode.TabIndex = 19
        '
        'LblPostMode
        '
        Me.LblPostMode.Location = New System.Drawing.Point(310, 59)
        Me.LblPostMode.Name = "LblPostMode"
        Me.LblPostMode.Size = New System.Drawing.Size(39, 13)
        Me.LblPostMode.TabIndex = 18
        Me.LblPostMode.Text = "الترحيل :"
        '
        'TxtSortNo
        '
        Me.TxtSortNo.Location = New System.Drawing.Point(9, 24)
        Me.TxtSortNo.Name = "TxtSortNo"
        Me.TxtSortNo.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSortNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSortNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtSortNo.Size = New System.Drawing.Size(120, 22)
        Me.TxtSortNo.TabIndex = 17
        '
        'LblSortNo
        '
        Me.LblSortNo.Location = New System.Drawing.Point(137, 29)
        Me.LblSortNo.Name = "LblSortNo"
        Me.LblSortNo.Size = New System.Drawing.Size(32, 13)
        Me.LblSortNo.TabIndex = 16
        Me.LblSortNo.Text = "ترتيب :"
        '
        'TxtDefaultRate
        '
        Me.TxtDefaultRate.Location = New System.Drawing.Point(373, 54)
        Me.TxtDefaultRate.Name = "TxtDefaultRate"
        Me.TxtDefaultRate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtDefaultRate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtDefaultRate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtDefaultRate.Size = New System.Drawing.Size(109, 22)
        Me.TxtDefaultRate.TabIndex = 15
        '
        'LblDefaultRate
        '
        Me.LblDefaultRate.Location = New System.Drawing.Point(490, 59)
        Me.LblDefaultRate.Name = "LblDefaultRate"
        Me.LblDefaultRate.Size = New System.Drawing.Size(29, 13)
        Me.LblDefaultRate.TabIndex = 14
        Me.LblDefaultRate.Text = "نسبة :"
        '
        'TxtDefaultAmount
        '
        Me.TxtDefaultAmount.Location = New System.Drawing.Point(542, 54)
        Me.TxtDefaultAmount.Name = "TxtDefaultAmount"
        Me.TxtDefaultAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtDefaultAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtDefaultAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtDefaultAmount.Size = New System.Drawing.Size(120, 22)
        Me.TxtDefaultAmount.TabIndex = 13
        '
        'LblDefaultAmount
        '
        Me.LblDefaultAmount.Location = New System.Drawing.Point(670, 59)
        Me.LblDefaultAmount.Name = "LblDefaultAmount"
        Me.LblDefaultAmount.Size = New System.Drawing.Size(45, 13)
        Me.LblDefaultAmount.TabIndex = 12
        Me.LblDefaultAmount.Text = "الــمــبــلغ :"
        '
        'CmbCalcMethod
        '
        Me.CmbCalcMethod.Location = New System.Drawing.Point(984, 54)
        Me.CmbCalcMethod.Name = "CmbCalcMethod"
        Me.CmbCalcMethod.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbCalcMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbCalcMethod.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbCalcMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbCalcMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbCalcMethod.Size = New System.Drawing.Size(133, 22)
        Me.CmbCalcMethod.TabIndex = 11
        '
        'LblCalcMethod
        '
        Me.LblCalcMethod.Location = New System.Drawing.Point(1125, 59)
        Me.LblCalcMethod.Name = "LblCalcMethod"
        Me.LblCalcMethod.Size = New System.Drawing.Size(41, 13)
        Me.LblCalcMethod.TabIndex = 10
        Me.LblCalcMethod.Text = "الحساب :"
        '
        'CmbCalcBaseMode
        '
        Me.CmbCalcBaseMode.Location = New System.Drawing.Point(736, 54)
        Me.CmbCalcBaseMode.Name = "CmbCalcBaseMode"
        Me.CmbCalcBaseMode.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbCalcBaseMode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbCalcBaseMode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbCalcBaseMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbCalcBaseMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbCalcBaseMode.Size = New System.Drawing.Size(165, 22)
        Me.CmbCalcBaseMode.TabIndex = 12
        '
        'LblCalcBaseMode
        '
        Me.LblCalcBaseMode.Location = New System.Drawing.Point(909, 59)
        Me.LblCalcBaseMode.Name = "LblCalcBaseMode"
        Me.LblCalcBaseMode.Size = New System.Drawing.Size(67, 13)
        Me.LblCalcBaseMode.TabIndex = 11
        Me.LblCalcBaseMode.Text = "أساس النسبة :"
        '
        'CmbDirection
        '
        Me.CmbDirection.Location = New System.Drawing.Point(182, 23)
        Me.CmbDirection.Name = "CmbDirection"
        Me.CmbDirection.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbDirection.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbDirection.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbDirection.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbDirection.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbDirection.Size = New System.Drawing.Size(120, 22)
        Me.CmbDirection.TabIndex = 9
        '
        'LblDirection
        '
        Me.LblDirection.Location = New System.Drawing.Point(310, 28)
        Me.LblDirection.Name = "LblDirection"
        Me.LblDirection.Size = New System.Drawing.Size(35, 13)
        Me.LblDirection.TabIndex = 8
        Me.LblDirection.Text = "الاتجاه :"
        '
        'CmbType
        '
        Me.CmbType.Location = New System.Drawing.Point(373, 23)
        Me.CmbType.Name = "CmbType"
        Me.CmbType.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbType.Size = New System.Drawing.Size(109, 22)
        Me.CmbType.TabIndex = 7
        '
        'LblType
        '
        Me.LblType.Location = New System.Drawing.Point(490, 28)
        Me.LblType.Name = "LblType"
        Me.LblType.Size = New System.Drawing.Size(30, 13)
        Me.LblType.TabIndex = 6
        Me.LblType.Text = "النوع :"
        '
        'CmbSource
        '
        Me.CmbSource.Location = New System.Drawing.Point(542, 23)
        Me.CmbSource.Name = "CmbSource"
        Me.CmbSource.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbSource.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbSource.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbSource.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbSource.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbSource.Size = New System.Drawing.Size(120, 22)
        Me.CmbSource.TabIndex = 5
        '
        'LblSource
        '
        Me.LblSource.Location = New System.Drawing.Point(670, 28)
        Me.LblSource.Name = "LblSource"
        Me.LblSource.Size = New System.Drawing.Size(41, 13)
        Me.LblSource.TabIndex = 4
        Me.LblSource.Text = "المصدر :"
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(736, 24)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtName.Size = New System.Drawing.Size(279, 22)
        Me.TxtName.TabIndex = 3
        '
        'LblName
        '
        Me.LblName.Location = New System.Drawing.Point(1023, 29)
        Me.LblName.Name = "LblName"
        Me.LblName.Size = New System.Drawing.Size(48, 13)
        Me.LblName.TabIndex = 2
        Me.LblName.Text = "اسم البند :"
        '
        'TxtCode
        '
        Me.TxtCode.Location = New System.Drawing.Point(1078, 25)
        Me.TxtCode.Name = "TxtCode"
        Me.TxtCode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCode.Size = New System.Drawing.Size(39, 22)
        Me.TxtCode.TabIndex = 1
        '
        'LblCode
        '
        Me.LblCode.Location = New System.Drawing.Point(1125, 30)
        Me.LblCode.Name = "LblCode"
        Me.LblCode.Size = New System.Drawing.Size(31, 13)
        Me.LblCode.TabIndex = 0
        Me.LblCode.Text = "الكود :"
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.BtnRefresh)
        Me.PanelBottom.Controls.Add(Me.BtnNew)
        Me.PanelBottom.Controls.Add(Me.BtnDelete)
        Me.PanelBottom.Controls.Add(Me.BtnSave)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 655)
        Me.PanelBottom.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelBottom.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(1180, 45)
        Me.PanelBottom.TabIndex = 1
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(974, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 0
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(1025, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(1076, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(1127, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 3
        Me.BtnSave.TabStop = False
        Me.BtnSave.ToolTip = "حفظ"
        '
        'GroupControlGrid
        '
        Me.GroupControlGrid.Controls.Add(Me.Grid)
        Me.GroupControlGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlGrid.Location = New System.Drawing.Point(0, 184)
        Me.GroupControlGrid.Name = "GroupControlGrid"
        Me.GroupControlGrid.Size = New System.Drawing.Size(1180, 471)
        Me.GroupControlGrid.TabIndex = 2
        Me.GroupControlGrid.Text = "سجل بنود المرتبات"
        '
        'Grid
        '
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(2, 22)
        Me.Grid.MainView = Me.View
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(1176, 447)
        Me.Grid.TabIndex = 2
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.View})
        '
        'View
        '
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.View.GridControl = Me.Grid
        Me.View.Name = "View"
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.View.OptionsView.ShowAutoFilterRow = True
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.ChkRequiresAccount)
        Me.GroupControl1.Controls.Add(Me.ChkManualAllowed)
        Me.GroupControl1.Controls.Add(Me.ChkRecurring)
        Me.GroupControl1.Controls.Add(Me.ChkAffectsNet)
        Me.GroupControl1.Controls.Add(Me.ChkActive)
        Me.GroupControl1.Location = New System.Drawing.Point(732, 81)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(389, 33)
        Me.GroupControl1.TabIndex = 33
        '
        'FrmPayrollComponentType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 700)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = ""
        Me.SaveStatus.RecordNumberControlName = "TxtCode"
        Me.SaveStatus.RecordTitleControlName = "TxtName"
        Me.Controls.Add(Me.GroupControlGrid)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.MinimumSize = New System.Drawing.Size(980, 620)
        Me.Name = "FrmPayrollComponentType"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "بنود المرتبات"
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        CType(Me.GroupControlData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlData.ResumeLayout(False)
        Me.GroupControlData.PerformLayout()
        CType(Me.TxtDebitTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbDebitTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkAffectsNet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkRecurring.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkManualAllowed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkRequiresAccount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCreditTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbCreditTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbPostMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSortNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDefaultRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDefaultAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbCalcMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbCalcBaseMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbDirection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbSource.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.GroupControlGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlGrid.ResumeLayout(False)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControlData As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents GroupControlGrid As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TxtCode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CmbSource As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbDirection As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbCalcMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbCalcBaseMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TxtDefaultAmount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDefaultRate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDebitTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtCreditTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CmbDebitTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbCreditTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TxtSortNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CmbPostMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ChkRequiresAccount As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkManualAllowed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkRecurring As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkAffectsNet As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TxtNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblCreditTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDebitTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblPostMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblSortNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDefaultRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDefaultAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblCalcMethod As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblCalcBaseMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDirection As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblSource As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblCode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
End Class
