Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmItemCodeSeriesCard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemCodeSeriesCard))
        Me.PanelEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSeriesCode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesName = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesPrefix = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesPrefix = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesSuffix = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesSuffix = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesDigitCount = New DevExpress.XtraEditors.LabelControl()
        Me.SpnSeriesDigitCount = New DevExpress.XtraEditors.SpinEdit()
        Me.LblSeriesNextNumber = New DevExpress.XtraEditors.LabelControl()
        Me.SpnSeriesNextNumber = New DevExpress.XtraEditors.SpinEdit()
        Me.ChkSeriesDefault = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkSeriesAllowManual = New DevExpress.XtraEditors.CheckEdit()
        Me.LblSeriesPreview = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelCommands = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.LblHint = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PanelEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEditor.SuspendLayout()
        Me.TableEditor.SuspendLayout()
        CType(Me.TxtSeriesCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesPrefix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesSuffix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpnSeriesDigitCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpnSeriesNextNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSeriesDefault.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSeriesAllowManual.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCommands.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelEditor
        '
        Me.PanelEditor.Controls.Add(Me.TableEditor)
        Me.PanelEditor.Controls.Add(Me.TxtSeriesID)
        Me.PanelEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelEditor.Name = "PanelEditor"
        Me.PanelEditor.Size = New System.Drawing.Size(560, 190)
        Me.PanelEditor.TabIndex = 0
        '
        'TableEditor
        '
        Me.TableEditor.ColumnCount = 4
        Me.TableEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableEditor.Controls.Add(Me.LblSeriesCode, 0, 0)
        Me.TableEditor.Controls.Add(Me.TxtSeriesCode, 1, 0)
        Me.TableEditor.Controls.Add(Me.LblSeriesName, 2, 0)
        Me.TableEditor.Controls.Add(Me.TxtSeriesName, 3, 0)
        Me.TableEditor.Controls.Add(Me.LblSeriesPrefix, 0, 1)
        Me.TableEditor.Controls.Add(Me.TxtSeriesPrefix, 1, 1)
        Me.TableEditor.Controls.Add(Me.LblSeriesSuffix, 2, 1)
        Me.TableEditor.Controls.Add(Me.TxtSeriesSuffix, 3, 1)
        Me.TableEditor.Controls.Add(Me.LblSeriesDigitCount, 0, 2)
        Me.TableEditor.Controls.Add(Me.SpnSeriesDigitCount, 1, 2)
        Me.TableEditor.Controls.Add(Me.LblSeriesNextNumber, 2, 2)
        Me.TableEditor.Controls.Add(Me.SpnSeriesNextNumber, 3, 2)
        Me.TableEditor.Controls.Add(Me.ChkSeriesAllowManual, 1, 3)
        Me.TableEditor.Controls.Add(Me.ChkSeriesDefault, 3, 3)
        Me.TableEditor.Controls.Add(Me.LblSeriesPreview, 0, 4)
        Me.TableEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableEditor.Location = New System.Drawing.Point(2, 2)
        Me.TableEditor.Name = "TableEditor"
        Me.TableEditor.Padding = New System.Windows.Forms.Padding(6)
        Me.TableEditor.RowCount = 5
        Me.TableEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableEditor.Size = New System.Drawing.Size(556, 186)
        Me.TableEditor.TabIndex = 0
        '
        'LblSeriesCode
        '
        Me.LblSeriesCode.Appearance.Options.UseTextOptions = True
        Me.LblSeriesCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesCode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesCode.Name = "LblSeriesCode"
        Me.LblSeriesCode.TabIndex = 0
        Me.LblSeriesCode.Text = "الكود :"
        '
        'TxtSeriesCode
        '
        Me.TxtSeriesCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesCode.Name = "TxtSeriesCode"
        Me.TxtSeriesCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSeriesCode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSeriesCode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSeriesCode.Properties.MaxLength = 30
        Me.TxtSeriesCode.Properties.ReadOnly = True
        Me.TxtSeriesCode.TabIndex = 0
        Me.TxtSeriesCode.TabStop = False
        '
        'LblSeriesName
        '
        Me.LblSeriesName.Appearance.Options.UseTextOptions = True
        Me.LblSeriesName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesName.Name = "LblSeriesName"
        Me.LblSeriesName.TabIndex = 1
        Me.LblSeriesName.Text = "الاسم :"
        '
        'TxtSeriesName
        '
        Me.TxtSeriesName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesName.Name = "TxtSeriesName"
        Me.TxtSeriesName.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSeriesName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSeriesName.Properties.MaxLength = 200
        Me.TxtSeriesName.TabIndex = 1
        '
        'LblSeriesPrefix
        '
        Me.LblSeriesPrefix.Appearance.Options.UseTextOptions = True
        Me.LblSeriesPrefix.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesPrefix.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesPrefix.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesPrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesPrefix.Name = "LblSeriesPrefix"
        Me.LblSeriesPrefix.TabIndex = 2
        Me.LblSeriesPrefix.Text = "البادئة :"
        '
        'TxtSeriesPrefix
        '
        Me.TxtSeriesPrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesPrefix.Name = "TxtSeriesPrefix"
        Me.TxtSeriesPrefix.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSeriesPrefix.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSeriesPrefix.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSeriesPrefix.Properties.MaxLength = 20
        Me.TxtSeriesPrefix.TabIndex = 2
        '
        'LblSeriesSuffix
        '
        Me.LblSeriesSuffix.Appearance.Options.UseTextOptions = True
        Me.LblSeriesSuffix.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesSuffix.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesSuffix.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesSuffix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesSuffix.Name = "LblSeriesSuffix"
        Me.LblSeriesSuffix.TabIndex = 3
        Me.LblSeriesSuffix.Text = "اللاحقة :"
        '
        'TxtSeriesSuffix
        '
        Me.TxtSeriesSuffix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesSuffix.Name = "TxtSeriesSuffix"
        Me.TxtSeriesSuffix.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSeriesSuffix.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtSeriesSuffix.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtSeriesSuffix.Properties.MaxLength = 20
        Me.TxtSeriesSuffix.TabIndex = 3
        '
        'LblSeriesDigitCount
        '
        Me.LblSeriesDigitCount.Appearance.Options.UseTextOptions = True
        Me.LblSeriesDigitCount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesDigitCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesDigitCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesDigitCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesDigitCount.Name = "LblSeriesDigitCount"
        Me.LblSeriesDigitCount.TabIndex = 4
        Me.LblSeriesDigitCount.Text = "عدد الخانات :"
        '
        'SpnSeriesDigitCount
        '
        Me.SpnSeriesDigitCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpnSeriesDigitCount.EditValue = New Decimal(New Integer() {6, 0, 0, 0})
        Me.SpnSeriesDigitCount.Name = "SpnSeriesDigitCount"
        Me.SpnSeriesDigitCount.Properties.Appearance.Options.UseTextOptions = True
        Me.SpnSeriesDigitCount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SpnSeriesDigitCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpnSeriesDigitCount.Properties.IsFloatValue = False
        Me.SpnSeriesDigitCount.Properties.MaskSettings.Set("mask", "N0")
        Me.SpnSeriesDigitCount.Properties.MaxValue = New Decimal(New Integer() {50, 0, 0, 0})
        Me.SpnSeriesDigitCount.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SpnSeriesDigitCount.TabIndex = 4
        '
        'LblSeriesNextNumber
        '
        Me.LblSeriesNextNumber.Appearance.Options.UseTextOptions = True
        Me.LblSeriesNextNumber.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesNextNumber.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesNextNumber.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesNextNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesNextNumber.Name = "LblSeriesNextNumber"
        Me.LblSeriesNextNumber.TabIndex = 5
        Me.LblSeriesNextNumber.Text = "الرقم التالي :"
        '
        'SpnSeriesNextNumber
        '
        Me.SpnSeriesNextNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpnSeriesNextNumber.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SpnSeriesNextNumber.Name = "SpnSeriesNextNumber"
        Me.SpnSeriesNextNumber.Properties.Appearance.Options.UseTextOptions = True
        Me.SpnSeriesNextNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SpnSeriesNextNumber.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpnSeriesNextNumber.Properties.IsFloatValue = False
        Me.SpnSeriesNextNumber.Properties.MaskSettings.Set("mask", "N0")
        Me.SpnSeriesNextNumber.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.SpnSeriesNextNumber.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SpnSeriesNextNumber.TabIndex = 5
        '
        'ChkSeriesDefault
        '
        Me.ChkSeriesDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkSeriesDefault.Name = "ChkSeriesDefault"
        Me.ChkSeriesDefault.Properties.Caption = "التسلسل الافتراضي"
        Me.ChkSeriesDefault.TabIndex = 7
        '
        'ChkSeriesAllowManual
        '
        Me.ChkSeriesAllowManual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkSeriesAllowManual.Name = "ChkSeriesAllowManual"
        Me.ChkSeriesAllowManual.Properties.Caption = "يسمح بكود يدوي"
        Me.ChkSeriesAllowManual.TabIndex = 6
        '
        'LblSeriesPreview
        '
        Me.LblSeriesPreview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LblSeriesPreview.Appearance.Options.UseFont = True
        Me.LblSeriesPreview.Appearance.Options.UseTextOptions = True
        Me.LblSeriesPreview.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSeriesPreview.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesPreview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TableEditor.SetColumnSpan(Me.LblSeriesPreview, 4)
        Me.LblSeriesPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesPreview.Name = "LblSeriesPreview"
        Me.LblSeriesPreview.TabIndex = 8
        Me.LblSeriesPreview.Text = "المعاينة: —"
        '
        'TxtSeriesID
        '
        Me.TxtSeriesID.Location = New System.Drawing.Point(2, 2)
        Me.TxtSeriesID.Name = "TxtSeriesID"
        Me.TxtSeriesID.Size = New System.Drawing.Size(10, 22)
        Me.TxtSeriesID.TabIndex = 9
        Me.TxtSeriesID.TabStop = False
        Me.TxtSeriesID.Visible = False
        '
        'PanelCommands
        '
        Me.PanelCommands.Controls.Add(Me.LblHint)
        Me.PanelCommands.Controls.Add(Me.BtnNew)
        Me.PanelCommands.Controls.Add(Me.BtnSave)
        Me.PanelCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelCommands.Location = New System.Drawing.Point(0, 190)
        Me.PanelCommands.Name = "PanelCommands"
        Me.PanelCommands.Size = New System.Drawing.Size(560, 45)
        Me.PanelCommands.TabIndex = 1
        '
        'LblHint
        '
        Me.LblHint.Appearance.Options.UseTextOptions = True
        Me.LblHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LblHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblHint.Location = New System.Drawing.Point(53, 2)
        Me.LblHint.Name = "LblHint"
        Me.LblHint.Size = New System.Drawing.Size(403, 41)
        Me.LblHint.TabIndex = 3
        Me.LblHint.Text = "التسلسل يحدد أكواد الأصناف الجديدة فقط؛ أكواد الأصناف الموجودة لا تتغير."
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSave.Location = New System.Drawing.Point(507, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.TabStop = False
        Me.BtnSave.ToolTip = "حفظ واختيار للفئة (F10)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Location = New System.Drawing.Point(456, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "تسلسل جديد (F1)"
        '
        'FrmItemCodeSeriesCard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 235)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "TxtSeriesID"
        Me.SaveStatus.RecordTitleControlName = "TxtSeriesName"
        Me.SaveStatus.TrackedInputControlNames = "TxtSeriesName;TxtSeriesPrefix;TxtSeriesSuffix;SpnSeriesDigitCount;SpnSeriesNextN" &
    "umber;ChkSeriesDefault;ChkSeriesAllowManual"
        Me.Controls.Add(Me.PanelEditor)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelCommands)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmItemCodeSeriesCard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تسلسل أرقام الأصناف"
        CType(Me.PanelEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEditor.ResumeLayout(False)
        Me.TableEditor.ResumeLayout(False)
        CType(Me.TxtSeriesCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesPrefix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesSuffix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpnSeriesDigitCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpnSeriesNextNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSeriesDefault.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSeriesAllowManual.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCommands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelEditor As PanelControl
    Friend WithEvents TableEditor As TableLayoutPanel
    Friend WithEvents LblSeriesCode As LabelControl
    Friend WithEvents TxtSeriesCode As TextEdit
    Friend WithEvents LblSeriesName As LabelControl
    Friend WithEvents TxtSeriesName As TextEdit
    Friend WithEvents LblSeriesPrefix As LabelControl
    Friend WithEvents TxtSeriesPrefix As TextEdit
    Friend WithEvents LblSeriesSuffix As LabelControl
    Friend WithEvents TxtSeriesSuffix As TextEdit
    Friend WithEvents LblSeriesDigitCount As LabelControl
    Friend WithEvents SpnSeriesDigitCount As SpinEdit
    Friend WithEvents LblSeriesNextNumber As LabelControl
    Friend WithEvents SpnSeriesNextNumber As SpinEdit
    Friend WithEvents ChkSeriesDefault As CheckEdit
    Friend WithEvents ChkSeriesAllowManual As CheckEdit
    Friend WithEvents LblSeriesPreview As LabelControl
    Friend WithEvents TxtSeriesID As TextEdit
    Friend WithEvents PanelCommands As PanelControl
    Friend WithEvents LblHint As LabelControl
    Friend WithEvents BtnSave As SimpleButton
    Friend WithEvents BtnNew As SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
