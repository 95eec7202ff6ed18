Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.QaidHeaderTable.Controls.Add(Me.QaidSequencePanel, 2, 0)
        Me.QaidHeaderTable.Controls.Add(Me.LabelControl1, 1, 0)
        Me.QaidHeaderTable.Controls.Add(Me.BtnSearchQaid, 3, 0)
        Me.QaidHeaderTable.Controls.Add(Me.LabelControl13, 4, 0)
        Me.QaidHeaderTable.Controls.Add(Me.QaidID, 5, 0)
        Me.QaidHeaderTable.Controls.Add(Me.LabelControl14, 6, 0)
        Me.QaidHeaderTable.Controls.Add(Me.DocumentNo, 7, 0)
        Me.QaidHeaderTable.Controls.Add(Me.LabelControl7, 8, 0)
        Me.QaidHeaderTable.Controls.Add(Me.DocumentDate, 9, 0)
        Me.QaidHeaderTable.Controls.Add(Me.SaveTime, 12, 0)
        Me.QaidHeaderTable.Controls.Add(Me.BtnGetTreeMelsavel, 0, 1)
        Me.QaidHeaderTable.Controls.Add(Me.LabelControl4, 1, 1)
        Me.QaidHeaderTable.Controls.Add(Me.QaidNote, 2, 1)
        Me.QaidHeaderTable.Controls.Add(Me.LabelReminderDate, 1, 2)
        Me.QaidHeaderTable.Controls.Add(Me.ReminderDate, 2, 2)
        Me.QaidHeaderTable.Controls.Add(Me.ReminderTime, 3, 2)
        Me.QaidHeaderTable.Controls.Add(Me.LabelReminderNote, 4, 2)
        Me.QaidHeaderTable.Controls.Add(Me.ReminderNote, 5, 2)
        Me.QaidHeaderTable.Controls.Add(Me.LabelBranch, 13, 2)
        Me.QaidHeaderTable.Controls.Add(Me.BranchName, 14, 2)
        Me.QaidHeaderTable.Location = New System.Drawing.Point(6, 23)
        Me.QaidHeaderTable.Name = "QaidHeaderTable"
        Me.QaidHeaderTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.QaidHeaderTable.RowCount = 3
        Me.QaidHeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.QaidHeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.QaidHeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.QaidHeaderTable.SetColumnSpan(Me.QaidNote, 13)
        Me.QaidHeaderTable.SetColumnSpan(Me.ReminderNote, 8)
        Me.QaidHeaderTable.Size = New System.Drawing.Size(926, 88)
        Me.QaidHeaderTable.TabIndex = 0
        '
        'QaidSequencePanel
        '
        Me.QaidSequencePanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QaidSequencePanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.QaidSequencePanel.Controls.Add(Me.BtnPrev)
        Me.QaidSequencePanel.Controls.Add(Me.BtnNext)
        Me.QaidSequencePanel.Controls.Add(Me.QaidMalyID)
        Me.QaidSequencePanel.Location = New System.Drawing.Point(114, 5)
        Me.QaidSequencePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.QaidSequencePanel.Name = "QaidSequencePanel"
        Me.QaidSequencePanel.Size = New System.Drawing.Size(104, 22)
        Me.QaidSequencePanel.TabIndex = 2
        '
        'ChKhazenaQemaDate
        '
        Me.ChKhazenaQemaDate.EnterMoveNextControl = True
        Me.ChKhazenaQemaDate.Location = New System.Drawing.Point(195, 251)
        Me.ChKhazenaQemaDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChKhazenaQemaDate.Name = "ChKhazenaQemaDate"
        Me.ChKhazenaQemaDate.Properties.AutoWidth = True
        Me.ChKhazenaQemaDate.Properties.Caption = "تسوية بتاريخ سابق"
        Me.ChKhazenaQemaDate.Size = New System.Drawing.Size(130, 20)
        Me.ChKhazenaQemaDate.TabIndex = 21
        Me.ChKhazenaQemaDate.TabStop = False
        Me.ChKhazenaQemaDate.ToolTip = "يُحسب الرصيد حتى التاريخ والوقت المحددين"
        Me.ChKhazenaQemaDate.Visible = False
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(505, 32)
        Me.LabelControl14.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl14.TabIndex = 7
        Me.LabelControl14.Text = "رقم المستند :"
        '
        'DocumentNo
        '
        Me.DocumentNo.EnterMoveNextControl = True
        Me.DocumentNo.Location = New System.Drawing.Point(414, 27)
        Me.DocumentNo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DocumentNo.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.DocumentNo.Name = "DocumentNo"
        Me.DocumentNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DocumentNo.Size = New System.Drawing.Size(87, 22)
        Me.DocumentNo.TabIndex = 8
        Me.DocumentNo.TabStop = False
        '
        'BtnGetTreeMelsavel
        '
        Me.BtnGetTreeMelsavel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnGetTreeMelsavel.Appearance.Options.UseFont = True
        Me.BtnGetTreeMelsavel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnGetTreeMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BtnGetTreeMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGetTreeMelsavel.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnGetTreeMelsavel.Location = New System.Drawing.Point(910, 62)
        Me.BtnGetTreeMelsavel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnGetTreeMelsavel.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.BtnGetTreeMelsavel.Name = "BtnGetTreeMelsavel"
        Me.BtnGetTreeMelsavel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGetTreeMelsavel.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnGetTreeMelsavel.Size = New System.Drawing.Size(20, 20)
        Me.BtnGetTreeMelsavel.TabIndex = 21
        Me.BtnGetTreeMelsavel.TabStop = False
        Me.BtnGetTreeMelsavel.ToolTip = "جلب أرصدة أول المدة"
        Me.BtnGetTreeMelsavel.Visible = False
        '
        'QaidNote
        '
        Me.QaidNote.EditValue = ""
        Me.QaidNote.EnterMoveNextControl = True
        Me.QaidNote.Location = New System.Drawing.Point(215, 59)
        Me.QaidNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QaidNote.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.QaidNote.Name = "QaidNote"
        Me.QaidNote.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.QaidNote.Properties.Appearance.Options.UseFont = True
        Me.QaidNote.Size = New System.Drawing.Size(630, 26)
        Me.QaidNote.TabIndex = 0
        Me.QaidNote.TabStop = True
        '
        'LabelReminderDate
        '
        Me.LabelReminderDate.Location = New System.Drawing.Point(851, 94)
        Me.LabelReminderDate.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelReminderDate.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelReminderDate.Name = "LabelReminderDate"
        Me.LabelReminderDate.Size = New System.Drawing.Size(64, 13)
        Me.LabelReminderDate.TabIndex = 87
        Me.LabelReminderDate.Text = "تاريخ التذكير :"
        '
        'KhazenaMelsavelAlbaky
        '
        Me.KhazenaMelsavelAlbaky.EnterMoveNextControl = True
        Me.KhazenaMelsavelAlbaky.Location = New System.Drawing.Point(12, 60)
        Me.KhazenaMelsavelAlbaky.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.KhazenaMelsavelAlbaky.Name = "KhazenaMelsavelAlbaky"
        Me.KhazenaMelsavelAlbaky.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.KhazenaMelsavelAlbaky.Properties.Appearance.Options.UseFont = True
        Me.KhazenaMelsavelAlbaky.Properties.Appearance.Options.UseTextOptions = True
        Me.KhazenaMelsavelAlbaky.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.KhazenaMelsavelAlbaky.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.KhazenaMelsavelAlbaky.Size = New System.Drawing.Size(147, 24)
        Me.KhazenaMelsavelAlbaky.TabIndex = 16
        Me.KhazenaMelsavelAlbaky.TabStop = False
        Me.KhazenaMelsavelAlbaky.Tag = "SkipDirtyEvent"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(167, 65)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(41, 15)
        Me.LabelControl8.TabIndex = 15
        Me.LabelControl8.Text = "الرصيد :"
        '
        'ReminderDate
        '
        Me.ReminderDate.EditValue = Nothing
        Me.ReminderDate.Location = New System.Drawing.Point(735, 89)
        Me.ReminderDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderDate.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ReminderDate.Name = "ReminderDate"
        Me.ReminderDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.Size = New System.Drawing.Size(110, 22)
        Me.ReminderDate.TabIndex = 85
        Me.ReminderDate.TabStop = False
        Me.ReminderDate.Tag = "تاريخ التذكير"
        '
        'ReminderTime
        '
        Me.ReminderTime.EditValue = Nothing
        Me.ReminderTime.Location = New System.Drawing.Point(663, 89)
        Me.ReminderTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderTime.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ReminderTime.Name = "ReminderTime"
        Me.ReminderTime.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.ReminderTime.Properties.Appearance.Options.UseTextOptions = True
        Me.ReminderTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReminderTime.Properties.Mask.EditMask = "HH:mm"
        Me.ReminderTime.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReminderTime.Properties.NullText = "الوقت"
        Me.ReminderTime.Size = New System.Drawing.Size(64, 22)
        Me.ReminderTime.TabIndex = 400
        Me.ReminderTime.TabStop = False
        Me.ReminderTime.Tag = "وقت التذكير"
        Me.ReminderTime.ToolTip = "وقت التذكير: بلا وقت يُنبَّه في التاسعة صباحًا، وبوقت يُنبَّه قبله بالدقائق المحد" &
    "دة في الإعدادات"
        '
        'LabelReminderNote
        '
        Me.LabelReminderNote.Location = New System.Drawing.Point(584, 94)
        Me.LabelReminderNote.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelReminderNote.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelReminderNote.Name = "LabelReminderNote"
        Me.LabelReminderNote.Size = New System.Drawing.Size(75, 13)
        Me.LabelReminderNote.TabIndex = 88
        Me.LabelReminderNote.Text = "ملاحظة التذكير :"
        '
        'TxtUserKhazenaQema
        '
        Me.TxtUserKhazenaQema.EditValue = "قيمة الخزينة"
        Me.TxtUserKhazenaQema.Location = New System.Drawing.Point(12, 250)
        Me.TxtUserKhazenaQema.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.TxtUserKhazenaQema.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtUserKhazenaQema.Name = "TxtUserKhazenaQema"
        Me.TxtUserKhazenaQema.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUserKhazenaQema.Properties.Appearance.Options.UseFont = True
        Me.TxtUserKhazenaQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtUserKhazenaQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.TxtUserKhazenaQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtUserKhazenaQema.Properties.MaxLength = 14
        Me.TxtUserKhazenaQema.Properties.ReadOnly = True
        Me.TxtUserKhazenaQema.Size = New System.Drawing.Size(173, 22)
        Me.TxtUserKhazenaQema.TabIndex = 12
        Me.TxtUserKhazenaQema.TabStop = False
        Me.TxtUserKhazenaQema.Visible = False
        '
        'GroupQaidRow
        '
        Me.GroupQaidRow.Controls.Add(Me.QaidProjectID)
        Me.GroupQaidRow.Controls.Add(Me.QaidProjectItemID)
        Me.GroupQaidRow.Controls.Add(Me.QaidProjectName)
        Me.GroupQaidRow.Controls.Add(Me.LabelQaidProject)
        Me.GroupQaidRow.Controls.Add(Me.GroupGarmetraAmal)
        Me.GroupQaidRow.Controls.Add(Me.GroupErad)
        Me.GroupQaidRow.Controls.Add(Me.BtnKashfHesab)
        Me.GroupQaidRow.Controls.Add(Me.BtnAddTreeHesab)
        Me.GroupQaidRow.Controls.Add(Me.TreeID)
        Me.GroupQaidRow.Controls.Add(Me.LabelControl10)
        Me.GroupQaidRow.Controls.Add(Me.GroupDefultCurrQema)
        Me.GroupQaidRow.Controls.Add(Me.CurrSarf)
        Me.GroupQaidRow.Controls.Add(Me.TreeCostID)
        Me.GroupQaidRow.Controls.Add(Me.CurrID)
        Me.GroupQaidRow.Controls.Add(Me.TreeCostName)
        Me.GroupQaidRow.Controls.Add(Me.CurrName)
        Me.GroupQaidRow.Controls.Add(Me.LabelControl27)
        Me.GroupQaidRow.Controls.Add(Me.Currda)
        Me.GroupQaidRow.Controls.Add(Me.IDNumber)
        Me.GroupQaidRow.Controls.Add(Me.BtnClearQaidRow)
        Me.GroupQaidRow.Controls.Add(Me.Note)
        Me.GroupQaidRow.Controls.Add(Me.LabelControl9)
        Me.GroupQaidRow.Controls.Add(Me.BtnAddQaidRow)
        Me.GroupQaidRow.Controls.Add(Me.LabelControl6)
        Me.GroupQaidRow.Controls.Add(Me.LabelMa)
        Me.GroupQaidRow.Controls.Add(Me.Currma)
        Me.GroupQaidRow.Controls.Add(Me.TreeName)
        Me.GroupQaidRow.Controls.Add(Me.LabelControl5)
        Me.GroupQaidRow.Controls.Add(Me.SettlementTable)
        Me.GroupQaidRow.Location = New System.Drawing.Point(12, 118)
        Me.GroupQaidRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupQaidRow.Name = "GroupQaidRow"
        Me.GroupQaidRow.Size = New System.Drawing.Size(911, 154)
        Me.GroupQaidRow.TabIndex = 17
        Me.GroupQaidRow.Text = "بيانات الحساب"
        '
        'SettlementTable
        '
        Me.SettlementTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 110.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 110.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!)})
        Me.SettlementTable.Controls.Add(Me.LabelSettlementAccount)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementCounter)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementBook)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementBookValue)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementAmount)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementLeft)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementDiff)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementDiffValue)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementCurrency)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementCost)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementRate)
        Me.SettlementTable.Controls.Add(Me.LabelSettlementNote)
        Me.SettlementTable.Controls.Add(Me.SettlementButtonsTable)
        Me.SettlementTable.Controls.Add(Me.SettlementAccountTable)
        Me.SettlementTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettlementTable.Location = New System.Drawing.Point(2, 23)
        Me.SettlementTable.Name = "SettlementTable"
        Me.SettlementTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.SettlementTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SettlementTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 0.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 32.0!)})
        Me.SettlementTable.SetColumn(Me.LabelSettlementAccount, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementAccount, 0)
        Me.SettlementTable.SetColumn(Me.LabelSettlementCounter, 2)
        Me.SettlementTable.SetRow(Me.LabelSettlementCounter, 0)
        Me.SettlementTable.SetColumn(Me.LabelSettlementBook, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementBook, 1)
        Me.SettlementTable.SetColumn(Me.LabelSettlementBookValue, 1)
        Me.SettlementTable.SetRow(Me.LabelSettlementBookValue, 1)
        Me.SettlementTable.SetColumn(Me.LabelSettlementAmount, 2)
        Me.SettlementTable.SetRow(Me.LabelSettlementAmount, 1)
        Me.SettlementTable.SetColumn(Me.LabelSettlementLeft, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementLeft, 2)
        Me.SettlementTable.SetColumn(Me.LabelSettlementDiff, 2)
        Me.SettlementTable.SetRow(Me.LabelSettlementDiff, 2)
        Me.SettlementTable.SetColumn(Me.LabelSettlementDiffValue, 3)
        Me.SettlementTable.SetRow(Me.LabelSettlementDiffValue, 2)
        Me.SettlementTable.SetColumn(Me.LabelSettlementCurrency, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementCurrency, 3)
        Me.SettlementTable.SetColumn(Me.LabelSettlementCost, 2)
        Me.SettlementTable.SetRow(Me.LabelSettlementCost, 3)
        Me.SettlementTable.SetColumn(Me.LabelSettlementRate, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementRate, 4)
        Me.SettlementTable.SetColumn(Me.LabelSettlementNote, 0)
        Me.SettlementTable.SetRow(Me.LabelSettlementNote, 5)
        Me.SettlementTable.SetColumn(Me.SettlementButtonsTable, 2)
        Me.SettlementTable.SetRow(Me.SettlementButtonsTable, 6)
        Me.SettlementTable.SetColumn(Me.SettlementAccountTable, 1)
        Me.SettlementTable.SetRow(Me.SettlementAccountTable, 0)
        Me.SettlementTable.SetColumnSpan(Me.SettlementButtonsTable, 2)
        Me.SettlementTable.TabIndex = 91
        Me.SettlementTable.Visible = False
        '
        'LabelSettlementAccount
        '
        Me.LabelSettlementAccount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementAccount.Appearance.Options.UseFont = True
        Me.LabelSettlementAccount.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementAccount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementAccount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementAccount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementAccount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementAccount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementAccount.Name = "LabelSettlementAccount"
        Me.LabelSettlementAccount.Text = "الحساب :"
        '
        'LabelSettlementCounter
        '
        Me.LabelSettlementCounter.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementCounter.Appearance.Options.UseFont = True
        Me.LabelSettlementCounter.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementCounter.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementCounter.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementCounter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementCounter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementCounter.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementCounter.Name = "LabelSettlementCounter"
        Me.LabelSettlementCounter.Text = "الحساب المقابل :"
        '
        'LabelSettlementBook
        '
        Me.LabelSettlementBook.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementBook.Appearance.Options.UseFont = True
        Me.LabelSettlementBook.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementBook.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementBook.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementBook.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementBook.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementBook.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementBook.Name = "LabelSettlementBook"
        Me.LabelSettlementBook.Text = "الرصيد الدفتري :"
        '
        'LabelSettlementBookValue
        '
        Me.LabelSettlementBookValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSettlementBookValue.Appearance.Options.UseFont = True
        Me.LabelSettlementBookValue.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementBookValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementBookValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementBookValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementBookValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementBookValue.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementBookValue.Name = "LabelSettlementBookValue"
        Me.LabelSettlementBookValue.Text = "0.000"
        '
        'LabelSettlementAmount
        '
        Me.LabelSettlementAmount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementAmount.Appearance.Options.UseFont = True
        Me.LabelSettlementAmount.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementAmount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementAmount.Name = "LabelSettlementAmount"
        Me.LabelSettlementAmount.Text = "المبلغ المورَّد :"
        '
        'LabelSettlementLeft
        '
        Me.LabelSettlementLeft.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementLeft.Appearance.Options.UseFont = True
        Me.LabelSettlementLeft.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementLeft.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementLeft.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementLeft.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementLeft.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementLeft.Name = "LabelSettlementLeft"
        Me.LabelSettlementLeft.Text = "المتبقي في الخزينة :"
        '
        'LabelSettlementDiff
        '
        Me.LabelSettlementDiff.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementDiff.Appearance.Options.UseFont = True
        Me.LabelSettlementDiff.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementDiff.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementDiff.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementDiff.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementDiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementDiff.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementDiff.Name = "LabelSettlementDiff"
        Me.LabelSettlementDiff.Text = "الفرق :"
        '
        'LabelSettlementDiffValue
        '
        Me.LabelSettlementDiffValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSettlementDiffValue.Appearance.Options.UseFont = True
        Me.LabelSettlementDiffValue.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementDiffValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementDiffValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementDiffValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementDiffValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementDiffValue.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementDiffValue.Name = "LabelSettlementDiffValue"
        Me.LabelSettlementDiffValue.Text = "مطابق"
        '
        'LabelSettlementCurrency
        '
        Me.LabelSettlementCurrency.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementCurrency.Appearance.Options.UseFont = True
        Me.LabelSettlementCurrency.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementCurrency.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementCurrency.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementCurrency.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementCurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementCurrency.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementCurrency.Name = "LabelSettlementCurrency"
        Me.LabelSettlementCurrency.Text = "العملة :"
        '
        'LabelSettlementCost
        '
        Me.LabelSettlementCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementCost.Appearance.Options.UseFont = True
        Me.LabelSettlementCost.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementCost.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementCost.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementCost.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementCost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementCost.Name = "LabelSettlementCost"
        Me.LabelSettlementCost.Text = "مركز التكلفة :"
        '
        'LabelSettlementRate
        '
        Me.LabelSettlementRate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementRate.Appearance.Options.UseFont = True
        Me.LabelSettlementRate.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementRate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementRate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementRate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementRate.Name = "LabelSettlementRate"
        Me.LabelSettlementRate.Text = "سعر الصرف :"
        '
        'LabelSettlementNote
        '
        Me.LabelSettlementNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelSettlementNote.Appearance.Options.UseFont = True
        Me.LabelSettlementNote.Appearance.Options.UseTextOptions = True
        Me.LabelSettlementNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LabelSettlementNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelSettlementNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelSettlementNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSettlementNote.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSettlementNote.Name = "LabelSettlementNote"
        Me.LabelSettlementNote.Text = "البيان :"
        '
        'SettlementButtonsTable
        '
        Me.SettlementButtonsTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 124.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 124.0!)})
        Me.SettlementButtonsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettlementButtonsTable.Margin = New System.Windows.Forms.Padding(0)
        Me.SettlementButtonsTable.Name = "SettlementButtonsTable"
        Me.SettlementButtonsTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SettlementButtonsTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!)})
        Me.SettlementButtonsTable.TabIndex = 92
        '
        'SettlementAccountTable
        '
        Me.SettlementAccountTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 36.0!)})
        Me.SettlementAccountTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettlementAccountTable.Margin = New System.Windows.Forms.Padding(0)
        Me.SettlementAccountTable.Name = "SettlementAccountTable"
        Me.SettlementAccountTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SettlementAccountTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!)})
        Me.SettlementAccountTable.TabIndex = 93
        '
        'GroupGarmetraAmal
        '
        Me.GroupGarmetraAmal.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupGarmetraAmal.Controls.Add(Me.GarmetraAmalHarakaType)
        Me.GroupGarmetraAmal.Controls.Add(Me.GarmetraAmalName)
        Me.GroupGarmetraAmal.Controls.Add(Me.GarmetraAmalID)
        Me.GroupGarmetraAmal.Controls.Add(Me.LabelControl37)
        Me.GroupGarmetraAmal.Controls.Add(Me.GarmetraAmalState)
        Me.GroupGarmetraAmal.Controls.Add(Me.LabelControl56)
        Me.GroupGarmetraAmal.Location = New System.Drawing.Point(62, 89)
        Me.GroupGarmetraAmal.Name = "GroupGarmetraAmal"
        Me.GroupGarmetraAmal.ShowCaption = False
        Me.GroupGarmetraAmal.Size = New System.Drawing.Size(848, 28)
        Me.GroupGarmetraAmal.TabIndex = 18
        '
        'GarmetraAmalHarakaType
        '
        Me.GarmetraAmalHarakaType.EnterMoveNextControl = True
        Me.GarmetraAmalHarakaType.Location = New System.Drawing.Point(4, 3)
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
        Me.GarmetraAmalHarakaType.Tag = "index"
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.Location = New System.Drawing.Point(263, 2)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GarmetraAmalName.Properties.Appearance.Options.UseFont = True
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(508, 24)
        Me.GarmetraAmalName.TabIndex = 0
        Me.GarmetraAmalName.Tag = ""
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(759, 2)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GarmetraAmalID.Properties.Appearance.Options.UseFont = True
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 24)
        Me.GarmetraAmalID.TabIndex = 52
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl37.Appearance.Options.UseFont = True
        Me.LabelControl37.Location = New System.Drawing.Point(777, 7)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(65, 15)
        Me.LabelControl37.TabIndex = 51
        Me.LabelControl37.Text = "أمر العمل :"
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(747, 2)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GarmetraAmalState.Properties.Appearance.Options.UseFont = True
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 24)
        Me.GarmetraAmalState.TabIndex = 7
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl56
        '
        Me.LabelControl56.Location = New System.Drawing.Point(202, 8)
        Me.LabelControl56.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl56.Name = "LabelControl56"
        Me.LabelControl56.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl56.TabIndex = 1
        Me.LabelControl56.Text = "نوع الحركة :"
        '
        'GroupErad
        '
        Me.GroupErad.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupErad.Controls.Add(Me.TreeID_Erad)
        Me.GroupErad.Controls.Add(Me.TreeName_Erad)
        Me.GroupErad.Controls.Add(Me.LabelControl15)
        Me.GroupErad.Location = New System.Drawing.Point(59, 88)
        Me.GroupErad.Name = "GroupErad"
        Me.GroupErad.ShowCaption = False
        Me.GroupErad.Size = New System.Drawing.Size(847, 33)
        Me.GroupErad.TabIndex = 19
        Me.GroupErad.Visible = False
        '
        'TreeID_Erad
        '
        Me.TreeID_Erad.EnterMoveNextControl = True
        Me.TreeID_Erad.Location = New System.Drawing.Point(386, 5)
        Me.TreeID_Erad.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Erad.Name = "TreeID_Erad"
        Me.TreeID_Erad.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeID_Erad.Properties.Appearance.Options.UseFont = True
        Me.TreeID_Erad.Properties.ReadOnly = True
        Me.TreeID_Erad.Size = New System.Drawing.Size(12, 24)
        Me.TreeID_Erad.TabIndex = 1
        Me.TreeID_Erad.TabStop = False
        Me.TreeID_Erad.ToolTip = "رقم العملية"
        Me.TreeID_Erad.Visible = False
        '
        'TreeName_Erad
        '
        Me.TreeName_Erad.Location = New System.Drawing.Point(7, 5)
        Me.TreeName_Erad.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Erad.Name = "TreeName_Erad"
        Me.TreeName_Erad.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeName_Erad.Properties.Appearance.Options.UseFont = True
        Me.TreeName_Erad.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Erad.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Erad.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Erad.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeName_Erad.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Erad.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Erad.Size = New System.Drawing.Size(391, 24)
        Me.TreeName_Erad.TabIndex = 2
        Me.TreeName_Erad.Tag = "*"
        '
        'LabelControl15
        '
        Me.LabelControl15.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl15.Appearance.Options.UseFont = True
        Me.LabelControl15.Location = New System.Drawing.Point(405, 10)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(84, 15)
        Me.LabelControl15.TabIndex = 0
        Me.LabelControl15.Text = "الحساب المقابل :"
        '
        'IsQaidFirst
        '
        Me.IsQaidFirst.EnterMoveNextControl = True
        Me.IsQaidFirst.Location = New System.Drawing.Point(76, 28)
        Me.IsQaidFirst.Name = "IsQaidFirst"
        Me.IsQaidFirst.Properties.AutoWidth = True
        Me.IsQaidFirst.Properties.Caption = "قيد افتتاحي"
        Me.IsQaidFirst.Properties.ValueChecked = 1
        Me.IsQaidFirst.Properties.ValueUnchecked = 0
        Me.IsQaidFirst.Size = New System.Drawing.Size(100, 20)
        Me.IsQaidFirst.TabIndex = 20
        Me.IsQaidFirst.TabStop = False
        Me.IsQaidFirst.ToolTip = "علامة القيد الافتتاحي (أرصدة أول المدة)"
        Me.IsQaidFirst.Visible = False
        '
    End Sub

End Class
