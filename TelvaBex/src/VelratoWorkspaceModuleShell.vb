' Tracks which of three workspace tab pages is selected, raises a per-page activation event that
' says whether the page is opening for the first time, and keeps page visibility and background
' colour in step with access flags and the default look-and-feel style. Attach must be called
' first. It wires the tab control's selection and disposal events and the global style-change
' event, and Detach removes them when the control is disposed or the shell is attached again.
' ApplyAccess hides pages the user may not see, moving the selection to My Work first. A separate
' gate class tracks one reference-data load through start, completion, failure and a limited
' number of stale retries.
Imports System.Drawing
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraTab

' Owns workspace tab state and sync so lazy views keep their filters/state
' without making the parent form responsible for every view method.
Public NotInheritable Class VelratoWorkspaceModuleShell
    ''' <summary>
    ''' firstTime is True only on a page's first activation after Attach. For My Work this holds
    ''' only if it was not already selected when Attach ran.
    ''' </summary>
    Public Event MyWorkActivated(firstTime As Boolean)
    Public Event OrdersActivated(firstTime As Boolean)
    Public Event IndicatorsActivated(firstTime As Boolean)

    Private _viewTabs As XtraTabControl
    Private _pageMyWork As XtraTabPage
    Private _pageOrders As XtraTabPage
    Private _pageIndicators As XtraTabPage

    ''' <summary>
    ''' The opened flags supply the firstTime argument and are cleared on every Attach.
    ''' </summary>
    Private _myWorkOpened As Boolean
    Private _ordersOpened As Boolean
    Private _indicatorsOpened As Boolean
    ''' <summary>
    ''' Access flags start from each page's PageVisible at Attach and are replaced by ApplyAccess. A
    ''' page passed as Nothing is always treated as not allowed.
    ''' </summary>
    Private _canViewIndicators As Boolean
    Private _ordersEnabled As Boolean

    Public Sub Attach(viewTabs As XtraTabControl, pageMyWork As XtraTabPage, pageOrders As XtraTabPage,
                      pageIndicators As XtraTabPage)
        ' Only the tab control and My Work are required, because My Work is the fallback
        ' selection. Orders and Indicators may be Nothing.
        If viewTabs Is Nothing Then Throw New ArgumentNullException(NameOf(viewTabs))
        If pageMyWork Is Nothing Then Throw New ArgumentNullException(NameOf(pageMyWork))

        ' Detaching first removes handlers from any earlier control, so calling Attach again
        ' cannot subscribe twice.
        Detach()
        _viewTabs = viewTabs
        _pageMyWork = pageMyWork
        _pageOrders = pageOrders
        _pageIndicators = pageIndicators
        _canViewIndicators = pageIndicators IsNot Nothing AndAlso pageIndicators.PageVisible
        _ordersEnabled = pageOrders IsNot Nothing AndAlso pageOrders.PageVisible
        ' My Work counts as opened if it is already selected, since no page change will report it.
        ' Returning to it later passes firstTime False.
        _myWorkOpened = viewTabs.SelectedTabPage Is pageMyWork
        _ordersOpened = False
        _indicatorsOpened = False

        AddHandler _viewTabs.SelectedPageChanged, AddressOf ViewTabs_SelectedPageChanged
        AddHandler _viewTabs.Disposed, AddressOf ViewTabs_Disposed
        ' This application-wide event would keep the shell referenced, so Detach removes the
        ' subscription.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Public Sub ApplyAccess(canViewIndicators As Boolean, ordersEnabled As Boolean)
        If Not IsAttached Then Exit Sub

        _canViewIndicators = canViewIndicators AndAlso _pageIndicators IsNot Nothing
        _ordersEnabled = ordersEnabled AndAlso _pageOrders IsNot Nothing

        Dim selected As XtraTabPage = _viewTabs.SelectedTabPage
        ' Example: Orders is selected and ordersEnabled arrives False, so moveToMyWork is True and
        ' the selection jumps to My Work before Orders is hidden. A Nothing selection is
        ' redirected as well.
        Dim moveToMyWork As Boolean =
            selected Is Nothing OrElse
            (selected Is _pageIndicators AndAlso Not _canViewIndicators) OrElse
            (selected Is _pageOrders AndAlso Not _ordersEnabled)
        If moveToMyWork AndAlso selected IsNot _pageMyWork Then
            _viewTabs.SelectedTabPage = _pageMyWork
        End If

        ' Visibility changes after the selection move, so the page being hidden is no longer the
        ' selected one.
        If _pageOrders IsNot Nothing Then _pageOrders.PageVisible = _ordersEnabled
        If _pageIndicators IsNot Nothing Then _pageIndicators.PageVisible = _canViewIndicators
    End Sub

    Public ReadOnly Property IsAttached As Boolean
        Get
            Return _viewTabs IsNot Nothing AndAlso Not _viewTabs.IsDisposed
        End Get
    End Property

    Public ReadOnly Property IsIndicatorsVisibleView As Boolean
        Get
            ' The Indicators and Orders checks also require their access flag, while My Work needs
            ' only the selection.
            Return IsAttached AndAlso _canViewIndicators AndAlso _viewTabs.SelectedTabPage Is _pageIndicators
        End Get
    End Property

    Public ReadOnly Property IsMyWorkVisibleView As Boolean
        Get
            Return IsAttached AndAlso _viewTabs.SelectedTabPage Is _pageMyWork
        End Get
    End Property

    Public ReadOnly Property IsOrdersVisibleView As Boolean
        Get
            Return IsAttached AndAlso _ordersEnabled AndAlso _viewTabs.SelectedTabPage Is _pageOrders
        End Get
    End Property

    Public ReadOnly Property CanViewIndicators As Boolean
        Get
            Return _canViewIndicators
        End Get
    End Property

    Public ReadOnly Property OrdersEnabled As Boolean
        Get
            Return _ordersEnabled
        End Get
    End Property

    Public ReadOnly Property IndicatorsOpened As Boolean
        Get
            Return _indicatorsOpened
        End Get
    End Property

    Public Sub SelectMyWork()
        If IsAttached Then _viewTabs.SelectedTabPage = _pageMyWork
    End Sub

    Public Sub SelectOrders()
        ' The Select methods do nothing when detached or when access is off.
        If IsAttached AndAlso _ordersEnabled Then _viewTabs.SelectedTabPage = _pageOrders
    End Sub

    Public Sub SelectIndicators()
        If IsAttached AndAlso _canViewIndicators Then _viewTabs.SelectedTabPage = _pageIndicators
    End Sub

    Private Sub ViewTabs_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs)
        ' Events that arrive after detaching, or that carry no page, are ignored.
        If Not IsAttached OrElse e Is Nothing OrElse e.Page Is Nothing Then Exit Sub

        If e.Page Is _pageMyWork Then
            Dim isFirstTimeOpen As Boolean = Not _myWorkOpened
            _myWorkOpened = True
            RaiseEvent MyWorkActivated(isFirstTimeOpen)
        ElseIf e.Page Is _pageOrders Then
            ' Changing to a disallowed page raises nothing and leaves its opened flag alone, so
            ' its first allowed activation still reports True.
            If Not _ordersEnabled Then Exit Sub
            Dim firstTime As Boolean = Not _ordersOpened
            _ordersOpened = True
            RaiseEvent OrdersActivated(firstTime)
        ElseIf e.Page Is _pageIndicators Then
            If Not _canViewIndicators Then Exit Sub
            Dim firstTime As Boolean = Not _indicatorsOpened
            _indicatorsOpened = True
            RaiseEvent IndicatorsActivated(firstTime)
        End If
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        If Not IsAttached Then Exit Sub

        Dim surface As Color = VelratoWorkspaceThemeHelper.ControlColor
        ' All existing pages get the same surface colour, and pages that are Nothing or already
        ' disposed are skipped.
        Dim pages() As XtraTabPage = {_pageMyWork, _pageOrders, _pageIndicators}
        For Each page As XtraTabPage In pages
            If page IsNot Nothing AndAlso Not page.IsDisposed Then
                page.BackColor = surface
            End If
        Next
    End Sub

    ''' <summary>
    ''' After disposal IsAttached is False, so ApplyAccess, the Select methods and theme updates
    ''' become no-ops.
    ''' </summary>
    Private Sub ViewTabs_Disposed(sender As Object, e As EventArgs)
        Detach()
    End Sub

    ''' <summary>
    ''' Page references are cleared here, but the access and opened flags remain until the next
    ''' Attach resets them.
    ''' </summary>
    Private Sub Detach()
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        If _viewTabs IsNot Nothing Then
            RemoveHandler _viewTabs.SelectedPageChanged, AddressOf ViewTabs_SelectedPageChanged
            RemoveHandler _viewTabs.Disposed, AddressOf ViewTabs_Disposed
        End If
        _viewTabs = Nothing
        _pageMyWork = Nothing
        _pageOrders = Nothing
        _pageIndicators = Nothing
    End Sub
End Class

''' <summary>
''' Lets a load start only once. A stale or failed result releases the start so the load can begin
''' again, and completion resets the stale count.
''' </summary>
Public NotInheritable Class VelratoWorkspaceReferenceLoadGate
    Public Const MaxConsecutiveStaleRetries As Integer = 3

    ''' <summary>
    ''' _attempted records that TryBegin has succeeded since the last Reset, and it feeds
    ''' NeedsRestart.
    ''' </summary>
    Private _started As Boolean
    Private _completed As Boolean
    Private _attempted As Boolean
    Private _consecutiveStaleRetries As Integer

    Public ReadOnly Property Started As Boolean
        Get
            Return _started
        End Get
    End Property

    Public ReadOnly Property Completed As Boolean
        Get
            Return _completed
        End Get
    End Property

    Public ReadOnly Property InFlight As Boolean
        Get
            Return _started AndAlso Not _completed
        End Get
    End Property

    Public ReadOnly Property ConsecutiveStaleRetries As Integer
        Get
            Return _consecutiveStaleRetries
        End Get
    End Property

    ' True when the gate was begun before but its cycle was reset before its
    ' load could ever run. Such a load is neither in flight nor completed,
    ' yet a load is still owed.
    Public ReadOnly Property NeedsRestart As Boolean
        Get
            Return _attempted AndAlso Not _started AndAlso Not _completed
        End Get
    End Property

    Public Function TryBegin() As Boolean
        ' _started stays True after completion, so a completed gate refuses TryBegin until Reset.
        If _started Then Return False

        _started = True
        _completed = False
        _attempted = True
        Return True
    End Function

    Public Sub MarkCompleted()
        ' A completion that arrives after MarkStale or MarkFailed has cleared _started is dropped.
        If Not _started Then Exit Sub

        _completed = True
        _consecutiveStaleRetries = 0
    End Sub

    ''' <summary>
    ''' Example from zero: three calls return True with counts 1, 2 and 3. The fourth returns False
    ''' but still clears _started, so TryBegin can succeed again without retry approval.
    ''' </summary>
    Public Function MarkStale() As Boolean
        If _completed Then Return False

        _started = False
        If _consecutiveStaleRetries >= MaxConsecutiveStaleRetries Then Return False

        _consecutiveStaleRetries += 1
        Return True
    End Function

    Public Sub MarkFailed()
        ' A failure does not count toward stale retries and is ignored once the load has
        ' completed.
        If _completed Then Exit Sub
        _started = False
    End Sub

    Public Sub Reset()
        ' Reset restores every field to its initial state, which clears NeedsRestart and the retry
        ' count.
        _started = False
        _completed = False
        _attempted = False
        _consecutiveStaleRetries = 0
    End Sub
End Class
