<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCrmCompose
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmCompose))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.DetailsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DetailsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblRecipient = New DevExpress.XtraEditors.LabelControl()
        Me.ContactsEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblTemplate = New DevExpress.XtraEditors.LabelControl()
        Me.TemplatesEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblAttachment = New DevExpress.XtraEditors.LabelControl()
        Me.AttachmentValue = New DevExpress.XtraEditors.LabelControl()
        Me.BtnRemoveAttach = New DevExpress.XtraEditors.SimpleButton()
        Me.MessageGroup = New DevExpress.XtraEditors.GroupControl()
        Me.MessageEdit = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSend = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAttach = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DetailsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DetailsGroup.SuspendLayout()
        Me.DetailsTable.SuspendLayout()
        CType(Me.ContactsEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplatesEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MessageGroup.SuspendLayout()
        CType(Me.MessageEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "مراجعة المستلم والمحتوى"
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
        Me.DescriptionLabel.Text = "تُرسل رسائل واتساب من علاقات العملاء إلى عملاء المنشأة فقط. راجع جهة الاتصال وا" & _
    "لقالب والمرفق قبل الإرسال."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.MessageGroup)
        Me.Body.Controls.Add(Me.DetailsGroup)
        '
        'DetailsGroup
        '
        Me.DetailsGroup.Name = "DetailsGroup"
        Me.DetailsGroup.Text = "بيانات الرسالة"
        Me.DetailsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.DetailsGroup.Height = 140
        Me.DetailsGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.DetailsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.DetailsGroup.AppearanceCaption.Options.UseFont = True
        Me.DetailsGroup.Controls.Add(Me.DetailsTable)
        '
        'DetailsTable
        '
        Me.DetailsTable.Name = "DetailsTable"
        Me.DetailsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.DetailsTable.ColumnCount = 2
        Me.DetailsTable.RowCount = 3
        Me.DetailsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.DetailsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DetailsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.DetailsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.DetailsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'LblRecipient
        '
        Me.LblRecipient.Name = "LblRecipient"
        Me.LblRecipient.Text = "جهة الاتصال :"
        Me.LblRecipient.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblRecipient.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.LblRecipient.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRecipient.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblRecipient.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblRecipient.Appearance.Options.UseTextOptions = True
        '
        'ContactsEdit
        '
        Me.ContactsEdit.Name = "ContactsEdit"
        Me.ContactsEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContactsEdit.Margin = New System.Windows.Forms.Padding(4)
        Me.ContactsEdit.Properties.NullText = "اختر المستلم"
        Me.ContactsEdit.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "جهة الاتصال"), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("WhatsApp", "الرقم")})
        Me.ContactsEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        '
        'LblTemplate
        '
        Me.LblTemplate.Name = "LblTemplate"
        Me.LblTemplate.Text = "القالب :"
        Me.LblTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTemplate.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.LblTemplate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTemplate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblTemplate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTemplate.Appearance.Options.UseTextOptions = True
        '
        'TemplatesEdit
        '
        Me.TemplatesEdit.Name = "TemplatesEdit"
        Me.TemplatesEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplatesEdit.Margin = New System.Windows.Forms.Padding(4)
        Me.TemplatesEdit.Properties.NullText = "اختر قالبًا اختياريًا"
        Me.TemplatesEdit.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "القالب")})
        Me.TemplatesEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        '
        'LblAttachment
        '
        Me.LblAttachment.Name = "LblAttachment"
        Me.LblAttachment.Text = "المرفق :"
        Me.LblAttachment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblAttachment.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.LblAttachment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblAttachment.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblAttachment.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblAttachment.Appearance.Options.UseTextOptions = True
        '
        'AttachmentValue
        '
        Me.AttachmentValue.Name = "AttachmentValue"
        Me.AttachmentValue.Text = "لا يوجد مرفق"
        Me.AttachmentValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttachmentValue.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.AttachmentValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AttachmentValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.AttachmentValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AttachmentValue.Appearance.Options.UseTextOptions = True
        '
        'BtnRemoveAttach
        '
        Me.BtnRemoveAttach.Name = "BtnRemoveAttach"
        Me.BtnRemoveAttach.AccessibleName = "إزالة المرفق"
        Me.BtnRemoveAttach.Text = "إزالة"
        Me.BtnRemoveAttach.ToolTip = "إزالة المرفق المختار"
        Me.BtnRemoveAttach.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnRemoveAttach.Width = 88
        Me.BtnRemoveAttach.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnRemoveAttach.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveAttach.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnRemoveAttach.Appearance.Options.UseFont = True
        Me.BtnRemoveAttach.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRemoveAttachSvg"))))
        Me.BtnRemoveAttach.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnRemoveAttach.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.DetailsTable.Controls.Add(Me.LblRecipient, 0, 0)
        Me.DetailsTable.Controls.Add(Me.ContactsEdit, 1, 0)
        Me.DetailsTable.Controls.Add(Me.LblTemplate, 0, 1)
        Me.DetailsTable.Controls.Add(Me.TemplatesEdit, 1, 1)
        Me.DetailsTable.Controls.Add(Me.LblAttachment, 0, 2)
        Me.DetailsTable.Controls.Add(Me.AttachmentValue, 1, 2)
        Me.AttachmentValue.Controls.Add(Me.BtnRemoveAttach)
        '
        'MessageGroup
        '
        Me.MessageGroup.Name = "MessageGroup"
        Me.MessageGroup.Text = "نص الرسالة — معاينة ما سيصل العميل"
        Me.MessageGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessageGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.MessageGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.MessageGroup.AppearanceCaption.Options.UseFont = True
        Me.MessageGroup.Controls.Add(Me.MessageEdit)
        '
        'MessageEdit
        '
        Me.MessageEdit.Name = "MessageEdit"
        Me.MessageEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessageEdit.Margin = New System.Windows.Forms.Padding(4)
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
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSend, Me.BtnAttach, Me.BtnCancel})
        '
        'BtnSend
        '
        Me.BtnSend.Name = "crmSend"
        Me.BtnSend.AccessibleName = "إرسال"
        Me.BtnSend.Text = "إرسال"
        Me.BtnSend.ToolTip = "مراجعة المستلم والمحتوى ثم إضافة الرسالة إلى طابور الإرسال"
        Me.BtnSend.Size = New System.Drawing.Size(104, 41)
        Me.BtnSend.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSend.Enabled = False
        Me.BtnSend.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSend.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSend.Appearance.Options.UseFont = True
        Me.BtnSend.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSendSvg"))))
        Me.BtnSend.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSend.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnAttach
        '
        Me.BtnAttach.Name = "BtnAttach"
        Me.BtnAttach.AccessibleName = "إرفاق"
        Me.BtnAttach.Text = "إرفاق"
        Me.BtnAttach.ToolTip = "اختيار مستند أو صورة لمشاركتها مع العميل"
        Me.BtnAttach.Size = New System.Drawing.Size(104, 41)
        Me.BtnAttach.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAttach.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAttach.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAttach.Appearance.Options.UseFont = True
        Me.BtnAttach.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAttachSvg"))))
        Me.BtnAttach.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAttach.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إغلاق نافذة الرسالة دون إرسال"
        Me.BtnCancel.Size = New System.Drawing.Size(104, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCancelSvg"))))
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر جهة الاتصال ثم راجع نص الرسالة قبل الإرسال."
        '
        'FrmCrmCompose
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(744, 584)
        Me.MinimumSize = New System.Drawing.Size(620, 470)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmCompose"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | رسالة واتساب"
        CType(Me.DetailsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailsGroup.ResumeLayout(False)
        Me.DetailsTable.ResumeLayout(False)
        CType(Me.ContactsEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplatesEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MessageGroup.ResumeLayout(False)
        CType(Me.MessageEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents DetailsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DetailsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblRecipient As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ContactsEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblTemplate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemplatesEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblAttachment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachmentValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnRemoveAttach As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MessageGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MessageEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSend As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAttach As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
