Imports DevExpress.XtraEditors
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcArchivePreview
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ReleasePreview()
            If components IsNot Nothing Then components.Dispose()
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcArchivePreview))
        Me.PreviewRoot = New System.Windows.Forms.TableLayoutPanel()
        Me.PreviewActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnFit = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWidth = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnActual = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnZoomIn = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnZoomOut = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRotate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.PageLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFullScreen = New DevExpress.XtraEditors.SimpleButton()
        Me.PreviewHost = New System.Windows.Forms.Panel()
        Me.DocumentImage = New DevExpress.XtraEditors.PictureEdit()
        Me.PdfPreview = New DevExpress.XtraPdfViewer.PdfViewer()
        Me.AudioPreview = New TelvaBex.UcArchiveAudioPlayer()
        Me.EmptyPreview = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        Me.PreviewRoot.SuspendLayout()
        Me.PreviewActions.SuspendLayout()
        '
        'PreviewRoot
        '
        Me.PreviewRoot.ColumnCount = 1
        Me.PreviewRoot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PreviewRoot.Controls.Add(Me.PreviewActions, 0, 0)
        Me.PreviewRoot.Controls.Add(Me.PreviewHost, 0, 1)
        Me.PreviewRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewRoot.RowCount = 2
        Me.PreviewRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.PreviewRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PreviewActions
        '
        Me.PreviewActions.AutoSize = True
        Me.PreviewActions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PreviewActions.Controls.Add(Me.BtnFit)
        Me.PreviewActions.Controls.Add(Me.BtnWidth)
        Me.PreviewActions.Controls.Add(Me.BtnActual)
        Me.PreviewActions.Controls.Add(Me.BtnZoomIn)
        Me.PreviewActions.Controls.Add(Me.BtnZoomOut)
        Me.PreviewActions.Controls.Add(Me.BtnRotate)
        Me.PreviewActions.Controls.Add(Me.BtnPrevious)
        Me.PreviewActions.Controls.Add(Me.PageLabel)
        Me.PreviewActions.Controls.Add(Me.BtnNext)
        Me.PreviewActions.Controls.Add(Me.BtnPrint)
        Me.PreviewActions.Controls.Add(Me.BtnExport)
        Me.PreviewActions.Controls.Add(Me.BtnOpen)
        Me.PreviewActions.Controls.Add(Me.BtnFullScreen)
        Me.PreviewActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewActions.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.PreviewActions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PreviewActions.WrapContents = True
        '
        'BtnFit
        '
        Me.BtnFit.AccessibleName = "ملاءمة"
        Me.BtnFit.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnFit.Appearance.Options.UseFont = True
        Me.BtnFit.AutoSize = True
        Me.BtnFit.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("FitSvg"))))
        Me.BtnFit.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnFit.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnFit.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnFit.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnFit.Name = "BtnFit"
        Me.BtnFit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFit.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnFit.Text = ""
        Me.BtnFit.ToolTip = "ملاءمة المعاينة داخل النافذة"
        '
        'BtnWidth
        '
        Me.BtnWidth.AccessibleName = "العرض"
        Me.BtnWidth.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnWidth.Appearance.Options.UseFont = True
        Me.BtnWidth.AutoSize = True
        Me.BtnWidth.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("WidthSvg"))))
        Me.BtnWidth.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnWidth.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnWidth.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnWidth.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnWidth.Name = "BtnWidth"
        Me.BtnWidth.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWidth.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnWidth.Text = ""
        Me.BtnWidth.ToolTip = "تكبير المعاينة على عرض الصفحة"
        '
        'BtnActual
        '
        Me.BtnActual.AccessibleName = "100%"
        Me.BtnActual.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnActual.Appearance.Options.UseFont = True
        Me.BtnActual.AutoSize = True
        Me.BtnActual.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ActualSvg"))))
        Me.BtnActual.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnActual.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnActual.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnActual.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnActual.Name = "BtnActual"
        Me.BtnActual.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnActual.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnActual.Text = ""
        Me.BtnActual.ToolTip = "إرجاع المعاينة إلى حجمها الأصلي"
        '
        'BtnZoomIn
        '
        Me.BtnZoomIn.AccessibleName = "تكبير"
        Me.BtnZoomIn.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnZoomIn.Appearance.Options.UseFont = True
        Me.BtnZoomIn.AutoSize = True
        Me.BtnZoomIn.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ZoomInSvg"))))
        Me.BtnZoomIn.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnZoomIn.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnZoomIn.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnZoomIn.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnZoomIn.Name = "BtnZoomIn"
        Me.BtnZoomIn.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnZoomIn.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnZoomIn.Text = ""
        Me.BtnZoomIn.ToolTip = "تكبير المعاينة"
        '
        'BtnZoomOut
        '
        Me.BtnZoomOut.AccessibleName = "تصغير"
        Me.BtnZoomOut.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnZoomOut.Appearance.Options.UseFont = True
        Me.BtnZoomOut.AutoSize = True
        Me.BtnZoomOut.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ZoomOutSvg"))))
        Me.BtnZoomOut.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnZoomOut.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnZoomOut.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnZoomOut.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnZoomOut.Name = "BtnZoomOut"
        Me.BtnZoomOut.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnZoomOut.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnZoomOut.Text = ""
        Me.BtnZoomOut.ToolTip = "تصغير المعاينة"
        '
        'BtnRotate
        '
        Me.BtnRotate.AccessibleName = "تدوير"
        Me.BtnRotate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRotate.Appearance.Options.UseFont = True
        Me.BtnRotate.AutoSize = True
        Me.BtnRotate.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RotateSvg"))))
        Me.BtnRotate.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnRotate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRotate.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnRotate.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnRotate.Name = "BtnRotate"
        Me.BtnRotate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRotate.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnRotate.Text = ""
        Me.BtnRotate.ToolTip = "تدوير الصورة 90 درجة"
        '
        'BtnPrevious
        '
        Me.BtnPrevious.AccessibleName = "السابق"
        Me.BtnPrevious.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrevious.Appearance.Options.UseFont = True
        Me.BtnPrevious.AutoSize = True
        Me.BtnPrevious.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PreviousSvg"))))
        Me.BtnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPrevious.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrevious.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnPrevious.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnPrevious.Name = "BtnPrevious"
        Me.BtnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrevious.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnPrevious.Text = "السابق"
        Me.BtnPrevious.ToolTip = "الصفحة أو الملف السابق"
        '
        'PageLabel
        '
        Me.PageLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PageLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.PageLabel.Appearance.Options.UseFont = True
        Me.PageLabel.Appearance.Options.UseTextOptions = True
        Me.PageLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PageLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PageLabel.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.PageLabel.Name = "PageLabel"
        Me.PageLabel.Size = New System.Drawing.Size(96, 34)
        Me.PageLabel.Text = "صفحة 1 / 1"
        Me.PageLabel.ToolTip = "موضع الصفحة داخل الملف متعدد الصفحات"
        '
        'BtnNext
        '
        Me.BtnNext.AccessibleName = "التالي"
        Me.BtnNext.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.AutoSize = True
        Me.BtnNext.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NextSvg"))))
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnNext.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNext.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnNext.Text = "التالي"
        Me.BtnNext.ToolTip = "الصفحة أو الملف التالي"
        '
        'BtnPrint
        '
        Me.BtnPrint.AccessibleName = "طباعة"
        Me.BtnPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.AutoSize = True
        Me.BtnPrint.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PrintSvg"))))
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnPrint.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة الملف المعروض"
        '
        'BtnExport
        '
        Me.BtnExport.AccessibleName = "تصدير"
        Me.BtnExport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnExport.Appearance.Options.UseFont = True
        Me.BtnExport.AutoSize = True
        Me.BtnExport.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ExportSvg"))))
        Me.BtnExport.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnExport.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnExport.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExport.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnExport.Text = "تصدير"
        Me.BtnExport.ToolTip = "حفظ نسخة من الملف المعروض"
        '
        'BtnOpen
        '
        Me.BtnOpen.AccessibleName = "فتح خارجي"
        Me.BtnOpen.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOpen.Appearance.Options.UseFont = True
        Me.BtnOpen.AutoSize = True
        Me.BtnOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OpenSvg"))))
        Me.BtnOpen.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnOpen.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnOpen.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnOpen.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnOpen.Name = "BtnOpen"
        Me.BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpen.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnOpen.Text = "فتح خارجي"
        Me.BtnOpen.ToolTip = "فتح الملف بالبرنامج الافتراضي في الجهاز"
        '
        'BtnFullScreen
        '
        Me.BtnFullScreen.AccessibleName = "ملء الشاشة"
        Me.BtnFullScreen.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnFullScreen.Appearance.Options.UseFont = True
        Me.BtnFullScreen.AutoSize = True
        Me.BtnFullScreen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("FullScreenSvg"))))
        Me.BtnFullScreen.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnFullScreen.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnFullScreen.Margin = New System.Windows.Forms.Padding(0, 0, 6, 6)
        Me.BtnFullScreen.MinimumSize = New System.Drawing.Size(0, 34)
        Me.BtnFullScreen.Name = "BtnFullScreen"
        Me.BtnFullScreen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFullScreen.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.BtnFullScreen.Text = "ملء الشاشة"
        Me.BtnFullScreen.ToolTip = "ملء الشاشة"
        '
        'PreviewHost
        '
        Me.PreviewHost.Controls.Add(Me.DocumentImage)
        Me.PreviewHost.Controls.Add(Me.PdfPreview)
        Me.PreviewHost.Controls.Add(Me.AudioPreview)
        Me.PreviewHost.Controls.Add(Me.EmptyPreview)
        Me.PreviewHost.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'DocumentImage
        '
        Me.DocumentImage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentImage.Name = "DocumentImage"
        Me.DocumentImage.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[True]
        Me.DocumentImage.Properties.AllowScrollViaMouseDrag = True
        Me.DocumentImage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DocumentImage.Properties.ReadOnly = True
        Me.DocumentImage.Properties.ShowMenu = False
        Me.DocumentImage.Properties.ShowScrollBars = True
        Me.DocumentImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.DocumentImage.Visible = False
        '
        'PdfPreview
        '
        Me.PdfPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PdfPreview.Name = "PdfPreview"
        Me.PdfPreview.NavigationPaneInitialVisibility = DevExpress.XtraPdfViewer.PdfNavigationPaneVisibility.Hidden
        Me.PdfPreview.ReadOnly = True
        Me.PdfPreview.Visible = False
        '
        'AudioPreview
        '
        Me.AudioPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AudioPreview.Name = "AudioPreview"
        Me.AudioPreview.Visible = False
        '
        'EmptyPreview
        '
        Me.EmptyPreview.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.EmptyPreview.Appearance.Options.UseFont = True
        Me.EmptyPreview.Appearance.Options.UseTextOptions = True
        Me.EmptyPreview.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmptyPreview.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmptyPreview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.EmptyPreview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EmptyPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPreview.Name = "EmptyPreview"
        Me.EmptyPreview.Text = ""
        '
        'UcArchivePreview
        '
        Me.Controls.Add(Me.PreviewRoot)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "UcArchivePreview"
        Me.Size = New System.Drawing.Size(640, 460)
        Me.PreviewActions.ResumeLayout(False)
        Me.PreviewActions.PerformLayout()
        Me.PreviewRoot.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PreviewRoot As TableLayoutPanel
    Friend WithEvents PreviewActions As FlowLayoutPanel
    Friend WithEvents PreviewHost As Panel
    Friend WithEvents DocumentImage As PictureEdit
    Friend WithEvents PdfPreview As DevExpress.XtraPdfViewer.PdfViewer
    Friend WithEvents WordPreview As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents ExcelPreview As DevExpress.XtraSpreadsheet.SpreadsheetControl
    Friend AudioPreview As UcArchiveAudioPlayer
    Friend WithEvents EmptyPreview As LabelControl
    Friend WithEvents PageLabel As LabelControl
    Friend WithEvents BtnFit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWidth As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActual As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomIn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomOut As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRotate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFullScreen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
End Class
