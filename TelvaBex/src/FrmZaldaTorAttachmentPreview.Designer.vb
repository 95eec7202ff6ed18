<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmZaldaTorAttachmentPreview
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso PicturePreview IsNot Nothing AndAlso PicturePreview.Image IsNot Nothing Then
            PicturePreview.Image.Dispose()
        End If
        If disposing AndAlso _pdfStream IsNot Nothing Then
            _pdfStream.Dispose()
        End If
        If disposing Then
            _wavePlayer.Dispose()
            If _temporaryPath.Length > 0 Then
                Dim folder As String = IO.Path.GetDirectoryName(_temporaryPath)
                If folder IsNot Nothing AndAlso IO.Directory.Exists(folder) AndAlso
                   String.Equals(IO.Path.GetDirectoryName(folder), IO.Path.Combine(IO.Path.GetTempPath(), "ZaldaTorPreview"), StringComparison.OrdinalIgnoreCase) Then
                    Try
                        IO.Directory.Delete(folder, True)
                    Catch
                    End Try
                End If
            End If
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmZaldaTorAttachmentPreview))
        Me.RootLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.HeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.HeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.HeaderIcon = New DevExpress.XtraEditors.SvgImageBox()
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.LblFileName = New DevExpress.XtraEditors.LabelControl()
        Me.ContentPanel = New DevExpress.XtraEditors.PanelControl()
        Me.PicturePreview = New DevExpress.XtraEditors.PictureEdit()
        Me.PdfPreview = New DevExpress.XtraPdfViewer.PdfViewer()
        Me.TextPreview = New DevExpress.XtraEditors.MemoEdit()
        Me.VoicePanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LblVoice = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPlayVoice = New DevExpress.XtraEditors.SimpleButton()
        Me.ExternalPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LblExternal = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOpenExternal = New DevExpress.XtraEditors.SimpleButton()
        Me.FooterPanel = New DevExpress.XtraEditors.PanelControl()
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderPanel.SuspendLayout()
        Me.HeaderLayout.SuspendLayout()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContentPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentPanel.SuspendLayout()
        CType(Me.PicturePreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VoicePanel.SuspendLayout()
        Me.ExternalPanel.SuspendLayout()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        Me.RootLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'RootLayout
        '
        Me.RootLayout.BackColor = System.Drawing.Color.Transparent
        Me.RootLayout.ColumnCount = 1
        Me.RootLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RootLayout.Controls.Add(Me.HeaderPanel, 0, 0)
        Me.RootLayout.Controls.Add(Me.ContentPanel, 0, 1)
        Me.RootLayout.Controls.Add(Me.FooterPanel, 0, 2)
        Me.RootLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootLayout.Name = "RootLayout"
        Me.RootLayout.RowCount = 3
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 86.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.HeaderPanel.Controls.Add(Me.HeaderLayout)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Name = "HeaderPanel"
        '
        'HeaderLayout
        '
        Me.HeaderLayout.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLayout.ColumnCount = 2
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HeaderLayout.Controls.Add(Me.HeaderIcon, 0, 0)
        Me.HeaderLayout.SetRowSpan(Me.HeaderIcon, 2)
        Me.HeaderLayout.Controls.Add(Me.LblTitle, 1, 0)
        Me.HeaderLayout.Controls.Add(Me.LblFileName, 1, 1)
        Me.HeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderLayout.Name = "HeaderLayout"
        Me.HeaderLayout.Padding = New System.Windows.Forms.Padding(18, 12, 18, 8)
        Me.HeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.HeaderLayout.RowCount = 2
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        '
        'HeaderIcon
        '
        Me.HeaderIcon.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HeaderIcon.Name = "HeaderIcon"
        Me.HeaderIcon.Size = New System.Drawing.Size(40, 40)
        Me.HeaderIcon.SvgImage = Global.DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("PreviewIconSvg"), String))))
        '
        'LblTitle
        '
        Me.LblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 17.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.Appearance.Options.UseFont = True
        Me.LblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Text = "معاينة مرفق الدعم"
        '
        'LblFileName
        '
        Me.LblFileName.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.LblFileName.Appearance.Options.UseFont = True
        Me.LblFileName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblFileName.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblFileName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblFileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblFileName.Name = "LblFileName"
        '
        'ContentPanel
        '
        Me.ContentPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ContentPanel.Controls.Add(Me.PicturePreview)
        Me.ContentPanel.Controls.Add(Me.PdfPreview)
        Me.ContentPanel.Controls.Add(Me.TextPreview)
        Me.ContentPanel.Controls.Add(Me.VoicePanel)
        Me.ContentPanel.Controls.Add(Me.ExternalPanel)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Name = "ContentPanel"
        Me.ContentPanel.Padding = New System.Windows.Forms.Padding(16)
        '
        'PicturePreview
        '
        Me.PicturePreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PicturePreview.Name = "PicturePreview"
        Me.PicturePreview.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PicturePreview.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PicturePreview.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.PicturePreview.Visible = False
        '
        'PdfPreview
        '
        Me.PdfPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PdfPreview.Name = "PdfPreview"
        Me.PdfPreview.Visible = False
        '
        'TextPreview
        '
        Me.TextPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextPreview.Name = "TextPreview"
        Me.TextPreview.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TextPreview.Properties.Appearance.Options.UseFont = True
        Me.TextPreview.Properties.ReadOnly = True
        Me.TextPreview.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextPreview.Visible = False
        '
        'VoicePanel
        '
        Me.VoicePanel.BackColor = System.Drawing.Color.Transparent
        Me.VoicePanel.ColumnCount = 1
        Me.VoicePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.VoicePanel.Controls.Add(Me.LblVoice, 0, 0)
        Me.VoicePanel.Controls.Add(Me.BtnPlayVoice, 0, 1)
        Me.VoicePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VoicePanel.Name = "VoicePanel"
        Me.VoicePanel.RowCount = 3
        Me.VoicePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.VoicePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.VoicePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.VoicePanel.Visible = False
        '
        'LblVoice
        '
        Me.LblVoice.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblVoice.Appearance.Options.UseFont = True
        Me.LblVoice.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblVoice.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.LblVoice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblVoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblVoice.Name = "LblVoice"
        Me.LblVoice.Text = "رسالة صوتية جاهزة للتشغيل"
        '
        'BtnPlayVoice
        '
        Me.BtnPlayVoice.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnPlayVoice.ImageOptions.SvgImage = Global.DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("PlayIconSvg"), String))))
        Me.BtnPlayVoice.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.BtnPlayVoice.Name = "BtnPlayVoice"
        Me.BtnPlayVoice.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPlayVoice.Size = New System.Drawing.Size(170, 48)
        Me.BtnPlayVoice.Text = "تشغيل الرسالة"
        Me.BtnPlayVoice.ToolTip = "تشغيل أو إيقاف الرسالة الصوتية"
        '
        'ExternalPanel
        '
        Me.ExternalPanel.BackColor = System.Drawing.Color.Transparent
        Me.ExternalPanel.ColumnCount = 1
        Me.ExternalPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExternalPanel.Controls.Add(Me.LblExternal, 0, 0)
        Me.ExternalPanel.Controls.Add(Me.BtnOpenExternal, 0, 1)
        Me.ExternalPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExternalPanel.Name = "ExternalPanel"
        Me.ExternalPanel.RowCount = 3
        Me.ExternalPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ExternalPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.ExternalPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ExternalPanel.Visible = False
        '
        'LblExternal
        '
        Me.LblExternal.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LblExternal.Appearance.Options.UseFont = True
        Me.LblExternal.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblExternal.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.LblExternal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblExternal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblExternal.Name = "LblExternal"
        Me.LblExternal.Text = "يُفتح هذا النوع بالتطبيق المسجل في Windows"
        '
        'BtnOpenExternal
        '
        Me.BtnOpenExternal.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnOpenExternal.ImageOptions.SvgImage = Global.DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("OpenIconSvg"), String))))
        Me.BtnOpenExternal.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.BtnOpenExternal.Name = "BtnOpenExternal"
        Me.BtnOpenExternal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenExternal.Size = New System.Drawing.Size(190, 48)
        Me.BtnOpenExternal.Text = "فتح بالتطبيق"
        Me.BtnOpenExternal.ToolTip = "فتح نسخة مؤقتة آمنة بالتطبيق المسجل"
        '
        'FooterPanel
        '
        Me.FooterPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterPanel.Name = "FooterPanel"
        '
        'FrmZaldaTorAttachmentPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(900, 650)
        Me.Controls.Add(Me.RootLayout)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(720, 520)
        Me.Name = "FrmZaldaTorAttachmentPreview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معاينة مرفق الدعم"
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderLayout.ResumeLayout(False)
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContentPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContentPanel.ResumeLayout(False)
        CType(Me.PicturePreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VoicePanel.ResumeLayout(False)
        Me.ExternalPanel.ResumeLayout(False)
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        Me.RootLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RootLayout As TableLayoutPanel
    Friend WithEvents HeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents HeaderLayout As TableLayoutPanel
    Friend WithEvents HeaderIcon As DevExpress.XtraEditors.SvgImageBox
    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblFileName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ContentPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PicturePreview As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents PdfPreview As DevExpress.XtraPdfViewer.PdfViewer
    Friend WithEvents TextPreview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents VoicePanel As TableLayoutPanel
    Friend WithEvents LblVoice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPlayVoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExternalPanel As TableLayoutPanel
    Friend WithEvents LblExternal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOpenExternal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FooterPanel As DevExpress.XtraEditors.PanelControl
End Class
