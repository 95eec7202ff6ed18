<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFiscalYearClosingActionInput
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemJardMemo))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupDescription = New DevExpress.XtraEditors.GroupControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupData = New DevExpress.XtraEditors.GroupControl()
        Me.PanelResume = New DevExpress.XtraEditors.PanelControl()
        Me.ResumeTable = New DevExpress.Utils.Layout.TablePanel()
        Me.ResumeRunID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelResumeRunID = New DevExpress.XtraEditors.LabelControl()
        Me.PanelReopen = New DevExpress.XtraEditors.PanelControl()
        Me.ReopenTable = New DevExpress.Utils.Layout.TablePanel()
        Me.ReopenDatabaseName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelReopenDatabase = New DevExpress.XtraEditors.LabelControl()
        Me.ReopenReason = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelReopenReason = New DevExpress.XtraEditors.LabelControl()
        Me.ReopenConfirmation = New DevExpress.XtraEditors.CheckEdit()
        Me.PanelBuildAdjustment = New DevExpress.XtraEditors.PanelControl()
        Me.BuildTable = New DevExpress.Utils.Layout.TablePanel()
        Me.BuildRunID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBuildRunID = New DevExpress.XtraEditors.LabelControl()
        Me.BuildIssueID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBuildIssueID = New DevExpress.XtraEditors.LabelControl()
        Me.PanelPostAdjustment = New DevExpress.XtraEditors.PanelControl()
        Me.PostTable = New DevExpress.Utils.Layout.TablePanel()
        Me.PostAdjustmentID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelPostAdjustmentID = New DevExpress.XtraEditors.LabelControl()
        Me.PostConfirmation = New DevExpress.XtraEditors.CheckEdit()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupDescription.SuspendLayout()
        CType(Me.GroupData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupData.SuspendLayout()
        CType(Me.PanelResume, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelResume.SuspendLayout()
        CType(Me.ResumeTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ResumeTable.SuspendLayout()
        CType(Me.ResumeRunID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelReopen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelReopen.SuspendLayout()
        CType(Me.ReopenTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReopenTable.SuspendLayout()
        CType(Me.ReopenDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReopenReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReopenConfirmation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBuildAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBuildAdjustment.SuspendLayout()
        CType(Me.BuildTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BuildTable.SuspendLayout()
        CType(Me.BuildRunID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BuildIssueID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelPostAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPostAdjustment.SuspendLayout()
        CType(Me.PostTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PostTable.SuspendLayout()
        CType(Me.PostAdjustmentID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PostConfirmation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupDescription)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(680, 82)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupDescription
        '
        Me.GroupDescription.Controls.Add(Me.DescriptionLabel)
        Me.GroupDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupDescription.Name = "GroupDescription"
        Me.GroupDescription.Size = New System.Drawing.Size(680, 81)
        Me.GroupDescription.TabIndex = 0
        Me.GroupDescription.Text = "شرح الإجراء"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.DescriptionLabel.Appearance.Options.UseFont = True
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        '
        'GroupData
        '
        Me.GroupData.Controls.Add(Me.PanelResume)
        Me.GroupData.Controls.Add(Me.PanelReopen)
        Me.GroupData.Controls.Add(Me.PanelBuildAdjustment)
        Me.GroupData.Controls.Add(Me.PanelPostAdjustment)
        Me.GroupData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupData.Location = New System.Drawing.Point(0, 82)
        Me.GroupData.Name = "GroupData"
        Me.GroupData.Size = New System.Drawing.Size(680, 173)
        Me.GroupData.TabIndex = 1
        Me.GroupData.Text = "بيانات الإجراء"
        '
        'PanelResume
        '
        Me.PanelResume.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelResume.Controls.Add(Me.ResumeTable)
        Me.PanelResume.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelResume.Name = "PanelResume"
        Me.PanelResume.TabIndex = 0
        '
        'ResumeTable
        '
        ConfigureTwoColumnTable(Me.ResumeTable)
        Me.ResumeTable.Name = "ResumeTable"
        Me.ResumeTable.Controls.Add(Me.ResumeRunID)
        Me.ResumeTable.Controls.Add(Me.LabelResumeRunID)
        Me.ResumeTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 46.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!)})
        '
        'ResumeRunID
        '
        Me.ResumeTable.SetColumn(Me.ResumeRunID, 0)
        Me.ResumeTable.SetRow(Me.ResumeRunID, 0)
        '
        'LabelResumeRunID
        '
        Me.ResumeTable.SetColumn(Me.LabelResumeRunID, 1)
        Me.ResumeTable.SetRow(Me.LabelResumeRunID, 0)
        '
        'ResumeRunID
        '
        ConfigureTextEdit(Me.ResumeRunID, "رقم عملية الإقفال أو الترحيل المتوقفة")
        Me.ResumeRunID.Name = "ResumeRunID"
        '
        'LabelResumeRunID
        '
        ConfigureFieldLabel(Me.LabelResumeRunID, "رقم العملية :")
        Me.LabelResumeRunID.Name = "LabelResumeRunID"
        '
        'PanelReopen
        '
        Me.PanelReopen.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelReopen.Controls.Add(Me.ReopenTable)
        Me.PanelReopen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelReopen.Name = "PanelReopen"
        Me.PanelReopen.TabIndex = 1
        '
        'ReopenTable
        '
        ConfigureTwoColumnTable(Me.ReopenTable)
        Me.ReopenTable.Name = "ReopenTable"
        Me.ReopenTable.Controls.Add(Me.ReopenDatabaseName)
        Me.ReopenTable.Controls.Add(Me.LabelReopenDatabase)
        Me.ReopenTable.Controls.Add(Me.ReopenReason)
        Me.ReopenTable.Controls.Add(Me.LabelReopenReason)
        Me.ReopenTable.Controls.Add(Me.ReopenConfirmation)
        Me.ReopenTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 46.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 44.0!)})
        '
        'ReopenDatabaseName
        '
        Me.ReopenTable.SetColumn(Me.ReopenDatabaseName, 0)
        Me.ReopenTable.SetRow(Me.ReopenDatabaseName, 0)
        '
        'LabelReopenDatabase
        '
        Me.ReopenTable.SetColumn(Me.LabelReopenDatabase, 1)
        Me.ReopenTable.SetRow(Me.LabelReopenDatabase, 0)
        '
        'ReopenReason
        '
        Me.ReopenTable.SetColumn(Me.ReopenReason, 0)
        Me.ReopenTable.SetRow(Me.ReopenReason, 1)
        '
        'LabelReopenReason
        '
        Me.ReopenTable.SetColumn(Me.LabelReopenReason, 1)
        Me.ReopenTable.SetRow(Me.LabelReopenReason, 1)
        '
        'ReopenConfirmation
        '
        Me.ReopenTable.SetColumn(Me.ReopenConfirmation, 0)
        Me.ReopenTable.SetRow(Me.ReopenConfirmation, 2)
        '
        'ReopenDatabaseName
        '
        ConfigureTextEdit(Me.ReopenDatabaseName, "اسم قاعدة بيانات السنة المؤرشفة")
        Me.ReopenDatabaseName.Name = "ReopenDatabaseName"
        '
        'LabelReopenDatabase
        '
        ConfigureFieldLabel(Me.LabelReopenDatabase, "قاعدة الأرشيف :")
        Me.LabelReopenDatabase.Name = "LabelReopenDatabase"
        '
        'ReopenReason
        '
        Me.ReopenReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReopenReason.Margin = New System.Windows.Forms.Padding(4)
        Me.ReopenReason.Name = "ReopenReason"
        Me.ReopenReason.Properties.Appearance.Options.UseTextOptions = True
        Me.ReopenReason.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReopenReason.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReopenReason.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ReopenReason.ToolTip = "السبب المهني لإعادة فتح السنة المؤرشفة"
        '
        'LabelReopenReason
        '
        ConfigureFieldLabel(Me.LabelReopenReason, "سبب إعادة الفتح :")
        Me.LabelReopenReason.Name = "LabelReopenReason"
        '
        'ReopenConfirmation
        '
        ConfigureCheckEdit(Me.ReopenConfirmation, "أدرك أن النظام سيأخذ نسخة ثم يعكس قيد الإقفال السابق دون حذفه")
        Me.ReopenConfirmation.Name = "ReopenConfirmation"
        '
        'PanelBuildAdjustment
        '
        Me.PanelBuildAdjustment.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelBuildAdjustment.Controls.Add(Me.BuildTable)
        Me.PanelBuildAdjustment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBuildAdjustment.Name = "PanelBuildAdjustment"
        Me.PanelBuildAdjustment.TabIndex = 2
        '
        'BuildTable
        '
        ConfigureTwoColumnTable(Me.BuildTable)
        Me.BuildTable.Name = "BuildTable"
        Me.BuildTable.Controls.Add(Me.BuildRunID)
        Me.BuildTable.Controls.Add(Me.LabelBuildRunID)
        Me.BuildTable.Controls.Add(Me.BuildIssueID)
        Me.BuildTable.Controls.Add(Me.LabelBuildIssueID)
        Me.BuildTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 48.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 48.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!)})
        '
        'BuildRunID
        '
        Me.BuildTable.SetColumn(Me.BuildRunID, 0)
        Me.BuildTable.SetRow(Me.BuildRunID, 0)
        '
        'LabelBuildRunID
        '
        Me.BuildTable.SetColumn(Me.LabelBuildRunID, 1)
        Me.BuildTable.SetRow(Me.LabelBuildRunID, 0)
        '
        'BuildIssueID
        '
        Me.BuildTable.SetColumn(Me.BuildIssueID, 0)
        Me.BuildTable.SetRow(Me.BuildIssueID, 1)
        '
        'LabelBuildIssueID
        '
        Me.BuildTable.SetColumn(Me.LabelBuildIssueID, 1)
        Me.BuildTable.SetRow(Me.LabelBuildIssueID, 1)
        '
        'BuildRunID
        '
        ConfigureTextEdit(Me.BuildRunID, "رقم عملية الترحيل الأصلية")
        Me.BuildRunID.Name = "BuildRunID"
        '
        'LabelBuildRunID
        '
        ConfigureFieldLabel(Me.LabelBuildRunID, "رقم عملية الترحيل :")
        Me.LabelBuildRunID.Name = "LabelBuildRunID"
        '
        'BuildIssueID
        '
        ConfigureTextEdit(Me.BuildIssueID, "رقم إصدار القوائم المصحح والمعتمد داخل الأرشيف")
        Me.BuildIssueID.Name = "BuildIssueID"
        '
        'LabelBuildIssueID
        '
        ConfigureFieldLabel(Me.LabelBuildIssueID, "رقم الإصدار المعتمد :")
        Me.LabelBuildIssueID.Name = "LabelBuildIssueID"
        '
        'PanelPostAdjustment
        '
        Me.PanelPostAdjustment.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelPostAdjustment.Controls.Add(Me.PostTable)
        Me.PanelPostAdjustment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPostAdjustment.Name = "PanelPostAdjustment"
        Me.PanelPostAdjustment.TabIndex = 3
        '
        'PostTable
        '
        ConfigureTwoColumnTable(Me.PostTable)
        Me.PostTable.Name = "PostTable"
        Me.PostTable.Controls.Add(Me.PostAdjustmentID)
        Me.PostTable.Controls.Add(Me.LabelPostAdjustmentID)
        Me.PostTable.Controls.Add(Me.PostConfirmation)
        Me.PostTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 48.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 48.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!)})
        '
        'PostAdjustmentID
        '
        Me.PostTable.SetColumn(Me.PostAdjustmentID, 0)
        Me.PostTable.SetRow(Me.PostAdjustmentID, 0)
        '
        'LabelPostAdjustmentID
        '
        Me.PostTable.SetColumn(Me.LabelPostAdjustmentID, 1)
        Me.PostTable.SetRow(Me.LabelPostAdjustmentID, 0)
        '
        'PostConfirmation
        '
        Me.PostTable.SetColumn(Me.PostConfirmation, 0)
        Me.PostTable.SetRow(Me.PostConfirmation, 1)
        '
        'PostAdjustmentID
        '
        ConfigureTextEdit(Me.PostAdjustmentID, "رقم تسوية السنة السابقة بعد مراجعتها")
        Me.PostAdjustmentID.Name = "PostAdjustmentID"
        '
        'LabelPostAdjustmentID
        '
        ConfigureFieldLabel(Me.LabelPostAdjustmentID, "رقم التسوية :")
        Me.LabelPostAdjustmentID.Name = "LabelPostAdjustmentID"
        '
        'PostConfirmation
        '
        ConfigureCheckEdit(Me.PostConfirmation, "راجعت حسابات ومبالغ التسوية وأعتمد إنشاء قيد فرق السنة السابقة")
        Me.PostConfirmation.Name = "PostConfirmation"
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.BtnConfirm)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Location = New System.Drawing.Point(0, 255)
        Me.PanelActions.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Size = New System.Drawing.Size(680, 45)
        Me.PanelActions.TabIndex = 2
        '
        'BtnConfirm
        '
        ConfigureActionButton(Me.BtnConfirm, System.Windows.Forms.DockStyle.Right, "تأكيد البيانات والمتابعة", CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.BtnConfirm.Name = "BtnConfirm"
        Me.BtnConfirm.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnConfirm.Size = New System.Drawing.Size(105, 41)
        Me.BtnConfirm.Text = "متابعة"
        '
        'FrmFiscalYearClosingActionInput
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 300)
        Me.Controls.Add(Me.GroupData)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(640, 280)
        Me.KeyPreview = True
        Me.Name = "FrmFiscalYearClosingActionInput"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بيانات عملية الإقفال والترحيل"
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDescription.ResumeLayout(False)
        CType(Me.GroupData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupData.ResumeLayout(False)
        CType(Me.PanelResume, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelResume.ResumeLayout(False)
        CType(Me.ResumeTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeTable.ResumeLayout(False)
        CType(Me.ResumeRunID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelReopen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelReopen.ResumeLayout(False)
        CType(Me.ReopenTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReopenTable.ResumeLayout(False)
        CType(Me.ReopenDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReopenReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReopenConfirmation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelBuildAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBuildAdjustment.ResumeLayout(False)
        CType(Me.BuildTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BuildTable.ResumeLayout(False)
        CType(Me.BuildRunID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BuildIssueID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelPostAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPostAdjustment.ResumeLayout(False)
        CType(Me.PostTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PostTable.ResumeLayout(False)
        CType(Me.PostAdjustmentID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PostConfirmation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupDescription As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupData As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelResume As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ResumeTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents ResumeRunID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelResumeRunID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelReopen As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReopenTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents ReopenDatabaseName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelReopenDatabase As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReopenReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelReopenReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReopenConfirmation As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PanelBuildAdjustment As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BuildTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents BuildRunID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBuildRunID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BuildIssueID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBuildIssueID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelPostAdjustment As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PostTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents PostAdjustmentID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelPostAdjustmentID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PostConfirmation As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnConfirm As DevExpress.XtraEditors.SimpleButton
End Class
