<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmissionDischarge
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmissionDischarge))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.PatientLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PatientText = New DevExpress.XtraEditors.TextEdit()
        Me.RoomLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoomText = New DevExpress.XtraEditors.TextEdit()
        Me.EnterLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EnterText = New DevExpress.XtraEditors.TextEdit()
        Me.PriceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PriceText = New DevExpress.XtraEditors.TextEdit()
        Me.ExitDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExitDate = New DevExpress.XtraEditors.DateEdit()
        Me.ExitTimeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExitTime = New DevExpress.XtraEditors.TimeEdit()
        Me.DaysLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DaysText = New DevExpress.XtraEditors.SpinEdit()
        Me.TotalLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TotalText = New DevExpress.XtraEditors.TextEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRecalc = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.ExitDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExitTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DaysText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "إثبات خروج المريض"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "حدد وقت الخروج؛ الأيام تُحسب من الدخول إلى الخروج (أي جزء من يوم = يوم)، ويمكن " & _
    "تعديل الأيام والسعر والقيمة قبل التأكيد."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Name = "EditorsGroup"
        Me.EditorsGroup.Text = "بيانات الخروج"
        Me.EditorsGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.EditorsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.EditorsGroup.AppearanceCaption.Options.UseFont = True
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 5
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PatientLabel
        '
        Me.PatientLabel.Name = "PatientLabel"
        Me.PatientLabel.Text = "المريض :"
        Me.PatientLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PatientLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PatientLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PatientLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PatientLabel.Appearance.Options.UseTextOptions = True
        '
        'PatientText
        '
        Me.PatientText.Name = "PatientText"
        Me.PatientText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PatientText.Properties.AutoHeight = False
        Me.PatientText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PatientText.Properties.Appearance.Options.UseTextOptions = True
        Me.PatientText.Properties.ReadOnly = True
        Me.PatientText.TabStop = False
        Me.PatientText.ToolTip = "المريض ورقم ملفه"
        '
        'RoomLabel
        '
        Me.RoomLabel.Name = "RoomLabel"
        Me.RoomLabel.Text = "الغرفة :"
        Me.RoomLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RoomLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.RoomLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RoomLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RoomLabel.Appearance.Options.UseTextOptions = True
        '
        'RoomText
        '
        Me.RoomText.Name = "RoomText"
        Me.RoomText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RoomText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RoomText.Properties.AutoHeight = False
        Me.RoomText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomText.Properties.Appearance.Options.UseTextOptions = True
        Me.RoomText.Properties.ReadOnly = True
        Me.RoomText.TabStop = False
        Me.RoomText.ToolTip = "الغرفة والسرير من ملف الدخول"
        '
        'EnterLabel
        '
        Me.EnterLabel.Name = "EnterLabel"
        Me.EnterLabel.Text = "الدخول :"
        Me.EnterLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnterLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.EnterLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EnterLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EnterLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.EnterLabel.Appearance.Options.UseTextOptions = True
        '
        'EnterText
        '
        Me.EnterText.Name = "EnterText"
        Me.EnterText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnterText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.EnterText.Properties.AutoHeight = False
        Me.EnterText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EnterText.Properties.Appearance.Options.UseTextOptions = True
        Me.EnterText.Properties.ReadOnly = True
        Me.EnterText.TabStop = False
        Me.EnterText.ToolTip = "تاريخ وساعة الدخول"
        '
        'PriceLabel
        '
        Me.PriceLabel.Name = "PriceLabel"
        Me.PriceLabel.Text = "سعر اليوم :"
        Me.PriceLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PriceLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PriceLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PriceLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PriceLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PriceLabel.Appearance.Options.UseTextOptions = True
        '
        'PriceText
        '
        Me.PriceText.Name = "PriceText"
        Me.PriceText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PriceText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PriceText.Properties.AutoHeight = False
        Me.PriceText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceText.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceText.ToolTip = "سعر اليوم؛ تغييره يعيد حساب القيمة (لمن يملك تغيير سعر البيع)"
        Me.PriceText.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PriceText.Properties.Mask.EditMask = "n3"
        Me.PriceText.Properties.Mask.UseMaskAsDisplayFormat = True
        '
        'ExitDateLabel
        '
        Me.ExitDateLabel.Name = "ExitDateLabel"
        Me.ExitDateLabel.Text = "تاريخ الخروج :"
        Me.ExitDateLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExitDateLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ExitDateLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ExitDateLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ExitDateLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ExitDateLabel.Appearance.Options.UseTextOptions = True
        '
        'ExitDate
        '
        Me.ExitDate.Name = "ExitDate"
        Me.ExitDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExitDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ExitDate.Properties.AutoHeight = False
        Me.ExitDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ExitDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ExitDate.Properties.Buttons.Clear()
        Me.ExitDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ExitDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.ExitDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ExitDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ExitDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ExitDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ExitDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        '
        'ExitTimeLabel
        '
        Me.ExitTimeLabel.Name = "ExitTimeLabel"
        Me.ExitTimeLabel.Text = "ساعة الخروج :"
        Me.ExitTimeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExitTimeLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ExitTimeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ExitTimeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ExitTimeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ExitTimeLabel.Appearance.Options.UseTextOptions = True
        '
        'ExitTime
        '
        Me.ExitTime.Name = "ExitTime"
        Me.ExitTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExitTime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ExitTime.Properties.AutoHeight = False
        Me.ExitTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ExitTime.Properties.Appearance.Options.UseTextOptions = True
        Me.ExitTime.Properties.Buttons.Clear()
        Me.ExitTime.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ExitTime.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.ExitTime.Properties.DisplayFormat.FormatString = "HH:mm"
        Me.ExitTime.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.ExitTime.Properties.EditFormat.FormatString = "HH:mm"
        Me.ExitTime.Properties.MaskSettings.Set("mask", "HH:mm")
        '
        'DaysLabel
        '
        Me.DaysLabel.Name = "DaysLabel"
        Me.DaysLabel.Text = "أيام الغرفة :"
        Me.DaysLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaysLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.DaysLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DaysLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DaysLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.DaysLabel.Appearance.Options.UseTextOptions = True
        '
        'DaysText
        '
        Me.DaysText.Name = "DaysText"
        Me.DaysText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaysText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DaysText.Properties.AutoHeight = False
        Me.DaysText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DaysText.Properties.Appearance.Options.UseTextOptions = True
        Me.DaysText.ToolTip = "أيام الغرفة؛ تُحسب من الدخول إلى الخروج ويمكن تعديلها"
        Me.DaysText.Properties.Buttons.Clear()
        Me.DaysText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        Me.DaysText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Up))
        Me.DaysText.Properties.IsFloatValue = False
        Me.DaysText.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.DaysText.Properties.MaxValue = New Decimal(New Integer() {3650, 0, 0, 0})
        Me.DaysText.Properties.Mask.EditMask = "N00"
        Me.DaysText.Properties.Mask.UseMaskAsDisplayFormat = True
        '
        'TotalLabel
        '
        Me.TotalLabel.Name = "TotalLabel"
        Me.TotalLabel.Text = "قيمة الغرفة :"
        Me.TotalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TotalLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.TotalLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TotalLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.TotalLabel.Appearance.Options.UseTextOptions = True
        '
        'TotalText
        '
        Me.TotalText.Name = "TotalText"
        Me.TotalText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TotalText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TotalText.Properties.AutoHeight = False
        Me.TotalText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalText.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalText.ToolTip = "قيمة الغرفة = الأيام × سعر اليوم؛ تغييرها يعيد حساب سعر اليوم"
        Me.TotalText.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.TotalText.Properties.Mask.EditMask = "n3"
        Me.TotalText.Properties.Mask.UseMaskAsDisplayFormat = True
        '
        'Editors row 0: patient | room
        '
        Me.Editors.Controls.Add(Me.PatientLabel, 0, 0)
        Me.Editors.Controls.Add(Me.PatientText, 1, 0)
        Me.Editors.Controls.Add(Me.RoomLabel, 2, 0)
        Me.Editors.Controls.Add(Me.RoomText, 3, 0)
        '
        'Editors row 1: enter | price
        '
        Me.Editors.Controls.Add(Me.EnterLabel, 0, 1)
        Me.Editors.Controls.Add(Me.EnterText, 1, 1)
        Me.Editors.Controls.Add(Me.PriceLabel, 2, 1)
        Me.Editors.Controls.Add(Me.PriceText, 3, 1)
        '
        'Editors row 2: exit date | exit time
        '
        Me.Editors.Controls.Add(Me.ExitDateLabel, 0, 2)
        Me.Editors.Controls.Add(Me.ExitDate, 1, 2)
        Me.Editors.Controls.Add(Me.ExitTimeLabel, 2, 2)
        Me.Editors.Controls.Add(Me.ExitTime, 3, 2)
        '
        'Editors row 3: days | total
        '
        Me.Editors.Controls.Add(Me.DaysLabel, 0, 3)
        Me.Editors.Controls.Add(Me.DaysText, 1, 3)
        Me.Editors.Controls.Add(Me.TotalLabel, 2, 3)
        Me.Editors.Controls.Add(Me.TotalText, 3, 3)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnConfirm
        '
        Me.BtnConfirm.Name = "BtnConfirm"
        Me.BtnConfirm.AccessibleName = "تأكيد الخروج"
        Me.BtnConfirm.Text = "تأكيد الخروج"
        Me.BtnConfirm.ToolTip = "إغلاق ملف الدخول بوقت الخروج المحدد (F10)"
        Me.BtnConfirm.Size = New System.Drawing.Size(110, 41)
        Me.BtnConfirm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnConfirm.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnConfirm.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnConfirm.Appearance.Options.UseFont = True
        Me.BtnConfirm.ImageOptions.SvgImage = CType(resources.GetObject("BtnConfirm.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnConfirm.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnConfirm.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnRecalc
        '
        Me.BtnRecalc.Name = "BtnRecalc"
        Me.BtnRecalc.AccessibleName = "إعادة الحساب"
        Me.BtnRecalc.Text = "إعادة الحساب"
        Me.BtnRecalc.ToolTip = "إرجاع الأيام والسعر المحسوبين من ملف الدخول"
        Me.BtnRecalc.Size = New System.Drawing.Size(110, 41)
        Me.BtnRecalc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRecalc.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRecalc.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRecalc.Appearance.Options.UseFont = True
        Me.BtnRecalc.ImageOptions.SvgImage = CType(resources.GetObject("BtnRecalc.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRecalc.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRecalc.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands: BtnConfirm first (rightmost)
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnConfirm, Me.BtnRecalc})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 44
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'FrmAdmissionDischarge
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 340)
        Me.MinimumSize = New System.Drawing.Size(680, 360)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmAdmissionDischarge"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | إثبات الخروج"
        CType(Me.TotalText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DaysText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExitTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExitDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExitDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As TableLayoutPanel
    Friend WithEvents PatientLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PatientText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RoomLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EnterLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EnterText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PriceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ExitDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExitDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ExitTimeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExitTime As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents DaysLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DaysText As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents TotalLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TotalText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnConfirm As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRecalc As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
