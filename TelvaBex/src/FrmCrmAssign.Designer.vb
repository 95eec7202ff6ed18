<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCrmAssign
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmAssign))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LblRep = New DevExpress.XtraEditors.LabelControl()
        Me.RepEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblType = New DevExpress.XtraEditors.LabelControl()
        Me.TypeEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblDue = New DevExpress.XtraEditors.LabelControl()
        Me.DueEdit = New DevExpress.XtraEditors.DateEdit()
        Me.LblPriority = New DevExpress.XtraEditors.LabelControl()
        Me.PriorityEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblName = New DevExpress.XtraEditors.LabelControl()
        Me.NameEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LblNotes = New DevExpress.XtraEditors.LabelControl()
        Me.NotesEdit = New DevExpress.XtraEditors.MemoEdit()
        Me.LblParties = New DevExpress.XtraEditors.LabelControl()
        Me.PartiesHost = New System.Windows.Forms.TableLayoutPanel()
        Me.PartiesList = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.PartyButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnAddCustomer = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRemoveParty = New DevExpress.XtraEditors.SimpleButton()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAssign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel.SuspendLayout()
        Me.PartiesHost.SuspendLayout()
        CType(Me.PartiesList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PartyButtons.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.DueEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NameEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotesEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TypeEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriorityEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "تكليف مندوب"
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
        Me.DescriptionLabel.Text = "أنشئ متابعة لمندوب على عميل أو أكثر، ويصله تنبيه فورًا."
        '
        'EditPanel
        '
        Me.EditPanel.Name = "EditPanel"
        Me.EditPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditPanel.Height = 312
        Me.EditPanel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 2)
        Me.EditPanel.ColumnCount = 2
        Me.EditPanel.RowCount = 7
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LblRep
        '
        Me.LblRep.Name = "LblRep"
        Me.LblRep.Text = "المندوب :"
        Me.LblRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblRep.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRep.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblRep.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblRep.Appearance.Options.UseTextOptions = True
        '
        'RepEdit
        '
        Me.RepEdit.Name = "RepEdit"
        Me.RepEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RepEdit.Properties.NullText = "اختر المندوب"
        '
        'LblType
        '
        Me.LblType.Name = "LblType"
        Me.LblType.Text = "نوع المتابعة :"
        Me.LblType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblType.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblType.Appearance.Options.UseTextOptions = True
        '
        'TypeEdit
        '
        Me.TypeEdit.Name = "TypeEdit"
        Me.TypeEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypeEdit.Properties.NullText = "اختر نوع المتابعة"
        '
        'LblDue
        '
        Me.LblDue.Name = "LblDue"
        Me.LblDue.Text = "الموعد :"
        Me.LblDue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblDue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblDue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblDue.Appearance.Options.UseTextOptions = True
        '
        'DueEdit
        '
        Me.DueEdit.Name = "DueEdit"
        Me.DueEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DueEdit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DueEdit.Properties.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.DueEdit.Properties.EditMask = "yyyy/MM/dd HH:mm"
        Me.DueEdit.Properties.VistaDisplayMode = DevExpress.Utils.DefaultBoolean.True
        Me.DueEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'LblPriority
        '
        Me.LblPriority.Name = "LblPriority"
        Me.LblPriority.Text = "الأولوية :"
        Me.LblPriority.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblPriority.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblPriority.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblPriority.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblPriority.Appearance.Options.UseTextOptions = True
        '
        'PriorityEdit
        '
        Me.PriorityEdit.Name = "PriorityEdit"
        Me.PriorityEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PriorityEdit.Properties.NullText = "عادية"
        '
        'LblName
        '
        Me.LblName.Name = "LblName"
        Me.LblName.Text = "الموضوع * :"
        Me.LblName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblName.Appearance.Options.UseTextOptions = True
        '
        'NameEdit
        '
        Me.NameEdit.Name = "NameEdit"
        Me.NameEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NameEdit.Properties.NullValuePrompt = "موضوع المتابعة كما يراه المندوب"
        Me.NameEdit.Properties.NullValuePromptShowForEmptyValue = True
        '
        'LblNotes
        '
        Me.LblNotes.Name = "LblNotes"
        Me.LblNotes.Text = "ملاحظة :"
        Me.LblNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblNotes.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblNotes.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblNotes.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblNotes.Appearance.Options.UseTextOptions = True
        '
        'NotesEdit
        '
        Me.NotesEdit.Name = "NotesEdit"
        Me.NotesEdit.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'EditPanel controls
        '
        Me.EditPanel.Controls.Add(Me.LblRep, 0, 0)
        Me.EditPanel.Controls.Add(Me.RepEdit, 1, 0)
        Me.EditPanel.Controls.Add(Me.LblType, 0, 1)
        Me.EditPanel.Controls.Add(Me.TypeEdit, 1, 1)
        Me.EditPanel.Controls.Add(Me.LblDue, 0, 2)
        Me.EditPanel.Controls.Add(Me.DueEdit, 1, 2)
        Me.EditPanel.Controls.Add(Me.LblPriority, 0, 3)
        Me.EditPanel.Controls.Add(Me.PriorityEdit, 1, 3)
        Me.EditPanel.Controls.Add(Me.LblName, 0, 4)
        Me.EditPanel.Controls.Add(Me.NameEdit, 1, 4)
        Me.EditPanel.Controls.Add(Me.LblNotes, 0, 5)
        Me.EditPanel.Controls.Add(Me.NotesEdit, 1, 5)
        '
        'LblParties
        '
        Me.LblParties.Name = "LblParties"
        Me.LblParties.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblParties.Height = 28
        Me.LblParties.Padding = New System.Windows.Forms.Padding(10, 4, 10, 0)
        Me.LblParties.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblParties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblParties.Appearance.Options.UseFont = True
        Me.LblParties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblParties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblParties.Appearance.Options.UseTextOptions = True
        Me.LblParties.Text = "العملاء — علّم من يخصهم التكليف :"
        '
        'PartiesHost
        '
        Me.PartiesHost.Name = "PartiesHost"
        Me.PartiesHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartiesHost.Padding = New System.Windows.Forms.Padding(10, 2, 10, 6)
        Me.PartiesHost.ColumnCount = 2
        Me.PartiesHost.RowCount = 1
        Me.PartiesHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PartiesHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 124.0!))
        Me.PartiesHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PartiesList
        '
        Me.PartiesList.Name = "PartiesList"
        Me.PartiesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartiesList.DisplayMember = "Name"
        Me.PartiesList.ValueMember = "ID"
        '
        'PartyButtons
        '
        Me.PartyButtons.Name = "PartyButtons"
        Me.PartyButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartyButtons.ColumnCount = 1
        Me.PartyButtons.RowCount = 3
        Me.PartyButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PartyButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.PartyButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.PartyButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'BtnAddCustomer
        '
        Me.BtnAddCustomer.Name = "BtnAddCustomer"
        Me.BtnAddCustomer.AccessibleName = "إضافة عميل"
        Me.BtnAddCustomer.Text = "إضافة عميل"
        Me.BtnAddCustomer.ToolTip = "اختيار عميل من البطاقة الموحدة وإضافته إلى قائمة التكليف"
        Me.BtnAddCustomer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddCustomer.Margin = New System.Windows.Forms.Padding(2, 0, 2, 4)
        Me.BtnAddCustomer.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddCustomer.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnAddCustomer.Appearance.Options.UseFont = True
        Me.BtnAddCustomer.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAddCustomerSvg"))))
        Me.BtnAddCustomer.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnAddCustomer.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnRemoveParty
        '
        Me.BtnRemoveParty.Name = "BtnRemoveParty"
        Me.BtnRemoveParty.AccessibleName = "إزالة"
        Me.BtnRemoveParty.Text = "إزالة"
        Me.BtnRemoveParty.ToolTip = "إزالة العميل المحدد (أو المعلَّم) من قائمة التكليف"
        Me.BtnRemoveParty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnRemoveParty.Margin = New System.Windows.Forms.Padding(2, 0, 2, 4)
        Me.BtnRemoveParty.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveParty.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnRemoveParty.Appearance.Options.UseFont = True
        Me.BtnRemoveParty.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRemoveSvg"))))
        Me.BtnRemoveParty.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnRemoveParty.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'PartyButtons controls
        '
        Me.PartyButtons.Controls.Add(Me.BtnAddCustomer, 0, 0)
        Me.PartyButtons.Controls.Add(Me.BtnRemoveParty, 0, 1)
        '
        'PartiesHost controls
        '
        Me.PartiesHost.Controls.Add(Me.PartiesList, 0, 0)
        Me.PartiesHost.Controls.Add(Me.PartyButtons, 1, 0)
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
        'BtnAssign
        '
        Me.BtnAssign.Name = "BtnAssign"
        Me.BtnAssign.AccessibleName = "تكليف"
        Me.BtnAssign.Text = "تكليف"
        Me.BtnAssign.ToolTip = "إنشاء المتابعة للمندوب على العملاء المعلَّمين وإرسال تنبيه له"
        Me.BtnAssign.Size = New System.Drawing.Size(130, 41)
        Me.BtnAssign.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAssign.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssign.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.BtnAssign.Appearance.Options.UseFont = True
        Me.BtnAssign.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAssignSvg"))))
        Me.BtnAssign.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAssign.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إلغاء التكليف وإغلاق الحوار"
        Me.BtnCancel.Size = New System.Drawing.Size(130, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCancelSvg"))))
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands controls
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnAssign, Me.BtnCancel})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 28
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "..."
        '
        'FrmCrmAssign
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 660)
        Me.MinimumSize = New System.Drawing.Size(620, 560)
        Me.Controls.Add(Me.PartiesHost)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.LblParties)
        Me.Controls.Add(Me.EditPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmAssign"
        Me.CancelButton = Me.BtnCancel
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | تكليف مندوب"
        Me.EditPanel.ResumeLayout(False)
        Me.PartiesHost.ResumeLayout(False)
        CType(Me.PartiesList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PartyButtons.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.DueEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NameEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotesEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TypeEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriorityEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EditPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblRep As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RepEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TypeEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblDue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DueEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblPriority As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriorityEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NameEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblNotes As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NotesEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblParties As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PartiesHost As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PartiesList As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents PartyButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnAddCustomer As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRemoveParty As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAssign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
