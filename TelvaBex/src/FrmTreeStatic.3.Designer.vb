Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeStatic))
        Me.TreeName_CardMasrof.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_CardMasrof.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_CardMasrof.TabIndex = 29
        Me.TreeName_CardMasrof.TabStop = False
        Me.TreeName_CardMasrof.Tag = "CardMasrof"
        '
        'GroupControl30
        '
        Me.GroupControl30.Controls.Add(Me.TreeID_CardKhazena)
        Me.GroupControl30.Controls.Add(Me.TreeName_CardKhazena)
        Me.GroupControl30.Location = New System.Drawing.Point(11, 67)
        Me.GroupControl30.Name = "GroupControl30"
        Me.GroupControl30.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl30.TabIndex = 0
        Me.GroupControl30.Text = "حساب البطاقة المصرفية"
        '
        'TreeID_CardKhazena
        '
        Me.TreeID_CardKhazena.EnterMoveNextControl = True
        Me.TreeID_CardKhazena.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_CardKhazena.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_CardKhazena.Name = "TreeID_CardKhazena"
        Me.TreeID_CardKhazena.Properties.ReadOnly = True
        Me.TreeID_CardKhazena.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_CardKhazena.TabIndex = 30
        Me.TreeID_CardKhazena.TabStop = False
        Me.TreeID_CardKhazena.Tag = "CardKhazena"
        Me.TreeID_CardKhazena.Visible = False
        '
        'TreeName_CardKhazena
        '
        Me.TreeName_CardKhazena.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_CardKhazena.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_CardKhazena.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_CardKhazena.Name = "TreeName_CardKhazena"
        Me.TreeName_CardKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_CardKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_CardKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_CardKhazena.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_CardKhazena.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_CardKhazena.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_CardKhazena.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_CardKhazena.TabIndex = 29
        Me.TreeName_CardKhazena.TabStop = False
        Me.TreeName_CardKhazena.Tag = "CardKhazena"
        '
        'GroupControl34
        '
        Me.GroupControl34.Controls.Add(Me.TreeID_EradCard)
        Me.GroupControl34.Controls.Add(Me.TreeName_EradCard)
        Me.GroupControl34.Location = New System.Drawing.Point(271, 436)
        Me.GroupControl34.Name = "GroupControl34"
        Me.GroupControl34.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl34.TabIndex = 0
        Me.GroupControl34.Text = "حساب بطاقة الإيراد"
        '
        'TreeID_EradCard
        '
        Me.TreeID_EradCard.EnterMoveNextControl = True
        Me.TreeID_EradCard.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_EradCard.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_EradCard.Name = "TreeID_EradCard"
        Me.TreeID_EradCard.Properties.ReadOnly = True
        Me.TreeID_EradCard.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_EradCard.TabIndex = 30
        Me.TreeID_EradCard.TabStop = False
        Me.TreeID_EradCard.Tag = "EradCard"
        Me.TreeID_EradCard.Visible = False
        '
        'TreeName_EradCard
        '
        Me.TreeName_EradCard.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_EradCard.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_EradCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_EradCard.Name = "TreeName_EradCard"
        Me.TreeName_EradCard.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_EradCard.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_EradCard.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_EradCard.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_EradCard.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_EradCard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_EradCard.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_EradCard.TabIndex = 29
        Me.TreeName_EradCard.TabStop = False
        Me.TreeName_EradCard.Tag = "EradCard"
        '
        'GroupControl37
        '
        Me.GroupControl37.Controls.Add(Me.TreeID_OtherMaden)
        Me.GroupControl37.Controls.Add(Me.TreeName_OtherMaden)
        Me.GroupControl37.Location = New System.Drawing.Point(526, 387)
        Me.GroupControl37.Name = "GroupControl37"
        Me.GroupControl37.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl37.TabIndex = 0
        Me.GroupControl37.Text = "حـساب مدينون آخرون"
        '
        'TreeID_OtherMaden
        '
        Me.TreeID_OtherMaden.EnterMoveNextControl = True
        Me.TreeID_OtherMaden.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_OtherMaden.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_OtherMaden.Name = "TreeID_OtherMaden"
        Me.TreeID_OtherMaden.Properties.ReadOnly = True
        Me.TreeID_OtherMaden.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_OtherMaden.TabIndex = 30
        Me.TreeID_OtherMaden.TabStop = False
        Me.TreeID_OtherMaden.Tag = "OtherMaden"
        Me.TreeID_OtherMaden.Visible = False
        '
        'TreeName_OtherMaden
        '
        Me.TreeName_OtherMaden.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_OtherMaden.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_OtherMaden.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_OtherMaden.Name = "TreeName_OtherMaden"
        Me.TreeName_OtherMaden.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_OtherMaden.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_OtherMaden.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_OtherMaden.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_OtherMaden.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_OtherMaden.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_OtherMaden.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_OtherMaden.TabIndex = 29
        Me.TreeName_OtherMaden.TabStop = False
        Me.TreeName_OtherMaden.Tag = "OtherMaden"
        '
        'GroupControl36
        '
        Me.GroupControl36.Controls.Add(Me.TreeID_MakhzonLast)
        Me.GroupControl36.Controls.Add(Me.TreeName_MakhzonLast)
        Me.GroupControl36.Location = New System.Drawing.Point(526, 552)
        Me.GroupControl36.Name = "GroupControl36"
        Me.GroupControl36.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl36.TabIndex = 0
        Me.GroupControl36.Text = "حـساب مخزون أخر المدة"
        '
        'TreeID_MakhzonLast
        '
        Me.TreeID_MakhzonLast.EnterMoveNextControl = True
        Me.TreeID_MakhzonLast.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_MakhzonLast.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MakhzonLast.Name = "TreeID_MakhzonLast"
        Me.TreeID_MakhzonLast.Properties.ReadOnly = True
        Me.TreeID_MakhzonLast.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MakhzonLast.TabIndex = 30
        Me.TreeID_MakhzonLast.TabStop = False
        Me.TreeID_MakhzonLast.Tag = "MakhzonLast"
        Me.TreeID_MakhzonLast.Visible = False
        '
        'TreeName_MakhzonLast
        '
        Me.TreeName_MakhzonLast.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MakhzonLast.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_MakhzonLast.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MakhzonLast.Name = "TreeName_MakhzonLast"
        Me.TreeName_MakhzonLast.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MakhzonLast.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MakhzonLast.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MakhzonLast.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_MakhzonLast.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MakhzonLast.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MakhzonLast.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_MakhzonLast.TabIndex = 29
        Me.TreeName_MakhzonLast.TabStop = False
        Me.TreeName_MakhzonLast.Tag = "MakhzonLast"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.GroupControl26)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl25)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl24)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl23)
        Me.XtraTabPage2.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage2.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(779, 606)
        Me.XtraTabPage2.Text = "حسابات الجرد المستمر"
        '
        'GroupControl26
        '
        Me.GroupControl26.Controls.Add(Me.TreeID_AlKhasmAlMoktasab1)
        Me.GroupControl26.Controls.Add(Me.TreeName_AlKhasmAlMoktasab1)
        Me.GroupControl26.Location = New System.Drawing.Point(515, 176)
        Me.GroupControl26.Name = "GroupControl26"
        Me.GroupControl26.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl26.TabIndex = 0
        Me.GroupControl26.Text = "حساب إيراد خصم مكتسب"
        '
        'TreeID_AlKhasmAlMoktasab1
        '
        Me.TreeID_AlKhasmAlMoktasab1.EnterMoveNextControl = True
        Me.TreeID_AlKhasmAlMoktasab1.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_AlKhasmAlMoktasab1.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlKhasmAlMoktasab1.Name = "TreeID_AlKhasmAlMoktasab1"
        Me.TreeID_AlKhasmAlMoktasab1.Properties.ReadOnly = True
        Me.TreeID_AlKhasmAlMoktasab1.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlKhasmAlMoktasab1.TabIndex = 30
        Me.TreeID_AlKhasmAlMoktasab1.TabStop = False
        Me.TreeID_AlKhasmAlMoktasab1.Tag = "AlKhasmAlMoktasab1"
        Me.TreeID_AlKhasmAlMoktasab1.Visible = False
        '
        'TreeName_AlKhasmAlMoktasab1
        '
        Me.TreeName_AlKhasmAlMoktasab1.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlKhasmAlMoktasab1.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_AlKhasmAlMoktasab1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlKhasmAlMoktasab1.Name = "TreeName_AlKhasmAlMoktasab1"
        Me.TreeName_AlKhasmAlMoktasab1.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlKhasmAlMoktasab1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlKhasmAlMoktasab1.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlKhasmAlMoktasab1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AlKhasmAlMoktasab1.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlKhasmAlMoktasab1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlKhasmAlMoktasab1.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_AlKhasmAlMoktasab1.TabIndex = 29
        Me.TreeName_AlKhasmAlMoktasab1.TabStop = False
        Me.TreeName_AlKhasmAlMoktasab1.Tag = "AlKhasmAlMoktasab1"
        '
        'GroupControl25
        '
        Me.GroupControl25.Controls.Add(Me.TreeID_AjezFaiedStore)
        Me.GroupControl25.Controls.Add(Me.TreeName_AjezFaiedStore)
        Me.GroupControl25.Location = New System.Drawing.Point(515, 123)
        Me.GroupControl25.Name = "GroupControl25"
        Me.GroupControl25.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl25.TabIndex = 0
        Me.GroupControl25.Text = "حساب عجز وفائض المخزون"
        '
        'TreeID_AjezFaiedStore
        '
        Me.TreeID_AjezFaiedStore.EnterMoveNextControl = True
        Me.TreeID_AjezFaiedStore.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_AjezFaiedStore.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AjezFaiedStore.Name = "TreeID_AjezFaiedStore"
        Me.TreeID_AjezFaiedStore.Properties.ReadOnly = True
        Me.TreeID_AjezFaiedStore.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AjezFaiedStore.TabIndex = 30
        Me.TreeID_AjezFaiedStore.TabStop = False
        Me.TreeID_AjezFaiedStore.Tag = "AjezFaiedStore"
        Me.TreeID_AjezFaiedStore.Visible = False
        '
        'TreeName_AjezFaiedStore
        '
        Me.TreeName_AjezFaiedStore.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AjezFaiedStore.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_AjezFaiedStore.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AjezFaiedStore.Name = "TreeName_AjezFaiedStore"
        Me.TreeName_AjezFaiedStore.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AjezFaiedStore.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AjezFaiedStore.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AjezFaiedStore.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AjezFaiedStore.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AjezFaiedStore.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AjezFaiedStore.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_AjezFaiedStore.TabIndex = 29
        Me.TreeName_AjezFaiedStore.TabStop = False
        Me.TreeName_AjezFaiedStore.Tag = "AjezFaiedStore"
        '
        'GroupControl24
        '
        Me.GroupControl24.Controls.Add(Me.TreeID_CostSale)
        Me.GroupControl24.Controls.Add(Me.TreeName_CostSale)
        Me.GroupControl24.Location = New System.Drawing.Point(515, 70)
        Me.GroupControl24.Name = "GroupControl24"
        Me.GroupControl24.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl24.TabIndex = 0
        Me.GroupControl24.Text = "حـساب تكلفة البضاعة المباعة"
        '
        'TreeID_CostSale
        '
        Me.TreeID_CostSale.EnterMoveNextControl = True
        Me.TreeID_CostSale.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_CostSale.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_CostSale.Name = "TreeID_CostSale"
        Me.TreeID_CostSale.Properties.ReadOnly = True
        Me.TreeID_CostSale.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_CostSale.TabIndex = 30
        Me.TreeID_CostSale.TabStop = False
        Me.TreeID_CostSale.Tag = "CostSale"
        Me.TreeID_CostSale.Visible = False
        '
        'TreeName_CostSale
        '
        Me.TreeName_CostSale.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_CostSale.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_CostSale.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_CostSale.Name = "TreeName_CostSale"
        Me.TreeName_CostSale.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_CostSale.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_CostSale.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_CostSale.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_CostSale.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_CostSale.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_CostSale.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_CostSale.TabIndex = 29
        Me.TreeName_CostSale.TabStop = False
        Me.TreeName_CostSale.Tag = "CostSale"
        '
        'GroupControl23
        '
        Me.GroupControl23.Controls.Add(Me.TreeID_Makhzon)
        Me.GroupControl23.Controls.Add(Me.TreeName_Makhzon)
        Me.GroupControl23.Location = New System.Drawing.Point(515, 15)
        Me.GroupControl23.Name = "GroupControl23"
        Me.GroupControl23.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl23.TabIndex = 0
        Me.GroupControl23.Text = "حـساب المخزون"
        '
        'TreeID_Makhzon
        '
        Me.TreeID_Makhzon.EnterMoveNextControl = True
        Me.TreeID_Makhzon.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Makhzon.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Makhzon.Name = "TreeID_Makhzon"
        Me.TreeID_Makhzon.Properties.ReadOnly = True
        Me.TreeID_Makhzon.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Makhzon.TabIndex = 30
        Me.TreeID_Makhzon.TabStop = False
        Me.TreeID_Makhzon.Tag = "Makhzon"
        Me.TreeID_Makhzon.Visible = False
        '
        'TreeName_Makhzon
        '
        Me.TreeName_Makhzon.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Makhzon.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Makhzon.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Makhzon.Name = "TreeName_Makhzon"
        Me.TreeName_Makhzon.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Makhzon.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Makhzon.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Makhzon.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_Makhzon.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Makhzon.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Makhzon.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Makhzon.TabIndex = 29
        Me.TreeName_Makhzon.TabStop = False
        Me.TreeName_Makhzon.Tag = "Makhzon"
        '
        'XtraTabPage3
        '
        Me.XtraTabPage3.Controls.Add(Me.GroupControl20)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl29)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl28)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl27)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl22)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl21)
        Me.XtraTabPage3.Controls.Add(Me.GroupControl19)
        Me.XtraTabPage3.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage3.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage3.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Size = New System.Drawing.Size(779, 606)
        Me.XtraTabPage3.Text = "حسابات التصنيع"
        '
        'GroupControl20
        '
        Me.GroupControl20.Controls.Add(Me.TreeID_MawadCost)
        Me.GroupControl20.Controls.Add(Me.TreeName_MawadCost)
        Me.GroupControl20.Location = New System.Drawing.Point(474, 16)
        Me.GroupControl20.Name = "GroupControl20"
        Me.GroupControl20.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl20.TabIndex = 0
        Me.GroupControl20.Text = "حساب مراقبة تكلفة المواد الأولية"
        '
        'TreeID_MawadCost
        '
        Me.TreeID_MawadCost.EnterMoveNextControl = True
        Me.TreeID_MawadCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_MawadCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MawadCost.Name = "TreeID_MawadCost"
        Me.TreeID_MawadCost.Properties.ReadOnly = True
        Me.TreeID_MawadCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MawadCost.TabIndex = 30
        Me.TreeID_MawadCost.TabStop = False
        Me.TreeID_MawadCost.Tag = "MawadCost"
        Me.TreeID_MawadCost.Visible = False
        '
        'TreeName_MawadCost
        '
        Me.TreeName_MawadCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_MawadCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_MawadCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_MawadCost.Name = "TreeName_MawadCost"
        Me.TreeName_MawadCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_MawadCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_MawadCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_MawadCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_MawadCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_MawadCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_MawadCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_MawadCost.TabIndex = 29
        Me.TreeName_MawadCost.TabStop = False
        Me.TreeName_MawadCost.Tag = "MawadCost"
        '
        'GroupControl29
        '
        Me.GroupControl29.Controls.Add(Me.LabelControl1)
        Me.GroupControl29.Controls.Add(Me.WahadatAsasAltahmel)
        Me.GroupControl29.Controls.Add(Me.LabelControl10)
        Me.GroupControl29.Controls.Add(Me.TreeID_AlmoqadaraCost)
        Me.GroupControl29.Controls.Add(Me.TreeName_AlmoqadaraCost)
        Me.GroupControl29.Controls.Add(Me.EntajCostQema)
        Me.GroupControl29.Controls.Add(Me.AsasAltahmel)
        Me.GroupControl29.Controls.Add(Me.LabelControl16)
        Me.GroupControl29.Location = New System.Drawing.Point(474, 334)
        Me.GroupControl29.Name = "GroupControl29"
        Me.GroupControl29.Size = New System.Drawing.Size(283, 131)
        Me.GroupControl29.TabIndex = 0
        Me.GroupControl29.Text = "حساب مراقبة تكلفة الصنع الإضافية المقدرة"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(114, 108)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(164, 13)
        Me.LabelControl1.TabIndex = 200
        Me.LabelControl1.Text = "عدد وحدات أساس التحميل المقدرة :"
        '
        'WahadatAsasAltahmel
        '
        Me.WahadatAsasAltahmel.EnterMoveNextControl = True
        Me.WahadatAsasAltahmel.Location = New System.Drawing.Point(7, 103)
        Me.WahadatAsasAltahmel.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.WahadatAsasAltahmel.Name = "WahadatAsasAltahmel"
        Me.WahadatAsasAltahmel.Properties.Appearance.Options.UseTextOptions = True
        Me.WahadatAsasAltahmel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WahadatAsasAltahmel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WahadatAsasAltahmel.Size = New System.Drawing.Size(103, 22)
        Me.WahadatAsasAltahmel.TabIndex = 199
        Me.WahadatAsasAltahmel.Tag = ""
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(114, 81)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(164, 13)
        Me.LabelControl10.TabIndex = 198
        Me.LabelControl10.Text = "تــكلـــفـــــة الصنع الإضافية المقدرة :"
        '
        'TreeID_AlmoqadaraCost
        '
        Me.TreeID_AlmoqadaraCost.EnterMoveNextControl = True
        Me.TreeID_AlmoqadaraCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_AlmoqadaraCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlmoqadaraCost.Name = "TreeID_AlmoqadaraCost"
        Me.TreeID_AlmoqadaraCost.Properties.ReadOnly = True
        Me.TreeID_AlmoqadaraCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlmoqadaraCost.TabIndex = 30
        Me.TreeID_AlmoqadaraCost.TabStop = False
        Me.TreeID_AlmoqadaraCost.Tag = "AlmoqadaraCost"
        Me.TreeID_AlmoqadaraCost.Visible = False
        '
        'TreeName_AlmoqadaraCost
        '
        Me.TreeName_AlmoqadaraCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlmoqadaraCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_AlmoqadaraCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlmoqadaraCost.Name = "TreeName_AlmoqadaraCost"
        Me.TreeName_AlmoqadaraCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlmoqadaraCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlmoqadaraCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlmoqadaraCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AlmoqadaraCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlmoqadaraCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlmoqadaraCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_AlmoqadaraCost.TabIndex = 29
        Me.TreeName_AlmoqadaraCost.TabStop = False
        Me.TreeName_AlmoqadaraCost.Tag = "AlmoqadaraCost"
        '
        'EntajCostQema
        '
        Me.EntajCostQema.EnterMoveNextControl = True
        Me.EntajCostQema.Location = New System.Drawing.Point(7, 76)
        Me.EntajCostQema.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.EntajCostQema.Name = "EntajCostQema"
        Me.EntajCostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.EntajCostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EntajCostQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EntajCostQema.Size = New System.Drawing.Size(103, 22)
        Me.EntajCostQema.TabIndex = 197
        Me.EntajCostQema.Tag = ""
        '
        'AsasAltahmel
        '
        Me.AsasAltahmel.EditValue = "عدد الوحدات المنتجة"
        Me.AsasAltahmel.EnterMoveNextControl = True
        Me.AsasAltahmel.Location = New System.Drawing.Point(7, 49)
        Me.AsasAltahmel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AsasAltahmel.Name = "AsasAltahmel"
        Me.AsasAltahmel.Properties.Appearance.Options.UseFont = True
        Me.AsasAltahmel.Properties.Appearance.Options.UseTextOptions = True
        Me.AsasAltahmel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AsasAltahmel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AsasAltahmel.Properties.Items.AddRange(New Object() {"عدد الوحدات المنتجة", "تكلفة المواد الأولية المباشرة", "تكلفة العمل المباشر", "عدد ساعات العمل المباشرة", "عدد ساعات تشغيل الآلات"})
        Me.AsasAltahmel.Properties.MaxLength = 14
        Me.AsasAltahmel.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AsasAltahmel.Size = New System.Drawing.Size(186, 22)
        Me.AsasAltahmel.TabIndex = 196
        Me.AsasAltahmel.Tag = "index"
        '
        'LabelControl16
        '
        Me.LabelControl16.Appearance.Options.UseFont = True
        Me.LabelControl16.Location = New System.Drawing.Point(197, 54)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(81, 13)
        Me.LabelControl16.TabIndex = 195
        Me.LabelControl16.Text = "أسـاس التحميــــل :"
        '
        'GroupControl28
        '
        Me.GroupControl28.Controls.Add(Me.TreeID_AlmohamalaCost)
        Me.GroupControl28.Controls.Add(Me.TreeName_AlmohamalaCost)
        Me.GroupControl28.Location = New System.Drawing.Point(474, 281)
        Me.GroupControl28.Name = "GroupControl28"
        Me.GroupControl28.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl28.TabIndex = 0
        Me.GroupControl28.Text = "حساب مراقبة تكلفة الصنع الإضافية المحملة"
        '
        'TreeID_AlmohamalaCost
        '
        Me.TreeID_AlmohamalaCost.EnterMoveNextControl = True
        Me.TreeID_AlmohamalaCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_AlmohamalaCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlmohamalaCost.Name = "TreeID_AlmohamalaCost"
        Me.TreeID_AlmohamalaCost.Properties.ReadOnly = True
        Me.TreeID_AlmohamalaCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlmohamalaCost.TabIndex = 30
        Me.TreeID_AlmohamalaCost.TabStop = False
        Me.TreeID_AlmohamalaCost.Tag = "AlmohamalaCost"
        Me.TreeID_AlmohamalaCost.Visible = False
        '
        'TreeName_AlmohamalaCost
        '
        Me.TreeName_AlmohamalaCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlmohamalaCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_AlmohamalaCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlmohamalaCost.Name = "TreeName_AlmohamalaCost"
        Me.TreeName_AlmohamalaCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlmohamalaCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlmohamalaCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlmohamalaCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AlmohamalaCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlmohamalaCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlmohamalaCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_AlmohamalaCost.TabIndex = 29
        Me.TreeName_AlmohamalaCost.TabStop = False
        Me.TreeName_AlmohamalaCost.Tag = "AlmohamalaCost"
        '
        'GroupControl27
        '
        Me.GroupControl27.Controls.Add(Me.TreeID_AlfealyaCost)
        Me.GroupControl27.Controls.Add(Me.TreeName_AlfealyaCost)
        Me.GroupControl27.Location = New System.Drawing.Point(474, 228)
        Me.GroupControl27.Name = "GroupControl27"
        Me.GroupControl27.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl27.TabIndex = 0
        Me.GroupControl27.Text = "حساب مراقبة تكلفة الصنع الإضافية الفعلية"
        '
        'TreeID_AlfealyaCost
        '
        Me.TreeID_AlfealyaCost.EnterMoveNextControl = True
        Me.TreeID_AlfealyaCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_AlfealyaCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlfealyaCost.Name = "TreeID_AlfealyaCost"
        Me.TreeID_AlfealyaCost.Properties.ReadOnly = True
        Me.TreeID_AlfealyaCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlfealyaCost.TabIndex = 30
        Me.TreeID_AlfealyaCost.TabStop = False
        Me.TreeID_AlfealyaCost.Tag = "AlfealyaCost"
        Me.TreeID_AlfealyaCost.Visible = False
        '
        'TreeName_AlfealyaCost
        '
        Me.TreeName_AlfealyaCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlfealyaCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_AlfealyaCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlfealyaCost.Name = "TreeName_AlfealyaCost"
        Me.TreeName_AlfealyaCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlfealyaCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlfealyaCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlfealyaCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AlfealyaCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlfealyaCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlfealyaCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_AlfealyaCost.TabIndex = 29
        Me.TreeName_AlfealyaCost.TabStop = False
        Me.TreeName_AlfealyaCost.Tag = "AlfealyaCost"
        '
        'GroupControl22
        '
        Me.GroupControl22.Controls.Add(Me.TreeID_AlamalCost)
        Me.GroupControl22.Controls.Add(Me.TreeName_AlamalCost)
        Me.GroupControl22.Location = New System.Drawing.Point(474, 175)
        Me.GroupControl22.Name = "GroupControl22"
        Me.GroupControl22.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl22.TabIndex = 0
        Me.GroupControl22.Text = "حساب مراقبة تكلفة العمل"
        '
        'TreeID_AlamalCost
        '
        Me.TreeID_AlamalCost.EnterMoveNextControl = True
        Me.TreeID_AlamalCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_AlamalCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AlamalCost.Name = "TreeID_AlamalCost"
        Me.TreeID_AlamalCost.Properties.ReadOnly = True
        Me.TreeID_AlamalCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AlamalCost.TabIndex = 30
        Me.TreeID_AlamalCost.TabStop = False
        Me.TreeID_AlamalCost.Tag = "AlamalCost"
        Me.TreeID_AlamalCost.Visible = False
        '
        'TreeName_AlamalCost
        '
        Me.TreeName_AlamalCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AlamalCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_AlamalCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AlamalCost.Name = "TreeName_AlamalCost"
        Me.TreeName_AlamalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AlamalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AlamalCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AlamalCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AlamalCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AlamalCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AlamalCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_AlamalCost.TabIndex = 29
        Me.TreeName_AlamalCost.TabStop = False
        Me.TreeName_AlamalCost.Tag = "AlamalCost"
        '
        'GroupControl21
        '
        Me.GroupControl21.Controls.Add(Me.TreeID_AltamCost)
        Me.GroupControl21.Controls.Add(Me.TreeName_AltamCost)
        Me.GroupControl21.Location = New System.Drawing.Point(474, 69)
        Me.GroupControl21.Name = "GroupControl21"
        Me.GroupControl21.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl21.TabIndex = 0
        Me.GroupControl21.Text = "حساب مراقبة تكلفة الإنتاج التام"
        '
        'TreeID_AltamCost
        '
        Me.TreeID_AltamCost.EnterMoveNextControl = True
        Me.TreeID_AltamCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_AltamCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_AltamCost.Name = "TreeID_AltamCost"
        Me.TreeID_AltamCost.Properties.ReadOnly = True
        Me.TreeID_AltamCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_AltamCost.TabIndex = 30
        Me.TreeID_AltamCost.TabStop = False
        Me.TreeID_AltamCost.Tag = "AltamCost"
        Me.TreeID_AltamCost.Visible = False
        '
        'TreeName_AltamCost
        '
        Me.TreeName_AltamCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_AltamCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_AltamCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_AltamCost.Name = "TreeName_AltamCost"
        Me.TreeName_AltamCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_AltamCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_AltamCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_AltamCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.OK)})
        Me.TreeName_AltamCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_AltamCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_AltamCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_AltamCost.TabIndex = 29
    End Sub
End Class
