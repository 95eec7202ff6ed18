Partial Class FrmTreeStatic

    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeStatic))
        '
        'TreeName_AltamCost
        '
        Me.TreeName_AltamCost.TabStop = False
        Me.TreeName_AltamCost.Tag = "AltamCost"
        '
        'GroupControl19
        '
        Me.GroupControl19.Controls.Add(Me.TreeID_TahtAltashgelCost)
        Me.GroupControl19.Controls.Add(Me.TreeName_TahtAltashgelCost)
        Me.GroupControl19.Location = New System.Drawing.Point(474, 122)
        Me.GroupControl19.Name = "GroupControl19"
        Me.GroupControl19.Size = New System.Drawing.Size(283, 47)
        Me.GroupControl19.TabIndex = 0
        Me.GroupControl19.Text = "حساب مراقبة تكلفة الإنتاج تحت التشغيل"
        '
        'TreeID_TahtAltashgelCost
        '
        Me.TreeID_TahtAltashgelCost.EnterMoveNextControl = True
        Me.TreeID_TahtAltashgelCost.Location = New System.Drawing.Point(235, 22)
        Me.TreeID_TahtAltashgelCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_TahtAltashgelCost.Name = "TreeID_TahtAltashgelCost"
        Me.TreeID_TahtAltashgelCost.Properties.ReadOnly = True
        Me.TreeID_TahtAltashgelCost.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_TahtAltashgelCost.TabIndex = 30
        Me.TreeID_TahtAltashgelCost.TabStop = False
        Me.TreeID_TahtAltashgelCost.Tag = "TahtAltashgelCost"
        Me.TreeID_TahtAltashgelCost.Visible = False
        '
        'TreeName_TahtAltashgelCost
        '
        Me.TreeName_TahtAltashgelCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_TahtAltashgelCost.Location = New System.Drawing.Point(7, 22)
        Me.TreeName_TahtAltashgelCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_TahtAltashgelCost.Name = "TreeName_TahtAltashgelCost"
        Me.TreeName_TahtAltashgelCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_TahtAltashgelCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_TahtAltashgelCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_TahtAltashgelCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_TahtAltashgelCost.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_TahtAltashgelCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_TahtAltashgelCost.Size = New System.Drawing.Size(274, 22)
        Me.TreeName_TahtAltashgelCost.TabIndex = 29
        Me.TreeName_TahtAltashgelCost.TabStop = False
        Me.TreeName_TahtAltashgelCost.Tag = "TahtAltashgelCost"
        '
        'XtraTabPage4
        '
        Me.XtraTabPage4.Controls.Add(Me.GroupControl43)
        Me.XtraTabPage4.Controls.Add(Me.GroupControl42)
        Me.XtraTabPage4.Controls.Add(Me.GroupControl41)
        Me.XtraTabPage4.Controls.Add(Me.GroupControl40)
        Me.XtraTabPage4.Controls.Add(Me.GroupControl39)
        Me.XtraTabPage4.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage4.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage4.Name = "XtraTabPage4"
        Me.XtraTabPage4.PageVisible = False
        Me.XtraTabPage4.Size = New System.Drawing.Size(779, 606)
        Me.XtraTabPage4.Text = "حسابات المستشفيات"
        '
        'TabAccountClass
        '
        Me.TabAccountClass.Controls.Add(Me.ClassGrid)
        Me.TabAccountClass.Controls.Add(Me.ClassStatusLabel)
        Me.TabAccountClass.ImageOptions.SvgImage = CType(resources.GetObject("TabAccountClass.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.TabAccountClass.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabAccountClass.Name = "TabAccountClass"
        Me.TabAccountClass.Padding = New System.Windows.Forms.Padding(4)
        Me.TabAccountClass.Size = New System.Drawing.Size(779, 606)
        Me.TabAccountClass.Text = "تصنيف الحسابات"
        '
        'ClassGrid
        '
        Me.ClassGrid.Name = "ClassGrid"
        Me.ClassGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClassGrid.MainView = Me.ClassView
        Me.ClassGrid.ViewCollection.Add(Me.ClassView)
        Me.ClassGrid.RepositoryItems.Add(Me.ClassPickerEditor)
        '
        'ClassPickerEditor
        '
        Me.ClassPickerEditor.Name = "ClassPickerEditor"
        Me.ClassPickerEditor.AutoHeight = False
        Me.ClassPickerEditor.DropDownRows = 19
        '
        'ClassView
        '
        Me.ClassView.Name = "ClassView"
        Me.ClassView.GridControl = Me.ClassGrid
        Me.ClassView.OptionsView.ShowGroupPanel = False
        Me.ClassView.OptionsView.ShowIndicator = False
        Me.ClassView.OptionsView.ColumnAutoWidth = True
        Me.ClassView.OptionsCustomization.AllowGroup = False
        Me.ClassView.OptionsFind.AlwaysVisible = True
        Me.ClassView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.ClassView.OptionsFind.FindNullPrompt = "ابحث برقم الحساب أو اسمه أو التصنيف..."
        Me.ClassView.OptionsFind.ShowClearButton = True
        Me.ClassView.OptionsFind.ShowFindButton = False
        Me.ClassView.OptionsFind.FindFilterColumns = "TreeNum;TreeName;ClassCaption;SuggestedCaption"
        Me.ClassView.RowHeight = 26
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassTreeID",
            .FieldName = "TreeID",
            .Visible = False
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassTreeNum",
            .FieldName = "TreeNum",
            .Caption = "الرقم",
            .Visible = True,
            .VisibleIndex = 0,
            .Width = 90,
            .MinWidth = 70
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassTreeName",
            .FieldName = "TreeName",
            .Caption = "الحساب",
            .Visible = True,
            .VisibleIndex = 1,
            .Width = 230,
            .MinWidth = 150
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassCode",
            .FieldName = "ClassCode",
            .Caption = "التصنيف",
            .Visible = True,
            .VisibleIndex = 2,
            .Width = 170,
            .MinWidth = 140,
            .ColumnEdit = Me.ClassPickerEditor
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassCaption",
            .FieldName = "ClassCaption",
            .Visible = False
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassSource",
            .FieldName = "SourceText",
            .Caption = "المصدر",
            .Visible = True,
            .VisibleIndex = 3,
            .Width = 150,
            .MinWidth = 110
        })
        Me.ClassView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colClassSuggested",
            .FieldName = "SuggestedCaption",
            .Caption = "الاقتراح الآلي",
            .Visible = True,
            .VisibleIndex = 4,
            .Width = 150,
            .MinWidth = 110
        })
        Me.ClassView.Columns("ClassCode").ToolTip = "اختر التصنيف يدويًا، أو «تلقائي من الدليل» ليتبع الحساب أباه والاقتراح الآلي"
        For Each Col As DevExpress.XtraGrid.Columns.GridColumn In Me.ClassView.Columns
            Col.OptionsColumn.AllowEdit = (Col.FieldName = "ClassCode")
            Col.OptionsColumn.ReadOnly = (Col.FieldName <> "ClassCode")
            Dim HeaderApp = Col.AppearanceHeader
            Dim CellApp = Col.AppearanceCell
            For Each App In {HeaderApp, CellApp}
                App.Options.UseTextOptions = True
                App.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                App.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        '
        'ClassStatusLabel
        '
        Me.ClassStatusLabel.Name = "ClassStatusLabel"
        Me.ClassStatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ClassStatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ClassStatusLabel.Height = 46
        Me.ClassStatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.ClassStatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ClassStatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ClassStatusLabel.Appearance.Options.UseTextOptions = True
        Me.ClassStatusLabel.Text = "التصنيف يحدد الحسابات التي تُلزم بالمشروع في القيود والإيصالات. التصنيف اليدوي لا يغ" &
            "يّره التوزيع الآلي."
        '
        'GroupControl43
        '
        Me.GroupControl43.Controls.Add(Me.TreeID_HospitalDoctorNisba)
        Me.GroupControl43.Controls.Add(Me.TreeName_HospitalDoctorNisba)
        Me.GroupControl43.Location = New System.Drawing.Point(528, 225)
        Me.GroupControl43.Name = "GroupControl43"
        Me.GroupControl43.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl43.TabIndex = 0
        Me.GroupControl43.Text = "حـساب نسب الأطباء"
        '
        'TreeID_HospitalDoctorNisba
        '
        Me.TreeID_HospitalDoctorNisba.EnterMoveNextControl = True
        Me.TreeID_HospitalDoctorNisba.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_HospitalDoctorNisba.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_HospitalDoctorNisba.Name = "TreeID_HospitalDoctorNisba"
        Me.TreeID_HospitalDoctorNisba.Properties.ReadOnly = True
        Me.TreeID_HospitalDoctorNisba.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_HospitalDoctorNisba.TabIndex = 30
        Me.TreeID_HospitalDoctorNisba.TabStop = False
        Me.TreeID_HospitalDoctorNisba.Tag = "HospitalDoctorNisba"
        Me.TreeID_HospitalDoctorNisba.Visible = False
        '
        'TreeName_HospitalDoctorNisba
        '
        Me.TreeName_HospitalDoctorNisba.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_HospitalDoctorNisba.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_HospitalDoctorNisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_HospitalDoctorNisba.Name = "TreeName_HospitalDoctorNisba"
        Me.TreeName_HospitalDoctorNisba.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_HospitalDoctorNisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_HospitalDoctorNisba.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_HospitalDoctorNisba.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_HospitalDoctorNisba.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_HospitalDoctorNisba.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_HospitalDoctorNisba.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_HospitalDoctorNisba.TabIndex = 29
        Me.TreeName_HospitalDoctorNisba.TabStop = False
        Me.TreeName_HospitalDoctorNisba.Tag = "HospitalDoctorNisba"
        '
        'GroupControl42
        '
        Me.GroupControl42.Controls.Add(Me.TreeID_HospitalOutsideEiada)
        Me.GroupControl42.Controls.Add(Me.TreeName_HospitalOutsideEiada)
        Me.GroupControl42.Location = New System.Drawing.Point(526, 172)
        Me.GroupControl42.Name = "GroupControl42"
        Me.GroupControl42.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl42.TabIndex = 0
        Me.GroupControl42.Text = "حـساب العيادات الخارجية"
        '
        'TreeID_HospitalOutsideEiada
        '
        Me.TreeID_HospitalOutsideEiada.EnterMoveNextControl = True
        Me.TreeID_HospitalOutsideEiada.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_HospitalOutsideEiada.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_HospitalOutsideEiada.Name = "TreeID_HospitalOutsideEiada"
        Me.TreeID_HospitalOutsideEiada.Properties.ReadOnly = True
        Me.TreeID_HospitalOutsideEiada.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_HospitalOutsideEiada.TabIndex = 30
        Me.TreeID_HospitalOutsideEiada.TabStop = False
        Me.TreeID_HospitalOutsideEiada.Tag = "HospitalOutsideEiada"
        Me.TreeID_HospitalOutsideEiada.Visible = False
        '
        'TreeName_HospitalOutsideEiada
        '
        Me.TreeName_HospitalOutsideEiada.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_HospitalOutsideEiada.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_HospitalOutsideEiada.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_HospitalOutsideEiada.Name = "TreeName_HospitalOutsideEiada"
        Me.TreeName_HospitalOutsideEiada.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_HospitalOutsideEiada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_HospitalOutsideEiada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_HospitalOutsideEiada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_HospitalOutsideEiada.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_HospitalOutsideEiada.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_HospitalOutsideEiada.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_HospitalOutsideEiada.TabIndex = 29
        Me.TreeName_HospitalOutsideEiada.TabStop = False
        Me.TreeName_HospitalOutsideEiada.Tag = "HospitalOutsideEiada"
        '
        'GroupControl41
        '
        Me.GroupControl41.Controls.Add(Me.TreeID_HospitalEiada)
        Me.GroupControl41.Controls.Add(Me.TreeName_HospitalEiada)
        Me.GroupControl41.Location = New System.Drawing.Point(526, 119)
        Me.GroupControl41.Name = "GroupControl41"
        Me.GroupControl41.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl41.TabIndex = 0
        Me.GroupControl41.Text = "حـساب العيادات"
        '
        'TreeID_HospitalEiada
        '
        Me.TreeID_HospitalEiada.EnterMoveNextControl = True
        Me.TreeID_HospitalEiada.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_HospitalEiada.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_HospitalEiada.Name = "TreeID_HospitalEiada"
        Me.TreeID_HospitalEiada.Properties.ReadOnly = True
        Me.TreeID_HospitalEiada.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_HospitalEiada.TabIndex = 30
        Me.TreeID_HospitalEiada.TabStop = False
        Me.TreeID_HospitalEiada.Tag = "HospitalEiada"
        Me.TreeID_HospitalEiada.Visible = False
        '
        'TreeName_HospitalEiada
        '
        Me.TreeName_HospitalEiada.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_HospitalEiada.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_HospitalEiada.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_HospitalEiada.Name = "TreeName_HospitalEiada"
        Me.TreeName_HospitalEiada.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_HospitalEiada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_HospitalEiada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_HospitalEiada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_HospitalEiada.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_HospitalEiada.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_HospitalEiada.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_HospitalEiada.TabIndex = 29
        Me.TreeName_HospitalEiada.TabStop = False
        Me.TreeName_HospitalEiada.Tag = "HospitalEiada"
        '
        'GroupControl40
        '
        Me.GroupControl40.Controls.Add(Me.TreeID_HospitalDoctor)
        Me.GroupControl40.Controls.Add(Me.TreeName_HospitalDoctor)
        Me.GroupControl40.Location = New System.Drawing.Point(526, 66)
        Me.GroupControl40.Name = "GroupControl40"
        Me.GroupControl40.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl40.TabIndex = 0
        Me.GroupControl40.Text = "حـساب الأطباء"
        '
        'TreeID_HospitalDoctor
        '
        Me.TreeID_HospitalDoctor.EnterMoveNextControl = True
        Me.TreeID_HospitalDoctor.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_HospitalDoctor.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_HospitalDoctor.Name = "TreeID_HospitalDoctor"
        Me.TreeID_HospitalDoctor.Properties.ReadOnly = True
        Me.TreeID_HospitalDoctor.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_HospitalDoctor.TabIndex = 30
        Me.TreeID_HospitalDoctor.TabStop = False
        Me.TreeID_HospitalDoctor.Tag = "HospitalDoctor"
        Me.TreeID_HospitalDoctor.Visible = False
        '
        'TreeName_HospitalDoctor
        '
        Me.TreeName_HospitalDoctor.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_HospitalDoctor.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_HospitalDoctor.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_HospitalDoctor.Name = "TreeName_HospitalDoctor"
        Me.TreeName_HospitalDoctor.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_HospitalDoctor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_HospitalDoctor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_HospitalDoctor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_HospitalDoctor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_HospitalDoctor.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_HospitalDoctor.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_HospitalDoctor.TabIndex = 29
        Me.TreeName_HospitalDoctor.TabStop = False
        Me.TreeName_HospitalDoctor.Tag = "HospitalDoctor"
        '
        'GroupControl39
        '
        Me.GroupControl39.Controls.Add(Me.TreeID_HospitalCompany)
        Me.GroupControl39.Controls.Add(Me.TreeName_HospitalCompany)
        Me.GroupControl39.Location = New System.Drawing.Point(526, 13)
        Me.GroupControl39.Name = "GroupControl39"
        Me.GroupControl39.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl39.TabIndex = 0
        Me.GroupControl39.Text = "حـساب شركات التأمين"
        '
        'TreeID_HospitalCompany
        '
        Me.TreeID_HospitalCompany.EnterMoveNextControl = True
        Me.TreeID_HospitalCompany.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_HospitalCompany.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_HospitalCompany.Name = "TreeID_HospitalCompany"
        Me.TreeID_HospitalCompany.Properties.ReadOnly = True
        Me.TreeID_HospitalCompany.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_HospitalCompany.TabIndex = 30
        Me.TreeID_HospitalCompany.TabStop = False
        Me.TreeID_HospitalCompany.Tag = "HospitalCompany"
        Me.TreeID_HospitalCompany.Visible = False
        '
        'TreeName_HospitalCompany
        '
        Me.TreeName_HospitalCompany.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_HospitalCompany.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_HospitalCompany.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_HospitalCompany.Name = "TreeName_HospitalCompany"
        Me.TreeName_HospitalCompany.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_HospitalCompany.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_HospitalCompany.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_HospitalCompany.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.TreeName_HospitalCompany.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_HospitalCompany.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_HospitalCompany.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_HospitalCompany.TabIndex = 29
        Me.TreeName_HospitalCompany.TabStop = False
        Me.TreeName_HospitalCompany.Tag = "HospitalCompany"
        '
        'FrmTreeStatic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(781, 677)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.TrackedInputControlNames = "TreeName_Customer;TreeName_Supplier;TreeName_Khazena;TreeName_Masrof;TreeName_Empl" &
            "oyee;TreeName_Bank;TreeName_AlKhasmAlMoktasab;TreeName_AlKhasmAlMasmoh;TreeName_" &
            "MardodShra;TreeName_TotalShra;TreeName_MardodPay;TreeName_TotalPay;TreeName_Makh" &
            "zonFirst;TreeName_Alrebah;TreeName_AjezFaied;TreeName_EradKhazena;TreeName_Mando" &
            "b;TreeName_MandobMasrof;TreeName_Makhzon;TreeName_CostSale;TreeName_AjezFaiedSto" &
            "re;TreeName_AlKhasmAlMoktasab1;TreeName_MawadCost;TreeName_TahtAltashgelCost;Tre" &
            "eName_AlmohamalaCost;TreeName_AlfealyaCost;TreeName_AlamalCost;TreeName_AltamCost" &
            ";TreeName_AlmoqadaraCost;TreeName_CardKhazena;TreeName_CurrencyRebah;TreeName_Cu" &
            "rrencyKhasara;TreeName_Moratabat;TreeName_EradCard;TreeName_CardMasrof;TreeName_" &
            "MakhzonLast;TreeName_OtherDaen;TreeName_OtherMaden;TreeName_HospitalCompany;TreeN" &
            "ame_HospitalDoctor;TreeName_HospitalEiada;TreeName_HospitalOutsideEiada;TreeName_" &
            "HospitalDoctorNisba"
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmTreeStatic"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الحسابات"
        Me.Text = "إعدادات دليـل الحسابات"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.TreeID_Customer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Customer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClassPickerEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClassView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClassGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAccountClass.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.TreeID_Supplier.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Supplier.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.TreeID_Employee.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Employee.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.TreeID_Masrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Masrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl5.ResumeLayout(False)
        CType(Me.TreeID_Khazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Khazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl6.ResumeLayout(False)
        CType(Me.TreeID_Bank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Bank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl7.ResumeLayout(False)
        CType(Me.TreeID_TotalPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_TotalPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl8.ResumeLayout(False)
        CType(Me.TreeID_MardodPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MardodPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl9.ResumeLayout(False)
        CType(Me.TreeID_TotalShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_TotalShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl10.ResumeLayout(False)
        CType(Me.TreeID_MardodShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MardodShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl11.ResumeLayout(False)
        CType(Me.TreeID_AlKhasmAlMasmoh.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlKhasmAlMasmoh.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl12.ResumeLayout(False)
        CType(Me.TreeID_AlKhasmAlMoktasab.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlKhasmAlMoktasab.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl13.ResumeLayout(False)
        CType(Me.TreeID_MakhzonFirst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MakhzonFirst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl14, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl14.ResumeLayout(False)
        CType(Me.TreeID_Alrebah.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Alrebah.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl15.ResumeLayout(False)
        CType(Me.TreeID_AjezFaied.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AjezFaied.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl16, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl16.ResumeLayout(False)
        CType(Me.TreeID_EradKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_EradKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl17, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl17.ResumeLayout(False)
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl18, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl18.ResumeLayout(False)
        CType(Me.TreeID_MandobMasrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MandobMasrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        CType(Me.GroupControl38, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl38.ResumeLayout(False)
        CType(Me.TreeID_OtherDaen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_OtherDaen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl32, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl32.ResumeLayout(False)
        CType(Me.TreeID_CurrencyRebah.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_CurrencyRebah.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl33, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl33.ResumeLayout(False)
        CType(Me.TreeID_Moratabat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Moratabat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl31, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl31.ResumeLayout(False)
        CType(Me.TreeID_CurrencyKhasara.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_CurrencyKhasara.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl35, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl35.ResumeLayout(False)
        CType(Me.TreeID_CardMasrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_CardMasrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl30, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl30.ResumeLayout(False)
        CType(Me.TreeID_CardKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_CardKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl34, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl34.ResumeLayout(False)
        CType(Me.TreeID_EradCard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_EradCard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl37, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl37.ResumeLayout(False)
        CType(Me.TreeID_OtherMaden.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_OtherMaden.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl36, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl36.ResumeLayout(False)
        CType(Me.TreeID_MakhzonLast.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MakhzonLast.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.GroupControl26, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl26.ResumeLayout(False)
        CType(Me.TreeID_AlKhasmAlMoktasab1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlKhasmAlMoktasab1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl25, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl25.ResumeLayout(False)
        CType(Me.TreeID_AjezFaiedStore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AjezFaiedStore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl24, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl24.ResumeLayout(False)
        CType(Me.TreeID_CostSale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_CostSale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl23, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl23.ResumeLayout(False)
        CType(Me.TreeID_Makhzon.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Makhzon.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage3.ResumeLayout(False)
        CType(Me.GroupControl20, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl20.ResumeLayout(False)
        CType(Me.TreeID_MawadCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_MawadCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl29, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl29.ResumeLayout(False)
        Me.GroupControl29.PerformLayout()
        CType(Me.WahadatAsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_AlmoqadaraCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlmoqadaraCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EntajCostQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl28, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl28.ResumeLayout(False)
        CType(Me.TreeID_AlmohamalaCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlmohamalaCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl27, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl27.ResumeLayout(False)
        CType(Me.TreeID_AlfealyaCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlfealyaCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl22, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl22.ResumeLayout(False)
        CType(Me.TreeID_AlamalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AlamalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl21.ResumeLayout(False)
        CType(Me.TreeID_AltamCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_AltamCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl19, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl19.ResumeLayout(False)
        CType(Me.TreeID_TahtAltashgelCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_TahtAltashgelCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage4.ResumeLayout(False)
        CType(Me.GroupControl43, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl43.ResumeLayout(False)
        CType(Me.TreeID_HospitalDoctorNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_HospitalDoctorNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl42, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl42.ResumeLayout(False)
        CType(Me.TreeID_HospitalOutsideEiada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_HospitalOutsideEiada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl41, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl41.ResumeLayout(False)
        CType(Me.TreeID_HospitalEiada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_HospitalEiada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl40, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl40.ResumeLayout(False)
        CType(Me.TreeID_HospitalDoctor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_HospitalDoctor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl39, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl39.ResumeLayout(False)
        CType(Me.TreeID_HospitalCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_HospitalCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
