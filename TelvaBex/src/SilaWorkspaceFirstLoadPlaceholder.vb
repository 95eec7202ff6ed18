''' <summary>
''' غطاء ميتا خفيف لاستبدال لوحة بيضاء صامتة بـ"تجهيز البيانات". لا يتحكم ولا يخزن بيانات.
''' </summary>
Public NotInheritable Class SilaWorkspaceFirstLoadPlaceholder
    Public Const PreparingText As String = "جاري تجهيز بيانات آخر 7 أيام"
    ''' <summary>
    ''' ShowOnDemand shows this text whenever the caller passes a blank or Nothing reason.
    ''' </summary>
    Public Const OnDemandReason As String = "التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام."

    ''' <summary>
    ''' Only stores the host; no control is built or added to it until ShowPreparing or ShowOnDemand
    ''' first runs.
    ''' </summary>
    Public Sub New(host As Control)
        _host = host
    End Sub

    ''' <summary>
    ''' Reads its own flag set by Show and Hide, not the overlay's Visible property.
    ''' </summary>
    Public ReadOnly Property IsVisible As Boolean
        Get
            Return _shown
        End Get
    End Property

    Public ReadOnly Property CurrentText As String
        Get
            Return If(_label Is Nothing, String.Empty, _label.Text)
        End Get
    End Property

    Public ReadOnly Property ProgressVisible As Boolean
        Get
            Return _progress IsNot Nothing AndAlso _progress.Visible
        End Get
    End Property

    Public ReadOnly Property Overlay As Control
        Get
            Return _overlay
        End Get
    End Property

    ''' <summary>
    ''' The colors are stored first so an overlay built later picks them up; if the overlay already
    ''' exists they are applied at once. The progress bar is not recolored.
    ''' </summary>
    Public Sub ApplyTheme(backColor As Color, foreColor As Color)
        _backColor = backColor
        _foreColor = foreColor
        If _overlay Is Nothing Then Return
        _overlay.BackColor = backColor
        _center.BackColor = backColor
        _stack.BackColor = backColor
        _label.ForeColor = foreColor
    End Sub

    Public Sub ShowPreparing()
        EnsureCreated()
        _label.Text = PreparingText
        _progress.Visible = True
        Show()
    End Sub

    Public Sub ShowOnDemand(reason As String)
        EnsureCreated()
        _label.Text = If(String.IsNullOrWhiteSpace(reason), OnDemandReason, reason.Trim())
        _progress.Visible = False
        Show()
    End Sub

    ''' <summary>
    ''' Can run before the overlay exists, in which case it only clears the flag.
    ''' </summary>
    Public Sub Hide()
        _shown = False
        If _overlay IsNot Nothing Then _overlay.Visible = False
    End Sub

    Private Sub Show()
        _shown = True
        _overlay.Visible = True
        ' Brought to front on every show so the overlay covers controls the host gained after the
        ' overlay was created.
        _overlay.BringToFront()
    End Sub

    Private Sub EnsureCreated()
        ' Builds the overlay only once. It is a filling panel with a one-cell table whose child
        ' flow panel, anchored to None, stays centered, with the marquee bar stacked above the
        ' label. The overlay stays in the host's controls, and Hide only toggles its visibility.
        If _overlay IsNot Nothing Then Return

        _overlay = New Panel() With {.Dock = DockStyle.Fill, .Visible = False, .BackColor = _backColor, .Margin = New Padding(0), .Padding = New Padding(0)}
        _center = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 1, .BackColor = _backColor, .Margin = New Padding(0)}
        _stack = New FlowLayoutPanel() With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True, .Anchor = AnchorStyles.None, .BackColor = _backColor, .Margin = New Padding(0), .Padding = New Padding(0)}
        _progress = New ProgressBar() With {.Style = ProgressBarStyle.Marquee, .Width = 220, .Height = 14, .Margin = New Padding(0, 0, 0, 10), .Anchor = AnchorStyles.None}
        _label = New Label() With {.AutoSize = True, .ForeColor = _foreColor, .TextAlign = ContentAlignment.MiddleCenter, .Margin = New Padding(0)}
        _stack.Controls.Add(_progress)
        _stack.Controls.Add(_label)
        _center.Controls.Add(_stack)
        _center.SetColumn(_stack, 0)
        _center.SetRow(_stack, 0)
        _overlay.Controls.Add(_center)
        _host.Controls.Add(_overlay)
        _overlay.BringToFront()
    End Sub

    Private ReadOnly _host As Control
    Private _overlay As Panel
    Private _center As TableLayoutPanel
    Private _stack As FlowLayoutPanel
    Private _progress As ProgressBar
    Private _label As Label
    Private _backColor As Color = SystemColors.Window
    Private _foreColor As Color = SystemColors.ControlText
    Private _shown As Boolean
End Class
