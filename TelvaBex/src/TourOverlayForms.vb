' Provides two borderless, non-activating windows for a guided tour: a translucent mask and a
' floating balloon that shows a step counter, a text body and navigation buttons. Both override
' ShowWithoutActivation and CreateParams so that showing them does not take focus from the main
' window or add a taskbar entry. The caller must call SetContent on the balloon for each step.
' SetContent measures the text, resizes the form, places the buttons and clips the rounded region.
' OnPaint then draws with the same width and flags, so the drawn text fits the measured height.
Imports System.Drawing.Drawing2D

''' <summary>
''' نافذة بلا إطار وبشفافية محدّدة تُستخدم كغطاء أثناء الجولة. لا تنتزع التركيز ولا
''' تظهر في شريط المهام بفضل WS_EX_NOACTIVATE و WS_EX_TOOLWINDOW.
''' </summary>
Friend NotInheritable Class TourMaskForm
    Inherits Form

    ''' <summary>
    ''' The opacity value is passed straight to Form.Opacity, so it uses that property's 0-to-1
    ''' range. With no border, the back colour fills the whole window.
    ''' </summary>
    Public Sub New(back As Color, opacityValue As Double)
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.BackColor = back
        Me.Opacity = opacityValue
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp = MyBase.CreateParams
            ' OR-ing keeps every style bit the base form already sets and only adds the two
            ' extended styles.
            cp.ExStyle = cp.ExStyle Or &H8000000 Or &H80 ' WS_EX_NOACTIVATE | WS_EX_TOOLWINDOW
            Return cp
        End Get
    End Property
End Class

''' <summary>
''' بالون عائم (بلا إطار) يعرض إرشاداً مع أزرار <c>السابق / التالي / إنهاء</c>.
''' بطاقة بزوايا مدوّرة معبّأة بلون واحد، تُعرض دون انتزاع التركيز.
''' </summary>
Friend NotInheritable Class TourBalloonForm
    Inherits Form

    Private Const BalloonWidth As Integer = 380
    ''' <summary>
    ''' Pad is the margin on every side, so the text column is 380 - 2*16 = 348 pixels wide.
    ''' </summary>
    Private Const Pad As Integer = 16
    Private ReadOnly _back As Color
    Private _counter As String = String.Empty
    Private _text As String = String.Empty
    Private _textHeight As Integer
    Private ReadOnly _bodyFont As New Font("Segoe UI", 10.5F)
    Private ReadOnly _counterFont As New Font("Segoe UI", 8.5F)

    ''' <summary>
    ''' The buttons are exposed so the caller can attach click handlers. BtnNext has no caption
    ''' until SetContent supplies one.
    ''' </summary>
    Friend ReadOnly BtnNext As New Button()
    Friend ReadOnly BtnPrev As New Button()
    Friend ReadOnly BtnEnd As New Button()

    Public Sub New(accent As Color)
        _back = accent
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.BackColor = accent
        Me.ForeColor = Color.White
        Me.RightToLeft = RightToLeft.Yes
        ' Layout is not mirrored, so control Locations stay left-based, and SetContent computes
        ' the right-aligned button positions itself.
        Me.RightToLeftLayout = False
        Me.DoubleBuffered = True
        Me.Width = BalloonWidth

        For Each b In {BtnNext, BtnPrev, BtnEnd}
            b.FlatStyle = FlatStyle.Flat
            b.FlatAppearance.BorderSize = 0
            b.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
            b.Height = 32
            b.Cursor = Cursors.Hand
            b.TabStop = False
            Me.Controls.Add(b)
        Next

        ' التالي بارز (أبيض بلون البطاقة)، السابق أفتح، وإنهاء بلون البطاقة.
        BtnNext.BackColor = Color.White
        BtnNext.ForeColor = accent
        BtnNext.Width = 96
        BtnPrev.BackColor = ControlPaint.Light(accent, 0.25F)
        BtnPrev.ForeColor = Color.White
        BtnPrev.Width = 84
        BtnEnd.BackColor = accent
        BtnEnd.ForeColor = Color.White
        BtnEnd.Width = 70
        BtnPrev.Text = "السابق"
        BtnEnd.Text = "إنهاء"
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or &H8000000 Or &H80
            Return cp
        End Get
    End Property

    ''' <summary>يحدّد الرقم/النص/الأزرار الظاهرة ويضبط الارتفاع والمواقع ثم يرسم.</summary>
    Friend Sub SetContent(counter As String, text As String, canPrev As Boolean, nextCaption As String)
        _counter = counter
        _text = text
        BtnPrev.Visible = canPrev
        BtnNext.Text = nextCaption

        ' ارتفاع ديناميكي للنص داخل عرض العمود (موحّد المعاملات مع Paint)
        Dim sz = TextRenderer.MeasureText(text, _bodyFont, New Size(BalloonWidth - 2 * Pad, 2000), BodyFlags)
        _textHeight = sz.Height + 2
        ' The 40 is the body's top offset in OnPaint. Then come the gap, the 32-pixel button row
        ' and the bottom pad. For example, a measured 38 gives _textHeight 40 and h =
        ' 40+40+14+32+16 = 142.
        Dim h = 40 + _textHeight + 14 + 32 + Pad
        Me.Size = New Size(BalloonWidth, h)

        ' تموضع الأزرار في الشريط السفلي (RTL: الأول يمين)
        Dim by = h - Pad - 32
        ' Buttons are laid out right to left: Next at x = 364-96 = 268, then Prev (if visible) at
        ' 268-8-84 = 176. End is pinned to the left margin.
        Dim x = BalloonWidth - Pad
        x -= BtnNext.Width
        BtnNext.Location = New Point(x, by)
        If BtnPrev.Visible Then
            x -= (8 + BtnPrev.Width)
            BtnPrev.Location = New Point(x, by)
        End If
        BtnEnd.Location = New Point(Pad, by)

        ' The region is rebuilt on every call because the height changes, and it clips the window
        ' to the rounded card shape.
        Using path = RoundedRect(New Rectangle(0, 0, Me.Width, h), 12)
            Me.Region = New Region(path)
        End Using

        Me.Invalidate()
    End Sub

    Friend ReadOnly Property BodyText As String
        Get
            Return _text
        End Get
    End Property

    Friend ReadOnly Property CounterText As String
        Get
            Return _counter
        End Get
    End Property

    ''' <summary>
    ''' The counter band sits at y = 16, and the body starts at y = 40, the same offset SetContent
    ''' added to the height.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' الخلفية معبّأة تلقائياً من خاصية BackColor.
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        ' عدّاد "١ / ١٠"
        TextRenderer.DrawText(e.Graphics, _counter, _counterFont,
                              New Rectangle(Pad, 16, BalloonWidth - 2 * Pad, 18),
                              Color.FromArgb(215, 230, 255),
                              TextFormatFlags.Right Or TextFormatFlags.RightToLeft Or TextFormatFlags.NoPadding)

        ' النص العربي
        TextRenderer.DrawText(e.Graphics, _text, _bodyFont,
                              New Rectangle(Pad, 40, BalloonWidth - 2 * Pad, _textHeight),
                              Color.White, BodyFlags)
    End Sub

    ''' <summary>
    ''' Four quarter arcs with 2*radius boxes are added clockwise from the top-left corner.
    ''' CloseFigure joins them with straight edges.
    ''' </summary>
    Private Shared Function RoundedRect(r As Rectangle, radius As Integer) As GraphicsPath
        Dim d = radius * 2
        Dim p As New GraphicsPath()
        p.AddArc(r.X, r.Y, d, d, 180, 90)
        p.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        p.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        p.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        p.CloseFigure()
        Return p
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' The fonts are created by this form, so they are released only on an explicit
            ' dispose.
            _bodyFont.Dispose()
            _counterFont.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Both measuring and drawing share these flags. WordBreak wraps the text inside the column,
    ''' and RightToLeft gives Arabic its proper ordering.
    ''' </summary>
    Private Shared ReadOnly BodyFlags As TextFormatFlags =
        TextFormatFlags.Right Or TextFormatFlags.RightToLeft Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding
End Class
