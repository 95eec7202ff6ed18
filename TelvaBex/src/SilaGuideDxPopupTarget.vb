' Locates one named bar item inside a DevExpress popup menu on a form and reports its on-screen
' rectangle for the guide to highlight. ResolveMenu finds the menu by reflecting over the form's
' fields and requires it to belong to one of the form's bar managers. Create also binds a named
' bar item that the menu links to exactly once. Bounds repeats those lookups on every call, finds
' the live popup window through native window enumeration in ActualSurface, and clips the item
' rectangle to that window and the screen's working area. Status holds the outcome of the latest
' lookup as a string code.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Controls
Imports DevExpress.XtraEditors

Friend NotInheritable Class SilaGuideDxPopupTarget
    ''' <summary>
    ''' Reset to WaitingForState at the start of each Bounds call and set to Ready only when a
    ''' rectangle is returned.
    ''' </summary>
    Friend Property Status As String = "WaitingForState"

    Private ReadOnly _root As Control
    Private ReadOnly _menu As PopupMenu
    Private ReadOnly _bar As BarItem
    Private ReadOnly _menuName As String
    Private _surface As Control

    Private Sub New(root As Control, menu As PopupMenu, bar As BarItem)
        _root = root
        _menu = menu
        _bar = bar
        ' The name is kept so Bounds can look the menu up again and confirm the same instance is
        ' still found.
        _menuName = menu.Name
    End Sub

    Friend Shared Function ResolveMenu(root As Control, name As String, ByRef status As String) As PopupMenu
        status = "UnresolvedTarget"
        If root Is Nothing OrElse root.IsDisposed OrElse root.InvokeRequired OrElse String.IsNullOrWhiteSpace(name) Then Return Nothing
        Dim candidates As New List(Of PopupMenu)
        Dim currentType = root.GetType()
        ' Walks from the form's own type up through its Control base types, reading each level's
        ' declared instance fields, so menus held in inherited fields are found too; a menu
        ' referenced by two fields is added once.
        Do While currentType IsNot Nothing AndAlso GetType(Control).IsAssignableFrom(currentType)
            For Each field In currentType.GetFields(System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                If GetType(PopupMenu).IsAssignableFrom(field.FieldType) Then
                    Dim candidate = TryCast(field.GetValue(root), PopupMenu)
                    If candidate IsNot Nothing AndAlso candidate.Name = name AndAlso Not candidates.Any(Function(p) ReferenceEquals(p, candidate)) Then candidates.Add(candidate)
                End If
            Next
            currentType = currentType.BaseType
        Loop
        If candidates.Count <> 1 Then
            status = If(candidates.Count > 1, "AmbiguousTarget", "UnresolvedTarget")
            Return Nothing
        End If
        Dim menu = candidates(0)
        ' A menu whose manager is not one of the form's bar managers is rejected while status
        ' stays UnresolvedTarget.
        If menu.Name <> name OrElse menu.Manager Is Nothing OrElse Not SilaGuideTourTargets.BarManagers(root).Any(Function(m) ReferenceEquals(m, menu.Manager)) Then Return Nothing
        status = String.Empty
        Return menu
    End Function

    Friend Shared Function Create(root As Control, menuPath() As String, target As String, ByRef status As String) As SilaGuideDxPopupTarget
        status = "UnresolvedTarget"
        If menuPath Is Nothing OrElse menuPath.Length <> 1 Then Return Nothing
        Dim menu = ResolveMenu(root, menuPath(0), status)
        If menu Is Nothing Then Return Nothing
        Dim bars = SilaGuideTourTargets.NamedBars(root, target)
        If bars.Count <> 1 Then
            status = If(bars.Count > 1, "AmbiguousTarget", "UnresolvedTarget")
            Return Nothing
        End If
        ' The bar item must appear among the menu's links exactly once; two links to it are
        ' reported as ambiguous.
        Dim links = menu.ItemLinks.Cast(Of BarItemLink)().Where(Function(l) ReferenceEquals(l.Item, bars(0))).ToList()
        If links.Count <> 1 Then
            status = If(links.Count > 1, "AmbiguousTarget", "UnresolvedTarget")
            Return Nothing
        End If
        status = String.Empty
        Return New SilaGuideDxPopupTarget(root, menu, bars(0))
    End Function

    Friend Shared Function ActualSurface(root As Control, menu As PopupMenu) As Control
        If root Is Nothing OrElse root.IsDisposed OrElse Not root.Visible OrElse Not root.Enabled OrElse Not root.IsHandleCreated OrElse root.InvokeRequired OrElse menu Is Nothing OrElse Not menu.Visible Then Return Nothing
        Dim pid As UInteger
        ' GetWindowThreadProcessId returns the thread id of the form's window and fills pid with
        ' its process id; a zero thread id or a different process ends the search.
        Dim processId = GetWindowThreadProcessId(root.Handle, pid)
        If processId = 0 OrElse pid <> GetCurrentProcessId() Then Return Nothing
        ' A window counts only if it is a live, visible popup bar control showing this exact menu,
        ' owned by the same thread and process.
        Dim match As Func(Of Control, Boolean) = Function(candidate)
                                                     Dim popup = TryCast(candidate, PopupMenuBarControl)
                                                     If popup Is Nothing OrElse popup.IsDisposed OrElse Not popup.Visible OrElse Not popup.IsHandleCreated OrElse popup.InvokeRequired OrElse Not ReferenceEquals(popup.Menu, menu) OrElse Not IsWindowVisible(popup.Handle) Then Return False
                                                     Dim popupPid As UInteger
                                                     Return GetWindowThreadProcessId(popup.Handle, popupPid) = processId AndAlso popupPid = pid
                                                 End Function
        Dim candidates As New HashSet(Of Control)()
        Dim callback As NativeWindowCallback = Nothing
        callback = Function(hwnd, unusedState)
                       Dim owner As UInteger
                       If GetWindowThreadProcessId(hwnd, owner) = processId AndAlso owner = pid AndAlso IsWindowVisible(hwnd) Then
                           Dim candidate = Control.FromHandle(hwnd)
                           If match(candidate) Then candidates.Add(candidate)
                       End If
                       Return True
                   End Function
        Dim childCallback As NativeWindowCallback = Nothing
        ' Each top-level thread window and then its children are tested; EnumChildWindows already
        ' walks all descendants, so one window can be reached several times, and the HashSet keeps
        ' one entry per control.
        childCallback = Function(hwnd, unusedState)
                            callback(hwnd, unusedState)
                            EnumChildWindows(hwnd, childCallback, IntPtr.Zero)
                            Return True
                        End Function
        Dim enumerated = EnumThreadWindows(processId, childCallback, IntPtr.Zero)
        ' Keeps both delegates reachable until the native enumeration returns, so the marshaled
        ' callbacks are not collected during the call.
        GC.KeepAlive(childCallback)
        GC.KeepAlive(callback)
        If Not enumerated Then Return Nothing
        ' Two distinct popup controls showing the same menu count as no surface.
        Return If(candidates.Count = 1, candidates.Single(), Nothing)
    End Function

    Friend Function Bounds() As Rectangle
        _surface = Nothing
        Status = "WaitingForState"
        Dim resolveStatus As String = String.Empty
        ' Repeating the lookups on each call means a menu or item that was replaced since Create
        ' stops the highlight.
        If Not ReferenceEquals(ResolveMenu(_root, _menuName, resolveStatus), _menu) Then
            Status = "UnresolvedTarget"
            Return Rectangle.Empty
        End If
        Dim bars = SilaGuideTourTargets.NamedBars(_root, _bar.Name)
        If bars.Count <> 1 OrElse Not ReferenceEquals(bars(0), _bar) Then
            Status = If(bars.Count > 1, "AmbiguousTarget", "UnresolvedTarget")
            Return Rectangle.Empty
        End If
        ' A hidden item or a closed menu returns empty while status stays WaitingForState.
        If _bar.Visibility = BarItemVisibility.Never OrElse Not _menu.Visible Then Return Rectangle.Empty
        Dim surface = ActualSurface(_root, _menu)
        If surface Is Nothing Then Return Rectangle.Empty
        Dim links = _menu.ItemLinks.Cast(Of BarItemLink)().Where(Function(l) ReferenceEquals(l.Item, _bar) AndAlso l.Visible).ToList()
        If links.Count <> 1 Then
            ' No visible link means the item is hidden for now, so status waits rather than fails.
            Status = If(links.Count > 1, "AmbiguousTarget", "WaitingForState")
            Return Rectangle.Empty
        End If
        Dim linkBounds = links(0).ScreenBounds
        If linkBounds.Width <= 0 OrElse linkBounds.Height <= 0 Then Return Rectangle.Empty
        ' Example: a popup client area at screen (100,100) sized 200x300, on a working area ending
        ' at y=350, gives viewport (100,100,200x250); a link at (100,330) sized 200x40 is then
        ' clipped to (100,330,200x20).
        Dim viewport = Rectangle.Intersect(surface.RectangleToScreen(surface.ClientRectangle), Screen.FromControl(surface).WorkingArea)
        Dim clipped = Rectangle.Intersect(linkBounds, viewport)
        If clipped.IsEmpty Then Return Rectangle.Empty
        ' The surface is stored only on success, so PopupSurface yields a control only when a
        ' non-empty rectangle was found.
        _surface = surface
        Status = "Ready"
        Return clipped
    End Function

    Friend ReadOnly Property PopupSurface As Control
        Get
            ' Reading this property runs Bounds again, which also updates Status.
            Return If(Bounds().IsEmpty, Nothing, _surface)
        End Get
    End Property

    <DllImport("user32.dll")>
    Private Shared Function GetWindowThreadProcessId(hwnd As IntPtr, ByRef pid As UInteger) As UInteger
    End Function

    <DllImport("user32.dll")>
    Private Shared Function IsWindowVisible(hwnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function EnumThreadWindows(thread As UInteger, callback As NativeWindowCallback, state As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function EnumChildWindows(hwnd As IntPtr, callback As NativeWindowCallback, state As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function GetCurrentProcessId() As UInteger
    End Function

    Private Delegate Function NativeWindowCallback(hwnd As IntPtr, state As IntPtr) As Boolean
End Class
