' A pager and search bar user control. The host calls BindPage with the current page, page count
' and row count; BindPage clamps them, updates the labels and enables the navigation buttons.
' Button clicks raise PageRequested with a clamped target page, but only when it differs from the
' current page. Typing in the search box restarts a timer, so SearchChanged fires once input
' pauses, and the host then reads SearchText. Colors follow the default DevExpress look-and-feel
' through a StyleChanged handler that is attached in the constructor and removed on Disposed.
Imports DevExpress.LookAndFeel

Public Class UcVelratoWorkspacePagerBar

    Public Event PageRequested(pageIndex As Integer)
    Public Event SearchChanged()

    ''' <summary>
    ''' After BindPage, both fields are at least 1 and _pageIndex never exceeds _totalPages. Only
    ''' BindPage changes them, so a raised PageRequested does not move the page until the host
    ''' rebinds.
    ''' </summary>
    Private _pageIndex As Integer = 1
    Private _totalPages As Integer = 1

    Public Sub New()

        InitializeComponent()
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()

    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)

        ApplyWorkspaceTheme()

    End Sub

    Private Sub ApplyWorkspaceTheme()

        ' The shared StyleChanged event can fire while this control is being torn down, so
        ' restyling its children is skipped then.
        If IsDisposed Orelse Disposing Then Exit Sub
        Appearance.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        Appearance.Options.UseBackColor = True
        tablePager.Appearance.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        tablePager.Appearance.Options.UseBackColor = True
        flowButtons.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        lblRows.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)
        lblPage.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.WindowColor)

    End Sub

    Public ReadOnly Property SearchText As String
        Get
            ' Null text becomes empty before trimming, so callers always get a string.
            Return If(searchRows.Text, String.Empty).Trim()
        End Get
    End Property

    Public Sub BindPage(pageIndex As Integer, totalPages As Integer, totalRows As Integer)
        _totalPages = Math.Max(1, totalPages)
        ' BindPage(7, 5, 42) gives page 5 of 5; BindPage(3, 0, -1) gives page 1 of 1 and shows 0
        ' rows.
        _pageIndex = Math.Max(1, Math.Min(pageIndex, _totalPages))

        lblPage.Text = $"صفحة {_pageIndex.ToString("N0", Globalization.CultureInfo.CurrentCulture)} / {_totalPages.ToString("N0", Globalization.CultureInfo.CurrentCulture)}"
        lblRows.Text = $"إجمالي السجلات: {Math.Max(0, totalRows).ToString("N0", Globalization.CultureInfo.CurrentCulture)}"

        btnFirst.Enabled = _pageIndex > 1
        btnPrevious.Enabled = _pageIndex > 1
        btnNext.Enabled = _pageIndex < _totalPages
        btnLast.Enabled = _pageIndex < _totalPages
    End Sub

    Private Sub RequestPage(pageIndex As Integer)
        Dim nextPage As Integer = Math.Max(1, Math.Min(pageIndex, _totalPages))
        ' Clicking Next on the last page clamps back to the current page, so no event is raised.
        If nextPage = _pageIndex Then Exit Sub
        RaiseEvent PageRequested(nextPage)
    End Sub

    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        RequestPage(1)
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        RequestPage(_pageIndex - 1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        RequestPage(_pageIndex + 1)
    End Sub

    Private Sub btnLast_Click(sender As Object, e As EventArgs) Handles btnLast.Click
        RequestPage(_totalPages)
    End Sub

    Private Sub searchRows_EditValueChanged(sender As Object, e As EventArgs) Handles searchRows.EditValueChanged
        ' Restarting the timer on each edit postpones the search until typing pauses.
        searchDelay.Stop()
        searchDelay.Start()
    End Sub

    Private Sub searchDelay_Tick(sender As Object, e As EventArgs) Handles searchDelay.Tick
        searchDelay.Stop()
        RaiseEvent SearchChanged()
    End Sub

    Private Sub UcVelratoWorkspacePagerBar_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged

    End Sub

End Class
