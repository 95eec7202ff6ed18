<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMedicalSpecialtySettings
    Inherits DevExpress.XtraEditors.XtraForm

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resource As New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalSpecialtySettings))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ClinicLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ModuleList = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ModuleList, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "ربط القسم بالنماذج الطبية"
        '
        'ClinicLabel
        '
        Me.ClinicLabel.Name = "ClinicLabel"
        Me.ClinicLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ClinicLabel.Height = 26
        Me.ClinicLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.ClinicLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ClinicLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ClinicLabel.Appearance.Options.UseTextOptions = True
        Me.ClinicLabel.Text = "القسم"
        '
        'ModuleList
        '
        Me.ModuleList.Name = "ModuleList"
        Me.ModuleList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModuleList.CheckOnClick = True
        Me.ModuleList.ItemHeight = 28
        Me.ModuleList.Enabled = False
        Me.ModuleList.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Eye", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Orthopedic", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("GynecologyObstetrics", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Ent", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Dental", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Pediatrics", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Dermatology", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("GeneralMedicine", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("GeneralSurgery", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Urology", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Vascular", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Neurosurgery", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Cardiorespiratory", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Operations", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Pathology", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Radiology", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Emergency", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("IntensiveCare", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Inpatient", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Physiotherapy", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("Endoscopy", System.Windows.Forms.CheckState.Unchecked), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("HomeCare", System.Windows.Forms.CheckState.Unchecked)})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 44
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جارٍ التحميل..."
        '
        'BtnSave
        '
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ نماذج هذا القسم", "SaveSvg", resource)
        Me.BtnSave.Enabled = False
        '
        'BtnRefresh
        '
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "إعادة قراءة نماذج القسم", "RefreshSvg", resource)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Commands.ColumnCount = 3
        Me.Commands.RowCount = 1
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.BtnSave, 0, 0)
        Me.Commands.Controls.Add(Me.BtnRefresh, 1, 0)
        '
        'FrmMedicalSpecialtySettings
        '
        Me.Controls.Add(Me.ModuleList)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.ClinicLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 700)
        Me.MinimumSize = New System.Drawing.Size(480, 460)
        Me.Icon = My.Resources.Resources.OS_ico
        Me.Name = "FrmMedicalSpecialtySettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | ربط القسم بالنماذج الطبية"
        CType(Me.ModuleList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClinicLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ModuleList As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
