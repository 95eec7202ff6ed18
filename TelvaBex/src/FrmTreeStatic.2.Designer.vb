Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeStatic))
        Me.TreeID_MardodPay.TabStop = False
        Me.TreeID_MardodPay.Tag = "MardodPay"
        Me.TreeID_MardodPay.Visible = False
        Me.TreeName_MardodPay.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MardodPay.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_MardodPay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MardodPay.Name = "TreeName_MardodPay"
        Me.TreeName_MardodPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MardodPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MardodPay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MardodPay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_MardodPay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MardodPay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MardodPay.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_MardodPay.TabIndex = 29
        Me.TreeName_MardodPay.TabStop = False
        Me.TreeName_MardodPay.Tag = "MardodPay"
        '
        'GroupControl9
        '
        Me.GroupControl9.Controls.Add(Me.TreeID_TotalShra)
        Me.GroupControl9.Controls.Add(Me.TreeName_TotalShra)
        Me.GroupControl9.Location = New System.Drawing.Point(271, 120)
        Me.GroupControl9.Name = "GroupControl9"
        Me.GroupControl9.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl9.TabIndex = 0
        Me.GroupControl9.Text = "حـساب المشتريات"
        '
        'TreeID_TotalShra
        '
        Me.TreeID_TotalShra.EnterMoveNextControl = True
        Me.TreeID_TotalShra.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_TotalShra.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_TotalShra.Name = "TreeID_TotalShra"
        Me.TreeID_TotalShra.Properties.ReadOnly = True
        Me.TreeID_TotalShra.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_TotalShra.TabIndex = 30
        Me.TreeID_TotalShra.TabStop = False
        Me.TreeID_TotalShra.Tag = "TotalShra"
        Me.TreeID_TotalShra.Visible = False
        '
        'TreeName_TotalShra
        '
        Me.TreeName_TotalShra.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_TotalShra.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_TotalShra.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_TotalShra.Name = "TreeName_TotalShra"
        Me.TreeName_TotalShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_TotalShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_TotalShra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_TotalShra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_TotalShra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_TotalShra.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_TotalShra.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_TotalShra.TabIndex = 29
        Me.TreeName_TotalShra.TabStop = False
        Me.TreeName_TotalShra.Tag = "TotalShra"
        '
        'GroupControl10
        '
        Me.GroupControl10.Controls.Add(Me.TreeID_MardodShra)
        Me.GroupControl10.Controls.Add(Me.TreeName_MardodShra)
        Me.GroupControl10.Location = New System.Drawing.Point(271, 173)
        Me.GroupControl10.Name = "GroupControl10"
        Me.GroupControl10.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl10.TabIndex = 0
        Me.GroupControl10.Text = "حـساب مردودات المشتريات"
        '
        'TreeID_MardodShra
        '
        Me.TreeID_MardodShra.EnterMoveNextControl = True
        Me.TreeID_MardodShra.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_MardodShra.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MardodShra.Name = "TreeID_MardodShra"
        Me.TreeID_MardodShra.Properties.ReadOnly = True
        Me.TreeID_MardodShra.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MardodShra.TabIndex = 30
        Me.TreeID_MardodShra.TabStop = False
        Me.TreeID_MardodShra.Tag = "MardodShra"
        Me.TreeID_MardodShra.Visible = False
        '
        'TreeName_MardodShra
        '
        Me.TreeName_MardodShra.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MardodShra.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_MardodShra.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MardodShra.Name = "TreeName_MardodShra"
        Me.TreeName_MardodShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MardodShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MardodShra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MardodShra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_MardodShra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MardodShra.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MardodShra.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_MardodShra.TabIndex = 29
        Me.TreeName_MardodShra.TabStop = False
        Me.TreeName_MardodShra.Tag = "MardodShra"
        '
        'GroupControl11
        '
        Me.GroupControl11.Controls.Add(Me.TreeID_AlKhasmAlMasmoh)
        Me.GroupControl11.Controls.Add(Me.TreeName_AlKhasmAlMasmoh)
        Me.GroupControl11.Location = New System.Drawing.Point(271, 226)
        Me.GroupControl11.Name = "GroupControl11"
        Me.GroupControl11.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl11.TabIndex = 0
        Me.GroupControl11.Text = "حساب الخصم المسموح به"
        '
        'TreeID_AlKhasmAlMasmoh
        '
        Me.TreeID_AlKhasmAlMasmoh.EnterMoveNextControl = True
        Me.TreeID_AlKhasmAlMasmoh.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_AlKhasmAlMasmoh.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlKhasmAlMasmoh.Name = "TreeID_AlKhasmAlMasmoh"
        Me.TreeID_AlKhasmAlMasmoh.Properties.ReadOnly = True
        Me.TreeID_AlKhasmAlMasmoh.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlKhasmAlMasmoh.TabIndex = 30
        Me.TreeID_AlKhasmAlMasmoh.TabStop = False
        Me.TreeID_AlKhasmAlMasmoh.Tag = "AlKhasmAlMasmoh"
        Me.TreeID_AlKhasmAlMasmoh.Visible = False
        '
        'TreeName_AlKhasmAlMasmoh
        '
        Me.TreeName_AlKhasmAlMasmoh.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlKhasmAlMasmoh.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_AlKhasmAlMasmoh.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlKhasmAlMasmoh.Name = "TreeName_AlKhasmAlMasmoh"
        Me.TreeName_AlKhasmAlMasmoh.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlKhasmAlMasmoh.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlKhasmAlMasmoh.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlKhasmAlMasmoh.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_AlKhasmAlMasmoh.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlKhasmAlMasmoh.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlKhasmAlMasmoh.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_AlKhasmAlMasmoh.TabIndex = 29
        Me.TreeName_AlKhasmAlMasmoh.TabStop = False
        Me.TreeName_AlKhasmAlMasmoh.Tag = "AlKhasmAlMasmoh"
        '
        'GroupControl12
        '
        Me.GroupControl12.Controls.Add(Me.TreeID_AlKhasmAlMoktasab)
        Me.GroupControl12.Controls.Add(Me.TreeName_AlKhasmAlMoktasab)
        Me.GroupControl12.Location = New System.Drawing.Point(271, 279)
        Me.GroupControl12.Name = "GroupControl12"
        Me.GroupControl12.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl12.TabIndex = 0
        Me.GroupControl12.Text = "حساب الخصم المكتسب"
        '
        'TreeID_AlKhasmAlMoktasab
        '
        Me.TreeID_AlKhasmAlMoktasab.EnterMoveNextControl = True
        Me.TreeID_AlKhasmAlMoktasab.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_AlKhasmAlMoktasab.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlKhasmAlMoktasab.Name = "TreeID_AlKhasmAlMoktasab"
        Me.TreeID_AlKhasmAlMoktasab.Properties.ReadOnly = True
        Me.TreeID_AlKhasmAlMoktasab.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlKhasmAlMoktasab.TabIndex = 30
        Me.TreeID_AlKhasmAlMoktasab.TabStop = False
        Me.TreeID_AlKhasmAlMoktasab.Tag = "AlKhasmAlMoktasab"
        Me.TreeID_AlKhasmAlMoktasab.Visible = False
        '
        'TreeName_AlKhasmAlMoktasab
        '
        Me.TreeName_AlKhasmAlMoktasab.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlKhasmAlMoktasab.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_AlKhasmAlMoktasab.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlKhasmAlMoktasab.Name = "TreeName_AlKhasmAlMoktasab"
        Me.TreeName_AlKhasmAlMoktasab.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlKhasmAlMoktasab.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlKhasmAlMoktasab.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlKhasmAlMoktasab.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_AlKhasmAlMoktasab.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlKhasmAlMoktasab.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlKhasmAlMoktasab.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_AlKhasmAlMoktasab.TabIndex = 29
        Me.TreeName_AlKhasmAlMoktasab.TabStop = False
        Me.TreeName_AlKhasmAlMoktasab.Tag = "AlKhasmAlMoktasab"
        '
        'GroupControl13
        '
        Me.GroupControl13.Controls.Add(Me.TreeID_MakhzonFirst)
        Me.GroupControl13.Controls.Add(Me.TreeName_MakhzonFirst)
        Me.GroupControl13.Location = New System.Drawing.Point(526, 497)
        Me.GroupControl13.Name = "GroupControl13"
        Me.GroupControl13.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl13.TabIndex = 0
        Me.GroupControl13.Text = "حـساب مخزون أول المدة"
        '
        'TreeID_MakhzonFirst
        '
        Me.TreeID_MakhzonFirst.EnterMoveNextControl = True
        Me.TreeID_MakhzonFirst.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_MakhzonFirst.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MakhzonFirst.Name = "TreeID_MakhzonFirst"
        Me.TreeID_MakhzonFirst.Properties.ReadOnly = True
        Me.TreeID_MakhzonFirst.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MakhzonFirst.TabIndex = 30
        Me.TreeID_MakhzonFirst.TabStop = False
        Me.TreeID_MakhzonFirst.Tag = "MakhzonFirst"
        Me.TreeID_MakhzonFirst.Visible = False
        '
        'TreeName_MakhzonFirst
        '
        Me.TreeName_MakhzonFirst.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MakhzonFirst.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_MakhzonFirst.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MakhzonFirst.Name = "TreeName_MakhzonFirst"
        Me.TreeName_MakhzonFirst.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MakhzonFirst.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MakhzonFirst.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MakhzonFirst.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_MakhzonFirst.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MakhzonFirst.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MakhzonFirst.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_MakhzonFirst.TabIndex = 29
        Me.TreeName_MakhzonFirst.TabStop = False
        Me.TreeName_MakhzonFirst.Tag = "MakhzonFirst"
        '
        'GroupControl14
        '
        Me.GroupControl14.Controls.Add(Me.TreeID_Alrebah)
        Me.GroupControl14.Controls.Add(Me.TreeName_Alrebah)
        Me.GroupControl14.Location = New System.Drawing.Point(11, 175)
        Me.GroupControl14.Name = "GroupControl14"
        Me.GroupControl14.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl14.TabIndex = 0
        Me.GroupControl14.Text = "حـساب الأرباح والخسائر المجمعة"
        '
        'TreeID_Alrebah
        '
        Me.TreeID_Alrebah.EnterMoveNextControl = True
        Me.TreeID_Alrebah.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Alrebah.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Alrebah.Name = "TreeID_Alrebah"
        Me.TreeID_Alrebah.Properties.ReadOnly = True
        Me.TreeID_Alrebah.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Alrebah.TabIndex = 30
        Me.TreeID_Alrebah.TabStop = False
        Me.TreeID_Alrebah.Tag = "Alrebah"
        Me.TreeID_Alrebah.Visible = False
        '
        'TreeName_Alrebah
        '
        Me.TreeName_Alrebah.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Alrebah.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Alrebah.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Alrebah.Name = "TreeName_Alrebah"
        Me.TreeName_Alrebah.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Alrebah.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Alrebah.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Alrebah.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_Alrebah.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Alrebah.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Alrebah.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Alrebah.TabIndex = 29
        Me.TreeName_Alrebah.TabStop = False
        Me.TreeName_Alrebah.Tag = "Alrebah"
        '
        'GroupControl15
        '
        Me.GroupControl15.Controls.Add(Me.TreeID_AjezFaied)
        Me.GroupControl15.Controls.Add(Me.TreeName_AjezFaied)
        Me.GroupControl15.Location = New System.Drawing.Point(271, 332)
        Me.GroupControl15.Name = "GroupControl15"
        Me.GroupControl15.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl15.TabIndex = 0
        Me.GroupControl15.Text = "حساب عجز وفائض النقدية"
        '
        'TreeID_AjezFaied
        '
        Me.TreeID_AjezFaied.EnterMoveNextControl = True
        Me.TreeID_AjezFaied.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_AjezFaied.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AjezFaied.Name = "TreeID_AjezFaied"
        Me.TreeID_AjezFaied.Properties.ReadOnly = True
        Me.TreeID_AjezFaied.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AjezFaied.TabIndex = 30
        Me.TreeID_AjezFaied.TabStop = False
        Me.TreeID_AjezFaied.Tag = "AjezFaied"
        Me.TreeID_AjezFaied.Visible = False
        '
        'TreeName_AjezFaied
        '
        Me.TreeName_AjezFaied.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AjezFaied.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_AjezFaied.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AjezFaied.Name = "TreeName_AjezFaied"
        Me.TreeName_AjezFaied.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AjezFaied.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AjezFaied.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AjezFaied.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_AjezFaied.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AjezFaied.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AjezFaied.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_AjezFaied.TabIndex = 29
        Me.TreeName_AjezFaied.TabStop = False
        Me.TreeName_AjezFaied.Tag = "AjezFaied"
        '
        'GroupControl16
        '
        Me.GroupControl16.Controls.Add(Me.TreeID_EradKhazena)
        Me.GroupControl16.Controls.Add(Me.TreeName_EradKhazena)
        Me.GroupControl16.Location = New System.Drawing.Point(271, 385)
        Me.GroupControl16.Name = "GroupControl16"
        Me.GroupControl16.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl16.TabIndex = 0
        Me.GroupControl16.Text = "حساب خزيـنة الإيراد"
        '
        'TreeID_EradKhazena
        '
        Me.TreeID_EradKhazena.EnterMoveNextControl = True
        Me.TreeID_EradKhazena.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_EradKhazena.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_EradKhazena.Name = "TreeID_EradKhazena"
        Me.TreeID_EradKhazena.Properties.ReadOnly = True
        Me.TreeID_EradKhazena.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_EradKhazena.TabIndex = 30
        Me.TreeID_EradKhazena.TabStop = False
        Me.TreeID_EradKhazena.Tag = "EradKhazena"
        Me.TreeID_EradKhazena.Visible = False
        '
        'TreeName_EradKhazena
        '
        Me.TreeName_EradKhazena.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_EradKhazena.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_EradKhazena.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_EradKhazena.Name = "TreeName_EradKhazena"
        Me.TreeName_EradKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_EradKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_EradKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_EradKhazena.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_EradKhazena.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_EradKhazena.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_EradKhazena.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_EradKhazena.TabIndex = 29
        Me.TreeName_EradKhazena.TabStop = False
        Me.TreeName_EradKhazena.Tag = "EradKhazena"
        '
        'GroupControl17
        '
        Me.GroupControl17.Controls.Add(Me.TreeID_Mandob)
        Me.GroupControl17.Controls.Add(Me.TreeName_Mandob)
        Me.GroupControl17.Location = New System.Drawing.Point(526, 334)
        Me.GroupControl17.Name = "GroupControl17"
        Me.GroupControl17.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl17.TabIndex = 0
        Me.GroupControl17.Text = "حساب مناديب المبيعات"
        '
        'TreeID_Mandob
        '
        Me.TreeID_Mandob.EnterMoveNextControl = True
        Me.TreeID_Mandob.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Mandob.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Mandob.Name = "TreeID_Mandob"
        Me.TreeID_Mandob.Properties.ReadOnly = True
        Me.TreeID_Mandob.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Mandob.TabIndex = 30
        Me.TreeID_Mandob.TabStop = False
        Me.TreeID_Mandob.Tag = "Mandob"
        Me.TreeID_Mandob.Visible = False
        '
        'TreeName_Mandob
        '
        Me.TreeName_Mandob.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Mandob.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Mandob.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Mandob.Name = "TreeName_Mandob"
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_Mandob.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Mandob.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Mandob.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Mandob.TabIndex = 29
        Me.TreeName_Mandob.TabStop = False
        Me.TreeName_Mandob.Tag = "Mandob"
        '
        'GroupControl18
        '
        Me.GroupControl18.Controls.Add(Me.TreeID_MandobMasrof)
        Me.GroupControl18.Controls.Add(Me.TreeName_MandobMasrof)
        Me.GroupControl18.Location = New System.Drawing.Point(11, 14)
        Me.GroupControl18.Name = "GroupControl18"
        Me.GroupControl18.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl18.TabIndex = 0
        Me.GroupControl18.Text = "حساب نسب مناديب المبيعات"
        '
        'TreeID_MandobMasrof
        '
        Me.TreeID_MandobMasrof.EnterMoveNextControl = True
        Me.TreeID_MandobMasrof.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_MandobMasrof.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MandobMasrof.Name = "TreeID_MandobMasrof"
        Me.TreeID_MandobMasrof.Properties.ReadOnly = True
        Me.TreeID_MandobMasrof.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MandobMasrof.TabIndex = 30
        Me.TreeID_MandobMasrof.TabStop = False
        Me.TreeID_MandobMasrof.Tag = "MandobMasrof"
        Me.TreeID_MandobMasrof.Visible = False
        '
        'TreeName_MandobMasrof
        '
        Me.TreeName_MandobMasrof.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MandobMasrof.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_MandobMasrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MandobMasrof.Name = "TreeName_MandobMasrof"
        Me.TreeName_MandobMasrof.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MandobMasrof.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MandobMasrof.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MandobMasrof.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_MandobMasrof.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MandobMasrof.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MandobMasrof.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_MandobMasrof.TabIndex = 29
        Me.TreeName_MandobMasrof.TabStop = False
        Me.TreeName_MandobMasrof.Tag = "MandobMasrof"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(781, 632)
        Me.XtraTabControl1.TabIndex = 4
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.XtraTabPage3, Me.XtraTabPage4, Me.TabAccountClass})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.GroupControl38)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl17)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl7)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl2)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl8)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl3)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl32)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl18)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl9)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl33)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl31)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl4)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl35)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl30)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl34)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl16)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl10)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl15)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl5)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl12)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl11)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl14)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl37)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl6)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl36)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl13)
        Me.XtraTabPage1.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage1.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(779, 606)
        Me.XtraTabPage1.Text = "الحسابات العامة"
        '
        'GroupControl38
        '
        Me.GroupControl38.Controls.Add(Me.TreeID_OtherDaen)
        Me.GroupControl38.Controls.Add(Me.TreeName_OtherDaen)
        Me.GroupControl38.Location = New System.Drawing.Point(526, 442)
        Me.GroupControl38.Name = "GroupControl38"
        Me.GroupControl38.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl38.TabIndex = 0
        Me.GroupControl38.Text = "حساب دائنون مختلفون"
        '
        'TreeID_OtherDaen
        '
        Me.TreeID_OtherDaen.EnterMoveNextControl = True
        Me.TreeID_OtherDaen.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_OtherDaen.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_OtherDaen.Name = "TreeID_OtherDaen"
        Me.TreeID_OtherDaen.Properties.ReadOnly = True
        Me.TreeID_OtherDaen.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_OtherDaen.TabIndex = 30
        Me.TreeID_OtherDaen.TabStop = False
        Me.TreeID_OtherDaen.Tag = "OtherDaen"
        Me.TreeID_OtherDaen.Visible = False
        '
        'TreeName_OtherDaen
        '
        Me.TreeName_OtherDaen.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_OtherDaen.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_OtherDaen.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_OtherDaen.Name = "TreeName_OtherDaen"
        Me.TreeName_OtherDaen.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_OtherDaen.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_OtherDaen.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_OtherDaen.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_OtherDaen.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_OtherDaen.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_OtherDaen.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_OtherDaen.TabIndex = 29
        Me.TreeName_OtherDaen.TabStop = False
        Me.TreeName_OtherDaen.Tag = "OtherDaen"
        '
        'GroupControl32
        '
        Me.GroupControl32.Controls.Add(Me.TreeID_CurrencyRebah)
        Me.GroupControl32.Controls.Add(Me.TreeName_CurrencyRebah)
        Me.GroupControl32.Location = New System.Drawing.Point(11, 228)
        Me.GroupControl32.Name = "GroupControl32"
        Me.GroupControl32.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl32.TabIndex = 0
        Me.GroupControl32.Text = "حساب أرباح فروقات عملة"
        '
        'TreeID_CurrencyRebah
        '
        Me.TreeID_CurrencyRebah.EnterMoveNextControl = True
        Me.TreeID_CurrencyRebah.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_CurrencyRebah.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_CurrencyRebah.Name = "TreeID_CurrencyRebah"
        Me.TreeID_CurrencyRebah.Properties.ReadOnly = True
        Me.TreeID_CurrencyRebah.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_CurrencyRebah.TabIndex = 30
        Me.TreeID_CurrencyRebah.TabStop = False
        Me.TreeID_CurrencyRebah.Tag = "CurrencyRebah"
        Me.TreeID_CurrencyRebah.Visible = False
        '
        'TreeName_CurrencyRebah
        '
        Me.TreeName_CurrencyRebah.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_CurrencyRebah.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_CurrencyRebah.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_CurrencyRebah.Name = "TreeName_CurrencyRebah"
        Me.TreeName_CurrencyRebah.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_CurrencyRebah.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_CurrencyRebah.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_CurrencyRebah.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_CurrencyRebah.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_CurrencyRebah.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_CurrencyRebah.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_CurrencyRebah.TabIndex = 29
        Me.TreeName_CurrencyRebah.TabStop = False
        Me.TreeName_CurrencyRebah.Tag = "CurrencyRebah"
        '
        'GroupControl33
        '
        Me.GroupControl33.Controls.Add(Me.TreeID_Moratabat)
        Me.GroupControl33.Controls.Add(Me.TreeName_Moratabat)
        Me.GroupControl33.Location = New System.Drawing.Point(271, 489)
        Me.GroupControl33.Name = "GroupControl33"
        Me.GroupControl33.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl33.TabIndex = 0
        Me.GroupControl33.Text = "حساب رواتب وأجور"
        '
        'TreeID_Moratabat
        '
        Me.TreeID_Moratabat.EnterMoveNextControl = True
        Me.TreeID_Moratabat.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Moratabat.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Moratabat.Name = "TreeID_Moratabat"
        Me.TreeID_Moratabat.Properties.ReadOnly = True
        Me.TreeID_Moratabat.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Moratabat.TabIndex = 30
        Me.TreeID_Moratabat.TabStop = False
        Me.TreeID_Moratabat.Tag = "Moratabat"
        Me.TreeID_Moratabat.Visible = False
        '
        'TreeName_Moratabat
        '
        Me.TreeName_Moratabat.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Moratabat.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Moratabat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Moratabat.Name = "TreeName_Moratabat"
        Me.TreeName_Moratabat.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Moratabat.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Moratabat.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Moratabat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_Moratabat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Moratabat.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Moratabat.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Moratabat.TabIndex = 29
        Me.TreeName_Moratabat.TabStop = False
        Me.TreeName_Moratabat.Tag = "Moratabat"
        '
        'GroupControl31
        '
        Me.GroupControl31.Controls.Add(Me.TreeID_CurrencyKhasara)
        Me.GroupControl31.Controls.Add(Me.TreeName_CurrencyKhasara)
        Me.GroupControl31.Location = New System.Drawing.Point(11, 281)
        Me.GroupControl31.Name = "GroupControl31"
        Me.GroupControl31.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl31.TabIndex = 0
        Me.GroupControl31.Text = "حساب خسائر فروقات عملة"
        '
        'TreeID_CurrencyKhasara
        '
        Me.TreeID_CurrencyKhasara.EnterMoveNextControl = True
        Me.TreeID_CurrencyKhasara.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_CurrencyKhasara.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_CurrencyKhasara.Name = "TreeID_CurrencyKhasara"
        Me.TreeID_CurrencyKhasara.Properties.ReadOnly = True
        Me.TreeID_CurrencyKhasara.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_CurrencyKhasara.TabIndex = 30
        Me.TreeID_CurrencyKhasara.TabStop = False
        Me.TreeID_CurrencyKhasara.Tag = "CurrencyKhasara"
        Me.TreeID_CurrencyKhasara.Visible = False
        '
        'TreeName_CurrencyKhasara
        '
        Me.TreeName_CurrencyKhasara.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_CurrencyKhasara.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_CurrencyKhasara.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_CurrencyKhasara.Name = "TreeName_CurrencyKhasara"
        Me.TreeName_CurrencyKhasara.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_CurrencyKhasara.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_CurrencyKhasara.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_CurrencyKhasara.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_CurrencyKhasara.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_CurrencyKhasara.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_CurrencyKhasara.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_CurrencyKhasara.TabIndex = 29
        Me.TreeName_CurrencyKhasara.TabStop = False
        Me.TreeName_CurrencyKhasara.Tag = "CurrencyKhasara"
        '
        'GroupControl35
        '
        Me.GroupControl35.Controls.Add(Me.TreeID_CardMasrof)
        Me.GroupControl35.Controls.Add(Me.TreeName_CardMasrof)
        Me.GroupControl35.Location = New System.Drawing.Point(11, 120)
        Me.GroupControl35.Name = "GroupControl35"
        Me.GroupControl35.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl35.TabIndex = 0
        Me.GroupControl35.Text = "حساب عمولات البطاقة المصرفية"
        '
        'TreeID_CardMasrof
        '
        Me.TreeID_CardMasrof.EnterMoveNextControl = True
        Me.TreeID_CardMasrof.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_CardMasrof.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_CardMasrof.Name = "TreeID_CardMasrof"
        Me.TreeID_CardMasrof.Properties.ReadOnly = True
        Me.TreeID_CardMasrof.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_CardMasrof.TabIndex = 30
        Me.TreeID_CardMasrof.TabStop = False
        Me.TreeID_CardMasrof.Tag = "CardMasrof"
        Me.TreeID_CardMasrof.Visible = False
        '
        'TreeName_CardMasrof
        '
        Me.TreeName_CardMasrof.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_CardMasrof.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_CardMasrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_CardMasrof.Name = "TreeName_CardMasrof"
        Me.TreeName_CardMasrof.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_CardMasrof.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_CardMasrof.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_CardMasrof.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Default]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_CardMasrof.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
    End Sub

End Class
