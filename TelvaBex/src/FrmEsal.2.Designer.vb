Partial Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEsal))
        Me.BtnReportDesigner.ImageOptions.Image = CType(resources.GetObject("BtnReportDesigner.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnReportDesigner.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnReportDesigner.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnReportDesigner.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.BtnReportDesigner.Name = "BtnReportDesigner"
        Me.BtnReportDesigner.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportDesigner.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnReportDesigner.TabIndex = 113
        Me.BtnReportDesigner.TabStop = False
        Me.BtnReportDesigner.ToolTip = "تصميم قالب الإيصال"
        Me.LabelControl10.Appearance.Options.UseTextOptions = True
        Me.LabelControl10.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl10.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl10.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl10.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.TabIndex = 104
        Me.LabelControl10.Text = "رقم المستند :"
        ' 
        ' DocumentNo
        ' 
        Me.DocumentNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentNo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DocumentNo.Name = "DocumentNo"
        Me.DocumentNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DocumentNo.TabIndex = 103
        Me.DocumentNo.TabStop = False
        ' 
        ' SaveTime
        ' 
        Me.SaveTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Properties.Appearance.Options.UseTextOptions = True
        Me.SaveTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaveTime.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaveTime.Properties.ReadOnly = True
        Me.SaveTime.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SaveTime.TabIndex = 102
        Me.SaveTime.TabStop = False
        Me.SaveTime.Tag = "SkipDirtyEvent"
        ' 
        ' BtnPrev
        ' 
        Me.BtnPrev.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.BtnPrev.Appearance.Options.UseFont = True
        Me.BtnPrev.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnPrev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrev.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrev.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPrev.Location = New System.Drawing.Point(125, 2)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnPrev.Size = New System.Drawing.Size(24, 22)
        Me.BtnPrev.TabIndex = 100
        Me.BtnPrev.TabStop = False
        Me.BtnPrev.ToolTip = "السابق (F5)"
        ' 
        ' BtnNext
        ' 
        Me.BtnNext.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnNext.Location = New System.Drawing.Point(1, 2)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnNext.Size = New System.Drawing.Size(24, 22)
        Me.BtnNext.TabIndex = 101
        Me.BtnNext.TabStop = False
        Me.BtnNext.ToolTip = "التالي (F4)"
        ' 
        ' QaidID
        ' 
        Me.QaidID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidID.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.TabIndex = 4
        Me.QaidID.TabStop = False
        Me.QaidID.Tag = "SkipDirtyEvent"
        Me.QaidID.ToolTip = "رقم العملية"
        ' 
        ' LabelControl13
        ' 
        Me.LabelControl13.Appearance.Options.UseTextOptions = True
        Me.LabelControl13.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl13.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl13.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl13.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.TabIndex = 3
        Me.LabelControl13.Text = "رقم القيد :"
        ' 
        ' BtnSearchEsal
        ' 
        Me.BtnSearchEsal.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.BtnSearchEsal.Appearance.Options.UseFont = True
        Me.BtnSearchEsal.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnSearchEsal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSearchEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearchEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearchEsal.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSearchEsal.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.BtnSearchEsal.Name = "BtnSearchEsal"
        Me.BtnSearchEsal.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchEsal.TabIndex = 2
        Me.BtnSearchEsal.TabStop = False
        Me.BtnSearchEsal.ToolTip = "البحث عـن إيصـالات"
        ' 
        ' DocumentDate
        ' 
        Me.DocumentDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentDate.EditValue = Nothing
        Me.DocumentDate.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.TabIndex = 6
        Me.DocumentDate.TabStop = False
        ' 
        ' LabelControl7
        ' 
        Me.LabelControl7.Appearance.Options.UseTextOptions = True
        Me.LabelControl7.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl7.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl7.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl7.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.TabIndex = 5
        Me.LabelControl7.Text = "التاريخ :"
        ' 
        ' EsalID
        ' 
        Me.EsalID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EsalID.Name = "EsalID"
        Me.EsalID.Properties.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Me.EsalID.Properties.Appearance.Options.UseFont = True
        Me.EsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalID.Properties.ReadOnly = True
        Me.EsalID.TabIndex = 1
        Me.EsalID.TabStop = False
        Me.EsalID.Tag = "SkipDirtyEvent"
        Me.EsalID.ToolTip = "رقم العملية"
        ' 
        ' LabelControl1
        ' 
        Me.LabelControl1.Appearance.Options.UseTextOptions = True
        Me.LabelControl1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم الإيصال :"
        ' 
        ' GroupHospital
        ' 
        Me.GroupHospital.Controls.Add(Me.LabelControlEnterNo)
        Me.GroupHospital.Controls.Add(Me.EnterNo)
        Me.GroupHospital.Location = New System.Drawing.Point(11, 89)
        Me.GroupHospital.Name = "GroupHospital"
        Me.GroupHospital.Size = New System.Drawing.Size(258, 48)
        Me.GroupHospital.TabIndex = 116
        Me.GroupHospital.Text = "بيانات المستشفى"
        Me.GroupHospital.Visible = False
        ' 
        ' LabelControlEnterNo
        ' 
        Me.LabelControlEnterNo.Location = New System.Drawing.Point(195, 28)
        Me.LabelControlEnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControlEnterNo.Name = "LabelControlEnterNo"
        Me.LabelControlEnterNo.Size = New System.Drawing.Size(57, 13)
        Me.LabelControlEnterNo.TabIndex = 1
        Me.LabelControlEnterNo.Text = "رقم الدخول :"
        ' 
        ' EnterNo
        ' 
        Me.EnterNo.Location = New System.Drawing.Point(5, 23)
        Me.EnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EnterNo.Name = "EnterNo"
        Me.EnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EnterNo.Properties.Buttons.Clear()
        Me.EnterNo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search))
        Me.EnterNo.Properties.Buttons(0).ToolTip = "اختيار مريض مقيم من قائمة ملفات الدخول المفتوحة"
        Me.EnterNo.Properties.NullValuePrompt = "رقم الدخول، أو اضغط البحث لاختيار المريض"
        Me.EnterNo.Properties.NullValuePromptShowForEmptyValue = True
        Me.EnterNo.Size = New System.Drawing.Size(187, 22)
        Me.EnterNo.TabIndex = 0
        Me.EnterNo.Tag = "CLEAR"
        ' 
        ' LblTitel
        ' 
        Me.LblTitel.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.Location = New System.Drawing.Point(0, 0)
        Me.LblTitel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.LblTitel.Name = "LblTitel"
        Me.ReceiptPostingAction.Name = "ReceiptPostingAction"
        Me.ReceiptPostingAction.Appearance.Font = New Font("Segoe UI Semibold", 10F, FontStyle.Bold)
        Me.ReceiptPostingAction.Appearance.Options.UseFont = True
        Me.ReceiptPostingAction.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReceiptPostingAction.Dock = System.Windows.Forms.DockStyle.Right
        Me.ReceiptPostingAction.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.ReceiptPostingAction.ImageOptions.ImageToTextIndent = 4
        SilaDocumentActionVisuals.ApplyIcon(Me.ReceiptPostingAction, True, 32)
        Me.ReceiptPostingAction.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.ReceiptPostingAction.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.ReceiptPostingAction.Size = New System.Drawing.Size(145, 41)
        Me.ReceiptPostingAction.TabIndex = 29
        Me.ReceiptPostingAction.TabStop = False
        Me.ReceiptPostingAction.Text = "اعتماد المستند"
        Me.ReceiptPostingAction.ToolTip = "ترحيل المستند وحفظ قيده"
        Me.ReceiptPostingAction.Visible = False
        ' LblTitel
        Me.LblTitel.Size = New System.Drawing.Size(671, 23)
        Me.LblTitel.TabIndex = 96
        ' PanelControl1
        Me.PanelControl1.Controls.Add(Me.DonDocumentLable)
        Me.PanelControl1.Controls.Add(Me.DeletedDocumentLable)
        Me.PanelControl1.Controls.Add(Me.BtnWaithigEsalMesg)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnExportSila)
        Me.PanelControl1.Controls.Add(Me.BtnPasteExcel)
        Me.PanelControl1.Controls.Add(Me.BtnCopyEsal)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Controls.Add(Me.ReceiptPostingAction)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 532)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(671, 45)
        Me.PanelControl1.TabIndex = 97
        ' 
        ' DonDocumentLable
        ' 
        Me.DonDocumentLable.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        Me.DonDocumentLable.Appearance.ForeColor = Color.Red
        Me.DonDocumentLable.Appearance.Options.UseFont = True
        Me.DonDocumentLable.Appearance.Options.UseForeColor = True
        Me.DonDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DonDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DonDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DonDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DonDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DonDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DonDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DonDocumentLable.Location = New System.Drawing.Point(-91, 2)
        Me.DonDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DonDocumentLable.Name = "DonDocumentLable"
        Me.DonDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DonDocumentLable.Size = New System.Drawing.Size(145, 41)
        Me.DonDocumentLable.TabIndex = 39
        Me.DonDocumentLable.TabStop = False
        Me.DonDocumentLable.Tag = ""
        Me.DonDocumentLable.Text = "مستند مقفـل !!"
        Me.DonDocumentLable.ToolTip = "مستند مقفـل !!"
        Me.DonDocumentLable.Visible = False
        ' 
        ' DeletedDocumentLable
        ' 
        Me.DeletedDocumentLable.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        Me.DeletedDocumentLable.Appearance.ForeColor = Color.Red
        Me.DeletedDocumentLable.Appearance.Options.UseFont = True
        Me.DeletedDocumentLable.Appearance.Options.UseForeColor = True
        Me.DeletedDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DeletedDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DeletedDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DeletedDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DeletedDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DeletedDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DeletedDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DeletedDocumentLable.Location = New System.Drawing.Point(54, 2)
        Me.DeletedDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DeletedDocumentLable.Size = New System.Drawing.Size(162, 41)
        Me.DeletedDocumentLable.TabIndex = 37
        Me.DeletedDocumentLable.TabStop = False
        Me.DeletedDocumentLable.Tag = ""
        Me.DeletedDocumentLable.Text = "مستند محذوف !!"
        Me.DeletedDocumentLable.ToolTip = "مستند محذوف !!"
        Me.DeletedDocumentLable.Visible = False
        ' 
        ' BtnWaithigEsalMesg
        ' 
        Me.BtnWaithigEsalMesg.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        Me.BtnWaithigEsalMesg.Appearance.ForeColor = Color.Red
        Me.BtnWaithigEsalMesg.Appearance.Options.UseFont = True
        Me.BtnWaithigEsalMesg.Appearance.Options.UseForeColor = True
        Me.BtnWaithigEsalMesg.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnWaithigEsalMesg.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnWaithigEsalMesg.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnWaithigEsalMesg.ImageOptions.ImageToTextIndent = 5
        Me.BtnWaithigEsalMesg.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnWaithigEsalMesg.ImageOptions.SvgImage = CType(resources.GetObject("BtnWaithigEsalMesg.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnWaithigEsalMesg.Location = New System.Drawing.Point(216, 2)
        Me.BtnWaithigEsalMesg.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnWaithigEsalMesg.Name = "BtnWaithigEsalMesg"
        Me.BtnWaithigEsalMesg.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnWaithigEsalMesg.Size = New System.Drawing.Size(147, 41)
        Me.BtnWaithigEsalMesg.TabIndex = 40
        Me.BtnWaithigEsalMesg.TabStop = False
        Me.BtnWaithigEsalMesg.Tag = ""
        Me.BtnWaithigEsalMesg.Text = "إيصال مـعـلـق !!"
        Me.BtnWaithigEsalMesg.ToolTip = "إيصال مـعـلـق غير داخلة في الحساب"
        Me.BtnWaithigEsalMesg.Visible = False
        ' 
        ' GroupInVisibleField
        ' 
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentWait)
        Me.GroupInVisibleField.Controls.Add(Me.FatoraMasrofID)
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Controls.Add(Me.QaidNote)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentType)
        Me.GroupInVisibleField.Controls.Add(Me.CustomerMaxMelsavel)
        Me.GroupInVisibleField.Controls.Add(Me.ItemID)
        Me.GroupInVisibleField.Controls.Add(Me.FatoraType)
        Me.GroupInVisibleField.Controls.Add(Me.FatoraID)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentID)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(15, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        ' 
        ' ShiftID
        ' 
        Me.ShiftID.Location = New System.Drawing.Point(288, 6)
        Me.ShiftID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(35, 13)
        Me.ShiftID.TabIndex = 13
        Me.ShiftID.Text = "ShiftID"
        ' 
        ' DocumentWait
        ' 
        Me.DocumentWait.Location = New System.Drawing.Point(341, 6)
        Me.DocumentWait.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentWait.Name = "DocumentWait"
        Me.DocumentWait.Size = New System.Drawing.Size(77, 13)
        Me.DocumentWait.TabIndex = 29
        Me.DocumentWait.Text = "DocumentWait"
        ' 
        ' FatoraMasrofID
        ' 
        Me.FatoraMasrofID.Location = New System.Drawing.Point(261, 7)
        Me.FatoraMasrofID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraMasrofID.Name = "FatoraMasrofID"
        Me.FatoraMasrofID.Size = New System.Drawing.Size(80, 13)
        Me.FatoraMasrofID.TabIndex = 29
        Me.FatoraMasrofID.Text = "FatoraMasrofID"
        ' 
        ' MobileNo
        ' 
        Me.MobileNo.AutoSize = True
        Me.MobileNo.Location = New System.Drawing.Point(152, 24)
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.Size = New System.Drawing.Size(58, 13)
        Me.MobileNo.TabIndex = 28
        Me.MobileNo.Tag = ""
        Me.MobileNo.Text = "MobileNo"
        ' 
        ' QaidNote
        ' 
        Me.QaidNote.Location = New System.Drawing.Point(99, 24)
        Me.QaidNote.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidNote.Name = "QaidNote"
        Me.QaidNote.Size = New System.Drawing.Size(49, 13)
        Me.QaidNote.TabIndex = 10
        Me.QaidNote.Text = "QaidNote"
        ' 
        ' DocumentType
        ' 
        Me.DocumentType.Location = New System.Drawing.Point(16, 24)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(75, 13)
        Me.DocumentType.TabIndex = 9
        Me.DocumentType.Text = "DocumentType"
        ' 
        ' CustomerMaxMelsavel
        ' 
        Me.CustomerMaxMelsavel.Location = New System.Drawing.Point(320, 24)
        Me.CustomerMaxMelsavel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CustomerMaxMelsavel.Name = "CustomerMaxMelsavel"
        Me.CustomerMaxMelsavel.Size = New System.Drawing.Size(101, 13)
        Me.CustomerMaxMelsavel.TabIndex = 8
        Me.CustomerMaxMelsavel.Text = "CustomerMaxMelsavel"
        ' 
        ' ItemID
        ' 
        Me.ItemID.Location = New System.Drawing.Point(279, 24)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Size = New System.Drawing.Size(33, 13)
        Me.ItemID.TabIndex = 8
        Me.ItemID.Text = "ItemID"
        ' 
        ' FatoraType
        ' 
        Me.FatoraType.Location = New System.Drawing.Point(216, 24)
        Me.FatoraType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Size = New System.Drawing.Size(55, 13)
        Me.FatoraType.TabIndex = 8
        Me.FatoraType.Text = "FatoraType"
        ' 
        ' FatoraID
        ' 
        Me.FatoraID.Location = New System.Drawing.Point(208, 7)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Size = New System.Drawing.Size(44, 13)
        Me.FatoraID.TabIndex = 8
        Me.FatoraID.Text = "FatoraID"
        ' 
        ' DocumentID
        ' 
        Me.DocumentID.Location = New System.Drawing.Point(141, 7)
        Me.DocumentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentID.Name = "DocumentID"
        Me.DocumentID.Size = New System.Drawing.Size(64, 13)
        Me.DocumentID.TabIndex = 8
        Me.DocumentID.Text = "DocumentID"
        ' 
        ' Del
        ' 
        Me.Del.Location = New System.Drawing.Point(16, 6)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        ' 
        ' SaveUser
        ' 
        Me.SaveUser.Location = New System.Drawing.Point(36, 6)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        ' 
        ' SaveDate
        ' 
        Me.SaveDate.Location = New System.Drawing.Point(87, 6)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        ' 
        ' BtnCopyEsal
        ' 
        Me.BtnCopyEsal.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCopyEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCopyEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnCopyEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCopyEsal.Location = New System.Drawing.Point(363, 2)
        Me.BtnCopyEsal.Name = "BtnCopyEsal"
        Me.BtnCopyEsal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyEsal.Size = New System.Drawing.Size(51, 41)
        Me.BtnCopyEsal.TabIndex = 90
        Me.BtnCopyEsal.TabStop = False
        Me.BtnCopyEsal.ToolTip = "إيصال مماثل"
        ' 
        ' BtnExportSila
        ' 
        Me.BtnExportSila.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnExportSila.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnExportSila.ImageOptions.SvgImage = CType(resources.GetObject("BtnExportSila.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnExportSila.Name = "BtnExportSila"
        Me.BtnExportSila.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExportSila.Size = New System.Drawing.Size(51, 41)
        Me.BtnExportSila.TabStop = False
        Me.BtnExportSila.ToolTip = "تصدير إلى سيلا: ملف إكسل بهذا الإيصال يُستورد في منظومة سيلا أخرى"
        Me.BtnExportSila.Visible = False
        ' 
        ' BtnPasteExcel
        ' 
        Me.BtnPasteExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPasteExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPasteExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnPasteExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPasteExcel.Location = New System.Drawing.Point(312, 2)
        Me.BtnPasteExcel.Name = "BtnPasteExcel"
        Me.BtnPasteExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPasteExcel.Size = New System.Drawing.Size(51, 41)
        Me.BtnPasteExcel.TabIndex = 91
        Me.BtnPasteExcel.TabStop = False
        Me.BtnPasteExcel.ToolTip = "إكسل: استيراد البيانات أو تصدير المستند المحفوظ"
        Me.BtnPasteExcel.Visible = False
        ' 
        ' BtnArsheef
        ' 
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(414, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 38
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        ' 
        ' BtnPrint
        ' 
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(465, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة. F12 يعتمد المستند الجديد أو المعلّق ثم يطبعه"
        ' 
        ' BtnNew
        ' 
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(516, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1 أو Ctrl+N)"
        ' 
        ' BtnDelete
        ' 
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(567, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        ' 
        ' BtnSave
        ' 
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(618, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10 أو Ctrl+S)"
        ' 
        ' GroupQema
        ' 
        Me.GroupQema.Controls.Add(Me.GroupHospital)
        Me.GroupQema.Controls.Add(Me.XtraTabControl1)
        Me.GroupQema.Controls.Add(Me.ChHideTreeMelsavel)
        Me.GroupQema.Controls.Add(Me.LabelControl9)
        Me.GroupQema.Controls.Add(Me.GridControl1)
        Me.GroupQema.Controls.Add(Me.GroupDefultCurrQema)
        Me.GroupQema.Controls.Add(Me.LabelControl4)
        Me.GroupQema.Controls.Add(Me.CurrSarf)
        Me.GroupQema.Controls.Add(Me.CurrID)
        Me.GroupQema.Controls.Add(Me.CurrName)
        Me.GroupQema.Controls.Add(Me.AlqemaText)
        Me.GroupQema.Controls.Add(Me.LabelControl6)
        Me.GroupQema.Controls.Add(Me.CurrEsalAlkhasm)
        Me.GroupQema.Controls.Add(Me.CurrEsalAlQema)
        Me.GroupQema.Location = New System.Drawing.Point(2, 191)
        Me.GroupQema.Name = "GroupQema"
        Me.GroupQema.Size = New System.Drawing.Size(668, 242)
        Me.GroupQema.TabIndex = 0
        Me.GroupQema.Text = "بيانات القيمة"
        ' 
        ' XtraTabControl1
        ' 
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XtraTabControl1.Location = New System.Drawing.Point(2, 136)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPageNote
        Me.XtraTabControl1.Size = New System.Drawing.Size(664, 104)
        Me.XtraTabControl1.TabIndex = 8
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageNote, Me.XtraTabPageWelvezo, Me.XtraTabPageFatora})
        Me.XtraTabControl1.TabStop = False
        ' 
        ' XtraTabPageNote
        ' 
        Me.XtraTabPageNote.Controls.Add(Me.EsalNote)
        Me.XtraTabPageNote.Controls.Add(Me.LabelControl8)
        ' 
        ' XtraTabPageNote.ImageOptions.SvgImage
        ' 
        Me.XtraTabPageNote.ImageOptions.SvgImage = LoadSvg(resources, "TabReceiptNoteSvg")
        Me.XtraTabPageNote.ImageOptions.SvgImageSize = New Size(18, 18)
        Me.XtraTabPageNote.Name = "XtraTabPageNote"
        Me.XtraTabPageNote.Size = New System.Drawing.Size(662, 80)
        Me.XtraTabPageNote.Text = "بيان الإيصال"
        ' 
        ' LabelReminderDate
        ' 
        Me.LabelReminderDate.Appearance.Options.UseTextOptions = True
        Me.LabelReminderDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelReminderDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelReminderDate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelReminderDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelReminderDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelReminderDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelReminderDate.Name = "LabelReminderDate"
        Me.LabelReminderDate.TabIndex = 31
        Me.LabelReminderDate.Text = "تاريخ التذكير :"
        ' 
        ' ReminderDate
        ' 
        Me.ReminderDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReminderDate.EditValue = Nothing
        Me.ReminderDate.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ReminderDate.Name = "ReminderDate"
        Me.ReminderDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.TabIndex = 32
        Me.ReminderDate.TabStop = False
        Me.ReminderDate.Tag = "تاريخ التذكير"
        ' 
        ' ReminderTime
        ' 
        Me.ReminderTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReminderTime.EditValue = Nothing
        Me.ReminderTime.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ReminderTime.Name = "ReminderTime"
        Me.ReminderTime.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.ReminderTime.Properties.Appearance.Options.UseTextOptions = True
        Me.ReminderTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReminderTime.Properties.Mask.EditMask = "HH:mm"
        Me.ReminderTime.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReminderTime.Properties.NullText = "الوقت"
        Me.ReminderTime.TabIndex = 35
        Me.ReminderTime.TabStop = False
        Me.ReminderTime.Tag = "وقت التذكير"
        Me.ReminderTime.ToolTip = "وقت التذكير: بلا وقت يُنبَّه في التاسعة صباحًا، وبوقت يُنبَّه قبله بالدقائق المحددة في الإعدادات"
        ' 
        ' LabelReminderNote
        ' 
        Me.LabelReminderNote.Appearance.Options.UseTextOptions = True
        Me.LabelReminderNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelReminderNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelReminderNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelReminderNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelReminderNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelReminderNote.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelReminderNote.Name = "LabelReminderNote"
        Me.LabelReminderNote.TabIndex = 33
        Me.LabelReminderNote.Text = "ملاحظة التذكير :"
        ' 
        ' ReminderNote
        ' 
        Me.ReminderNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReminderNote.EditValue = ""
        Me.ReminderNote.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ReminderNote.Name = "ReminderNote"
        Me.ReminderNote.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderNote.TabIndex = 34
        Me.ReminderNote.TabStop = False
        Me.ReminderNote.Tag = "ملاحظة التذكير"
        ' 
        ' LabelProject
        ' 
        Me.LabelProject.Appearance.Options.UseTextOptions = True
        Me.LabelProject.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelProject.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelProject.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelProject.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelProject.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.TabIndex = 35
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        ' 
        ' ProjectName
        ' 
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.TabIndex = 36
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "مشروع الإيصال؛ يُكتب على سطري القيد"
        Me.ProjectName.Visible = False
        ' 
        ' ProjectID
        ' 
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(383, 44)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabIndex = 37
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        ' 
        ' ProjectItemID
        ' 
        Me.ProjectItemID.EnterMoveNextControl = True
        Me.ProjectItemID.Location = New System.Drawing.Point(383, 44)
        Me.ProjectItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectItemID.Name = "ProjectItemID"
        Me.ProjectItemID.Properties.ReadOnly = True
        Me.ProjectItemID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectItemID.TabIndex = 38
        Me.ProjectItemID.TabStop = False
        Me.ProjectItemID.Visible = False
        ' 
        ' GarmetraAmalHarakaType
        ' 
        Me.GarmetraAmalHarakaType.Location = New System.Drawing.Point(6, 2)
        Me.GarmetraAmalHarakaType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalHarakaType.Name = "GarmetraAmalHarakaType"
        Me.GarmetraAmalHarakaType.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalHarakaType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalHarakaType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalHarakaType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalHarakaType.Properties.Items.AddRange(New Object() {"صرف مواد مباشرة", "تحميل عمل مباشر", "تكاليف صنع إضافية", "رصيد أول المدة"})
        Me.GarmetraAmalHarakaType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalHarakaType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalHarakaType.Size = New System.Drawing.Size(193, 22)
        Me.GarmetraAmalHarakaType.TabIndex = 5
        Me.GarmetraAmalHarakaType.TabStop = False
        Me.GarmetraAmalHarakaType.Tag = "index"
        ' 
        ' GarmetraAmalName
        ' 
        Me.GarmetraAmalName.Location = New System.Drawing.Point(265, 2)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(321, 22)
        Me.GarmetraAmalName.TabIndex = 3
        Me.GarmetraAmalName.Tag = ""
        ' 
        ' GarmetraAmalID
        ' 
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(574, 2)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 1
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        ' 
        ' LabelControl56
        ' 
        Me.LabelControl56.Location = New System.Drawing.Point(204, 7)
        Me.LabelControl56.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl56.Name = "LabelControl56"
        Me.LabelControl56.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl56.TabIndex = 4
        Me.LabelControl56.Text = "نوع الحركة :"
        ' 
        ' LabelControl37
        ' 
        Me.LabelControl37.Location = New System.Drawing.Point(591, 7)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 0
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        ' 
        ' GarmetraAmalState
        ' 
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(562, 2)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 2
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        ' 
        ' EsalNote
        ' 
        Me.EsalNote.Location = New System.Drawing.Point(7, 2)
        Me.EsalNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalNote.Name = "EsalNote"
        Me.EsalNote.Size = New System.Drawing.Size(580, 47)
        Me.EsalNote.TabIndex = 1
        ' 
        ' LabelControl8
        ' 
        Me.LabelControl8.Location = New System.Drawing.Point(592, 6)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl8.TabIndex = 0
        Me.LabelControl8.Text = "الـبـيـان :"
        ' 
        ' XtraTabPageWelvezo
        ' 
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoNaqlCityID)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl20)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl16)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoSafy)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoTotal)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl19)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoNisba)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoNaqlListPrice)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl18)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoNaqlCityName)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl15)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoFatoraNo)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl12)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoHomola)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl14)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoAlwaznCard)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoDriverID)
        Me.XtraTabPageWelvezo.Controls.Add(Me.LabelControl11)
        Me.XtraTabPageWelvezo.Controls.Add(Me.WelvezoDriverName)
        ' 
        ' XtraTabPageWelvezo.ImageOptions.SvgImage
        ' 
        Me.XtraTabPageWelvezo.ImageOptions.SvgImage = LoadSvg(resources, "TabTransferSvg")
        Me.XtraTabPageWelvezo.ImageOptions.SvgImageSize = New Size(18, 18)
        Me.XtraTabPageWelvezo.Name = "XtraTabPageWelvezo"
        Me.XtraTabPageWelvezo.PageVisible = False
        Me.XtraTabPageWelvezo.Size = New System.Drawing.Size(662, 80)
        Me.XtraTabPageWelvezo.Text = "بيانات النقل"
        ' 
        ' WelvezoNaqlCityID
        ' 
        Me.WelvezoNaqlCityID.EnterMoveNextControl = True
        Me.WelvezoNaqlCityID.Location = New System.Drawing.Point(575, 46)
        Me.WelvezoNaqlCityID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoNaqlCityID.Name = "WelvezoNaqlCityID"
        Me.WelvezoNaqlCityID.Properties.ReadOnly = True
        Me.WelvezoNaqlCityID.Size = New System.Drawing.Size(12, 22)
        Me.WelvezoNaqlCityID.TabIndex = 10
        Me.WelvezoNaqlCityID.TabStop = False
        Me.WelvezoNaqlCityID.Tag = "CLEAR"
        Me.WelvezoNaqlCityID.ToolTip = "رقم العملية"
        Me.WelvezoNaqlCityID.Visible = False
        ' 
        ' LabelControl20
        ' 
        Me.LabelControl20.Location = New System.Drawing.Point(103, 51)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl20.TabIndex = 17
        Me.LabelControl20.Text = "الصافي :"
        ' 
        ' LabelControl16
        ' 
        Me.LabelControl16.Location = New System.Drawing.Point(353, 51)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(44, 13)
        Me.LabelControl16.TabIndex = 13
        Me.LabelControl16.Text = "الإجمالي :"
        ' 
        ' WelvezoSafy
        ' 
        Me.WelvezoSafy.Location = New System.Drawing.Point(7, 46)
        Me.WelvezoSafy.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoSafy.Name = "WelvezoSafy"
        Me.WelvezoSafy.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoSafy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoSafy.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoSafy.Properties.ReadOnly = True
        Me.WelvezoSafy.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoSafy.Size = New System.Drawing.Size(91, 22)
        Me.WelvezoSafy.TabIndex = 18
        Me.WelvezoSafy.Tag = ""
        ' 
        ' WelvezoTotal
        ' 
        Me.WelvezoTotal.Location = New System.Drawing.Point(274, 46)
        Me.WelvezoTotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoTotal.Name = "WelvezoTotal"
        Me.WelvezoTotal.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoTotal.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoTotal.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoTotal.Properties.ReadOnly = True
        Me.WelvezoTotal.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoTotal.Size = New System.Drawing.Size(75, 22)
        Me.WelvezoTotal.TabIndex = 14
        Me.WelvezoTotal.Tag = ""
        ' 
        ' LabelControl19
        ' 
        Me.LabelControl19.Location = New System.Drawing.Point(229, 51)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl19.TabIndex = 15
        Me.LabelControl19.Text = "النسبة :"
        ' 
        ' WelvezoNisba
        ' 
        Me.WelvezoNisba.Location = New System.Drawing.Point(151, 46)
        Me.WelvezoNisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNisba.Name = "WelvezoNisba"
        Me.WelvezoNisba.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNisba.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNisba.Properties.ReadOnly = True
        Me.WelvezoNisba.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoNisba.Size = New System.Drawing.Size(73, 22)
        Me.WelvezoNisba.TabIndex = 16
        Me.WelvezoNisba.Tag = ""
        ' 
        ' WelvezoNaqlListPrice
        ' 
        Me.WelvezoNaqlListPrice.Location = New System.Drawing.Point(420, 46)
        Me.WelvezoNaqlListPrice.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlListPrice.Name = "WelvezoNaqlListPrice"
        Me.WelvezoNaqlListPrice.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlListPrice.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNaqlListPrice.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlListPrice.Properties.ReadOnly = True
        Me.WelvezoNaqlListPrice.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoNaqlListPrice.Size = New System.Drawing.Size(44, 22)
        Me.WelvezoNaqlListPrice.TabIndex = 12
        Me.WelvezoNaqlListPrice.Tag = ""
        ' 
        ' LabelControl18
        ' 
        Me.LabelControl18.Location = New System.Drawing.Point(593, 51)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl18.TabIndex = 9
        Me.LabelControl18.Text = "العنوان :"
        ' 
        ' WelvezoNaqlCityName
        ' 
        Me.WelvezoNaqlCityName.Location = New System.Drawing.Point(464, 46)
        Me.WelvezoNaqlCityName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlCityName.Name = "WelvezoNaqlCityName"
        Me.WelvezoNaqlCityName.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlCityName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNaqlCityName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlCityName.Properties.ReadOnly = True
        Me.WelvezoNaqlCityName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoNaqlCityName.Size = New System.Drawing.Size(123, 22)
        Me.WelvezoNaqlCityName.TabIndex = 11
        Me.WelvezoNaqlCityName.Tag = ""
        ' 
        ' LabelControl15
        ' 
        Me.LabelControl15.Location = New System.Drawing.Point(103, 16)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl15.TabIndex = 7
        Me.LabelControl15.Text = "الفاتورة :"
        ' 
        ' WelvezoFatoraNo
        ' 
        Me.WelvezoFatoraNo.Location = New System.Drawing.Point(7, 11)
        Me.WelvezoFatoraNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoFatoraNo.Name = "WelvezoFatoraNo"
        Me.WelvezoFatoraNo.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoFatoraNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoFatoraNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoFatoraNo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoFatoraNo.Size = New System.Drawing.Size(91, 22)
        Me.WelvezoFatoraNo.TabIndex = 8
        Me.WelvezoFatoraNo.Tag = ""
        ' 
        ' LabelControl12
        ' 
        Me.LabelControl12.Location = New System.Drawing.Point(229, 16)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl12.TabIndex = 5
        Me.LabelControl12.Text = "الحمولة :"
        ' 
        ' WelvezoHomola
        ' 
        Me.WelvezoHomola.Location = New System.Drawing.Point(151, 11)
        Me.WelvezoHomola.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoHomola.Name = "WelvezoHomola"
        Me.WelvezoHomola.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoHomola.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoHomola.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoHomola.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoHomola.Size = New System.Drawing.Size(73, 22)
        Me.WelvezoHomola.TabIndex = 6
        Me.WelvezoHomola.Tag = ""
        ' 
        ' LabelControl14
        ' 
        Me.LabelControl14.Location = New System.Drawing.Point(353, 16)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl14.TabIndex = 3
        Me.LabelControl14.Text = "بطاقة الوزن :"
        ' 
        ' WelvezoAlwaznCard
        ' 
        Me.WelvezoAlwaznCard.Location = New System.Drawing.Point(276, 11)
        Me.WelvezoAlwaznCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoAlwaznCard.Name = "WelvezoAlwaznCard"
        Me.WelvezoAlwaznCard.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoAlwaznCard.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoAlwaznCard.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoAlwaznCard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoAlwaznCard.Size = New System.Drawing.Size(71, 22)
        Me.WelvezoAlwaznCard.TabIndex = 4
        Me.WelvezoAlwaznCard.Tag = ""
        ' 
        ' WelvezoDriverID
        ' 
        Me.WelvezoDriverID.EnterMoveNextControl = True
        Me.WelvezoDriverID.Location = New System.Drawing.Point(575, 11)
        Me.WelvezoDriverID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoDriverID.Name = "WelvezoDriverID"
        Me.WelvezoDriverID.Properties.ReadOnly = True
        Me.WelvezoDriverID.Size = New System.Drawing.Size(12, 22)
        Me.WelvezoDriverID.TabIndex = 1
        Me.WelvezoDriverID.TabStop = False
        Me.WelvezoDriverID.ToolTip = "رقم العملية"
        Me.WelvezoDriverID.Visible = False
        ' 
        ' LabelControl11
        ' 
        Me.LabelControl11.Location = New System.Drawing.Point(593, 16)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl11.TabIndex = 0
        Me.LabelControl11.Text = "اسم السائق :"
        ' 
        ' WelvezoDriverName
        ' 
        Me.WelvezoDriverName.Location = New System.Drawing.Point(420, 11)
        Me.WelvezoDriverName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverName.Name = "WelvezoDriverName"
        Me.WelvezoDriverName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.WelvezoDriverName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.WelvezoDriverName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoDriverName.Size = New System.Drawing.Size(167, 22)
        Me.WelvezoDriverName.TabIndex = 2
        Me.WelvezoDriverName.Tag = ""
        ' 
        ' XtraTabPageFatora
        ' 
        Me.XtraTabPageFatora.Controls.Add(Me.BtnSearchFatora)
        Me.XtraTabPageFatora.Controls.Add(Me.GridControl2)
        ' 
        ' XtraTabPageFatora.ImageOptions.SvgImage
        ' 
        Me.XtraTabPageFatora.ImageOptions.SvgImage = LoadSvg(resources, "TabInvoicesSvg")
        Me.XtraTabPageFatora.ImageOptions.SvgImageSize = New Size(18, 18)
        Me.XtraTabPageFatora.Name = "XtraTabPageFatora"
        Me.XtraTabPageFatora.Size = New System.Drawing.Size(662, 80)
        Me.XtraTabPageFatora.Text = "فواتير المشتريات"
        ' 
        ' BtnSearchFatora
        ' 
        Me.BtnSearchFatora.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.BtnSearchFatora.Appearance.Options.UseFont = True
        Me.BtnSearchFatora.ImageOptions.Image = CType(resources.GetObject("BtnSearchFatora.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchFatora.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearchFatora.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSearchFatora.Location = New System.Drawing.Point(638, 3)
        Me.BtnSearchFatora.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchFatora.Name = "BtnSearchFatora"
        Me.BtnSearchFatora.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchFatora.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchFatora.Size = New System.Drawing.Size(22, 22)
        Me.BtnSearchFatora.TabIndex = 114
        Me.BtnSearchFatora.TabStop = False
        Me.BtnSearchFatora.ToolTip = "البحث عن الفواتير"
        ' 
        ' GridControl2
        ' 
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(0, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(662, 80)
        Me.GridControl2.TabIndex = 1
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        ' 
        ' GridView2
        ' 
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colFatoraID, Me.colDocumentDate, Me.colDocumentNo, Me.colDocumentType, Me.colTalabyaID, Me.colTreeID, Me.colTreeName, Me.colFatoraTotal, Me.COLFatoraAlkhasm, Me.colFatoraAlsafy, Me.colUserID, Me.colUserName, Me.colFatoraNote, Me.colDocumentWait, Me.colFatoraType, Me.colTreeName_Mandob, Me.colShippingComName})
        Me.GridView2.CustomizationFormBounds = New Rectangle(67, 239, 264, 334)
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsPrint.PrintDetails = True
        Me.GridView2.OptionsPrint.PrintFilterInfo = True
        Me.GridView2.OptionsPrint.PrintPreview = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        ' 
        ' colIDNumber
        ' 
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        ' 
        ' colFatoraID
        ' 
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.AllowShowHide = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 69
        ' 
        ' colDocumentDate
        ' 
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.AllowShowHide = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 2
        Me.colDocumentDate.Width = 58
        ' 
        ' colDocumentNo
        ' 
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم الفاتورة"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentNo.Width = 72
        ' 
        ' colDocumentType
        ' 
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        ' 
        ' colTalabyaID
        ' 
        Me.colTalabyaID.AppearanceCell.Options.UseTextOptions = True
        Me.colTalabyaID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTalabyaID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTalabyaID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTalabyaID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTalabyaID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTalabyaID.Caption = "رقم الطلبية"
        Me.colTalabyaID.FieldName = "TalabyaID"
        Me.colTalabyaID.Name = "colTalabyaID"
        Me.colTalabyaID.OptionsColumn.AllowFocus = False
        Me.colTalabyaID.OptionsColumn.ReadOnly = True
        ' 
        ' colTreeID
        ' 
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.Caption = "TreeID"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 48
        ' 
        ' colTreeName
        ' 
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colTreeName.Width = 150
        ' 
        ' colFatoraTotal
        ' 
        Me.colFatoraTotal.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.Caption = "الإجمالي"
        Me.colFatoraTotal.FieldName = "CurrFatoraTotal"
        Me.colFatoraTotal.Name = "colFatoraTotal"
        Me.colFatoraTotal.OptionsColumn.AllowFocus = False
        Me.colFatoraTotal.OptionsColumn.ReadOnly = True
        Me.colFatoraTotal.Visible = True
        Me.colFatoraTotal.VisibleIndex = 4
        Me.colFatoraTotal.Width = 64
        ' 
        ' COLFatoraAlkhasm
        ' 
        Me.COLFatoraAlkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.COLFatoraAlkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.COLFatoraAlkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.COLFatoraAlkhasm.Caption = "الخصم"
        Me.COLFatoraAlkhasm.FieldName = "CurrFatoraAlkhasm"
        Me.COLFatoraAlkhasm.Name = "COLFatoraAlkhasm"
        Me.COLFatoraAlkhasm.OptionsColumn.AllowFocus = False
        Me.COLFatoraAlkhasm.OptionsColumn.ReadOnly = True
        Me.COLFatoraAlkhasm.Visible = True
        Me.COLFatoraAlkhasm.VisibleIndex = 5
        Me.COLFatoraAlkhasm.Width = 55
        ' 
        ' colFatoraAlsafy
        ' 
        Me.colFatoraAlsafy.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.Caption = "الصافي"
        Me.colFatoraAlsafy.FieldName = "CurrFatoraAlsafy"
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.OptionsColumn.AllowFocus = False
        Me.colFatoraAlsafy.OptionsColumn.ReadOnly = True
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 6
        Me.colFatoraAlsafy.Width = 57
        ' 
        ' colUserID
        ' 
        Me.colUserID.AppearanceCell.Options.UseTextOptions = True
        Me.colUserID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.Caption = "UserID"
        Me.colUserID.FieldName = "UserID"
        Me.colUserID.Name = "colUserID"
        Me.colUserID.OptionsColumn.AllowFocus = False
        Me.colUserID.OptionsColumn.AllowShowHide = False
        Me.colUserID.OptionsColumn.ReadOnly = True
        Me.colUserID.Width = 67
        ' 
        ' colUserName
        ' 
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.Caption = "اسم المستخدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.OptionsColumn.ReadOnly = True
        Me.colUserName.Width = 92
        ' 
        ' colFatoraNote
        ' 
        Me.colFatoraNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.Caption = "ملاحظات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.OptionsColumn.AllowFocus = False
        Me.colFatoraNote.OptionsColumn.ReadOnly = True
        Me.colFatoraNote.Width = 76
        ' 
        ' colDocumentWait
        ' 
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        ' 
        ' colFatoraType
        ' 
        Me.colFatoraType.Caption = "FatoraType"
        Me.colFatoraType.FieldName = "FatoraType"
        Me.colFatoraType.Name = "colFatoraType"
        Me.colFatoraType.OptionsColumn.AllowFocus = False
        Me.colFatoraType.OptionsColumn.AllowShowHide = False
        Me.colFatoraType.OptionsColumn.ReadOnly = True
        ' 
        ' colTreeName_Mandob
        ' 
        Me.colTreeName_Mandob.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.Caption = "المندوب"
        Me.colTreeName_Mandob.FieldName = "TreeName_Mandob"
        Me.colTreeName_Mandob.Name = "colTreeName_Mandob"
        Me.colTreeName_Mandob.OptionsColumn.AllowFocus = False
        Me.colTreeName_Mandob.OptionsColumn.ReadOnly = True
        ' 
        ' colShippingComName
        ' 
        Me.colShippingComName.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.Caption = "شركة الشخن"
        Me.colShippingComName.FieldName = "ShippingComName"
        Me.colShippingComName.Name = "colShippingComName"
        Me.colShippingComName.OptionsColumn.AllowFocus = False
        Me.colShippingComName.OptionsColumn.ReadOnly = True
        ' 
        ' ChHideTreeMelsavel
        ' 
        Me.ChHideTreeMelsavel.EnterMoveNextControl = True
        Me.ChHideTreeMelsavel.Location = New System.Drawing.Point(245, 28)
        Me.ChHideTreeMelsavel.Name = "ChHideTreeMelsavel"
        Me.ChHideTreeMelsavel.Properties.AutoWidth = True
        Me.ChHideTreeMelsavel.Properties.Caption = ""
        Me.ChHideTreeMelsavel.Size = New System.Drawing.Size(20, 20)
        Me.ChHideTreeMelsavel.TabIndex = 174
        Me.ChHideTreeMelsavel.TabStop = False
        Me.ChHideTreeMelsavel.ToolTip = "إخفاء رصيد الحساب"
        ' 
        ' LabelControl9
        ' 
        Me.LabelControl9.Location = New System.Drawing.Point(595, 56)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl9.TabIndex = 4
        Me.LabelControl9.Text = "قيمة الإيـصال :"
        ' 
        ' GridControl1
        ' 
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(11, 25)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(258, 106)
        Me.GridControl1.TabIndex = 166
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        ' 
        ' GridView1
        ' 
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCurrName, Me.colCurrMelsavel})
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        ' 
        ' colCurrName
        ' 
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.Caption = "الـعـمـلـة"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.MinWidth = 16
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.OptionsColumn.AllowEdit = False
        Me.colCurrName.OptionsColumn.AllowFocus = False
        Me.colCurrName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrName.OptionsColumn.AllowMove = False
        Me.colCurrName.OptionsColumn.AllowShowHide = False
        Me.colCurrName.OptionsColumn.ReadOnly = True
        Me.colCurrName.Visible = True
        Me.colCurrName.VisibleIndex = 0
        Me.colCurrName.Width = 64
        ' 
        ' colCurrMelsavel
        ' 
        Me.colCurrMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.Caption = "الـرصـيـد"
        Me.colCurrMelsavel.FieldName = "CurrMelsavel"
        Me.colCurrMelsavel.MinWidth = 16
        Me.colCurrMelsavel.Name = "colCurrMelsavel"
        Me.colCurrMelsavel.OptionsColumn.AllowEdit = False
        Me.colCurrMelsavel.OptionsColumn.AllowFocus = False
        Me.colCurrMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrMelsavel.OptionsColumn.AllowMove = False
        Me.colCurrMelsavel.OptionsColumn.AllowShowHide = False
        Me.colCurrMelsavel.OptionsColumn.ReadOnly = True
        Me.colCurrMelsavel.Visible = True
        Me.colCurrMelsavel.VisibleIndex = 1
        Me.colCurrMelsavel.Width = 109
        ' 
        ' GroupDefultCurrQema
        ' 
        Me.GroupDefultCurrQema.Controls.Add(Me.EsalAlQema)
        Me.GroupDefultCurrQema.Controls.Add(Me.EsalAlkhasm)
        Me.GroupDefultCurrQema.Location = New System.Drawing.Point(273, 26)
        Me.GroupDefultCurrQema.Name = "GroupDefultCurrQema"
        Me.GroupDefultCurrQema.Size = New System.Drawing.Size(163, 79)
        Me.GroupDefultCurrQema.TabIndex = 165
        Me.GroupDefultCurrQema.Text = "القيمة بالدينـار"
        ' 
        ' EsalAlQema
        ' 
        Me.EsalAlQema.Location = New System.Drawing.Point(6, 23)
        Me.EsalAlQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalAlQema.Name = "EsalAlQema"
        Me.EsalAlQema.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        Me.EsalAlQema.Properties.Appearance.Options.UseFont = True
        Me.EsalAlQema.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalAlQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalAlQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalAlQema.Properties.ReadOnly = True
        Me.EsalAlQema.Size = New System.Drawing.Size(151, 26)
        Me.EsalAlQema.TabIndex = 163
        Me.EsalAlQema.TabStop = False
        ' 
        ' EsalAlkhasm
        ' 
        Me.EsalAlkhasm.Location = New System.Drawing.Point(6, 53)
        Me.EsalAlkhasm.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalAlkhasm.Name = "EsalAlkhasm"
        Me.EsalAlkhasm.Properties.Appearance.ForeColor = Color.Red
        Me.EsalAlkhasm.Properties.Appearance.Options.UseForeColor = True
        Me.EsalAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalAlkhasm.Properties.ReadOnly = True
        Me.EsalAlkhasm.Size = New System.Drawing.Size(151, 22)
        Me.EsalAlkhasm.TabIndex = 164
        Me.EsalAlkhasm.TabStop = False
        ' 
        ' LabelControl4
        ' 
        Me.LabelControl4.Location = New System.Drawing.Point(595, 30)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "الـعـملـة :"
        ' 
        ' CurrSarf
        ' 
        Me.CurrSarf.EnterMoveNextControl = True
        Me.CurrSarf.Location = New System.Drawing.Point(458, 25)
        Me.CurrSarf.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrSarf.Name = "CurrSarf"
        Me.CurrSarf.Properties.ReadOnly = True
        Me.CurrSarf.Size = New System.Drawing.Size(12, 22)
        Me.CurrSarf.TabIndex = 3
        Me.CurrSarf.TabStop = False
        Me.CurrSarf.ToolTip = "رقم العملية"
        Me.CurrSarf.Visible = False
        ' 
        ' CurrID
        ' 
        Me.CurrID.EnterMoveNextControl = True
        Me.CurrID.Location = New System.Drawing.Point(578, 25)
        Me.CurrID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID.Name = "CurrID"
        Me.CurrID.Properties.ReadOnly = True
        Me.CurrID.Size = New System.Drawing.Size(12, 22)
        Me.CurrID.TabIndex = 1
        Me.CurrID.TabStop = False
        Me.CurrID.ToolTip = "رقم العملية"
        Me.CurrID.Visible = False
        ' 
        ' CurrName
        ' 
        Me.CurrName.EditValue = "الدينار - 1.0000"
        Me.CurrName.Location = New System.Drawing.Point(439, 25)
        Me.CurrName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrName.Name = "CurrName"
        Me.CurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrName.Size = New System.Drawing.Size(151, 22)
        Me.CurrName.TabIndex = 2
        Me.CurrName.TabStop = False
        Me.CurrName.Tag = "*"
        ' 
        ' AlqemaText
        ' 
        Me.AlqemaText.Location = New System.Drawing.Point(273, 110)
        Me.AlqemaText.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AlqemaText.Name = "AlqemaText"
        Me.AlqemaText.Properties.Appearance.Options.UseTextOptions = True
        Me.AlqemaText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlqemaText.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AlqemaText.Properties.ReadOnly = True
        Me.AlqemaText.Size = New System.Drawing.Size(317, 22)
        Me.AlqemaText.TabIndex = 21
        Me.AlqemaText.TabStop = False
        ' 
        ' LabelControl6
        ' 
        Me.LabelControl6.Location = New System.Drawing.Point(595, 84)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl6.TabIndex = 6
        Me.LabelControl6.Text = "الخـصـم :"
        ' 
        ' CurrEsalAlkhasm
        ' 
        Me.CurrEsalAlkhasm.EditValue = ""
        Me.CurrEsalAlkhasm.Location = New System.Drawing.Point(439, 79)
        Me.CurrEsalAlkhasm.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrEsalAlkhasm.Name = "CurrEsalAlkhasm"
        Me.CurrEsalAlkhasm.Properties.Appearance.ForeColor = Color.Red
        Me.CurrEsalAlkhasm.Properties.Appearance.Options.UseForeColor = True
        Me.CurrEsalAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrEsalAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrEsalAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrEsalAlkhasm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrEsalAlkhasm.Size = New System.Drawing.Size(151, 22)
        Me.CurrEsalAlkhasm.TabIndex = 7
        ' 
        ' CurrEsalAlQema
        ' 
        Me.CurrEsalAlQema.Location = New System.Drawing.Point(439, 49)
        Me.CurrEsalAlQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrEsalAlQema.Name = "CurrEsalAlQema"
        Me.CurrEsalAlQema.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        Me.CurrEsalAlQema.Properties.Appearance.Options.UseFont = True
        Me.CurrEsalAlQema.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrEsalAlQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrEsalAlQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrEsalAlQema.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrEsalAlQema.Size = New System.Drawing.Size(151, 26)
        Me.CurrEsalAlQema.TabIndex = 5
        ' 
        ' TreeCostID_da
        ' 
        Me.TreeCostID_da.EnterMoveNextControl = True
        Me.TreeCostID_da.Location = New System.Drawing.Point(577, 59)
        Me.TreeCostID_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID_da.Name = "TreeCostID_da"
        Me.TreeCostID_da.Properties.ReadOnly = True
        Me.TreeCostID_da.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID_da.TabIndex = 19
        Me.TreeCostID_da.TabStop = False
        Me.TreeCostID_da.ToolTip = "رقم العملية"
        Me.TreeCostID_da.Visible = False
        ' 
        ' LabelBranch
        ' 
        Me.LabelBranch.Location = New System.Drawing.Point(174, 64)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 190
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        ' 
        ' BranchName
        ' 
        Me.BranchName.Location = New System.Drawing.Point(10, 59)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(160, 22)
        Me.BranchName.TabIndex = 191
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فرع المستند: فرع الجلسة تلقائيًا، ويُغيَّر بصلاحية «تغيير فرع المستند»"
        Me.BranchName.Visible = False
        ' 
        ' BranchID
        ' 
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(150, 59)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 192
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        ' 
        ' TreeCostName_da
        ' 
        Me.TreeCostName_da.Location = New System.Drawing.Point(10, 59)
        Me.TreeCostName_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName_da.Name = "TreeCostName_da"
        Me.TreeCostName_da.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.TreeCostName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName_da.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName_da.Size = New System.Drawing.Size(579, 22)
        Me.TreeCostName_da.TabIndex = 1
        Me.TreeCostName_da.TabStop = False
        Me.TreeCostName_da.Tag = "*"
        ' 
        ' LabelControl27
        ' 
        Me.LabelControl27.Location = New System.Drawing.Point(595, 64)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 18
        Me.LabelControl27.Text = "مركز التكلفة :"
        ' 
        ' GroupDa
        ' 
        Me.GroupDa.Controls.Add(Me.BranchID)
        Me.GroupDa.Controls.Add(Me.TreeID_da)
        Me.GroupDa.Controls.Add(Me.TreeCostID_da)
        Me.GroupDa.Location = New System.Drawing.Point(2, 99)
        Me.GroupDa.Name = "GroupDa"
        Me.GroupDa.Controls.Add(Me.AccountGridDa)
        Me.GroupDa.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupDa.Size = New System.Drawing.Size(668, 86)
        Me.GroupDa.TabIndex = 99
        Me.GroupDa.Text = "الدفـع - دائـن/ لـه"
        ' 
        ' BtnKashfHesab_da
        ' 
        Me.BtnKashfHesab_da.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.BtnKashfHesab_da.Appearance.Options.UseFont = True
        Me.BtnKashfHesab_da.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnKashfHesab_da.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_da.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab_da.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab_da.Location = New System.Drawing.Point(122, 33)
        Me.BtnKashfHesab_da.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab_da.Name = "BtnKashfHesab_da"
        Me.BtnKashfHesab_da.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab_da.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab_da.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab_da.TabIndex = 150
        Me.BtnKashfHesab_da.TabStop = False
        Me.BtnKashfHesab_da.ToolTip = "كشـف حسـاب"
        ' 
        ' TreeID_da
        ' 
        Me.TreeID_da.EnterMoveNextControl = True
        Me.TreeID_da.Location = New System.Drawing.Point(577, 33)
        Me.TreeID_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_da.Name = "TreeID_da"
        Me.TreeID_da.Properties.ReadOnly = True
        Me.TreeID_da.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_da.TabIndex = 1
        Me.TreeID_da.TabStop = False
        Me.TreeID_da.ToolTip = "رقم العملية"
        Me.TreeID_da.Visible = False
        ' 
        ' TreeMelsavel_da
        ' 
        Me.TreeMelsavel_da.Location = New System.Drawing.Point(10, 33)
        Me.TreeMelsavel_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeMelsavel_da.Name = "TreeMelsavel_da"
        Me.TreeMelsavel_da.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeMelsavel_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeMelsavel_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeMelsavel_da.Properties.ReadOnly = True
        Me.TreeMelsavel_da.Size = New System.Drawing.Size(106, 22)
        Me.TreeMelsavel_da.TabIndex = 3
        Me.TreeMelsavel_da.TabStop = False
        ' 
        ' LabelControl5
        ' 
        Me.LabelControl5.Location = New System.Drawing.Point(595, 38)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "اسم الحساب :"
        ' 
        ' TreeName_da
        ' 
        Me.TreeName_da.Location = New System.Drawing.Point(151, 33)
        Me.TreeName_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_da.Name = "TreeName_da"
        Me.TreeName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search)})
        Me.TreeName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_da.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_da.Size = New System.Drawing.Size(438, 22)
        Me.TreeName_da.TabIndex = 0
        Me.TreeName_da.Tag = ""
        ' 
        ' GroupMa
        ' 
        Me.GroupMa.Controls.Add(Me.TreeCostID_ma)
        Me.GroupMa.Controls.Add(Me.TreeID_ma)
        Me.GroupMa.Location = New System.Drawing.Point(2, 436)
        Me.GroupMa.Name = "GroupMa"
        Me.GroupMa.Controls.Add(Me.AccountGridMa)
        Me.GroupMa.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupMa.Size = New System.Drawing.Size(668, 86)
        Me.GroupMa.TabIndex = 1
        Me.GroupMa.Text = "المستلم - مدين/ عليـه"
        ' 
        ' BtnKashfHesab_ma
        ' 
        Me.BtnKashfHesab_ma.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.BtnKashfHesab_ma.Appearance.Options.UseFont = True
        Me.BtnKashfHesab_ma.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnKashfHesab_ma.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_ma.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
    End Sub

End Class
