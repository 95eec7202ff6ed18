Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraGrid

''' <summary>Owner of one report shell filtered through the filter drawer. Holds the
''' single lazily built SilaReportFilterPresentation, the drawer toggle, the optional
''' "more" popup menu, Escape-to-close, the request-time query scope and committing the
''' applied filters once a grid is bound.</summary>
Public NotInheritable Class SilaReportShellBinder
    Private ReadOnly _form As Form
    Private ReadOnly _quickRoot As LayoutControlGroup
    Private ReadOnly _drawerRoot As LayoutControlGroup
    Private ReadOnly _summary As LabelControl
    Private ReadOnly _drawer As Control
    Private ReadOnly _toggle As SimpleButton
    Private ReadOnly _pin As CheckButton
    Private ReadOnly _drawerLayout As LayoutControl
    Private ReadOnly _quickLayout As LayoutControl
    Private ReadOnly _searchButton As Control
    ' Container of the report's command buttons; its input is suspended during a query.
    Private ReadOnly _commandRail As Control
    ' Optional "..." button that opens _moreMenu as a popup.
    Private ReadOnly _more As SimpleButton
    Private ReadOnly _moreMenu As DevExpress.XtraBars.PopupMenu
    Private ReadOnly _beforeMore As Action
    Private ReadOnly _editorDescriptions As IDictionary(Of BaseEdit, Func(Of String))
    ''' <summary>
    ''' Built lazily by Ensure and never replaced afterwards.
    ''' </summary>
    Private _presentation As SilaReportFilterPresentation

    Public Sub New(form As Form,
                   quickRoot As LayoutControlGroup, drawerRoot As LayoutControlGroup, summary As LabelControl,
                   drawer As Control, toggle As SimpleButton, pin As CheckButton,
                   drawerLayout As LayoutControl, quickLayout As LayoutControl,
                   searchButton As Control,
                   commandRail As Control,
                   Optional more As SimpleButton = Nothing,
                   Optional moreMenu As DevExpress.XtraBars.PopupMenu = Nothing,
                   Optional beforeMore As Action = Nothing,
                   Optional editorDescriptions As IDictionary(Of BaseEdit, Func(Of String)) = Nothing)
        _form = form
        _quickRoot = quickRoot
        _drawerRoot = drawerRoot
        _summary = summary
        _drawer = drawer
        _toggle = toggle
        _pin = pin
        _drawerLayout = drawerLayout
        _quickLayout = quickLayout
        _searchButton = searchButton
        _commandRail = commandRail
        _more = more
        _moreMenu = moreMenu
        _beforeMore = beforeMore
        _editorDescriptions = editorDescriptions
        If _form IsNot Nothing Then AddHandler _form.Shown, AddressOf FormShown
        If _toggle IsNot Nothing Then AddHandler _toggle.Click, AddressOf ToggleClicked
        ' More is wired only when both the button and the menu exist, so MoreClicked uses both
        ' without null checks.
        If _more IsNot Nothing AndAlso _moreMenu IsNot Nothing Then AddHandler _more.Click, AddressOf MoreClicked
    End Sub

    Public ReadOnly Property Presentation As SilaReportFilterPresentation
        Get
            Return _presentation
        End Get
    End Property

    ''' <summary>Title of the last applied filter set; cleared by ResetApplied.</summary>
    Public Property AppliedFilterTitle As String

    ''' <summary>Builds the presentation once, after hiding empty groups and an empty
    ''' drawer's toggle.</summary>
    Public Sub Ensure()
        ' Empty-group and toggle hiding run only on the first build. Groups that become empty
        ' later need RefreshLayout, which does not re-check the toggle.
        If _presentation IsNot Nothing Then Return
        ' Must run before the toggle check, which looks at group visibility.
        HideEmptyGroups()
        HideToggleWhenDrawerEmpty()
        _presentation = New SilaReportFilterPresentation(
            _quickRoot, _drawerRoot, _summary, _drawer, _toggle, _pin, _drawerLayout,
            _searchButton, _editorDescriptions)
    End Sub

    ''' <summary>For forms that reflow their drawer: hides empty groups again and refreshes
    ''' the presentation's layout.</summary>
    Public Sub RefreshLayout()
        HideEmptyGroups()
        If _presentation IsNot Nothing Then _presentation.RefreshLayout()
    End Sub

    ' A drawer without any visible group must not keep a button that opens an empty
    ' drawer: the toggle's layout item is moved to customization.
    Private Sub HideToggleWhenDrawerEmpty()
        If _drawerRoot Is Nothing OrElse _toggle Is Nothing Then Return
        ' Any group not set to Never keeps the toggle. Items that are not groups are ignored.
        For Each loopItem As BaseLayoutItem In _drawerRoot.Items
            If TypeOf loopItem Is LayoutControlGroup AndAlso loopItem.Visibility <> LayoutVisibility.Never Then Return
        Next
        ' The toggle is hidden only when it is hosted directly in a LayoutControl.
        Dim owner = TryCast(_toggle.Parent, LayoutControl)
        If owner Is Nothing Then Return
        Dim item = owner.GetItemByControl(_toggle)
        If item IsNot Nothing AndAlso item.Parent IsNot Nothing Then item.HideToCustomization()
    End Sub

    ' A heading label stays visible only while items follow it up to the next heading,
    ' and a group without any visible item is hidden.
    Private Sub HideEmptyGroups()
        If _drawerRoot Is Nothing Then Return
        For Each loopItem As BaseLayoutItem In _drawerRoot.Items
            Dim group = TryCast(loopItem, LayoutControlGroup)
            ' A group already set to Never is skipped, so this method never shows a hidden group
            ' again.
            If group Is Nothing OrElse group.Visibility = LayoutVisibility.Never Then Continue For
            Dim visibleMembers As Integer = 0
            Dim currentHeading As SimpleLabelItem = Nothing
            Dim visibleListEditors As Integer = 0
            For Each child As BaseLayoutItem In group.Items
                ' Example: [Heading A, hidden editor, Heading B, editor] hides A and shows B, and
                ' the group stays with 1 member. Headings are not counted as members.
                Dim heading = TryCast(child, SimpleLabelItem)
                If heading IsNot Nothing Then
                    If currentHeading IsNot Nothing Then
                        currentHeading.Visibility = If(visibleListEditors > 0,
                            LayoutVisibility.Always, LayoutVisibility.Never)
                    End If
                    currentHeading = heading
                    visibleListEditors = 0
                ElseIf child.Visibility <> LayoutVisibility.Never Then
                    visibleMembers += 1
                    visibleListEditors += 1
                End If
            Next
            ' The last heading is judged after the loop, against the items that follow it.
            If currentHeading IsNot Nothing Then
                currentHeading.Visibility = If(visibleListEditors > 0,
                    LayoutVisibility.Always, LayoutVisibility.Never)
            End If
            If visibleMembers = 0 Then group.Visibility = LayoutVisibility.Never
        Next
    End Sub

    Public Sub Toggle()
        Ensure()
        _presentation.ToggleDrawer()
    End Sub

    ''' <summary>Escape closes the visible filter drawer, unless the active editor has its
    ''' popup open.</summary>
    Public Function HandleCommandKey(keyData As Keys, activeControl As Control) As Boolean
        ' Other keys, or a hidden drawer, return False so the form processes the key normally.
        If keyData <> Keys.Escape OrElse _drawer Is Nothing OrElse Not _drawer.Visible Then Return False
        Dim editor = TryCast(activeControl, PopupBaseEdit)
        ' The open popup gets the Escape to close itself first.
        If editor IsNot Nothing AndAlso editor.IsPopupOpen Then Return False
        Ensure()
        Return _presentation.TryCloseDrawer()
    End Function

    ''' <summary>Snapshots the filters at request time and suspends input on the quick
    ''' layout, the drawer layout and the command rail. Commit the scope after a
    ''' successful load; Dispose only releases the input lock.</summary>
    Public Function BeginQuery() As QueryScope
        Ensure()
        ' The snapshot is taken before input is suspended. The lease covers the quick layout, the
        ' drawer layout and the command rail.
        Return New QueryScope(Me, _presentation.Snapshot(), SilaReportFilterPresentation.SuspendInputs(
            New Control() {_quickLayout, _drawerLayout, _commandRail}))
    End Function

    ''' <summary>Forgets the applied filters.</summary>
    Public Sub ResetApplied()
        ' Only the title is cleared; the presentation's applied state is untouched.
        AppliedFilterTitle = Nothing
    End Sub

    ''' <summary>Commits the current filters whenever the grid receives a data source.</summary>
    Public Sub CommitOnBind(grid As GridControl)
        If grid IsNot Nothing Then
            ' Each call adds another handler, so binding twice commits twice per data source
            ' change.
            AddHandler grid.DataSourceChanged,
                Sub(sender, e)
                    ' Clearing the data source commits nothing. Filters are read at bind time, not
                    ' at request time as in QueryScope.
                    If grid.DataSource IsNot Nothing AndAlso Not grid.IsDisposed Then
                        CommitApplied(CaptureFilters())
                    End If
                End Sub
        End If
    End Sub

    Public Function CaptureFilters() As String
        Ensure()
        Return _presentation.Snapshot()
    End Function

    Public Sub CommitApplied(title As String)
        Ensure()
        _presentation.CommitApplied(title)
        AppliedFilterTitle = title
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs)
        ' A presentation built before the form was shown gets its responsive layout applied.
        Dim preExisting As Boolean = _presentation IsNot Nothing
        Ensure()
        ' A presentation created by Ensure in this handler is new, and ApplyResponsiveLayout is
        ' called only for one built earlier.
        If preExisting Then _presentation.ApplyResponsiveLayout()
    End Sub

    Private Sub ToggleClicked(sender As Object, e As EventArgs)
        Toggle()
    End Sub

    Private Sub MoreClicked(sender As Object, e As EventArgs)
        If _beforeMore IsNot Nothing Then _beforeMore()
        ' The popup opens at the button's top-right corner, in screen coordinates.
        _moreMenu.ShowPopup(_more.PointToScreen(New Point(_more.Width, 0)))
    End Sub

    Private Sub CommitScope(scope As QueryScope)
        Ensure()
        ' Uses the request-time snapshot, so editor changes made during the load do not alter the
        ' committed title.
        _presentation.CommitApplied(scope.FilterTitle)
        AppliedFilterTitle = scope.FilterTitle
    End Sub

    Public NotInheritable Class QueryScope
        Implements IDisposable

        Private ReadOnly _owner As SilaReportShellBinder
        Private _lease As IDisposable

        Friend Sub New(owner As SilaReportShellBinder, filterTitle As String, lease As IDisposable)
            _owner = owner
            _FilterTitle = filterTitle
            _lease = lease
        End Sub

        Public ReadOnly Property FilterTitle As String

        Public Sub Commit()
            _owner.CommitScope(Me)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Safe to call twice. Disposing without Commit leaves the applied filters unchanged.
            If _lease IsNot Nothing Then
                _lease.Dispose()
                _lease = Nothing
            End If
        End Sub
    End Class

End Class
