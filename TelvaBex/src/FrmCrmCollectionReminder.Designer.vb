<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCrmCollectionReminder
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmCollectionReminder))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LblParty = New DevExpress.XtraEditors.LabelControl()
        Me.PartyValue = New DevExpress.XtraEditors.LabelControl()
        Me.LblPromised = New DevExpress.XtraEditors.LabelControl()
        Me.PromisedEdit = New DevExpress.XtraEditors.DateEdit()
        Me.LblNote = New DevExpress.XtraEditors.LabelControl()
        Me.NoteEdit = New DevExpress.XtraEditors.MemoEdit()
        Me.SendCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EditPanel.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.PromisedEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "تذكير بالسداد"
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
        Me.DescriptionLabel.Text = "سجّل وعد السداد المتفق مع العميل؛ تُنشأ متابعة تحصيل لمسؤله في موعدها."
        '
        'EditPanel
        '
        Me.EditPanel.Name = "EditPanel"
        Me.EditPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditPanel.Height = 216
        Me.EditPanel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 2)
        Me.EditPanel.ColumnCount = 2
        Me.EditPanel.RowCount = 5
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.EditPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.EditPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LblParty
        '
        Me.LblParty.Name = "LblParty"
        Me.LblParty.Text = "العميل :"
        Me.LblParty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblParty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblParty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblParty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblParty.Appearance.Options.UseTextOptions = True
        '
        'PartyValue
        '
        Me.PartyValue.Name = "PartyValue"
        Me.PartyValue.Text = "—"
        Me.PartyValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartyValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PartyValue.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.PartyValue.Appearance.Options.UseFont = True
        Me.PartyValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.PartyValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PartyValue.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.PartyValue.Appearance.Options.UseTextOptions = True
        '
        'LblPromised
        '
        Me.LblPromised.Name = "LblPromised"
        Me.LblPromised.Text = "موعد السداد المتفق * :"
        Me.LblPromised.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblPromised.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblPromised.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblPromised.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblPromised.Appearance.Options.UseTextOptions = True
        '
        'PromisedEdit
        '
        Me.PromisedEdit.Name = "PromisedEdit"
        Me.PromisedEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PromisedEdit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PromisedEdit.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.PromisedEdit.Properties.EditMask = "yyyy/MM/dd"
        Me.PromisedEdit.Properties.VistaDisplayMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.PromisedEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PromisedEdit.Properties.Buttons.Clear()
        Me.PromisedEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        '
        'LblNote
        '
        Me.LblNote.Name = "LblNote"
        Me.LblNote.Text = "ملاحظة :"
        Me.LblNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblNote.Appearance.Options.UseTextOptions = True
        '
        'NoteEdit
        '
        Me.NoteEdit.Name = "NoteEdit"
        Me.NoteEdit.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SendCheck
        '
        Me.SendCheck.Name = "SendCheck"
        Me.SendCheck.Text = "إرسال مطالبة واتساب الآن"
        Me.SendCheck.ToolTip = "إضافة مطالبة بواتساب بقالب مطالبة الديون المعمول به على حساب هذا العميل"
        Me.SendCheck.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'EditPanel
        '
        Me.EditPanel.Controls.Add(Me.LblParty, 0, 0)
        Me.EditPanel.Controls.Add(Me.PartyValue, 1, 0)
        Me.EditPanel.Controls.Add(Me.LblPromised, 0, 1)
        Me.EditPanel.Controls.Add(Me.PromisedEdit, 1, 1)
        Me.EditPanel.Controls.Add(Me.LblNote, 0, 2)
        Me.EditPanel.Controls.Add(Me.NoteEdit, 1, 2)
        Me.EditPanel.Controls.Add(Me.SendCheck, 1, 3)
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
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "حفظ"
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.ToolTip = "تسجيل وعد السداد وإنشاء متابعة التحصيل (ومطالبة واتساب عند تعليمها)"
        Me.BtnSave.Size = New System.Drawing.Size(110, 41)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSaveSvg"))))
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إلغاء تسجيل وعد السداد وإغلاق الحوار"
        Me.BtnCancel.Size = New System.Drawing.Size(110, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCancelSvg"))))
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'Commands Items
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnCancel})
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
        'FrmCrmCollectionReminder
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 420)
        Me.MinimumSize = New System.Drawing.Size(600, 410)
        Me.Controls.Add(Me.EditPanel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmCollectionReminder"
        Me.AcceptButton = Me.BtnSave
        Me.CancelButton = Me.BtnCancel
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | تذكير بالسداد"
        Me.EditPanel.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.SendCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PromisedEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EditPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblParty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PartyValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblPromised As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PromisedEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents SendCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
