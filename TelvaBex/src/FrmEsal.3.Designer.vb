Imports DevExpress.XtraEditors

Partial Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Me.BtnKashfHesab_ma.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab_ma.Location = New System.Drawing.Point(122, 29)
        Me.BtnKashfHesab_ma.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab_ma.Name = "BtnKashfHesab_ma"
        Me.BtnKashfHesab_ma.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab_ma.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab_ma.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab_ma.TabIndex = 151
        Me.BtnKashfHesab_ma.TabStop = False
        Me.BtnKashfHesab_ma.ToolTip = "كشـف حسـاب"
        '
        'TreeCostID_ma
        '
        Me.TreeCostID_ma.EnterMoveNextControl = True
        Me.TreeCostID_ma.Location = New System.Drawing.Point(576, 55)
        Me.TreeCostID_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID_ma.Name = "TreeCostID_ma"
        Me.TreeCostID_ma.Properties.ReadOnly = True
        Me.TreeCostID_ma.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID_ma.TabIndex = 22
        Me.TreeCostID_ma.TabStop = False
        Me.TreeCostID_ma.ToolTip = "رقم العملية"
        Me.TreeCostID_ma.Visible = False
        '
        'TreeCostName_ma
        '
        Me.TreeCostName_ma.Location = New System.Drawing.Point(11, 55)
        Me.TreeCostName_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName_ma.Name = "TreeCostName_ma"
        Me.TreeCostName_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeCostName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCostName_ma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName_ma.Size = New System.Drawing.Size(577, 22)
        Me.TreeCostName_ma.TabIndex = 1
        Me.TreeCostName_ma.TabStop = False
        Me.TreeCostName_ma.Tag = "*"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(594, 60)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl3.TabIndex = 21
        Me.LabelControl3.Text = "مركز التكلفة :"
        '
        'TreeID_ma
        '
        Me.TreeID_ma.EnterMoveNextControl = True
        Me.TreeID_ma.Location = New System.Drawing.Point(576, 29)
        Me.TreeID_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_ma.Name = "TreeID_ma"
        Me.TreeID_ma.Properties.ReadOnly = True
        Me.TreeID_ma.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_ma.TabIndex = 1
        Me.TreeID_ma.TabStop = False
        Me.TreeID_ma.ToolTip = "رقم العملية"
        Me.TreeID_ma.Visible = False
        '
        'TreeMelsavel_ma
        '
        Me.TreeMelsavel_ma.Location = New System.Drawing.Point(10, 29)
        Me.TreeMelsavel_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeMelsavel_ma.Name = "TreeMelsavel_ma"
        Me.TreeMelsavel_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeMelsavel_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeMelsavel_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeMelsavel_ma.Properties.ReadOnly = True
        Me.TreeMelsavel_ma.Size = New System.Drawing.Size(106, 22)
        Me.TreeMelsavel_ma.TabIndex = 3
        Me.TreeMelsavel_ma.TabStop = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(594, 34)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl2.TabIndex = 0
        Me.LabelControl2.Text = "اسم الحساب :"
        '
        'TreeName_ma
        '
        Me.TreeName_ma.Location = New System.Drawing.Point(151, 29)
        Me.TreeName_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_ma.Name = "TreeName_ma"
        Me.TreeName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_ma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_ma.Size = New System.Drawing.Size(437, 22)
        Me.TreeName_ma.TabIndex = 0
        Me.TreeName_ma.Tag = ""
        '
        'AccountGridMa
        '
        Me.AccountGridMa.Name = "AccountGridMa"
        Me.AccountGridMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountGridMa.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.AccountGridMa.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountGridMa.ColumnCount = 2
        Me.AccountGridMa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.AccountGridMa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountGridMa.RowCount = 3
        Me.AccountGridMa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Me.AccountGridMa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.AccountGridMa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Me.AccountGridMa.Controls.Add(Me.LabelControl2, 0, 0)
        Me.AccountGridMa.Controls.Add(Me.AccountCellMa, 1, 0)
        Me.AccountGridMa.Controls.Add(Me.LabelPartyMa, 0, 1)
        Me.AccountGridMa.Controls.Add(Me.PartyName_ma, 1, 1)
        Me.AccountGridMa.Controls.Add(Me.LabelControl3, 0, 2)
        '
        'AccountCellMa
        '
        Me.AccountCellMa.Name = "AccountCellMa"
        Me.AccountCellMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountCellMa.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.AccountCellMa.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountCellMa.ColumnCount = 3
        Me.AccountCellMa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountCellMa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.AccountCellMa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.AccountCellMa.RowCount = 1
        Me.AccountCellMa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountCellMa.Controls.Add(Me.TreeName_ma, 0, 0)
        Me.AccountCellMa.Controls.Add(Me.BtnKashfHesab_ma, 1, 0)
        Me.AccountCellMa.Controls.Add(Me.TreeMelsavel_ma, 2, 0)
        '
        'PartyName_ma
        '
        Me.PartyName_ma.Name = "PartyName_ma"
        Me.PartyName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.PartyName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PartyName_ma.Properties.NullValuePrompt = "اختر بطاقة الأستاذ المساعد"
        Me.PartyName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartyName_ma.TabIndex = 1
        Me.PartyName_ma.Visible = False
        '
        'LabelPartyMa
        '
        Me.LabelPartyMa.Name = "LabelPartyMa"
        Me.LabelPartyMa.Text = "الأستاذ المساعد :"
        Me.LabelPartyMa.Visible = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        '
        'LabelControl3
        '
        Me.LabelControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl3.Appearance.Options.UseTextOptions = True
        '
        'LabelPartyMa
        '
        Me.LabelPartyMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelPartyMa.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelPartyMa.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelPartyMa.Appearance.Options.UseTextOptions = True
        '
        'TreeName_ma
        '
        Me.TreeName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TreeMelsavel_ma
        '
        Me.TreeMelsavel_ma.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'BtnKashfHesab_ma
        '
        Me.BtnKashfHesab_ma.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TreeCostName_ma
        '
        Me.TreeCostName_ma.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountGridMa.Controls.Add(Me.TreeCostName_ma, 1, 2)
        '
        'AccountGridDa
        '
        Me.AccountGridDa.Name = "AccountGridDa"
        Me.AccountGridDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountGridDa.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.AccountGridDa.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountGridDa.ColumnCount = 2
        Me.AccountGridDa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.AccountGridDa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountGridDa.RowCount = 3
        Me.AccountGridDa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Me.AccountGridDa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.AccountGridDa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Me.AccountGridDa.Controls.Add(Me.LabelControl5, 0, 0)
        Me.AccountGridDa.Controls.Add(Me.AccountCellDa, 1, 0)
        Me.AccountGridDa.Controls.Add(Me.LabelPartyDa, 0, 1)
        Me.AccountGridDa.Controls.Add(Me.PartyName_da, 1, 1)
        Me.AccountGridDa.Controls.Add(Me.LabelControl27, 0, 2)
        '
        'AccountCellDa
        '
        Me.AccountCellDa.Name = "AccountCellDa"
        Me.AccountCellDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountCellDa.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.AccountCellDa.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountCellDa.ColumnCount = 3
        Me.AccountCellDa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountCellDa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.AccountCellDa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.AccountCellDa.RowCount = 1
        Me.AccountCellDa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountCellDa.Controls.Add(Me.TreeName_da, 0, 0)
        Me.AccountCellDa.Controls.Add(Me.BtnKashfHesab_da, 1, 0)
        Me.AccountCellDa.Controls.Add(Me.TreeMelsavel_da, 2, 0)
        '
        'PartyName_da
        '
        Me.PartyName_da.Name = "PartyName_da"
        Me.PartyName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.PartyName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PartyName_da.Properties.NullValuePrompt = "اختر بطاقة الأستاذ المساعد"
        Me.PartyName_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartyName_da.TabIndex = 1
        Me.PartyName_da.Visible = False
        '
        'LabelPartyDa
        '
        Me.LabelPartyDa.Name = "LabelPartyDa"
        Me.LabelPartyDa.Text = "الأستاذ المساعد :"
        Me.LabelPartyDa.Visible = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl5.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl5.Appearance.Options.UseTextOptions = True
        '
        'LabelControl27
        '
        Me.LabelControl27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl27.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl27.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl27.Appearance.Options.UseTextOptions = True
        '
        'LabelPartyDa
        '
        Me.LabelPartyDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelPartyDa.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelPartyDa.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelPartyDa.Appearance.Options.UseTextOptions = True
        '
        'TreeName_da
        '
        Me.TreeName_da.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TreeMelsavel_da
        '
        Me.TreeMelsavel_da.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'BtnKashfHesab_da
        '
        Me.BtnKashfHesab_da.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TreeCostName_da
        '
        Me.TreeCostName_da.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountGridDa.Controls.Add(Me.TreeCostName_da, 1, 2)
        '
        'FrmEsal
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(690, 641)
        '
        'ReceiptValueLayout
        '
        Me.ReceiptValueLayout.Name = "ReceiptValueLayout"
        Me.ReceiptValueLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptValueLayout.ColumnCount = 1
        Me.ReceiptValueLayout.RowCount = 2
        Me.ReceiptValueLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptValueLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReceiptValueLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'ReceiptValueHeader
        '
        Me.ReceiptValueHeader.Name = "ReceiptValueHeader"
        Me.ReceiptValueHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptValueHeader.AutoSize = True
        Me.ReceiptValueHeader.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReceiptValueHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptValueHeader.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ReceiptValueHeader.ColumnCount = 4
        Me.ReceiptValueHeader.RowCount = 5
        Me.ReceiptValueHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.ReceiptValueHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptValueHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ReceiptValueHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 206.0!))
        For receiptHeaderRowIndex As Integer = 0 To 3
            Me.ReceiptValueHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Next
        Me.ReceiptValueHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReceiptValueHeader.Controls.Add(Me.LabelControl4, 0, 0)
        Me.ReceiptValueHeader.Controls.Add(Me.CurrName, 1, 0)
        Me.ReceiptValueHeader.Controls.Add(Me.LabelControl9, 0, 1)
        Me.ReceiptValueHeader.Controls.Add(Me.CurrEsalAlQema, 1, 1)
        Me.ReceiptValueHeader.Controls.Add(Me.LabelControl6, 0, 2)
        Me.ReceiptValueHeader.Controls.Add(Me.CurrEsalAlkhasm, 1, 2)
        Me.ReceiptValueHeader.Controls.Add(Me.AlqemaText, 1, 3)
        Me.ReceiptValueHeader.SetColumnSpan(Me.AlqemaText, 2)
        Me.ReceiptValueHeader.Controls.Add(Me.GroupDefultCurrQema, 2, 0)
        Me.ReceiptValueHeader.SetRowSpan(Me.GroupDefultCurrQema, 3)
        Me.GroupDefultCurrQema.Visible = False
        Me.GroupDefultCurrQema.MinimumSize = New System.Drawing.Size(164, 0)
        Me.GroupDefultCurrQema.Size = New System.Drawing.Size(164, 80)
        Me.GroupDefultCurrQema.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ReceiptBalancePanel
        '
        Me.ReceiptBalancePanel.Name = "ReceiptBalancePanel"
        Me.ReceiptBalancePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptBalancePanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ReceiptBalancePanel.ColumnCount = 1
        Me.ReceiptBalancePanel.RowCount = 2
        Me.ReceiptBalancePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptBalancePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ReceiptBalancePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptBalancePanel.Controls.Add(Me.ChHideTreeMelsavel, 0, 0)
        Me.ReceiptBalancePanel.Controls.Add(Me.GridControl1, 0, 1)
        Me.ChHideTreeMelsavel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChHideTreeMelsavel.Properties.Caption = "إخفاء الرصيد عند الطباعة"
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.ReceiptValueHeader.Controls.Add(Me.ReceiptBalancePanel, 3, 0)
        Me.ReceiptValueHeader.SetRowSpan(Me.ReceiptBalancePanel, 4)
        Me.ReceiptValueHeader.Controls.Add(Me.GroupHospital, 0, 4)
        Me.ReceiptValueHeader.SetColumnSpan(Me.GroupHospital, 4)
        Me.GroupHospital.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupHospital.ShowCaption = False
        Me.GroupHospital.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupHospital.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupHospital.Size = New System.Drawing.Size(258, 26)
        Me.HospitalRow.Name = "HospitalRow"
        Me.HospitalRow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HospitalRow.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.HospitalRow.ColumnCount = 2
        Me.HospitalRow.RowCount = 1
        Me.HospitalRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.HospitalRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HospitalRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HospitalRow.Controls.Add(Me.LabelControlEnterNo, 0, 0)
        Me.HospitalRow.Controls.Add(Me.EnterNo, 1, 0)
        Me.LabelControlEnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EnterNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnterNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupHospital.Controls.Add(Me.HospitalRow)
        For Each receiptValueLabel As DevExpress.XtraEditors.LabelControl In New DevExpress.XtraEditors.LabelControl() {Me.LabelControl1, Me.LabelControl7, Me.LabelControl10, Me.LabelControl13, Me.LabelReminderDate, Me.LabelReminderNote, Me.LabelProject, Me.LabelBranch, Me.LabelControl37, Me.LabelControl56, Me.LabelControl2, Me.LabelControl3, Me.LabelControl5, Me.LabelControl27, Me.LabelPartyDa, Me.LabelPartyMa, Me.LabelControl4, Me.LabelControl9, Me.LabelControl6, Me.LabelControlEnterNo}
            receiptValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
            receiptValueLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
            receiptValueLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            receiptValueLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            receiptValueLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            receiptValueLabel.Appearance.Options.UseTextOptions = True
        Next
        Me.LabelControl8.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl8.Appearance.Options.UseTextOptions = True
        Me.EsalNote.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.EsalNote.Properties.WordWrap = True
        For Each receiptValueInput As System.Windows.Forms.Control In New System.Windows.Forms.Control() {Me.CurrName, Me.CurrEsalAlQema, Me.CurrEsalAlkhasm, Me.AlqemaText}
            receiptValueInput.Dock = System.Windows.Forms.DockStyle.Fill
            receiptValueInput.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Next
        For Each receiptHeaderLabel As DevExpress.XtraEditors.LabelControl In New DevExpress.XtraEditors.LabelControl() {Me.LabelControl4, Me.LabelControl9, Me.LabelControl6}
            receiptHeaderLabel.Dock = System.Windows.Forms.DockStyle.Fill
            receiptHeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
            receiptHeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            receiptHeaderLabel.Appearance.Options.UseTextOptions = True
        Next
        '
        'ReceiptNoteLayout
        '
        Me.ReceiptNoteLayout.Name = "ReceiptNoteLayout"
        Me.ReceiptNoteLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptNoteLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptNoteLayout.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ReceiptNoteLayout.ColumnCount = 2
        Me.ReceiptNoteLayout.RowCount = 1
        Me.ReceiptNoteLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.ReceiptNoteLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptNoteLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptNoteLayout.Controls.Add(Me.LabelControl8, 0, 0)
        Me.ReceiptNoteLayout.Controls.Add(Me.EsalNote, 1, 0)
        Me.LabelControl8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl8.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl8.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.LabelControl8.Appearance.Options.UseTextOptions = True
        Me.EsalNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GarmetraAmalName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GarmetraAmalHarakaType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPageNote.Controls.Add(Me.ReceiptNoteLayout)
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.MinimumSize = New System.Drawing.Size(0, 80)
        Me.ReceiptValueLayout.Controls.Add(Me.ReceiptValueHeader, 0, 0)
        Me.ReceiptValueLayout.Controls.Add(Me.XtraTabControl1, 0, 1)
        Me.GroupQema.Controls.Add(Me.ReceiptValueLayout)
        '
        'ReceiptIdentityHeader
        '
        Me.ReceiptIdentityHeader.Name = "ReceiptIdentityHeader"
        Me.ReceiptIdentityHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReceiptIdentityHeader.AutoSize = True
        Me.ReceiptIdentityHeader.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReceiptIdentityHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptIdentityHeader.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.ReceiptIdentityHeader.ColumnCount = 4
        Me.ReceiptIdentityHeader.RowCount = 5
        Me.ReceiptIdentityHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.ReceiptIdentityHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ReceiptIdentityHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.ReceiptIdentityHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        For receiptHeaderRowIndex As Integer = 0 To 2
            Me.ReceiptIdentityHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, Me.ReceiptHeaderRowHeight))
        Next
        Me.ReceiptIdentityHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ReceiptIdentityHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ReceiptNumberCell.Name = "ReceiptNumberCell"
        Me.ReceiptNumberCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptNumberCell.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ReceiptNumberCell.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptNumberCell.ColumnCount = 4
        Me.ReceiptNumberCell.RowCount = 1
        Me.ReceiptNumberCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ReceiptNumberCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.ReceiptNumberCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.ReceiptNumberCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptNumberCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptNumberCell.Controls.Add(Me.ReceiptNumberCluster, 0, 0)
        Me.ReceiptNumberCell.Controls.Add(Me.BtnSearchEsal, 2, 0)
        Me.ReceiptNumberCluster.Name = "ReceiptNumberCluster"
        Me.ReceiptNumberCluster.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReceiptNumberCluster.Controls.Add(Me.BtnPrev)
        Me.ReceiptNumberCluster.Controls.Add(Me.BtnNext)
        Me.ReceiptNumberCluster.Controls.Add(Me.EsalID)
        Me.ReceiptNumberCluster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptNumberCluster.Location = New System.Drawing.Point(0, 4)
        Me.ReceiptNumberCluster.Margin = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.ReceiptNumberCluster.Size = New System.Drawing.Size(150, 26)
        Me.ReceiptNumberCluster.TabIndex = 0
        Me.ReceiptDateCell.Name = "ReceiptDateCell"
        Me.ReceiptDateCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptDateCell.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ReceiptDateCell.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptDateCell.ColumnCount = 3
        Me.ReceiptDateCell.RowCount = 1
        Me.ReceiptDateCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptDateCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.ReceiptDateCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.ReceiptDateCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptDateCell.Controls.Add(Me.DocumentDate, 0, 0)
        Me.ReceiptDateCell.Controls.Add(Me.SaveTime, 1, 0)
        Me.ReceiptDateCell.Controls.Add(Me.BtnReportDesigner, 2, 0)
        Me.ReceiptReminderCell.Name = "ReceiptReminderCell"
        Me.ReceiptReminderCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptReminderCell.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ReceiptReminderCell.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReceiptReminderCell.ColumnCount = 2
        Me.ReceiptReminderCell.RowCount = 1
        Me.ReceiptReminderCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptReminderCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ReceiptReminderCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptReminderCell.Controls.Add(Me.ReminderDate, 0, 0)
        Me.ReceiptReminderCell.Controls.Add(Me.ReminderTime, 1, 0)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl1, 0, 0)
        Me.ReceiptIdentityHeader.Controls.Add(Me.ReceiptNumberCell, 1, 0)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl7, 2, 0)
        Me.ReceiptIdentityHeader.Controls.Add(Me.ReceiptDateCell, 3, 0)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl10, 0, 1)
        Me.ReceiptIdentityHeader.Controls.Add(Me.DocumentNo, 1, 1)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl13, 2, 1)
        Me.ReceiptIdentityHeader.Controls.Add(Me.QaidID, 3, 1)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelReminderDate, 0, 2)
        Me.ReceiptIdentityHeader.Controls.Add(Me.ReceiptReminderCell, 1, 2)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelReminderNote, 2, 2)
        Me.ReceiptIdentityHeader.Controls.Add(Me.ReminderNote, 3, 2)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelProject, 0, 3)
        Me.ReceiptIdentityHeader.Controls.Add(Me.ProjectName, 1, 3)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelBranch, 2, 3)
        Me.ReceiptIdentityHeader.Controls.Add(Me.BranchName, 3, 3)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl37, 0, 4)
        Me.ReceiptIdentityHeader.Controls.Add(Me.GarmetraAmalName, 1, 4)
        Me.ReceiptIdentityHeader.Controls.Add(Me.LabelControl56, 2, 4)
        Me.ReceiptIdentityHeader.Controls.Add(Me.GarmetraAmalHarakaType, 3, 4)
        For Each receiptHeaderControl As System.Windows.Forms.Control In Me.ReceiptIdentityHeader.Controls
            receiptHeaderControl.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Next
        Me.ReceiptNumberCluster.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnSearchEsal.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.LabelBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Controls.Add(Me.ReceiptIdentityHeader)
        Me.GroupControl1.AutoSize = True
        Me.GroupControl1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        '
        'ReceiptBodyGrid
        '
        Me.ReceiptBodyGrid.Name = "ReceiptBodyGrid"
        Me.ReceiptBodyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiptBodyGrid.Padding = New System.Windows.Forms.Padding(2)
        Me.ReceiptBodyGrid.ColumnCount = 1
        Me.ReceiptBodyGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptBodyGrid.RowCount = 4
        Me.ReceiptBodyGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReceiptBodyGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReceiptBodyGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReceiptBodyGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReceiptBodyGrid.Controls.Add(Me.GroupControl1, 0, 0)
        Me.ReceiptBodyGrid.Controls.Add(Me.GroupDa, 0, 1)
        Me.ReceiptBodyGrid.Controls.Add(Me.GroupQema, 0, 2)
        Me.ReceiptBodyGrid.Controls.Add(Me.GroupMa, 0, 3)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupQema.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupQema.ShowCaption = False
        For Each receiptBodyGroup As DevExpress.XtraEditors.GroupControl In New DevExpress.XtraEditors.GroupControl() {Me.GroupControl1, Me.GroupDa, Me.GroupQema, Me.GroupMa}
            receiptBodyGroup.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Next
        '
        'LblTitel
        '
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "EsalID"
        Me.SaveStatus.RecordNumberControlName = "DocumentNo"
        Me.SaveStatus.RecordTitleControlName = "LblTitel"
        Me.SaveStatus.TrackedInputControlNames = "DocumentNo;DocumentDate;TreeName_ma;TreeName_da;TreeCostName_ma;TreeCostName_da;" &
    "CurrName;CurrSarf;CurrEsalAlQema;CurrEsalAlkhasm;EsalNote;PartyName_ma;PartyName_" &
    "da;ProjectName;BranchName;ReminderNote;WelvezoDriverName;WelvezoNaqlCityName;Esmen" &
    "tHomola;WelvezoFatoraNo;WelvezoAlwaznCard;WelvezoNaqlListPrice;WelvezoNisba;EnterNo;" &
    "GarmetraAmalID"
        '
        'FrmEsal
        '
        Me.Controls.Add(Me.ReceiptBodyGrid)
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Width = 30
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        '
        'ReceiptBalanceScopeLabel
        '
        Me.ReceiptBalanceScopeLabel.Name = "ReceiptBalanceScopeLabel"
        Me.ReceiptBalanceScopeLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReceiptBalanceScopeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReceiptBalanceScopeLabel.Height = 22
        Me.ReceiptBalanceScopeLabel.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ReceiptBalanceScopeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReceiptBalanceScopeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReceiptBalanceScopeLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReceiptBalanceScopeLabel.Appearance.Options.UseTextOptions = True
        Me.ReceiptBalanceScopeLabel.Text = "رصيد الحساب"
        Me.ReceiptBalanceScopeLabel.Visible = False
        Me.Controls.Add(Me.ReceiptBalanceScopeLabel)
        Me.Controls.Add(Me.LblTitel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(706, 660)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmEsal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الإيصالات"
        Me.Text = "الإيصالات"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ReceiptNumberCluster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReceiptNumberCluster.ResumeLayout(False)
        Me.ReceiptNumberCluster.PerformLayout()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupHospital, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupHospital.ResumeLayout(False)
        Me.GroupHospital.PerformLayout()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.GroupQema, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupQema.ResumeLayout(False)
        Me.GroupQema.PerformLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPageNote.ResumeLayout(False)
        Me.XtraTabPageNote.PerformLayout()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPageWelvezo.ResumeLayout(False)
        Me.XtraTabPageWelvezo.PerformLayout()
        CType(Me.WelvezoNaqlCityID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoSafy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoTotal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlListPrice.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlCityName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoFatoraNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoHomola.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoAlwaznCard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPageFatora.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHideTreeMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupDefultCurrQema, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDefultCurrQema.ResumeLayout(False)
        CType(Me.EsalAlQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalAlkhasm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrSarf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlqemaText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrEsalAlkhasm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrEsalAlQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupDa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDa.ResumeLayout(False)
        Me.GroupDa.PerformLayout()
        CType(Me.TreeID_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMelsavel_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupMa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupMa.ResumeLayout(False)
        Me.GroupMa.PerformLayout()
        CType(Me.TreeCostID_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMelsavel_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
