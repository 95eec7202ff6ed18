<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmArchivePhoneUpload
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArchivePhoneUpload))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ContentTable = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoGroup = New DevExpress.XtraEditors.GroupControl()
        Me.InfoTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblRecord = New DevExpress.XtraEditors.LabelControl()
        Me.RecordTitle = New DevExpress.XtraEditors.LabelControl()
        Me.LblLink = New DevExpress.XtraEditors.LabelControl()
        Me.LinkEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LblExpires = New DevExpress.XtraEditors.LabelControl()
        Me.CountdownLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LblFiles = New DevExpress.XtraEditors.LabelControl()
        Me.FilesList = New DevExpress.XtraEditors.ListBoxControl()
        Me.QrGroup = New DevExpress.XtraEditors.GroupControl()
        Me.QrCode = New DevExpress.XtraEditors.BarCodeControl()
        Me.qrSymbology = New DevExpress.XtraPrinting.BarCode.QRCodeGenerator()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewCode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyLink = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.PollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CountdownTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.InfoGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InfoGroup.SuspendLayout()
        Me.InfoTable.SuspendLayout()
        CType(Me.QrGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QrGroup.SuspendLayout()
        CType(Me.FilesList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentTable.SuspendLayout()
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
        Me.HeaderLabel.Text = "صوّر بهاتفك"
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
        Me.DescriptionLabel.Text = "امسح الرمز بكاميرا الهاتف ثم صوّر الورقة. تظهر الصور هنا وفي أرشيف السجل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.ContentTable)
        '
        'ContentTable
        '
        Me.ContentTable.Name = "ContentTable"
        Me.ContentTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentTable.ColumnCount = 2
        Me.ContentTable.RowCount = 1
        Me.ContentTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContentTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 304.0!))
        Me.ContentTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContentTable.Controls.Add(Me.InfoGroup, 0, 0)
        Me.ContentTable.Controls.Add(Me.QrGroup, 1, 0)
        '
        'InfoGroup
        '
        Me.InfoGroup.Name = "InfoGroup"
        Me.InfoGroup.Text = "بيانات الرمز"
        Me.InfoGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.InfoGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.InfoGroup.AppearanceCaption.Options.UseFont = True
        Me.InfoGroup.Controls.Add(Me.InfoTable)
        '
        'InfoTable
        '
        Me.InfoTable.Name = "InfoTable"
        Me.InfoTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.InfoTable.ColumnCount = 2
        Me.InfoTable.RowCount = 5
        Me.InfoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.InfoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.InfoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.InfoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.InfoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.InfoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.InfoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.InfoTable.Controls.Add(Me.LblRecord, 0, 0)
        Me.InfoTable.Controls.Add(Me.RecordTitle, 1, 0)
        Me.InfoTable.Controls.Add(Me.LblLink, 0, 1)
        Me.InfoTable.Controls.Add(Me.LinkEdit, 1, 1)
        Me.InfoTable.Controls.Add(Me.LblExpires, 0, 2)
        Me.InfoTable.Controls.Add(Me.CountdownLabel, 1, 2)
        Me.InfoTable.Controls.Add(Me.LblFiles, 0, 3)
        Me.InfoTable.SetColumnSpan(Me.LblFiles, 2)
        Me.InfoTable.Controls.Add(Me.FilesList, 0, 4)
        Me.InfoTable.SetColumnSpan(Me.FilesList, 2)
        '
        'LblRecord
        '
        Me.LblRecord.Name = "LblRecord"
        Me.LblRecord.Text = "السجل :"
        Me.LblRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblRecord.Margin = New System.Windows.Forms.Padding(4)
        Me.LblRecord.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRecord.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblRecord.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblRecord.Appearance.Options.UseTextOptions = True
        '
        'RecordTitle
        '
        Me.RecordTitle.Name = "RecordTitle"
        Me.RecordTitle.Text = "—"
        Me.RecordTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecordTitle.Margin = New System.Windows.Forms.Padding(4)
        Me.RecordTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RecordTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.RecordTitle.Appearance.Options.UseFont = True
        Me.RecordTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.RecordTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecordTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.RecordTitle.Appearance.Options.UseTextOptions = True
        '
        'LblLink
        '
        Me.LblLink.Name = "LblLink"
        Me.LblLink.Text = "الرابط :"
        Me.LblLink.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblLink.Margin = New System.Windows.Forms.Padding(4)
        Me.LblLink.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblLink.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblLink.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblLink.Appearance.Options.UseTextOptions = True
        '
        'LinkEdit
        '
        Me.LinkEdit.Name = "LinkEdit"
        Me.LinkEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkEdit.Margin = New System.Windows.Forms.Padding(4)
        Me.LinkEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LinkEdit.Properties.ReadOnly = True
        Me.LinkEdit.Properties.AutoHeight = False
        Me.LinkEdit.TabStop = False
        Me.LinkEdit.Text = ""
        '
        'LblExpires
        '
        Me.LblExpires.Name = "LblExpires"
        Me.LblExpires.Text = "الصلاحية :"
        Me.LblExpires.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblExpires.Margin = New System.Windows.Forms.Padding(4)
        Me.LblExpires.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblExpires.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblExpires.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblExpires.Appearance.Options.UseTextOptions = True
        '
        'CountdownLabel
        '
        Me.CountdownLabel.Name = "CountdownLabel"
        Me.CountdownLabel.Text = "ينتهي الرمز بعد 15:00"
        Me.CountdownLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CountdownLabel.Margin = New System.Windows.Forms.Padding(4)
        Me.CountdownLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.CountdownLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.CountdownLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CountdownLabel.Appearance.Options.UseTextOptions = True
        '
        'LblFiles
        '
        Me.LblFiles.Name = "LblFiles"
        Me.LblFiles.Text = "الملفات المستلمة :"
        Me.LblFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblFiles.Margin = New System.Windows.Forms.Padding(4)
        Me.LblFiles.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblFiles.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblFiles.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblFiles.Appearance.Options.UseTextOptions = True
        '
        'FilesList
        '
        Me.FilesList.Name = "FilesList"
        Me.FilesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilesList.Margin = New System.Windows.Forms.Padding(4)
        Me.FilesList.SelectedIndex = -1
        '
        'QrGroup
        '
        Me.QrGroup.Name = "QrGroup"
        Me.QrGroup.Text = "امسح الرمز"
        Me.QrGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QrGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.QrGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.QrGroup.AppearanceCaption.Options.UseFont = True
        Me.QrGroup.Controls.Add(Me.QrCode)
        '
        'QrCode
        '
        Me.qrSymbology.CompactionMode = DevExpress.XtraPrinting.BarCode.QRCodeCompactionMode.Byte
        Me.qrSymbology.ErrorCorrectionLevel = DevExpress.XtraPrinting.BarCode.QRCodeErrorCorrectionLevel.Q
        Me.qrSymbology.Version = DevExpress.XtraPrinting.BarCode.QRCodeVersion.Auto
        Me.QrCode.Name = "QrCode"
        Me.QrCode.Symbology = Me.qrSymbology
        Me.QrCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QrCode.Padding = New System.Windows.Forms.Padding(8)
        Me.QrCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QrCode.AutoModule = True
        Me.QrCode.ShowText = False
        Me.QrCode.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.QrCode.HorizontalAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QrCode.VerticalAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QrCode.Text = ""
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "يُجهَّز الرمز…"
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
        'BtnNewCode
        '
        Me.BtnNewCode.Name = "BtnNewCode"
        Me.BtnNewCode.AccessibleName = "رمز جديد"
        Me.BtnNewCode.Text = "رمز جديد"
        Me.BtnNewCode.ToolTip = "رمز QR جديد صالح ربع ساعة"
        Me.BtnNewCode.Size = New System.Drawing.Size(130, 41)
        Me.BtnNewCode.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewCode.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewCode.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewCode.Appearance.Options.UseFont = True
        Me.BtnNewCode.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NewCodeSvg"))))
        Me.BtnNewCode.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewCode.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnCopyLink
        '
        Me.BtnCopyLink.Name = "BtnCopyLink"
        Me.BtnCopyLink.AccessibleName = "نسخ الرابط"
        Me.BtnCopyLink.Text = "نسخ الرابط"
        Me.BtnCopyLink.ToolTip = "نسخ رابط الصفحة لفتحه في متصفح الهاتف"
        Me.BtnCopyLink.Size = New System.Drawing.Size(130, 41)
        Me.BtnCopyLink.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCopyLink.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyLink.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCopyLink.Appearance.Options.UseFont = True
        Me.BtnCopyLink.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CopyLinkSvg"))))
        Me.BtnCopyLink.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCopyLink.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق النافذة (Esc)"
        Me.BtnClose.Size = New System.Drawing.Size(130, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CloseSvg"))))
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnNewCode, Me.BtnCopyLink, Me.BtnClose})
        '
        'PollTimer
        '
        Me.PollTimer.Interval = 3000
        '
        'CountdownTimer
        '
        Me.CountdownTimer.Interval = 1000
        '
        'FrmArchivePhoneUpload
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 560)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmArchivePhoneUpload"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الأرشيف | من الهاتف"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        CType(Me.FilesList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ContentTable.ResumeLayout(False)
        Me.QrGroup.ResumeLayout(False)
        CType(Me.QrGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InfoTable.ResumeLayout(False)
        Me.InfoGroup.ResumeLayout(False)
        CType(Me.InfoGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ContentTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents InfoGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents InfoTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblRecord As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RecordTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblLink As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LinkEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblExpires As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CountdownLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblFiles As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilesList As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents QrGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents QrCode As DevExpress.XtraEditors.BarCodeControl
    Private qrSymbology As DevExpress.XtraPrinting.BarCode.QRCodeGenerator
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnNewCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyLink As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents CountdownTimer As System.Windows.Forms.Timer
End Class
