Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Partial Class UcArchiveAudioPlayer
    Inherits XtraUserControl

    ''' <summary>
    ''' Releases the audio player with the user control.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            player.Dispose()
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As ComponentModel.IContainer

    Private Sub InitializeComponent()
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(UcArchiveAudioPlayer))

        components = New ComponentModel.Container()
        PlaybackTimer = New Timer(components) With {.Interval = 250}
        Name = "UcArchiveAudioPlayer"
        RightToLeft = RightToLeft.Yes
        Font = New Drawing.Font("Segoe UI", 10!)
        Size = New Drawing.Size(610, 210)
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScaleDimensions = New Drawing.SizeF(96.0!, 96.0!)

        Dim mainLayout As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 206, .ColumnCount = 1, .RowCount = 4, .Padding = New Padding(16)}

        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 50.0!))
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0!))
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0!))
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 48.0!))
        Caption = New LabelControl With {.Dock = DockStyle.Fill, .AutoSizeMode = LabelAutoSizeMode.Horizontal, .Text = "معاينة التسجيل الصوتي"}
        Caption.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Timeline = New TrackBarControl With {.Dock = DockStyle.Fill}
        Timeline.Properties.Minimum = 0
        Timeline.Properties.Maximum = 1000
        Timeline.Properties.ShowLabels = False
        Timeline.Properties.ShowValueToolTip = True
        PositionLabel = New LabelControl With {.Dock = DockStyle.Fill, .AutoSizeMode = LabelAutoSizeMode.Horizontal, .Text = "00:00 / 00:00", .RightToLeft = RightToLeft.No}

        Dim transportPanel As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = True}

        PlayPause = New SimpleButton With {.Text = "تشغيل"}
        PlayPause.Size = New Drawing.Size(125, 36)
        BackTen = New SimpleButton With {.Text = "−10 ث"}
        BackTen.Size = New Drawing.Size(84, 36)
        BackTen.ToolTip = "رجوع عشر ثوانٍ"
        ForwardTen = New SimpleButton With {.Text = "+10 ث"}
        ForwardTen.Size = New Drawing.Size(84, 36)
        ForwardTen.ToolTip = "تقدم عشر ثوانٍ"
        PlaySvg = DirectCast(resources.GetObject("PlayIcon"), SvgImage)
        PauseSvg = DirectCast(resources.GetObject("PauseIcon"), SvgImage)
        PlayPause.ImageOptions.SvgImage = PlaySvg
        BackTen.ImageOptions.SvgImage = DirectCast(resources.GetObject("BackIcon"), SvgImage)
        ForwardTen.ImageOptions.SvgImage = DirectCast(resources.GetObject("NextIcon"), SvgImage)

        For Each button In New SimpleButton() {PlayPause, BackTen, ForwardTen}
            button.ImageOptions.SvgImageSize = New Drawing.Size(20, 20)
            button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
            transportPanel.Controls.Add(button)
        Next

        VolumeControl = New TrackBarControl With {.Width = 110, .Height = 36}
        VolumeControl.ToolTip = "مستوى صوت الاستماع"
        VolumeControl.Properties.Maximum = 100
        VolumeControl.Value = 100
        VolumeControl.Properties.ShowValueToolTip = True
        transportPanel.Controls.Add(VolumeControl)
        mainLayout.Controls.Add(Caption, 0, 0)
        mainLayout.Controls.Add(Timeline, 0, 1)
        mainLayout.Controls.Add(PositionLabel, 0, 2)
        mainLayout.Controls.Add(transportPanel, 0, 3)
        Controls.Add(mainLayout)
    End Sub

    Friend Caption As LabelControl
    Friend PositionLabel As LabelControl

    Friend WithEvents Timeline As TrackBarControl

    Friend WithEvents VolumeControl As TrackBarControl

    Friend WithEvents PlayPause As SimpleButton

    Friend WithEvents BackTen As SimpleButton

    Friend WithEvents ForwardTen As SimpleButton

    Friend WithEvents PlaybackTimer As Timer
End Class
