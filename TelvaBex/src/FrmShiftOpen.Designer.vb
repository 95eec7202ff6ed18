<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmShiftOpen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmShiftOpen))
        Me.MainGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LblShiftNo = New DevExpress.XtraEditors.LabelControl()
        Me.TxtShiftNo = New DevExpress.XtraEditors.TextEdit()
        Me.LblUser = New DevExpress.XtraEditors.LabelControl()
        Me.TxtUser = New DevExpress.XtraEditors.TextEdit()
        Me.LblKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblCardKhazena = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCardKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpeningCash = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpeningCash = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpeningCashHint = New DevExpress.XtraEditors.LabelControl()
        Me.LblOpeningBank = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpeningBank = New DevExpress.XtraEditors.TextEdit()
        Me.LblOpeningBankHint = New DevExpress.XtraEditors.LabelControl()
        Me.LblOpenNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtOpenNote = New DevExpress.XtraEditors.MemoEdit()
        Me.JoinGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LblOpenShiftStatus = New DevExpress.XtraEditors.LabelControl()
        Me.GridOpenShifts = New DevExpress.XtraGrid.GridControl()
        Me.GridViewOpenShifts = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnJoin = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainGroup.SuspendLayout()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtOpenNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JoinGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.JoinGroup.SuspendLayout()
        CType(Me.GridOpenShifts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewOpenShifts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainGroup
        '
        Me.MainGroup.Controls.Add(Me.LblShiftNo)
        Me.MainGroup.Controls.Add(Me.TxtShiftNo)
        Me.MainGroup.Controls.Add(Me.LblUser)
        Me.MainGroup.Controls.Add(Me.TxtUser)
        Me.MainGroup.Controls.Add(Me.LblKhazena)
        Me.MainGroup.Controls.Add(Me.TxtKhazena)
        Me.MainGroup.Controls.Add(Me.LblCardKhazena)
        Me.MainGroup.Controls.Add(Me.TxtCardKhazena)
        Me.MainGroup.Controls.Add(Me.LblOpeningCash)
        Me.MainGroup.Controls.Add(Me.TxtOpeningCash)
        Me.MainGroup.Controls.Add(Me.LblOpeningCashHint)
        Me.MainGroup.Controls.Add(Me.LblOpeningBank)
        Me.MainGroup.Controls.Add(Me.TxtOpeningBank)
        Me.MainGroup.Controls.Add(Me.LblOpeningBankHint)
        Me.MainGroup.Controls.Add(Me.LblOpenNote)
        Me.MainGroup.Controls.Add(Me.TxtOpenNote)
        Me.MainGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainGroup.Name = "MainGroup"
        Me.MainGroup.Size = New System.Drawing.Size(1021, 192)
        Me.MainGroup.TabIndex = 0
        Me.MainGroup.Text = "بيانات فتح الوردية"
        '
        'LblShiftNo
        '
        Me.LblShiftNo.Appearance.Options.UseTextOptions = True
        Me.LblShiftNo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblShiftNo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblShiftNo.Location = New System.Drawing.Point(947, 40)
        Me.LblShiftNo.Name = "LblShiftNo"
        Me.LblShiftNo.Size = New System.Drawing.Size(58, 13)
        Me.LblShiftNo.TabIndex = 0
        Me.LblShiftNo.Text = "رقم الوردية :"
        '
        'TxtShiftNo
        '
        Me.TxtShiftNo.Location = New System.Drawing.Point(796, 36)
        Me.TxtShiftNo.Name = "TxtShiftNo"
        Me.TxtShiftNo.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtShiftNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtShiftNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtShiftNo.Properties.ReadOnly = True
        Me.TxtShiftNo.Size = New System.Drawing.Size(146, 22)
        Me.TxtShiftNo.TabIndex = 1
        '
        'LblUser
        '
        Me.LblUser.Appearance.Options.UseTextOptions = True
        Me.LblUser.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblUser.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblUser.Location = New System.Drawing.Point(740, 40)
        Me.LblUser.Name = "LblUser"
        Me.LblUser.Size = New System.Drawing.Size(50, 13)
        Me.LblUser.TabIndex = 2
        Me.LblUser.Text = "المستخدم :"
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(538, 36)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtUser.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtUser.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtUser.Properties.ReadOnly = True
        Me.TxtUser.Size = New System.Drawing.Size(195, 22)
        Me.TxtUser.TabIndex = 3
        '
        'LblKhazena
        '
        Me.LblKhazena.Appearance.Options.UseTextOptions = True
        Me.LblKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblKhazena.Location = New System.Drawing.Point(459, 40)
        Me.LblKhazena.Name = "LblKhazena"
        Me.LblKhazena.Size = New System.Drawing.Size(70, 13)
        Me.LblKhazena.TabIndex = 4
        Me.LblKhazena.Text = "حساب الخزينة :"
        '
        'TxtKhazena
        '
        Me.TxtKhazena.Location = New System.Drawing.Point(276, 36)
        Me.TxtKhazena.Name = "TxtKhazena"
        Me.TxtKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtKhazena.Properties.ReadOnly = True
        Me.TxtKhazena.Size = New System.Drawing.Size(179, 22)
        Me.TxtKhazena.TabIndex = 5
        '
        'LblCardKhazena
        '
        Me.LblCardKhazena.Appearance.Options.UseTextOptions = True
        Me.LblCardKhazena.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblCardKhazena.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCardKhazena.Location = New System.Drawing.Point(193, 40)
        Me.LblCardKhazena.Name = "LblCardKhazena"
        Me.LblCardKhazena.Size = New System.Drawing.Size(75, 13)
        Me.LblCardKhazena.TabIndex = 10
        Me.LblCardKhazena.Text = "حساب المصرف :"
        '
        'TxtCardKhazena
        '
        Me.TxtCardKhazena.Location = New System.Drawing.Point(9, 36)
        Me.TxtCardKhazena.Name = "TxtCardKhazena"
        Me.TxtCardKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtCardKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtCardKhazena.Properties.ReadOnly = True
        Me.TxtCardKhazena.Size = New System.Drawing.Size(179, 22)
        Me.TxtCardKhazena.TabIndex = 11
        '
        'LblOpeningCash
        '
        Me.LblOpeningCash.Appearance.Options.UseTextOptions = True
        Me.LblOpeningCash.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningCash.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningCash.Location = New System.Drawing.Point(947, 72)
        Me.LblOpeningCash.Name = "LblOpeningCash"
        Me.LblOpeningCash.Size = New System.Drawing.Size(68, 13)
        Me.LblOpeningCash.TabIndex = 6
        Me.LblOpeningCash.Text = "افتتاح الخزينة :"
        '
        'TxtOpeningCash
        '
        Me.TxtOpeningCash.Location = New System.Drawing.Point(538, 68)
        Me.TxtOpeningCash.Name = "TxtOpeningCash"
        Me.TxtOpeningCash.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningCash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningCash.Size = New System.Drawing.Size(404, 22)
        Me.TxtOpeningCash.TabIndex = 7
        '
        'LblOpeningCashHint
        '
        Me.LblOpeningCashHint.Appearance.ForeColor = System.Drawing.Color.DimGray
        Me.LblOpeningCashHint.Appearance.Options.UseForeColor = True
        Me.LblOpeningCashHint.Appearance.Options.UseTextOptions = True
        Me.LblOpeningCashHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningCashHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningCashHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblOpeningCashHint.Location = New System.Drawing.Point(538, 92)
        Me.LblOpeningCashHint.Name = "LblOpeningCashHint"
        Me.LblOpeningCashHint.Size = New System.Drawing.Size(404, 22)
        Me.LblOpeningCashHint.TabIndex = 14
        Me.LblOpeningCashHint.Text = "القيمة المقترحة حسب رصيد الحساب الحالي: 0.000"
        '
        'LblOpeningBank
        '
        Me.LblOpeningBank.Appearance.Options.UseTextOptions = True
        Me.LblOpeningBank.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningBank.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningBank.Location = New System.Drawing.Point(459, 72)
        Me.LblOpeningBank.Name = "LblOpeningBank"
        Me.LblOpeningBank.Size = New System.Drawing.Size(73, 13)
        Me.LblOpeningBank.TabIndex = 12
        Me.LblOpeningBank.Text = "افتتاح المصرف :"
        '
        'TxtOpeningBank
        '
        Me.TxtOpeningBank.Location = New System.Drawing.Point(9, 68)
        Me.TxtOpeningBank.Name = "TxtOpeningBank"
        Me.TxtOpeningBank.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpeningBank.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpeningBank.Size = New System.Drawing.Size(446, 22)
        Me.TxtOpeningBank.TabIndex = 13
        '
        'LblOpeningBankHint
        '
        Me.LblOpeningBankHint.Appearance.ForeColor = System.Drawing.Color.DimGray
        Me.LblOpeningBankHint.Appearance.Options.UseForeColor = True
        Me.LblOpeningBankHint.Appearance.Options.UseTextOptions = True
        Me.LblOpeningBankHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpeningBankHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpeningBankHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblOpeningBankHint.Location = New System.Drawing.Point(9, 92)
        Me.LblOpeningBankHint.Name = "LblOpeningBankHint"
        Me.LblOpeningBankHint.Size = New System.Drawing.Size(446, 22)
        Me.LblOpeningBankHint.TabIndex = 15
        Me.LblOpeningBankHint.Text = "القيمة المقترحة حسب رصيد الحساب الحالي: 0.000"
        '
        'LblOpenNote
        '
        Me.LblOpenNote.Appearance.Options.UseTextOptions = True
        Me.LblOpenNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpenNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpenNote.Location = New System.Drawing.Point(947, 124)
        Me.LblOpenNote.Name = "LblOpenNote"
        Me.LblOpenNote.Size = New System.Drawing.Size(47, 13)
        Me.LblOpenNote.TabIndex = 8
        Me.LblOpenNote.Text = "ملاحظات :"
        '
        'TxtOpenNote
        '
        Me.TxtOpenNote.Location = New System.Drawing.Point(9, 120)
        Me.TxtOpenNote.Name = "TxtOpenNote"
        Me.TxtOpenNote.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtOpenNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtOpenNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtOpenNote.Size = New System.Drawing.Size(933, 58)
        Me.TxtOpenNote.TabIndex = 9
        '
        'JoinGroup
        '
        Me.JoinGroup.Controls.Add(Me.GridOpenShifts)
        Me.JoinGroup.Controls.Add(Me.LblOpenShiftStatus)
        Me.JoinGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JoinGroup.Location = New System.Drawing.Point(0, 192)
        Me.JoinGroup.Name = "JoinGroup"
        Me.JoinGroup.Size = New System.Drawing.Size(1021, 380)
        Me.JoinGroup.TabIndex = 2
        Me.JoinGroup.Text = "الدخول في وردية مفتوحة"
        '
        'LblOpenShiftStatus
        '
        Me.LblOpenShiftStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblOpenShiftStatus.Appearance.ForeColor = System.Drawing.Color.SeaGreen
        Me.LblOpenShiftStatus.Appearance.Options.UseFont = True
        Me.LblOpenShiftStatus.Appearance.Options.UseForeColor = True
        Me.LblOpenShiftStatus.Appearance.Options.UseTextOptions = True
        Me.LblOpenShiftStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblOpenShiftStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOpenShiftStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblOpenShiftStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblOpenShiftStatus.Location = New System.Drawing.Point(2, 22)
        Me.LblOpenShiftStatus.Name = "LblOpenShiftStatus"
        Me.LblOpenShiftStatus.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LblOpenShiftStatus.Size = New System.Drawing.Size(1017, 42)
        Me.LblOpenShiftStatus.TabIndex = 1
        Me.LblOpenShiftStatus.Text = "توجد ورديات مفتوحة للاختيار"
        Me.LblOpenShiftStatus.Visible = False
        '
        'GridOpenShifts
        '
        Me.GridOpenShifts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridOpenShifts.Location = New System.Drawing.Point(2, 22)
        Me.GridOpenShifts.MainView = Me.GridViewOpenShifts
        Me.GridOpenShifts.Name = "GridOpenShifts"
        Me.GridOpenShifts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridOpenShifts.Size = New System.Drawing.Size(1017, 376)
        Me.GridOpenShifts.TabIndex = 0
        Me.GridOpenShifts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewOpenShifts})
        '
        'GridViewOpenShifts
        '
        Me.GridViewOpenShifts.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewOpenShifts.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOpenShifts.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOpenShifts.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewOpenShifts.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOpenShifts.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOpenShifts.GridControl = Me.GridOpenShifts
        Me.GridViewOpenShifts.Name = "GridViewOpenShifts"
        Me.GridViewOpenShifts.OptionsBehavior.Editable = False
        Me.GridViewOpenShifts.OptionsBehavior.ReadOnly = True
        Me.GridViewOpenShifts.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewOpenShifts.OptionsView.ColumnAutoWidth = False
        Me.GridViewOpenShifts.OptionsView.ShowAutoFilterRow = True
        Me.GridViewOpenShifts.OptionsView.ShowFooter = True
        Me.GridViewOpenShifts.OptionsView.ShowGroupPanel = False
        '
        'BottomPanel
        '
        Me.BottomPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BottomPanel.Controls.Add(Me.BtnRefresh)
        Me.BottomPanel.Controls.Add(Me.BtnJoin)
        Me.BottomPanel.Controls.Add(Me.BtnSave)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 572)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(1021, 48)
        Me.BottomPanel.TabIndex = 1
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(723, 0)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.Size = New System.Drawing.Size(60, 48)
        Me.BtnRefresh.TabIndex = 3
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ToolTip = "تحديث الورديات المفتوحة"
        '
        'BtnJoin
        '
        Me.BtnJoin.Appearance.Options.UseTextOptions = True
        Me.BtnJoin.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnJoin.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnJoin.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnJoin.ImageOptions.SvgImage = CType(resources.GetObject("BtnJoin.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnJoin.Location = New System.Drawing.Point(783, 0)
        Me.BtnJoin.Name = "BtnJoin"
        Me.BtnJoin.Size = New System.Drawing.Size(108, 48)
        Me.BtnJoin.TabIndex = 2
        Me.BtnJoin.Text = "دخول الوردية"
        Me.BtnJoin.ToolTip = "الدخول في الوردية المفتوحة المحددة"
        '
        'BtnSave
        '
        Me.BtnSave.Appearance.Options.UseTextOptions = True
        Me.BtnSave.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnSave.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(891, 0)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(130, 48)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.Text = "فتح وردية جديدة"
        Me.BtnSave.ToolTip = "فتح وردية جديدة"
        '
        'FrmShiftOpen
        '
        Me.Appearance.Options.UseTextOptions = True
        Me.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1021, 620)
        Me.Controls.Add(Me.JoinGroup)
        Me.Controls.Add(Me.MainGroup)
        Me.Controls.Add(Me.BottomPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(546, 401)
        Me.Name = "FrmShiftOpen"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "فتح وردية"
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainGroup.ResumeLayout(False)
        Me.MainGroup.PerformLayout()
        CType(Me.TxtShiftNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtUser.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCardKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpeningCash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpeningBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtOpenNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JoinGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.JoinGroup.ResumeLayout(False)
        CType(Me.GridOpenShifts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewOpenShifts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblShiftNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtShiftNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtUser As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblKhazena As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCardKhazena As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtCardKhazena As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOpeningCash As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOpeningCash As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOpeningCashHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblOpeningBank As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOpeningBank As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOpeningBankHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblOpenNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtOpenNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents JoinGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblOpenShiftStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridOpenShifts As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewOpenShifts As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnJoin As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
End Class
