<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBackup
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
        Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBackup))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.DatabaseGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.BackupDatabaseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TextEdit1 = New DevExpress.XtraEditors.TextEdit()
        Me.RestoreDatabaseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TextEdit2 = New DevExpress.XtraEditors.TextEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.btn_Backup = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_Restore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOnlineBackup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnScript = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DatabaseGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "النسخ الاحتياطي والاستعادة"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "نسخة من قاعدة بيانات الشركة المفتوحة إلى ملف، أو استعادة نسخة سابقة، أو رفع نسخة إلى خادم سيلا."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        '
        'DatabaseGroup
        '
        ConfigureGroup(Me.DatabaseGroup, "DatabaseGroup", "قاعدة البيانات")
        Me.DatabaseGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.DatabaseGroup.Height = 116
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 2
        Me.Editors.RowCount = 3
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'BackupDatabaseLabel
        '
        ConfigureLabel(Me.BackupDatabaseLabel, "BackupDatabaseLabel", "النسخ من قاعدة :")
        '
        'TextEdit1
        '
        ConfigureReadOnly(Me.TextEdit1, "TextEdit1", "اسم قاعدة البيانات التي تُؤخذ منها النسخة")
        '
        'RestoreDatabaseLabel
        '
        ConfigureLabel(Me.RestoreDatabaseLabel, "RestoreDatabaseLabel", "الاستعادة إلى قاعدة :")
        '
        'TextEdit2
        '
        ConfigureReadOnly(Me.TextEdit2, "TextEdit2", "اسم قاعدة البيانات التي تُستعاد إليها النسخة")
        Me.Editors.Controls.Add(Me.BackupDatabaseLabel, 0, 0)
        Me.Editors.Controls.Add(Me.TextEdit1, 1, 0)
        Me.Editors.Controls.Add(Me.RestoreDatabaseLabel, 0, 1)
        Me.Editors.Controls.Add(Me.TextEdit2, 1, 1)
        Me.DatabaseGroup.Controls.Add(Me.Editors)
        Me.Body.Controls.Add(Me.DatabaseGroup)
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
        'btn_Backup
        '
        ConfigureCommand(Me.btn_Backup, "btn_Backup", "نسخة الآن", "أخذ نسخة احتياطية من قاعدة البيانات المفتوحة وحفظها في ملف تختار مكانه", "BackupSvg", Resources, 112)
        '
        'btn_Restore
        '
        ConfigureCommand(Me.btn_Restore, "btn_Restore", "استعادة", "استعادة نسخة احتياطية من هذا الجهاز", "RestoreSvg", Resources, 112)
        '
        'BtnOnlineBackup
        '
        ConfigureCommand(Me.BtnOnlineBackup, "BtnOnlineBackup", "نسخة سحابية", "رفع نسخة احتياطية إلى خادم سيلا (يحتفظ بآخر 3 نسخ)", "CloudBackupSvg", Resources, 112)
        '
        'BtnScript
        '
        ConfigureCommand(Me.BtnScript, "BtnScript", "سكربت", "إنشاء سكربت بمخطط القاعدة وبياناتها", "ScriptSvg", Resources, 112)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.btn_Backup, Me.btn_Restore, Me.BtnOnlineBackup, Me.BtnScript})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر الأمر من الشريط؛ تظهر نتيجة كل عملية في رسالة بعد انتهائها."
        '
        'FrmBackup
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 266)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmBackup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الإعدادات | النسخ الاحتياطي والاستعادة"
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        CType(Me.DatabaseGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents DatabaseGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BackupDatabaseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEdit1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RestoreDatabaseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEdit2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btn_Backup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_Restore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOnlineBackup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnScript As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
