' Releases the current device's trial claim through a cloud request, and provides the shared
' layout for entry dialogs. ReleaseTrialClaimAsync sends the trimmed code, device fingerprint and
' machine name, and reports whether the service confirmed the release. Configure is the entry
' point for a dialog: it fixes scaling, font, right-to-left layout and border, and styles the
' controls already on the form. It also hooks Shown to CenterOnOwner and skin changes to
' ApplyTheme. Because ApplyTypography only walks controls present at that moment, Configure must
' run after the dialog's controls are added, and Primary must run after Configure so the button
' keeps its semibold font.
Imports System.Net.Http
Partial Public NotInheritable Class SilaCloudRuntime

    Public Shared Async Function ReleaseTrialClaimAsync(code As String, cancellation As System.Threading.CancellationToken) As Task(Of Boolean)

        RequireVelratoOnline()
        Dim fp As String = SilaActivationRuntime.GetCurrentDeviceFingerprint()
        ' An empty or whitespace fingerprint throws before any request is sent.
        If String.IsNullOrWhiteSpace(fp) Then Throw New InvalidOperationException("تعذر التحقق من هوية الجهاز.")
        ' A Nothing code is sent as an empty string, and surrounding spaces are trimmed off.
        Dim result = Await RequestAsync(Of SilaCloudTrialRelease)(
            HttpMethod.Post, "v1/trial-release", New With {.Code = If(code, "").Trim(), .Fingerprint = fp, .DeviceName = Environment.MachineName}, cancellation, ServiceUrl, Nothing)
        ' Returns False both when no result comes back and when the service answers that nothing
        ' was released.
        Return result IsNot Nothing AndAlso result.Released

    End Function
End Class

''' <summary>
''' نافذة إدخال موحدة: هوية Sila وألوانها، وخط وقياس ثابتان،
''' وتتوسط فوق مالكها.
''' </summary>
Friend NotInheritable Class SilaEntryDialogLayout

    ''' <summary>
    ''' مقاس العميل لمربع الإدخال: 820×420.
    ''' </summary>
    Friend Shared ReadOnly DefaultClientSize As New Size(820, 420)
    ''' <summary>
    ''' Blue fills primary buttons, and cyan colours the thin line under the header.
    ''' </summary>
    Friend Shared ReadOnly BrandBlue As Color = Color.FromArgb(0, 99, 161)
    Friend Shared ReadOnly BrandCyan As Color = Color.FromArgb(0, 174, 223)

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>يهيّئ المربع: الخط والقياس، والتوسيط فوق المالك، وألوان الأسلوب الحالي.</summary>
    Friend Shared Sub Configure(form As DevExpress.XtraEditors.XtraForm)
        ' Layout is designed at a 96-DPI baseline and scaled by the actual DPI. At 144 DPI the
        ' factor is 1.5, so the 820×420 client area grows to about 1230×630.
        form.AutoScaleMode = AutoScaleMode.Dpi
        form.AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        form.ClientSize = DefaultClientSize
        form.Font = New Font("Segoe UI", 10.0F)
        form.FormBorderStyle = FormBorderStyle.FixedDialog
        form.MaximizeBox = False
        form.MinimizeBox = False
        form.RightToLeft = RightToLeft.Yes
        form.RightToLeftLayout = True
        ' CenterOnOwner repositions the dialog again on Shown, because it returns early only for
        ' Manual.
        form.StartPosition = FormStartPosition.CenterParent
        ' The logo icon is left off only for frmActivate when SystemTypeName equals PelvatixName,
        ' compared ordinally. Convert.ToString turns Nothing into an empty string.
        If Not (TypeOf form Is frmActivate AndAlso
                String.Equals(Convert.ToString(SystemTypeName), Convert.ToString(PelvatixName), StringComparison.Ordinal)) Then
            form.IconOptions.Image = My.Resources.Velrato_Logo
        End If
        ' Only controls already added to the form get the uniform font here.
        ApplyTypography(form)
        ' Centring waits until Shown, when the final size and owner are known.
        AddHandler form.Shown, Sub() CenterOnOwner(form)
        ' Reapplies the background whenever the user switches skins, so panels follow the new
        ' surface colour.
        AddHandler form.LookAndFeel.StyleChanged, Sub() ApplyTheme(form)
        ApplyTheme(form)
    End Sub

    ''' <summary>
    ''' يوسّط المربع فوق مالكه، ولا يتجاوز حدود الشاشة على الشاشات الصغيرة.
    ''' </summary>
    Friend Shared Sub CenterOnOwner(form As Form)
        ' Manual means the caller has placed the dialog itself, so its position is left untouched.
        If form.StartPosition = FormStartPosition.Manual Then Return
        Dim owner As Form = form.Owner
        Dim area As Rectangle
        ' The owner's bounds are used only while the owner exists, is not disposed and is not
        ' minimized. Otherwise the dialog centres on its screen's working area.
        If owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso
           owner.WindowState <> FormWindowState.Minimized Then
            area = owner.Bounds
            ' frameSize is the border-and-caption thickness, the outer size minus the client size.
            Dim frameSize As New Size(
                form.Width - form.ClientSize.Width,
                form.Height - form.ClientSize.Height)
            ' Over these three owner types, the dialog is resized so its client area equals the
            ' owner's and fully covers it.
            If TypeOf owner Is FrmChoseCombany OrElse
               TypeOf owner Is FrmCloudTrial OrElse
               TypeOf owner Is FrmCloudTrialPhoneVerification Then
                form.Size = New Size(
                    owner.ClientSize.Width + frameSize.Width,
                    owner.ClientSize.Height + frameSize.Height)
            End If
        Else
            area = Screen.FromControl(form).WorkingArea
        End If
        ' Clamping uses the working area of the screen that holds the target rectangle, so
        ' taskbars are excluded.
        Dim workArea As Rectangle = Screen.FromRectangle(area).WorkingArea
        form.Size = New Size(Math.Min(form.Width, workArea.Width), Math.Min(form.Height, workArea.Height))
        ' Centres, then clamps into the working area. With a work area from 0 to 1920, an area at
        ' Left 1500 and Width 400, and a dialog 800 wide, the centred left is 1500 + (400−800)\2 =
        ' 1300. Clamping gives min(1120, 1300) = 1120, and max(0, 1120) = 1120.
        form.Location = New Point(
            Math.Max(workArea.Left, Math.Min(workArea.Right - form.Width, area.Left + (area.Width - form.Width) \ 2)),
            Math.Max(workArea.Top, Math.Min(workArea.Bottom - form.Height, area.Top + (area.Height - form.Height) \ 2)))
    End Sub

    ''' <summary>ترويسة موحدة: شعار Sila والعنوان وخط Sila تحتهما.</summary>
    Friend Shared Function Header(title As String, subtitle As String,
        Optional logoControl As PictureBox = Nothing,
        Optional caption As DevExpress.XtraEditors.LabelControl = Nothing) As Control
        Dim panel As New TableLayoutPanel With {
            .Name = "SilaEntryHeader",
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 2,
            .Margin = New Padding(0, 0, 0, 8),
            .RightToLeft = RightToLeft.Yes
        }
        ' A 90-pixel logo column on the right, with the rest given to the caption. The second row
        ' is the 3-pixel brand line.
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90))
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 3))

        ' Caller-supplied logo and caption controls are reused and restyled, so existing designer
        ' references stay valid.
        Dim logo = If(logoControl, New PictureBox() With {.Image = My.Resources.Velrato_Logo})
        With logo
            .SizeMode = PictureBoxSizeMode.Zoom
            .Dock = DockStyle.Fill
            .Margin = New Padding(6)
        End With

        Dim label = If(caption, New DevExpress.XtraEditors.LabelControl())
        ' ApplyTypography skips controls with this name, so the caption keeps its 11-point
        ' semibold font.
        label.Name = "SilaEntryTitle"
        ' Title and subtitle sit on separate lines, and NoWrap keeps each on one line.
        label.Text = title & vbCrLf & subtitle
        label.Dock = DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Margin = New Padding(10, 0, 6, 3)
        label.Appearance.Font = New Font("Segoe UI Semibold", 11.0F)
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near

        panel.Controls.Add(logo, 0, 0)
        panel.Controls.Add(label, 1, 0)

        Dim brand As New Panel() With {.Name = "SilaBrandLine", .Dock = DockStyle.Fill, .BackColor = BrandCyan, .Margin = New Padding(0)}
        ' The brand line spans both columns of the bottom row.
        panel.Controls.Add(brand, 0, 1)
        panel.SetColumnSpan(brand, 2)
        Return panel
    End Function

    ''' <summary>يميّز الزر الأساسي بألوان Sila.</summary>
    Friend Shared Sub Primary(button As DevExpress.XtraEditors.SimpleButton)
        button.Appearance.BackColor = BrandBlue
        ' Setting both colours to the same blue gives a flat fill with no gradient.
        button.Appearance.BackColor2 = BrandBlue
        button.Appearance.ForeColor = Color.White
        button.Appearance.Options.UseBackColor = True
        button.Appearance.Options.UseForeColor = True
        button.Appearance.Font = New Font("Segoe UI Semibold", 10.0F)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
    End Sub

    ''' <summary>يبقي الهوية ويلوّن الخلفيات من الأسلوب الحالي.</summary>
    Friend Shared Sub ApplyTheme(form As DevExpress.XtraEditors.XtraForm)
        ' Reads the skin's Window colour, falling back to the system window colour if the skin
        ' lacks it.
        Dim surface As Color = DevExpress.Skins.CommonSkins.GetSkin(form.LookAndFeel).Colors.GetColor("Window", SystemColors.Window)
        form.Appearance.BackColor = surface
        form.Appearance.Options.UseBackColor = True
        form.BackColor = surface
        ' Only layout panels and picture boxes are repainted. The brand line is a plain Panel, so
        ' it keeps its cyan.
        PaintPanels(form, surface)
    End Sub


    ''' <summary>
    ''' Walks the control tree depth-first, giving editors, labels except the header title, and
    ''' buttons the same 10-point font. This resets any earlier Primary font.
    ''' </summary>
    Private Shared Sub ApplyTypography(parent As Control)
        For Each child As Control In parent.Controls
            Dim edit = TryCast(child, DevExpress.XtraEditors.BaseEdit)
            If edit IsNot Nothing Then edit.Properties.Appearance.Font = New Font("Segoe UI", 10.0F)
            Dim label = TryCast(child, DevExpress.XtraEditors.LabelControl)
            If label IsNot Nothing AndAlso child.Name <> "SilaEntryTitle" Then label.Appearance.Font = New Font("Segoe UI", 10.0F)
            Dim button = TryCast(child, DevExpress.XtraEditors.SimpleButton)
            If button IsNot Nothing Then
                button.Appearance.Font = New Font("Segoe UI", 10.0F)
                button.ImageOptions.SvgImageSize = New Size(20, 20)
            End If
            ApplyTypography(child)
        Next
    End Sub

    ''' <summary>
    ''' Recurses through every nested control so inner tables and logos blend with the surface.
    ''' </summary>
    Private Shared Sub PaintPanels(parent As Control, surface As Color)
        For Each child As Control In parent.Controls
            If TypeOf child Is TableLayoutPanel OrElse TypeOf child Is PictureBox Then
                child.BackColor = surface
            End If
            PaintPanels(child, surface)
        Next
    End Sub
End Class
