<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOperationBooking
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOperationBooking))
        Me.HeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.HeaderTitle = New DevExpress.XtraEditors.LabelControl()
        Me.Fields = New System.Windows.Forms.TableLayoutPanel()
        Me.DateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.DateField = New DevExpress.XtraEditors.DateEdit()
        Me.StartCaption = New DevExpress.XtraEditors.LabelControl()
        Me.StartField = New DevExpress.XtraEditors.TimeEdit()
        Me.EndCaption = New DevExpress.XtraEditors.LabelControl()
        Me.EndField = New DevExpress.XtraEditors.TimeEdit()
        Me.PatientCaption = New DevExpress.XtraEditors.LabelControl()
        Me.PatientField = New DevExpress.XtraEditors.ButtonEdit()
        Me.RoomCaption = New DevExpress.XtraEditors.LabelControl()
        Me.RoomField = New DevExpress.XtraEditors.ButtonEdit()
        Me.SurgeonCaption = New DevExpress.XtraEditors.LabelControl()
        Me.SurgeonField = New DevExpress.XtraEditors.ButtonEdit()
        Me.ProcedureCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ProcedureField = New DevExpress.XtraEditors.TextEdit()
        Me.StatusCaption = New DevExpress.XtraEditors.LabelControl()
        Me.StatusField = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.StatusImages = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.TeamCaption = New DevExpress.XtraEditors.LabelControl()
        Me.TeamField = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New DevExpress.XtraEditors.PanelControl()
        Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderPanel.SuspendLayout()
        Me.Fields.SuspendLayout()
        CType(Me.DateField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateField.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EndField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PatientField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SurgeonField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProcedureField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TeamField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.CommandLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.HeaderPanel.Controls.Add(Me.HeaderTitle)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Padding = New System.Windows.Forms.Padding(14, 8, 14, 4)
        Me.HeaderPanel.Size = New System.Drawing.Size(620, 58)
        Me.HeaderPanel.TabIndex = 0
        '
        'HeaderTitle
        '
        Me.HeaderTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitle.Appearance.Options.UseFont = True
        Me.HeaderTitle.Appearance.Options.UseTextOptions = True
        Me.HeaderTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderTitle.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.HeaderTitle.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("HeaderSvg")))))
        Me.HeaderTitle.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.HeaderTitle.Name = "HeaderTitle"
        Me.HeaderTitle.Text = "حجز غرفة العمليات"
        '
        'Fields
        '
        Me.Fields.ColumnCount = 4
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Fields.Controls.Add(Me.DateCaption, 0, 0)
        Me.Fields.Controls.Add(Me.DateField, 1, 0)
        Me.Fields.Controls.Add(Me.StartCaption, 0, 1)
        Me.Fields.Controls.Add(Me.StartField, 1, 1)
        Me.Fields.Controls.Add(Me.EndCaption, 2, 1)
        Me.Fields.Controls.Add(Me.EndField, 3, 1)
        Me.Fields.Controls.Add(Me.PatientCaption, 0, 2)
        Me.Fields.Controls.Add(Me.PatientField, 1, 2)
        Me.Fields.Controls.Add(Me.RoomCaption, 0, 3)
        Me.Fields.Controls.Add(Me.RoomField, 1, 3)
        Me.Fields.Controls.Add(Me.SurgeonCaption, 0, 4)
        Me.Fields.Controls.Add(Me.SurgeonField, 1, 4)
        Me.Fields.Controls.Add(Me.ProcedureCaption, 0, 5)
        Me.Fields.Controls.Add(Me.ProcedureField, 1, 5)
        Me.Fields.Controls.Add(Me.StatusCaption, 0, 6)
        Me.Fields.Controls.Add(Me.StatusField, 1, 6)
        Me.Fields.Controls.Add(Me.TeamCaption, 0, 7)
        Me.Fields.Controls.Add(Me.TeamField, 1, 7)
        Me.Fields.SetColumnSpan(Me.DateField, 3)
        Me.Fields.SetColumnSpan(Me.PatientField, 3)
        Me.Fields.SetColumnSpan(Me.RoomField, 3)
        Me.Fields.SetColumnSpan(Me.SurgeonField, 3)
        Me.Fields.SetColumnSpan(Me.ProcedureField, 3)
        Me.Fields.SetColumnSpan(Me.StatusField, 3)
        Me.Fields.SetColumnSpan(Me.TeamField, 3)
        Me.Fields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fields.Name = "Fields"
        Me.Fields.Padding = New System.Windows.Forms.Padding(14, 6, 14, 6)
        Me.Fields.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Fields.RowCount = 8
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Fields.TabIndex = 1
        '
        'DateCaption
        '
        Me.DateCaption.Appearance.Options.UseTextOptions = True
        Me.DateCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.DateCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DateCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DateCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DateCaption.Name = "DateCaption"
        Me.DateCaption.Text = "التاريخ :"
        '
        'DateField
        '
        Me.DateField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DateField.Margin = New System.Windows.Forms.Padding(3)
        Me.DateField.Name = "DateField"
        Me.DateField.Properties.AutoHeight = False
        Me.DateField.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateField.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateField.Properties.DisplayFormat.FormatString = "dddd  yyyy/MM/dd"
        Me.DateField.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateField.Size = New System.Drawing.Size(200, 34)
        Me.DateField.TabIndex = 0
        '
        'StartCaption
        '
        Me.StartCaption.Appearance.Options.UseTextOptions = True
        Me.StartCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.StartCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StartCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StartCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StartCaption.Name = "StartCaption"
        Me.StartCaption.Text = "من الساعة :"
        '
        'StartField
        '
        Me.StartField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartField.Margin = New System.Windows.Forms.Padding(3)
        Me.StartField.Name = "StartField"
        Me.StartField.Properties.AutoHeight = False
        Me.StartField.Properties.Mask.EditMask = "HH:mm"
        Me.StartField.Properties.DisplayFormat.FormatString = "HH:mm"
        Me.StartField.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StartField.Size = New System.Drawing.Size(200, 34)
        Me.StartField.TabIndex = 1
        '
        'EndCaption
        '
        Me.EndCaption.Appearance.Options.UseTextOptions = True
        Me.EndCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.EndCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EndCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EndCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EndCaption.Name = "EndCaption"
        Me.EndCaption.Text = "إلى :"
        '
        'EndField
        '
        Me.EndField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EndField.Margin = New System.Windows.Forms.Padding(3)
        Me.EndField.Name = "EndField"
        Me.EndField.Properties.AutoHeight = False
        Me.EndField.Properties.Mask.EditMask = "HH:mm"
        Me.EndField.Properties.DisplayFormat.FormatString = "HH:mm"
        Me.EndField.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EndField.Size = New System.Drawing.Size(200, 34)
        Me.EndField.TabIndex = 2
        '
        'PatientCaption
        '
        Me.PatientCaption.Appearance.Options.UseTextOptions = True
        Me.PatientCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PatientCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PatientCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PatientCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientCaption.Name = "PatientCaption"
        Me.PatientCaption.Text = "المريض :"
        '
        'PatientField
        '
        Me.PatientField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PatientField.Margin = New System.Windows.Forms.Padding(3)
        Me.PatientField.Name = "PatientField"
        Me.PatientField.Properties.AutoHeight = False
        Me.PatientField.Properties.Appearance.Options.UseTextOptions = True
        Me.PatientField.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PatientField.Properties.Buttons.Clear()
        Me.PatientField.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.PatientField.Properties.NullValuePrompt = "اضغط للاختيار"
        Me.PatientField.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PatientField.Size = New System.Drawing.Size(200, 34)
        Me.PatientField.TabIndex = 3
        '
        'RoomCaption
        '
        Me.RoomCaption.Appearance.Options.UseTextOptions = True
        Me.RoomCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RoomCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RoomCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RoomCaption.Name = "RoomCaption"
        Me.RoomCaption.Text = "غرفة العمليات :"
        '
        'RoomField
        '
        Me.RoomField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoomField.Margin = New System.Windows.Forms.Padding(3)
        Me.RoomField.Name = "RoomField"
        Me.RoomField.Properties.AutoHeight = False
        Me.RoomField.Properties.Appearance.Options.UseTextOptions = True
        Me.RoomField.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomField.Properties.Buttons.Clear()
        Me.RoomField.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.RoomField.Properties.NullValuePrompt = "اضغط للاختيار"
        Me.RoomField.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.RoomField.Size = New System.Drawing.Size(200, 34)
        Me.RoomField.TabIndex = 4
        '
        'SurgeonCaption
        '
        Me.SurgeonCaption.Appearance.Options.UseTextOptions = True
        Me.SurgeonCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SurgeonCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SurgeonCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SurgeonCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SurgeonCaption.Name = "SurgeonCaption"
        Me.SurgeonCaption.Text = "الجراح :"
        '
        'SurgeonField
        '
        Me.SurgeonField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurgeonField.Margin = New System.Windows.Forms.Padding(3)
        Me.SurgeonField.Name = "SurgeonField"
        Me.SurgeonField.Properties.AutoHeight = False
        Me.SurgeonField.Properties.Appearance.Options.UseTextOptions = True
        Me.SurgeonField.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SurgeonField.Properties.Buttons.Clear()
        Me.SurgeonField.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.SurgeonField.Properties.NullValuePrompt = "اضغط للاختيار"
        Me.SurgeonField.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SurgeonField.Size = New System.Drawing.Size(200, 34)
        Me.SurgeonField.TabIndex = 5
        '
        'ProcedureCaption
        '
        Me.ProcedureCaption.Appearance.Options.UseTextOptions = True
        Me.ProcedureCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ProcedureCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProcedureCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ProcedureCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProcedureCaption.Name = "ProcedureCaption"
        Me.ProcedureCaption.Text = "العملية :"
        '
        'ProcedureField
        '
        Me.ProcedureField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProcedureField.Margin = New System.Windows.Forms.Padding(3)
        Me.ProcedureField.Name = "ProcedureField"
        Me.ProcedureField.Properties.AutoHeight = False
        Me.ProcedureField.Properties.MaxLength = 500
        Me.ProcedureField.Properties.NullValuePrompt = "اسم العملية أو الإجراء"
        Me.ProcedureField.Size = New System.Drawing.Size(200, 34)
        Me.ProcedureField.TabIndex = 6
        '
        'StatusCaption
        '
        Me.StatusCaption.Appearance.Options.UseTextOptions = True
        Me.StatusCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.StatusCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusCaption.Name = "StatusCaption"
        Me.StatusCaption.Text = "الحالة :"
        '
        'StatusField
        '
        Me.StatusField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusField.Margin = New System.Windows.Forms.Padding(3)
        Me.StatusField.Name = "StatusField"
        Me.StatusField.Properties.AutoHeight = False
        Me.StatusField.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StatusField.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مجدولة", "PLANNED", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("جارٍ التنفيذ", "IN_PROGRESS", 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مكتملة", "DONE", 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("ملغاة", "CANCELLED", 3)})
        Me.StatusField.Properties.SmallImages = Me.StatusImages
        Me.StatusField.Size = New System.Drawing.Size(200, 34)
        Me.StatusField.TabIndex = 7
        '
        'StatusImages
        '
        Me.StatusImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.StatusImages.Add("planned", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("PlannedSvg"))))))
        Me.StatusImages.Add("progress", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("ProgressSvg"))))))
        Me.StatusImages.Add("done", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("DoneSvg"))))))
        Me.StatusImages.Add("cancelled", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("CancelledSvg"))))))
        '
        'TeamCaption
        '
        Me.TeamCaption.Appearance.Options.UseTextOptions = True
        Me.TeamCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.TeamCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.TeamCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TeamCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TeamCaption.Name = "TeamCaption"
        Me.TeamCaption.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TeamCaption.Text = "الفريق والملاحظات :"
        '
        'TeamField
        '
        Me.TeamField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TeamField.Margin = New System.Windows.Forms.Padding(3)
        Me.TeamField.Name = "TeamField"
        Me.TeamField.Properties.NullValuePrompt = "أسماء فريق العملية وأي ملاحظة"
        Me.TeamField.TabIndex = 8
        '
        'Commands
        '
        Me.Commands.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Commands.Controls.Add(Me.CommandLayout)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Name = "Commands"
        Me.Commands.Size = New System.Drawing.Size(620, 45)
        Me.Commands.TabIndex = 2
        '
        'CommandLayout
        '
        Me.CommandLayout.ColumnCount = 2
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CommandLayout.Controls.Add(Me.SaveButton, 0, 0)
        Me.CommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommandLayout.Name = "CommandLayout"
        Me.CommandLayout.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.CommandLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CommandLayout.RowCount = 1
        Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.SaveButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("SaveSvg")))))
        Me.SaveButton.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(132, 38)
        Me.SaveButton.TabIndex = 0
        Me.SaveButton.Text = "حفظ الحجز"
        Me.SaveButton.ToolTip = "حفظ الحجز (Ctrl+Enter)"
        '
        'FrmOperationBooking
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 520)
        Me.Controls.Add(Me.Fields)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(560, 500)
        Me.Name = "FrmOperationBooking"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "حجز غرفة العمليات"
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.DateField.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EndField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PatientField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SurgeonField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProcedureField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TeamField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Fields.ResumeLayout(False)
        Me.CommandLayout.ResumeLayout(False)
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents HeaderTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Fields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateField As DevExpress.XtraEditors.DateEdit
    Friend WithEvents StartCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StartField As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents EndCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EndField As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents PatientCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PatientField As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents RoomCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomField As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SurgeonCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SurgeonField As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents ProcedureCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProcedureField As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StatusCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusField As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents StatusImages As DevExpress.Utils.SvgImageCollection
    Friend WithEvents TeamCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TeamField As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
End Class
