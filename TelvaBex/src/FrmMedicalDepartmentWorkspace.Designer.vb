<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMedicalDepartmentWorkspace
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalDepartmentWorkspace))
        Me.TitleLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Header = New System.Windows.Forms.TableLayoutPanel()
        Me.DepartmentLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DepartmentSelector = New DevExpress.XtraEditors.ButtonEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnRefreshDepartments = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLegacyLabResults = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWorkspaceDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.ServiceInbox = New TelvaBex.UcMedicalServiceInbox()
        Me.WorkflowGuidance = New DevExpress.XtraEditors.LabelControl()
        Me.Header.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.DepartmentSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleLabel.Height = 34
        Me.TitleLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.TitleLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TitleLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Appearance.Options.UseFont = True
        Me.TitleLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TitleLabel.Appearance.Options.UseTextOptions = True
        Me.TitleLabel.Text = resources.GetString("Title")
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
        Me.DescriptionLabel.Text = "اختر القسم المنفذ، ثم افتح الخدمة من القائمة لإدخال نتيجتها أو مرفقاتها."
        '
        'Header
        '
        Me.Header.Name = "Header"
        Me.Header.Dock = System.Windows.Forms.DockStyle.Top
        Me.Header.Height = 68
        Me.Header.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Header.ColumnCount = 2
        Me.Header.RowCount = 2
        Me.Header.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Header.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Header.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Header.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'DepartmentLabel
        '
        Me.DepartmentLabel.Name = "DepartmentLabel"
        Me.DepartmentLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DepartmentLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.DepartmentLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DepartmentLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepartmentLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.DepartmentLabel.Appearance.Options.UseTextOptions = True
        Me.DepartmentLabel.Text = resources.GetString("ExecutingDepartment") & " :"
        '
        'DepartmentSelector
        '
        Me.DepartmentSelector.Name = "DepartmentSelector"
        Me.DepartmentSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DepartmentSelector.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DepartmentSelector.Properties.AutoHeight = False
        Me.DepartmentSelector.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.DepartmentSelector.Properties.NullValuePrompt = resources.GetString("ChooseDepartment")
        Me.DepartmentSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DepartmentSelector.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepartmentSelector.Properties.Appearance.Options.UseTextOptions = True
        Me.DepartmentSelector.ToolTip = resources.GetString("ChooseDepartment")
        Me.DepartmentSelector.TabIndex = 0
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = resources.GetString("ChooseDepartment")
        '
        'Header.Controls
        '
        Me.Header.Controls.Add(Me.DepartmentLabel, 0, 0)
        Me.Header.Controls.Add(Me.DepartmentSelector, 1, 0)
        Me.Header.Controls.Add(Me.StatusLabel, 1, 1)
        '
        'ServiceInbox
        '
        Me.ServiceInbox.Name = "ServiceInbox"
        Me.ServiceInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceInbox.Enabled = False
        Me.ServiceInbox.Visible = False
        Me.ServiceInbox.TabIndex = 2
        '
        'BtnRefreshDepartments
        '
        Call ConfigureCommand(Me.BtnRefreshDepartments, "BtnRefreshDepartments", "تحديث الأقسام", resources.GetString("RefreshDepartments"), "RefreshSvg", resources)
        Me.BtnRefreshDepartments.TabIndex = 1
        '
        'BtnLegacyLabResults
        '
        Call ConfigureCommand(Me.BtnLegacyLabResults, "BtnLegacyLabResults", "نتائج سابقة", resources.GetString("LegacyLabResultsTip"), "ResultsSvg", resources)
        Me.BtnLegacyLabResults.Visible = False
        '
        'BtnWorkspaceDetails
        '
        Call ConfigureCommand(Me.BtnWorkspaceDetails, "BtnWorkspaceDetails", "التفاصيل", resources.GetString("DiagnosticDetails"), "DetailsSvg", resources)
        Me.BtnWorkspaceDetails.Visible = False
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Commands.ColumnCount = 4
        Me.Commands.RowCount = 1
        For i As Integer = 0 To 2
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.BtnRefreshDepartments, 0, 0)
        Me.Commands.Controls.Add(Me.BtnLegacyLabResults, 1, 0)
        Me.Commands.Controls.Add(Me.BtnWorkspaceDetails, 2, 0)
        '
        'WorkflowGuidance
        '
        Me.WorkflowGuidance.Name = "WorkflowGuidance"
        Me.WorkflowGuidance.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WorkflowGuidance.Height = 32
        Me.WorkflowGuidance.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.WorkflowGuidance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.WorkflowGuidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkflowGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.WorkflowGuidance.Appearance.Options.UseTextOptions = True
        Me.WorkflowGuidance.Text = "اختر القسم ثم افتح الخدمة لإدخال نتيجتها."
        Me.WorkflowGuidance.ToolTip = Me.WorkflowGuidance.Text
        '
        'FrmMedicalDepartmentWorkspace
        '
        Me.Controls.Add(Me.ServiceInbox)
        Me.Controls.Add(Me.WorkflowGuidance)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.Header)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 720)
        Me.MinimumSize = New System.Drawing.Size(840, 520)
        Me.KeyPreview = True
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmMedicalDepartmentWorkspace"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | " & resources.GetString("Title")
        CType(Me.DepartmentSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.Header.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Header As Windows.Forms.TableLayoutPanel
    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DepartmentLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DepartmentSelector As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BtnRefreshDepartments As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnLegacyLabResults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWorkspaceDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ServiceInbox As UcMedicalServiceInbox
    Friend WithEvents WorkflowGuidance As DevExpress.XtraEditors.LabelControl
End Class
