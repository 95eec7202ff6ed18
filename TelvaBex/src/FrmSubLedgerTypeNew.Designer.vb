<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSubLedgerTypeNew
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmSubLedgerTypeNew))
        Dim EditorsTable As TableLayoutPanel = New TableLayoutPanel()
        Dim TypeLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim NameLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim NatureLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim ClassLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.TypeEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.NameEditor = New DevExpress.XtraEditors.TextEdit()
        Me.NatureEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ClassEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.HintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHide = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        CType(Me.TypeEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NameEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NatureEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClassEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "أنواع الحسابات التحليلية"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 44
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر «نوع جديد» للإضافة، أو نوعًا أضفته لتعديل اسمه أو إخفائه إن لم يُستعمل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(EditorsTable)
        Me.EditorsGroup.Name = "EditorsGroup"
        Me.EditorsGroup.Text = "بيانات النوع"
        Me.EditorsGroup.Dock = DockStyle.Fill
        Me.EditorsGroup.Padding = New Padding(2)
        Me.EditorsGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.EditorsGroup.AppearanceCaption.Options.UseFont = True
        '
        'EditorsTable
        '
        EditorsTable.Name = "EditorsTable"
        EditorsTable.Dock = DockStyle.Fill
        EditorsTable.Padding = New Padding(8, 6, 8, 2)
        EditorsTable.ColumnCount = 2
        EditorsTable.RowCount = 5
        EditorsTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0!))
        EditorsTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        EditorsTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        EditorsTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        EditorsTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        EditorsTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        EditorsTable.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        '
        'TypeLabel
        '
        TypeLabel.Name = "TypeLabel"
        TypeLabel.Text = "النوع :"
        NameLabel.Text = "اسم النوع :"
        NatureLabel.Text = "طبيعة الحسابات :"
        ClassLabel.Text = "تصنيف الحساب :"
        For Each labelControl As DevExpress.XtraEditors.LabelControl In {TypeLabel, NameLabel, NatureLabel, ClassLabel}
            labelControl.Dock = DockStyle.Fill
            labelControl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
            labelControl.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            labelControl.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            labelControl.Appearance.Options.UseTextOptions = True
        Next
        '
        'TypeEditor
        '
        Me.TypeEditor.Name = "TypeEditor"
        Me.TypeEditor.Dock = DockStyle.Fill
        Me.TypeEditor.Properties.AutoHeight = False
        Me.TypeEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TypeEditor.Properties.Buttons.Clear()
        Me.TypeEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TypeEditor.Properties.Items.Add("نوع جديد")
        Me.TypeEditor.ToolTip = "اختر نوعًا أضفته للشركة لتعديل اسمه أو إخفائه، أو اختر «نوع جديد»."
        '
        'NameEditor
        '
        Me.NameEditor.Name = "NameEditor"
        Me.NameEditor.Dock = DockStyle.Fill
        Me.NameEditor.Properties.MaxLength = 60
        Me.NameEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NameEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.NameEditor.ToolTip = "اسم النوع كما سيظهر في القوائم، حتى 60 حرفًا ولا يتكرر."
        '
        'NatureEditor
        '
        Me.NatureEditor.Name = "NatureEditor"
        Me.NatureEditor.Dock = DockStyle.Fill
        Me.NatureEditor.Properties.AutoHeight = False
        Me.NatureEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.NatureEditor.Properties.Buttons.Clear()
        Me.NatureEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.NatureEditor.Properties.Items.AddRange(New Object() {"مدين", "دائن"})
        Me.NatureEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NatureEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.NatureEditor.ToolTip = "مدين: رصيده الطبيعي على جانب المدين مثل المصروفات والعهد. دائن: رصيده الطبيعي دائن مثل الإيرادات والموردين. يحدد جهة الرصيد في تقارير الأعمار والمطابقة."
        '
        'ClassEditor
        '
        Me.ClassEditor.Name = "ClassEditor"
        Me.ClassEditor.Dock = DockStyle.Fill
        Me.ClassEditor.Properties.AutoHeight = False
        Me.ClassEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ClassEditor.Properties.Buttons.Clear()
        Me.ClassEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ClassEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ClassEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.ClassEditor.ToolTip = "اختياري: تصنيف الحساب الإجمالي الذي يقترحه البرنامج عند «توزيع آلي» لتصنيفات الحسابات."
        '
        'HintLabel
        '
        Me.HintLabel.Name = "HintLabel"
        Me.HintLabel.Dock = DockStyle.Fill
        Me.HintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.HintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.HintLabel.Appearance.Options.UseTextOptions = True
        Me.HintLabel.Text = "تعديل الاسم يُبقي الروابط والطبيعة والتصنيف كما هي. يمكن إخفاء النوع غير المستخدم فقط؛ الأنواع الأساسية ثابتة."
        EditorsTable.Controls.Add(TypeLabel, 0, 0)
        EditorsTable.Controls.Add(Me.TypeEditor, 1, 0)
        EditorsTable.Controls.Add(NameLabel, 0, 1)
        EditorsTable.Controls.Add(Me.NameEditor, 1, 1)
        EditorsTable.Controls.Add(NatureLabel, 0, 2)
        EditorsTable.Controls.Add(Me.NatureEditor, 1, 2)
        EditorsTable.Controls.Add(ClassLabel, 0, 3)
        EditorsTable.Controls.Add(Me.ClassEditor, 1, 3)
        EditorsTable.Controls.Add(Me.HintLabel, 0, 4)
        EditorsTable.SetColumnSpan(Me.HintLabel, 2)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = RightToLeft.No
        Me.Commands.WrapContents = False
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ النوع الجديد", "SaveSvg", resources, 120)
        ConfigureCommand(Me.BtnHide, "BtnHide", "إخفاء", "إخفاء نوع غير مستخدم من القائمة", "HideSvg", resources, 100)
        Me.BtnHide.Enabled = False
        Me.Commands.Controls.AddRange(New Control() {Me.BtnSave, Me.BtnHide})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اكتب اسم النوع، واختر طبيعته، ثم احفظ."
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordTitleControlName = "NameEditor"
        Me.SaveStatus.TrackedInputControlNames = "TypeEditor;NameEditor;NatureEditor;ClassEditor"
        '
        'FrmSubLedgerTypeNew
        '
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(560, 364)
        Me.MinimumSize = New Size(520, 344)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmSubLedgerTypeNew"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Tag = "الحسابات"
        Me.Text = "الحسابات | أنواع الحسابات التحليلية"
        CType(Me.ClassEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NatureEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TypeEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NameEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TypeEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents NameEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NatureEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ClassEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents HintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHide As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
