<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmNursingNote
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNursingNote))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.VitalsBar = New System.Windows.Forms.TableLayoutPanel()
        Me.BpLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BloodPressureEdit = New DevExpress.XtraEditors.TextEdit()
        Me.PulseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PulseEdit = New DevExpress.XtraEditors.TextEdit()
        Me.TempLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TemperatureEdit = New DevExpress.XtraEditors.TextEdit()
        Me.RespLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RespirationEdit = New DevExpress.XtraEditors.TextEdit()
        Me.O2Label = New DevExpress.XtraEditors.LabelControl()
        Me.OxygenEdit = New DevExpress.XtraEditors.TextEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NoteTextMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BloodPressureEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PulseEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemperatureEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RespirationEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OxygenEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteTextMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VitalsBar.SuspendLayout()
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
        Me.HeaderLabel.Text = "ملاحظة تمريض"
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
        Me.DescriptionLabel.Text = "اكتب الملاحظة والقياسات التي أخذتها الآن؛ يُسجَّل كل شيء باسمك وبتاريخ اليوم."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'VitalsBar
        '
        Me.VitalsBar.Name = "VitalsBar"
        Me.VitalsBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.VitalsBar.Height = 116
        Me.VitalsBar.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.VitalsBar.ColumnCount = 4
        Me.VitalsBar.RowCount = 3
        Me.VitalsBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.VitalsBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.VitalsBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.VitalsBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.VitalsBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.VitalsBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.VitalsBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        '
        'BpLabel
        '
        ConfigureVitalLabel(Me.BpLabel, "BpLabel", "ضغط الدم :")
        '
        'PulseLabel
        '
        ConfigureVitalLabel(Me.PulseLabel, "PulseLabel", "النبض :")
        '
        'TempLabel
        '
        ConfigureVitalLabel(Me.TempLabel, "TempLabel", "الحرارة :")
        '
        'RespLabel
        '
        ConfigureVitalLabel(Me.RespLabel, "RespLabel", "التنفس :")
        '
        'O2Label
        '
        ConfigureVitalLabel(Me.O2Label, "O2Label", "الأكسجين :")
        '
        'BloodPressureEdit
        '
        ConfigureVitalEdit(Me.BloodPressureEdit, "BloodPressureEdit", "مثل 120/80", "ضغط الدم كما أخذته، مثل 120/80")
        '
        'PulseEdit
        '
        ConfigureVitalEdit(Me.PulseEdit, "PulseEdit", "مثل 72", "النبض بالدقيقة، مثل 72")
        '
        'TemperatureEdit
        '
        ConfigureVitalEdit(Me.TemperatureEdit, "TemperatureEdit", "مثل 37.5", "الحرارة، مثل 37.5")
        '
        'RespirationEdit
        '
        ConfigureVitalEdit(Me.RespirationEdit, "RespirationEdit", "مثل 16", "التنفس بالدقيقة، مثل 16")
        '
        'OxygenEdit
        '
        ConfigureVitalEdit(Me.OxygenEdit, "OxygenEdit", "مثل 98%", "نسبة الأكسجين، مثل 98%")
        '
        'Wiring the grid cells
        '
        Me.VitalsBar.Controls.Add(Me.BpLabel, 0, 0)
        Me.VitalsBar.Controls.Add(Me.BloodPressureEdit, 1, 0)
        Me.VitalsBar.Controls.Add(Me.PulseLabel, 2, 0)
        Me.VitalsBar.Controls.Add(Me.PulseEdit, 3, 0)

        Me.VitalsBar.Controls.Add(Me.TempLabel, 0, 1)
        Me.VitalsBar.Controls.Add(Me.TemperatureEdit, 1, 1)
        Me.VitalsBar.Controls.Add(Me.RespLabel, 2, 1)
        Me.VitalsBar.Controls.Add(Me.RespirationEdit, 3, 1)

        Me.VitalsBar.Controls.Add(Me.O2Label, 0, 2)
        Me.VitalsBar.Controls.Add(Me.OxygenEdit, 1, 2)
        '
        'NoteLabel
        '
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.NoteLabel.Height = 24
        Me.NoteLabel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 0)
        Me.NoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.NoteLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NoteLabel.Appearance.Options.UseTextOptions = True
        Me.NoteLabel.Text = "الملاحظة :"
        '
        'NoteTextMemo
        '
        Me.NoteTextMemo.Name = "NoteTextMemo"
        Me.NoteTextMemo.Dock = System.Windows.Forms.DockStyle.Fill

        Me.NoteTextMemo.Properties.NullValuePrompt = "ما لاحظته على المريض: شكواه، حالته، ما أخبرته به الطبيب..."
        Me.NoteTextMemo.Properties.NullValuePromptShowForEmptyValue = True
        Me.NoteTextMemo.Properties.MaxLength = 1000
        Me.NoteTextMemo.ToolTip = "نص حر حتى 1000 حرف؛ الملاحظة لا تُعدَّل بعد الحفظ، والتصحيح ملاحظة جديدة"
        '
        'Body contents
        '
        Me.Body.Controls.Add(Me.NoteTextMemo)
        Me.Body.Controls.Add(Me.NoteLabel)
        Me.Body.Controls.Add(Me.VitalsBar)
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
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ الملاحظة", "حفظ الملاحظة باسمك الآن (F10)", "SaveSvg", resources, 130)
        '
        'BtnClose
        '
        ConfigureCommand(Me.BtnClose, "BtnClose", "إلغاء", "إغلاق النافذة دون حفظ (Esc)", "CloseSvg", resources, 100)
        '
        'Commands contents, listed first to last. The flow runs right to left,
        'so the first listed button sits on the right.
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnClose})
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
        Me.StatusLabel.Text = "القياسات اختيارية؛ يكفي نص الملاحظة أو أحد القياسات."
        '
        'Form
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 480)
        Me.MinimumSize = New System.Drawing.Size(520, 430)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmNursingNote"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | ملاحظة تمريض"
        CType(Me.NoteTextMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OxygenEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RespirationEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemperatureEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PulseEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BloodPressureEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VitalsBar.ResumeLayout(False)
        Me.VitalsBar.PerformLayout()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureVitalLabel(ByVal label As DevExpress.XtraEditors.LabelControl,
                                           ByVal name As String,
                                           ByVal caption As String)
        label.Name = name
        label.Text = caption
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureVitalEdit(ByVal edit As DevExpress.XtraEditors.TextEdit,
                                          ByVal name As String,
                                          ByVal prompt As String,
                                          ByVal hint As String)
        edit.Name = name
        edit.Dock = System.Windows.Forms.DockStyle.Fill
        edit.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        edit.Properties.NullValuePrompt = prompt
        edit.Properties.NullValuePromptShowForEmptyValue = True
        edit.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton,
                                        ByVal name As String,
                                        ByVal caption As String,
                                        ByVal hint As String,
                                        ByVal iconKey As String,
                                        ByVal resources As System.ComponentModel.ComponentResourceManager,
                                        ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(
            New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents VitalsBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BpLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BloodPressureEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PulseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PulseEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TempLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemperatureEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RespLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RespirationEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents O2Label As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OxygenEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteTextMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
