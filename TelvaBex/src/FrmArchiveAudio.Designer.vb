Partial Class FrmArchiveAudio
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Destination As DevExpress.XtraEditors.LabelControl

    Friend StateLabel As DevExpress.XtraEditors.LabelControl

    Friend Devices As DevExpress.XtraEditors.ImageComboBoxEdit

    Friend DeviceIcons As DevExpress.Utils.SvgImageCollection

    Friend LevelMeter As DevExpress.XtraEditors.ProgressBarControl

    Friend TitleInput As DevExpress.XtraEditors.TextEdit

    Friend DescriptionInput As DevExpress.XtraEditors.MemoEdit

    Friend AudioPreview As UcArchiveAudioPlayer

    Friend WithEvents StartRecord As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents PauseRecord As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents FinishRecord As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents RestoreDraft As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents SaveRecording As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents KeepDraft As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents DiscardDraft As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents PollTimer As System.Windows.Forms.Timer

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(disposing As System.Boolean)
        If disposing Then
            If recorder IsNot Nothing Then
                recorder.Dispose()
            End If
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArchiveAudio))
        Me.components = New System.ComponentModel.Container()
        Me.PollTimer = New System.Windows.Forms.Timer(Me.components) With {.Interval = 400}
        Me.Name = "FrmArchiveAudio"
        Me.Text = "تسجيل صوتي للأرشيف"
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ClientSize = New System.Drawing.Size(760, 630)
        Me.MinimumSize = New System.Drawing.Size(600, 420)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)

        Dim controls As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1,
            .RowCount = 8, .AutoScroll = True, .Padding = New Padding(16)}
        For Each height As Integer In {64, 40, 42, 22, 48, 42, 70, 210}
            controls.RowStyles.Add(New RowStyle(SizeType.Absolute, height))
        Next
        '
        'Destination
        '
        Me.Destination = New DevExpress.XtraEditors.LabelControl() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal,
            .Text = "حدد المجلد ثم ابدأ التسجيل"}
        Me.Destination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        '
        'Devices
        '
        Me.Devices = New DevExpress.XtraEditors.ImageComboBoxEdit() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.DeviceIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.DeviceIcons.Add("microphone", CType(resources.GetObject("MicIcon"), DevExpress.Utils.Svg.SvgImage))
        Me.DeviceIcons.ImageSize = New System.Drawing.Size(18, 18)
        Me.Devices.Properties.SmallImages = Me.DeviceIcons
        Me.Devices.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.Devices.Properties.Buttons.Clear()
        Me.Devices.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        '
        'StateLabel
        '
        Me.StateLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal,
            .Text = "جاهز  •  00:00:00"}
        Me.StateLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.StateLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        '
        'LevelMeter
        '
        Me.LevelMeter = New DevExpress.XtraEditors.ProgressBarControl() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.LevelMeter.Properties.Maximum = 100

        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.LeftToRight}
        '
        'StartRecord
        '
        Me.StartRecord = New DevExpress.XtraEditors.SimpleButton() With {.Text = "بدء التسجيل", .Width = 145}
        '
        'PauseRecord
        '
        Me.PauseRecord = New DevExpress.XtraEditors.SimpleButton() With {.Text = "إيقاف مؤقت", .Width = 140, .Enabled = False}
        '
        'FinishRecord
        '
        Me.FinishRecord = New DevExpress.XtraEditors.SimpleButton() With {.Text = "إنهاء", .Width = 100, .Enabled = False}
        '
        'RestoreDraft
        '
        Me.RestoreDraft = New DevExpress.XtraEditors.SimpleButton() With {.Text = "استعادة مسودة", .Width = 155}
        For Each button In {StartRecord, PauseRecord, FinishRecord, RestoreDraft}
            button.Appearance.Font = Me.Font
            button.Height = 38
            button.Margin = New Padding(3)
            button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
            buttons.Controls.Add(button)
        Next
        StartRecord.ImageOptions.SvgImage = CType(resources.GetObject("MicIcon"), DevExpress.Utils.Svg.SvgImage)
        PauseRecord.ImageOptions.SvgImage = CType(resources.GetObject("PauseIcon"), DevExpress.Utils.Svg.SvgImage)
        FinishRecord.ImageOptions.SvgImage = CType(resources.GetObject("StopIcon"), DevExpress.Utils.Svg.SvgImage)
        RestoreDraft.ImageOptions.SvgImage = CType(resources.GetObject("RestoreIcon"), DevExpress.Utils.Svg.SvgImage)
        '
        'TitleInput
        '
        Me.TitleInput = New DevExpress.XtraEditors.TextEdit() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.TitleInput.Properties.NullValuePrompt = "عنوان التسجيل"
        Me.TitleInput.Properties.MaxLength = 240
        '
        'DescriptionInput
        '
        Me.DescriptionInput = New DevExpress.XtraEditors.MemoEdit() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.DescriptionInput.Properties.NullValuePrompt = "وصف أو ملخص الاجتماع (اختياري)"
        Me.DescriptionInput.Properties.MaxLength = 2000
        '
        'AudioPreview
        '
        Me.AudioPreview = New UcArchiveAudioPlayer() With {.Dock = System.Windows.Forms.DockStyle.Fill, .Enabled = False}

        Dim footer As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 56,
            .Padding = New Padding(16, 0, 16, 8), .FlowDirection = FlowDirection.LeftToRight}
        '
        'SaveRecording
        '
        Me.SaveRecording = New DevExpress.XtraEditors.SimpleButton() With {.Text = "حفظ التسجيل", .Width = 170, .Enabled = False}
        '
        'KeepDraft
        '
        Me.KeepDraft = New DevExpress.XtraEditors.SimpleButton() With {.Text = "احتفاظ بمسودة", .Width = 170}
        '
        'DiscardDraft
        '
        Me.DiscardDraft = New DevExpress.XtraEditors.SimpleButton() With {.Text = "تجاهل التسجيل", .Width = 150}
        For Each button In {SaveRecording, KeepDraft, DiscardDraft}
            button.Appearance.Font = Me.Font
            button.Height = 40
            button.Margin = New Padding(3)
            button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
            footer.Controls.Add(button)
        Next
        SaveRecording.ImageOptions.SvgImage = CType(resources.GetObject("SaveIcon"), DevExpress.Utils.Svg.SvgImage)
        KeepDraft.ImageOptions.SvgImage = CType(resources.GetObject("BackIcon"), DevExpress.Utils.Svg.SvgImage)
        DiscardDraft.ImageOptions.SvgImage = CType(resources.GetObject("DeleteIcon"), DevExpress.Utils.Svg.SvgImage)
        controls.Controls.Add(Destination, 0, 0)
        controls.Controls.Add(Devices, 0, 1)
        controls.Controls.Add(StateLabel, 0, 2)
        controls.Controls.Add(LevelMeter, 0, 3)
        controls.Controls.Add(buttons, 0, 4)
        controls.Controls.Add(TitleInput, 0, 5)
        controls.Controls.Add(DescriptionInput, 0, 6)
        controls.Controls.Add(AudioPreview, 0, 7)
        Me.Controls.Add(controls)
        Me.Controls.Add(footer)
    End Sub

End Class
