' Adds a drop-down shortcut button to a group at the end of every visible ribbon page, fills its
' popup asynchronously with candidates from the injected provider, and toggles each candidate's
' pinned state through the injected setPinned delegate. Attach hooks the form and ribbon events,
' builds the button and page groups, and queues the first load. EnsureLoadedAsync is the single
' loader; the _loaded and _loading flags and the _loadVersion counter together make sure that only
' the newest load may write to the menu. The popup holds either status content (loading, empty, or
' error with retry) or category submenus of check items, and ShowStatus and PopulateMenu swap
' between them through ClearCandidateContent. Every item and group created here is tracked in
' lists so that Dispose, also triggered by the owner form's Disposed event, can unhook, remove and
' dispose it.
Option Strict Off

Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports Forms = System.Windows.Forms

''' <summary>
''' Builds and manages the workspace shortcut menu on the ribbon.
''' </summary>
Public NotInheritable Class VelratoWorkspaceShortcutRibbonBinder
    Implements IDisposable

    Private ReadOnly _ribbon As RibbonControl
    ''' <summary>
    ''' Awaited once per load in EnsureLoadedAsync; when it is Nothing, loading never starts and the
    ''' menu keeps its loading status.
    ''' </summary>
    Private ReadOnly _candidateProvider As Func(Of Task(Of IEnumerable(Of VelratoWorkspaceShortcutCandidate)))
    ''' <summary>
    ''' Persists one pin or unpin request; the Success flag of its result decides whether the click
    ''' handlers commit the new IsPinned value or roll it back.
    ''' </summary>
    Private ReadOnly _setPinned As Func(Of VelratoWorkspaceShortcutCandidate, Boolean, Task(Of VelratoWorkspaceShortcutOperationResult))
    ''' <summary>
    ''' Every BarItem this class adds to the ribbon's Items, except submenus, so that
    ''' ClearGeneratedContent can unhook, remove and dispose it; candidate, status and retry items
    ''' are also removed from here as they are cleared.
    ''' </summary>
    Private ReadOnly _generatedItems As New List(Of BarItem)()
    ''' <summary>
    ''' Only the candidate check items, each with its candidate in Tag; RefreshPinnedState and
    ''' UpdateMenuAppearance walk this list.
    ''' </summary>
    Private ReadOnly _candidateItems As New List(Of BarCheckItem)()
    ''' <summary>
    ''' Category and document-type submenus; the count also serves as a name suffix, so submenus
    ''' with equal suffixes still get distinct names.
    ''' </summary>
    Private ReadOnly _menuContainers As New List(Of BarSubItem)()
    Private ReadOnly _generatedGroups As New List(Of RibbonPageGroup)()
    ''' <summary>
    ''' The candidate objects shown in the current menu, the same instances stored in the item Tags,
    ''' searched when the ribbon customization menu opens; empty while a status item is shown.
    ''' </summary>
    Private ReadOnly _candidates As New List(Of VelratoWorkspaceShortcutCandidate)()
    Private ReadOnly _alerts As New AlertControl()

    Private _owner As Forms.Form
    Private _shortcutButton As BarButtonItem
    Private _shortcutPopup As PopupMenu
    Private _contextShortcutItem As BarButtonItem
    Private _statusItem As BarButtonItem
    Private _retryItem As BarButtonItem
    ''' <summary>
    ''' Set only after a successful PopulateMenu; while False, Activated and Shown keep trying to
    ''' load.
    ''' </summary>
    Private _loaded As Boolean
    ''' <summary>
    ''' True while the provider is being awaited, which stops a second load from starting in the
    ''' meantime.
    ''' </summary>
    Private _loading As Boolean
    Private _disposed As Boolean
    ''' <summary>
    ''' Bumped by every load and every invalidation; a load compares its captured value after the
    ''' await and drops its result when the two differ.
    ''' </summary>
    Private _loadVersion As Integer
    Private _menuState As VelratoWorkspaceShortcutMenuState = VelratoWorkspaceShortcutMenuState.Loading

    ''' <summary>
    ''' Only stores the collaborators; no ribbon content exists until Attach runs.
    ''' </summary>
    Public Sub New(ribbon As RibbonControl,
                   candidateProvider As Func(Of Task(Of IEnumerable(Of VelratoWorkspaceShortcutCandidate))),
                   setPinned As Func(Of VelratoWorkspaceShortcutCandidate, Boolean, Task(Of VelratoWorkspaceShortcutOperationResult)))
        _ribbon = ribbon
        _candidateProvider = candidateProvider
        _setPinned = setPinned
    End Sub

    ''' <summary>
    ''' Does nothing without a form and a ribbon. The menu shell must be built before
    ''' EnsurePageGroups, because that method returns early while the shortcut button is Nothing.
    ''' </summary>
    Public Sub Attach(owner As Forms.Form)
        If _disposed OrElse owner Is Nothing OrElse _ribbon Is Nothing Then Return

        _owner = owner
        AddHandler owner.Shown, AddressOf Owner_Shown
        AddHandler owner.Activated, AddressOf Owner_Activated
        AddHandler owner.Disposed, AddressOf Owner_Disposed
        AddHandler _ribbon.ShowCustomizationMenu, AddressOf Ribbon_ShowCustomizationMenu

        EnsureMenuShell()
        EnsurePageGroups()
        ApplyRibbonLayout()
        ' Only posts a load when the form already has a handle; otherwise the Shown and Activated
        ' handlers start it.
        QueueCandidateLoad()
    End Sub

    ''' <summary>
    ''' Each shown candidate's IsPinned becomes whether its Key is in pinnedKeys, using the set's
    ''' own comparer; a Nothing set unpins every candidate.
    ''' </summary>
    Public Sub RefreshPinnedState(pinnedKeys As ISet(Of String))
        If _disposed Then Return

        For Each item In _candidateItems
            Dim candidate = TryCast(item.Tag, VelratoWorkspaceShortcutCandidate)
            If candidate Is Nothing Then Continue For

            candidate.IsPinned = pinnedKeys IsNot Nothing AndAlso pinnedKeys.Contains(candidate.Key)
            ApplyCandidateVisualState(item, candidate, candidate.IsPinned)
        Next
        UpdateMenuAppearance()
    End Sub

    Public ReadOnly Property MenuState As VelratoWorkspaceShortcutMenuState
        Get
            Return _menuState
        End Get
    End Property

    ''' <summary>
    ''' Does not reload by itself. The version bump makes any load in flight discard its result and
    ''' leave _loading alone, and the cleared flags let the next Shown, Activated or
    ''' RefreshCandidatesAsync call start a fresh load. The status call also empties the candidate
    ''' lists.
    ''' </summary>
    Public Sub InvalidateCandidates()
        If _disposed Then Return

        Interlocked.Increment(_loadVersion)
        _loaded = False
        _loading = False
        ShowStatus("جاري تجهيز الاختصارات...", VelratoWorkspaceShortcutMenuState.Loading)
    End Sub

    ''' <summary>
    ''' BeginInvoke defers the load to the form's UI thread after the current message has been
    ''' handled, so Attach returns before any awaiting starts.
    ''' </summary>
    Private Sub QueueCandidateLoad()
        If _disposed OrElse _loaded OrElse _loading OrElse _owner Is Nothing OrElse _owner.IsDisposed OrElse Not _owner.IsHandleCreated Then Return

        Try
            _owner.BeginInvoke(CType(AddressOf BeginCandidateLoad, MethodInvoker))
        Catch ex As InvalidOperationException
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Runs once: the non-Nothing shortcut button acts as the built flag.
    ''' </summary>
    Private Sub EnsureMenuShell()
        If _disposed OrElse _ribbon Is Nothing OrElse _ribbon.IsDisposed OrElse _shortcutButton IsNot Nothing Then Return

        _shortcutPopup = New PopupMenu(_ribbon.Manager)
        ConfigurePopupDirection(_shortcutPopup)

        ' ActAsDropDown together with DropDownControl makes a click anywhere on the large button
        ' open the popup instead of raising a click.
        _shortcutButton = New BarButtonItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutMenu",
            .Caption = "تثبيت اختصار",
            .Hint = "تثبيت دفتر أو تقرير أو شاشة في اختصاراتي",
            .RibbonStyle = RibbonItemStyles.All,
            .LargeWidth = 108,
            .ButtonStyle = BarButtonStyle.DropDown,
            .ActAsDropDown = True,
            .DropDownControl = _shortcutPopup
        }
        _shortcutButton.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Star
        _ribbon.Items.Add(_shortcutButton)
        _generatedItems.Add(_shortcutButton)

        ' Added to the ribbon's Items but to no link collection; Ribbon_ShowCustomizationMenu
        ' links it into each customization menu and retargets its Tag to the matched candidate.
        _contextShortcutItem = New BarButtonItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutContext",
            .Caption = "إضافة إلى اختصاراتي",
            .Hint = "تثبيت هذا الدفتر أو التقرير أو الشاشة"
        }
        _contextShortcutItem.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Star
        AddHandler _contextShortcutItem.ItemClick, AddressOf ContextShortcutItem_ItemClick
        _ribbon.Items.Add(_contextShortcutItem)
        _generatedItems.Add(_contextShortcutItem)

        ShowStatus("جاري تجهيز الاختصارات...", VelratoWorkspaceShortcutMenuState.Loading)
    End Sub

    ''' <summary>
    ''' Clears any status item and earlier candidates first, so a repeated population does not
    ''' duplicate entries. A Nothing or empty list ends in the Empty state with one status line.
    ''' </summary>
    Private Sub PopulateMenu(candidates As IList(Of VelratoWorkspaceShortcutCandidate))
        ClearCandidateContent()
        If candidates Is Nothing OrElse candidates.Count = 0 Then
            ShowStatus("لا توجد دفاتر أو تقارير أو شاشات قابلة للتثبيت", VelratoWorkspaceShortcutMenuState.Empty)
            EnsurePageGroups()
            UpdateMenuAppearance()
            Return
        End If

        _menuState = VelratoWorkspaceShortcutMenuState.Ready
        _candidates.AddRange(candidates)

        ' Fixed category order of Books, Reports, Screens; a category without candidates gets no
        ' submenu, and a candidate whose Category is none of these three gets no entry at all.
        AddCategoryMenu(candidates, VelratoWorkspaceShortcutCandidateCategory.Books, "الدفاتر")
        AddCategoryMenu(candidates, VelratoWorkspaceShortcutCandidateCategory.Reports, "التقارير")
        AddCategoryMenu(candidates, VelratoWorkspaceShortcutCandidateCategory.Screens, "الشاشات")
        EnsurePageGroups()
        UpdateMenuAppearance()
        ApplyRibbonLayout()
    End Sub

    ''' <summary>
    ''' Sorts by DisplayOrder, then by Caption in the current culture ignoring case; Nothing entries
    ''' are skipped.
    ''' </summary>
    Private Sub AddCategoryMenu(candidates As IEnumerable(Of VelratoWorkspaceShortcutCandidate),
                                category As VelratoWorkspaceShortcutCandidateCategory,
                                categoryCaption As String)
        Dim categoryItems = candidates.
            Where(Function(candidate) candidate IsNot Nothing AndAlso candidate.Category = category).
            OrderBy(Function(candidate) candidate.DisplayOrder).
            ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase).
            ToList()

        If categoryItems.Count = 0 Then Return

        ' Any category other than Books and Reports falls through to the Screens icon.
        Dim categoryIcon = If(category = VelratoWorkspaceShortcutCandidateCategory.Books,
                              SilaWorkspaceShortcutIcons.Books,
                              If(category = VelratoWorkspaceShortcutCandidateCategory.Reports,
                                 SilaWorkspaceShortcutIcons.Reports,
                                 SilaWorkspaceShortcutIcons.Screens))

        Dim categoryMenu = CreateSubMenu(categoryCaption, "category" & CInt(category).ToString(), categoryIcon)
        _shortcutPopup.AddItem(categoryMenu)

        If category = VelratoWorkspaceShortcutCandidateCategory.Books Then
            ' Books get a second level keyed by the trimmed ParentKey, else by a positive
            ' Route.DocumentType, else by the trimmed ParentCaption or an empty key, compared
            ' ignoring case. For example, ParentKeys " INV " and "inv" share one submenu, and a
            ' book without a ParentKey and with DocumentType 12 goes under key "12". Groups are
            ' ordered by their smallest DisplayOrder, with ties broken by the first member's
            ' ParentCaption.
            Dim documentTypeGroups = categoryItems.
                GroupBy(
                    Function(candidate)
                        If Not String.IsNullOrWhiteSpace(candidate.ParentKey) Then Return candidate.ParentKey.Trim()
                        If candidate.Route IsNot Nothing AndAlso candidate.Route.DocumentType > 0 Then Return candidate.Route.DocumentType.ToString()
                        Return If(candidate.ParentCaption, String.Empty).Trim()
                    End Function,
                    StringComparer.OrdinalIgnoreCase).
                OrderBy(Function(group) group.Min(Function(candidate) candidate.DisplayOrder)).
                ThenBy(Function(group) group.First().ParentCaption, StringComparer.CurrentCultureIgnoreCase)

            For Each documentTypeGroup In documentTypeGroups
                Dim firstCandidate = documentTypeGroup.First()
                ' Because categoryItems is already sorted, the first candidate is the one with the
                ' lowest DisplayOrder. Its ParentCaption is used, else its Description, else the
                ' fixed fallback caption.
                Dim documentTypeCaption = If(If(String.IsNullOrWhiteSpace(firstCandidate.ParentCaption), firstCandidate.Description, firstCandidate.ParentCaption), String.Empty).Trim()
                If documentTypeCaption.Length = 0 Then documentTypeCaption = "نوع المستند"

                ' SafeName turns an empty key into a random GUID, so a nameless group still gets a
                ' valid, unique name.
                Dim documentTypeMenu = CreateSubMenu(documentTypeCaption, "documentType" & SafeName(documentTypeGroup.Key), SilaWorkspaceShortcutIcons.Books)
                categoryMenu.AddItem(documentTypeMenu)

                For Each candidate In documentTypeGroup.
                        OrderBy(Function(value) value.DisplayOrder).
                        ThenBy(Function(value) value.Caption, StringComparer.CurrentCultureIgnoreCase)
                    documentTypeMenu.AddItem(CreateCandidateItem(candidate))
                Next
            Next
        Else
            For Each candidate In categoryItems
                categoryMenu.AddItem(CreateCandidateItem(candidate))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Submenus are tracked in _menuContainers and not in _generatedItems, so the clear routines
    ''' handle them separately by emptying their links before disposing them.
    ''' </summary>
    Private Function CreateSubMenu(caption As String, nameSuffix As String, icon As SvgImage) As BarSubItem
        Dim item As New BarSubItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutMenu_" & SafeName(nameSuffix) & "_" & _menuContainers.Count.ToString(),
            .Caption = caption
        }
        item.ImageOptions.SvgImage = icon
        ConfigureMenuItemAppearance(item)
        _ribbon.Items.Add(item)
        _menuContainers.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' The Tag links the item back to its candidate for the click handler, RefreshPinnedState and
    ''' the customization-menu lookup. The handler added here is removed again by
    ''' ClearCandidateContent or ClearGeneratedContent.
    ''' </summary>
    Private Function CreateCandidateItem(candidate As VelratoWorkspaceShortcutCandidate) As BarCheckItem
        Dim item As New BarCheckItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutCandidate" & _generatedItems.Count.ToString(),
            .Caption = candidate.Caption,
            .Hint = candidate.Description,
            .BindableChecked = True,
            .Checked = candidate.IsPinned,
            .Enabled = candidate.Enabled,
            .RibbonStyle = RibbonItemStyles.SmallWithText,
            .Tag = candidate
        }
        ' Image priority is the candidate's SVG image, then its raster image, then the default
        ' star.
        If candidate.SvgImage IsNot Nothing Then
            item.ImageOptions.SvgImage = candidate.SvgImage
        ElseIf candidate.RasterImage IsNot Nothing Then
            item.ImageOptions.Image = candidate.RasterImage
        Else
            item.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Star
        End If
        ConfigureMenuItemAppearance(item)
        ApplyCandidateVisualState(item, candidate, candidate.IsPinned)
        AddHandler item.ItemClick, AddressOf Candidate_ItemClick
        _ribbon.Items.Add(item)
        _generatedItems.Add(item)
        _candidateItems.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Replaces the whole popup content with one disabled item. When the shell or the ribbon is
    ''' missing, it returns before MenuState changes.
    ''' </summary>
    Private Sub ShowStatus(caption As String, state As VelratoWorkspaceShortcutMenuState)
        If _shortcutButton Is Nothing OrElse _shortcutPopup Is Nothing OrElse _ribbon Is Nothing OrElse _ribbon.IsDisposed Then Return

        ClearCandidateContent()
        _menuState = state
        _statusItem = New BarButtonItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutStatus",
            .Caption = caption,
            .Enabled = False
        }
        _statusItem.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Info
        _ribbon.Items.Add(_statusItem)
        _generatedItems.Add(_statusItem)
        _shortcutPopup.AddItem(_statusItem)
    End Sub

    ''' <summary>
    ''' ShowStatus runs first because it also clears any earlier retry item, so at most one retry
    ''' entry exists; BeginGroup draws a separator above it.
    ''' </summary>
    Private Sub ShowErrorState(message As String)
        Dim caption = If(String.IsNullOrWhiteSpace(message), "تعذر تجهيز الاختصارات", "تعذر تجهيز الاختصارات: " & message.Trim())
        ShowStatus(caption, VelratoWorkspaceShortcutMenuState.Error)

        _retryItem = New BarButtonItem() With {
            .Id = NextItemId(),
            .Name = "barWorkspaceShortcutRetry",
            .Caption = "إعادة المحاولة",
            .Hint = "إعادة تحميل الدفاتر والتقارير القابلة للتثبيت"
        }
        _retryItem.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Retry
        AddHandler _retryItem.ItemClick, AddressOf RetryItem_ItemClick
        _ribbon.Items.Add(_retryItem)
        _generatedItems.Add(_retryItem)
        _shortcutPopup.AddItem(_retryItem).BeginGroup = True
    End Sub

    ''' <summary>
    ''' Empties the popup and disposes candidate items, submenus, the status item and the retry
    ''' item, but keeps the shortcut button and the context item. Items are removed from the ribbon
    ''' only while it is alive, and copies of the lists are iterated so removal from the tracking
    ''' lists is harmless.
    ''' </summary>
    Private Sub ClearCandidateContent()
        If _shortcutPopup IsNot Nothing Then _shortcutPopup.ItemLinks.Clear()

        For Each item In _candidateItems.ToArray()
            RemoveHandler item.ItemClick, AddressOf Candidate_ItemClick
            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then _ribbon.Items.Remove(item)
            _generatedItems.Remove(item)
            item.Dispose()
        Next
        _candidateItems.Clear()
        _candidates.Clear()

        For Each container In _menuContainers.ToArray()
            container.ItemLinks.Clear()
            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then _ribbon.Items.Remove(container)
            container.Dispose()
        Next
        _menuContainers.Clear()

        If _statusItem IsNot Nothing Then
            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then _ribbon.Items.Remove(_statusItem)
            _generatedItems.Remove(_statusItem)
            _statusItem.Dispose()
            _statusItem = Nothing
        End If

        If _retryItem IsNot Nothing Then
            RemoveHandler _retryItem.ItemClick, AddressOf RetryItem_ItemClick
            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then _ribbon.Items.Remove(_retryItem)
            _generatedItems.Remove(_retryItem)
            _retryItem.Dispose()
            _retryItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' For each visible page, makes sure a group named after the page holds the shortcut button and
    ''' is that page's last group. It runs again on every Activated after loading, so a group that
    ''' later pages or groups pushed out of place is moved back to the end. Example: page
    ''' "page_Home" gives the group "groupWorkspaceShortcuts_page_Home". Hidden pages are skipped.
    ''' </summary>
    Private Sub EnsurePageGroups()
        If _disposed OrElse _shortcutButton Is Nothing OrElse _ribbon Is Nothing OrElse _ribbon.IsDisposed Then Return

        Dim changed = False
        For Each page As RibbonPage In _ribbon.Pages
            If page Is Nothing OrElse Not page.Visible Then Continue For

            Dim groupName = "groupWorkspaceShortcuts_" & SafeName(page.Name)
            Dim group = SilaWorkspaceDynamicRibbonManager.FindGroupByName(page, groupName)
            If group IsNot Nothing Then
                If page.Groups.Count = 0 OrElse page.Groups(page.Groups.Count - 1) IsNot group Then
                    page.Groups.Remove(group)
                    page.Groups.Add(group)
                    changed = True
                End If
                Continue For
            End If

            group = New RibbonPageGroup() With {
                .Name = groupName,
                .Text = "اختصاراتي",
                .ShowCaptionButton = False
            }
            group.ImageOptions.SvgImage = SilaWorkspaceShortcutIcons.Star
            page.Groups.Add(group)
            group.ItemLinks.Add(_shortcutButton)
            _generatedGroups.Add(group)
            changed = True
        Next

        ' Visibility reconciliation and a new layout run only when a group was added or moved; the
        ' reduce policy is applied on every call.
        If changed Then SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(_ribbon, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(_ribbon)
        If changed Then ApplyRibbonLayout()
    End Sub

    ''' <summary>
    ''' Sets a RightToLeft property by reflection when the popup type exposes a writable one; any
    ''' failure is swallowed, and the popup then keeps its default direction.
    ''' </summary>
    Private Shared Sub ConfigurePopupDirection(popup As PopupMenu)
        If popup Is Nothing Then Return

        Try
            Dim direction = popup.GetType().GetProperty("RightToLeft")
            If direction IsNot Nothing AndAlso direction.CanWrite Then
                direction.SetValue(popup, Forms.RightToLeft.No, Nothing)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Far horizontal alignment applies only to the item's look inside menus; UseTextOptions must
    ''' be True, or the alignment is ignored.
    ''' </summary>
    Private Shared Sub ConfigureMenuItemAppearance(item As BarItem)
        If item Is Nothing Then Return

        item.ItemInMenuAppearance.Normal.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        item.ItemInMenuAppearance.Normal.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' The caption is rebuilt from candidate.Caption on every call, so the check-box prefix is
    ''' replaced, never stacked.
    ''' </summary>
    Private Shared Sub ApplyCandidateVisualState(item As BarCheckItem,
                                                 candidate As VelratoWorkspaceShortcutCandidate,
                                                 pinned As Boolean)
        If item Is Nothing OrElse candidate Is Nothing Then Return

        item.Checked = pinned
        item.Caption = (If(pinned, "☑  ", "☐  ")) & candidate.Caption
    End Sub

    ''' <summary>
    ''' Needs a parent control for the layout policy. MultiScreen is chosen when more than one page
    ''' is visible; for example, 1 page gives SingleScreen and 3 pages give MultiScreen.
    ''' </summary>
    Private Sub ApplyRibbonLayout()
        If _ribbon Is Nothing OrElse _ribbon.IsDisposed OrElse _ribbon.Parent Is Nothing Then Return

        Dim mode = If(SilaWorkspaceDynamicRibbonManager.CountVisiblePages(_ribbon) > 1,
                      VelratoWorkspaceRibbonPresentationMode.MultiScreen,
                      VelratoWorkspaceRibbonPresentationMode.SingleScreen)
        VelratoWorkspaceRibbonLayoutPolicy.Apply(_ribbon, _ribbon.Parent, mode)
    End Sub

    ''' <summary>
    ''' One shared context item is retargeted for each menu that opens; items without a matching
    ''' allowed candidate leave the customization menu untouched.
    ''' </summary>
    Private Sub Ribbon_ShowCustomizationMenu(sender As Object, e As RibbonCustomizationMenuEventArgs)
        If _disposed OrElse e Is Nothing OrElse e.Link Is Nothing OrElse _contextShortcutItem Is Nothing Then Return

        Dim candidate = FindCandidateForItem(e.Link.Item)
        If candidate Is Nothing OrElse Not candidate.Allowed Then Return

        _contextShortcutItem.Tag = candidate
        _contextShortcutItem.Enabled = candidate.Enabled
        _contextShortcutItem.Caption = If(candidate.IsPinned, "إزالة من اختصاراتي", "إضافة إلى اختصاراتي")
        _contextShortcutItem.Hint = candidate.Caption
        _contextShortcutItem.ImageOptions.SvgImage = If(candidate.IsPinned,
                                                        SilaWorkspaceShortcutIcons.StarPinned,
                                                        SilaWorkspaceShortcutIcons.Star)
        e.CustomizationMenu.AddItem(_contextShortcutItem)
        e.ShowCustomizationMenu = True
    End Sub

    ''' <summary>
    ''' Tries matches from most to least specific: a candidate stored directly in Tag, then a
    ''' command definition whose route TargetKey equals a candidate Key, then a document book by
    ''' sheet and document type, then SheetID and DocumentType read by reflection from any Tag, and
    ''' finally a caption match in the current culture ignoring case. The first hit wins.
    ''' </summary>
    Private Function FindCandidateForItem(item As BarItem) As VelratoWorkspaceShortcutCandidate
        If item Is Nothing Then Return Nothing

        Dim directCandidate = TryCast(item.Tag, VelratoWorkspaceShortcutCandidate)
        If directCandidate IsNot Nothing Then Return directCandidate

        Dim commandDefinition = TryCast(item.Tag, VelratoWorkspaceCommandDefinition)
        If commandDefinition IsNot Nothing Then
            If commandDefinition.Route IsNot Nothing Then
                Dim routeMatch = _candidates.FirstOrDefault(Function(candidate)
                                                                Return candidate IsNot Nothing AndAlso
                                                                       candidate.Route IsNot Nothing AndAlso
                                                                       String.Equals(candidate.Key, commandDefinition.Route.TargetKey, StringComparison.OrdinalIgnoreCase)
                                                            End Function)
                If routeMatch IsNot Nothing Then Return routeMatch
            End If

            ' A positive SheetID on the definition is preferred; otherwise a SheetID property is
            ' looked up on the Tag's runtime type.
            Dim sheetID = If(commandDefinition.SheetID > 0, commandDefinition.SheetID, ReadTagInteger(item.Tag, "SheetID"))
            Dim documentType = If(commandDefinition.DocumentInfo Is Nothing, commandDefinition.BaseDocumentType, commandDefinition.DocumentInfo.DocumentType)
            Dim documentMatch = FindDocumentCandidate(sheetID, documentType)
            If documentMatch IsNot Nothing Then Return documentMatch
        End If

        Dim tagSheetID = ReadTagInteger(item.Tag, "SheetID")
        Dim tagDocumentType = ReadTagInteger(item.Tag, "DocumentType")
        Dim tagDocumentMatch = FindDocumentCandidate(tagSheetID, tagDocumentType)
        If tagDocumentMatch IsNot Nothing Then Return tagDocumentMatch

        Return _candidates.FirstOrDefault(Function(candidate)
                                              Return candidate IsNot Nothing AndAlso
                                                     String.Equals(candidate.Caption, item.Caption, StringComparison.CurrentCultureIgnoreCase)
                                          End Function)
    End Function

    ''' <summary>
    ''' A sheet ID of zero or less never matches. A document type of zero or less matches any type:
    ''' sheet 5 with type 0 returns the first document book on sheet 5, while sheet 5 with type 3
    ''' also needs Route.DocumentType to be 3.
    ''' </summary>
    Private Function FindDocumentCandidate(sheetID As Integer, documentType As Integer) As VelratoWorkspaceShortcutCandidate
        If sheetID <= 0 Then Return Nothing

        Return _candidates.FirstOrDefault(Function(candidate)
                                              Return candidate IsNot Nothing AndAlso
                                                     candidate.Route IsNot Nothing AndAlso
                                                     candidate.Route.TargetKind = SilaWorkspaceShortcutTargetKind.DocumentBook AndAlso
                                                     candidate.Route.SheetID = sheetID AndAlso
                                                     (documentType <= 0 OrElse candidate.Route.DocumentType = documentType)
                                          End Function)
    End Function

    ''' <summary>
    ''' Reads a public property by name from the Tag's runtime type; a missing property, Nothing,
    ''' DBNull or any exception, including a failed conversion, all give 0, which the callers treat
    ''' as no match.
    ''' </summary>
    Private Shared Function ReadTagInteger(tag As Object, propertyName As String) As Integer
        If tag Is Nothing OrElse String.IsNullOrWhiteSpace(propertyName) Then Return 0

        Try
            Dim member = tag.GetType().GetProperty(propertyName)
            If member Is Nothing Then Return 0

            Dim value = member.GetValue(tag, Nothing)
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0

            Return Convert.ToInt32(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Syncs every check item from its candidate's IsPinned. This is how a pin made through the
    ''' context item reaches the matching check item, because both share the same candidate object.
    ''' The button shows the pinned star when at least one item is checked.
    ''' </summary>
    Private Sub UpdateMenuAppearance()
        If _shortcutButton Is Nothing Then Return

        For Each item In _candidateItems
            Dim candidate = TryCast(item.Tag, VelratoWorkspaceShortcutCandidate)
            If candidate IsNot Nothing Then
                ApplyCandidateVisualState(item, candidate, candidate.IsPinned)
            End If
        Next

        Dim anyPinned = _candidateItems.Any(Function(item) item.Checked)
        _shortcutButton.Caption = "تثبيت اختصار"
        _shortcutButton.LargeWidth = 108
        _shortcutButton.ImageOptions.SvgImage = If(anyPinned, SilaWorkspaceShortcutIcons.StarPinned, SilaWorkspaceShortcutIcons.Star)
    End Sub

    Private Sub ShowOperationSuccess(candidate As VelratoWorkspaceShortcutCandidate, pinned As Boolean)
        If _owner Is Nothing OrElse _owner.IsDisposed Then Return

        ' The alert text is the action phrase followed by the candidate caption.
        Dim action = If(pinned, "تمت إضافة", "تمت إزالة")
        _alerts.Show(_owner, "اختصاراتي", action & " " & candidate.Caption)
    End Sub

    Private Sub ShowOperationFailure(message As String)
        If _owner Is Nothing OrElse _owner.IsDisposed Then Return

        ' An empty or blank message is replaced with a fixed explanatory text.
        Dim text = If(String.IsNullOrWhiteSpace(message),
                      "تعذر حفظ الاختصار. تحقق من اتصال الشركة وصلاحية قاعدة البيانات.",
                      message.Trim())
        XtraMessageBox.Show(_owner, text, "اختصاراتي", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Hands out the ribbon's current MaxItemId and advances it, so ids never collide within the
    ''' ribbon. For example, MaxItemId 40 returns 40 and leaves 41.
    ''' </summary>
    Private Function NextItemId() As Integer
        Dim id = _ribbon.MaxItemId
        _ribbon.MaxItemId += 1
        Return id
    End Function

    ''' <summary>
    ''' Full teardown, used only by Dispose while the ribbon is alive. Groups are removed from every
    ''' page that holds them. Each item kind has its own handler removed before disposal, and all
    ''' item fields are set to Nothing at the end.
    ''' </summary>
    Private Sub ClearGeneratedContent()
        VelratoWorkspaceRibbonReducePolicy.Clear(_ribbon)

        If _shortcutPopup IsNot Nothing Then
            _shortcutPopup.ItemLinks.Clear()
        End If

        For Each group In _generatedGroups.ToArray()
            For Each page As RibbonPage In _ribbon.Pages
                If SilaWorkspaceDynamicRibbonManager.ContainsGroup(page, group) Then page.Groups.Remove(group)
            Next
            group.Dispose()
        Next
        _generatedGroups.Clear()

        For Each item In _generatedItems.ToArray()
            Dim candidateItem = TryCast(item, BarCheckItem)
            If candidateItem IsNot Nothing Then
                RemoveHandler candidateItem.ItemClick, AddressOf Candidate_ItemClick
            End If

            If item Is _retryItem Then
                RemoveHandler item.ItemClick, AddressOf RetryItem_ItemClick
            End If
            If item Is _contextShortcutItem Then
                RemoveHandler item.ItemClick, AddressOf ContextShortcutItem_ItemClick
            End If

            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then
                _ribbon.Items.Remove(item)
            End If
            item.Dispose()
        Next
        _generatedItems.Clear()

        For Each container In _menuContainers.ToArray()
            container.ItemLinks.Clear()
            If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then
                _ribbon.Items.Remove(container)
            End If
            container.Dispose()
        Next
        _menuContainers.Clear()

        _candidateItems.Clear()
        _candidates.Clear()
        _shortcutButton = Nothing
        _contextShortcutItem = Nothing
        _statusItem = Nothing
        _retryItem = Nothing

        If _shortcutPopup IsNot Nothing Then
            _shortcutPopup.Dispose()
            _shortcutPopup = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Keeps only letters, digits and underscores; for example, "Sales-Book 2" becomes
    ''' "SalesBook2". A result with no characters becomes a 32-digit GUID, so that name is unique
    ''' but differs on every call.
    ''' </summary>
    Private Shared Function SafeName(value As String) As String
        Dim safeValue = If(value, String.Empty)
        Dim chars = safeValue.Where(Function(character) Char.IsLetterOrDigit(character) OrElse character = "_"c).ToArray()
        If chars.Length = 0 Then Return Guid.NewGuid().ToString("N")
        Return New String(chars)
    End Function

    Private Sub Owner_Disposed(sender As Object, e As EventArgs)
        Dispose()
    End Sub

    ''' <summary>
    ''' The flag makes repeated calls no-ops and stops every public entry point and pending load
    ''' from touching the ribbon afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True

        If _owner IsNot Nothing Then
            RemoveHandler _owner.Shown, AddressOf Owner_Shown
            RemoveHandler _owner.Activated, AddressOf Owner_Activated
            RemoveHandler _owner.Disposed, AddressOf Owner_Disposed
        End If
        If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then
            RemoveHandler _ribbon.ShowCustomizationMenu, AddressOf Ribbon_ShowCustomizationMenu
        End If

        If _ribbon IsNot Nothing AndAlso Not _ribbon.IsDisposed Then
            ClearGeneratedContent()
        End If
        _alerts.Dispose()
        _owner = Nothing
    End Sub

    ''' <summary>
    ''' Forces a reload even after a successful load, because the invalidation clears _loaded before
    ''' EnsureLoadedAsync checks it.
    ''' </summary>
    Public Async Function RefreshCandidatesAsync() As Task
        If _disposed Then Return

        InvalidateCandidates()
        Await EnsureLoadedAsync()
    End Function

    Private Async Sub Owner_Shown(sender As Object, e As EventArgs)
        Await EnsureLoadedAsync()
    End Sub

    ''' <summary>
    ''' Once loaded, activation only re-asserts the page groups; before that, it is another chance
    ''' to load, for example after an earlier failure.
    ''' </summary>
    Private Async Sub Owner_Activated(sender As Object, e As EventArgs)
        If _loaded Then
            EnsurePageGroups()
            Return
        End If

        Await EnsureLoadedAsync()
    End Sub

    Private Async Sub BeginCandidateLoad()
        Await EnsureLoadedAsync()
    End Sub

    ''' <summary>
    ''' Shows the loading status before the await, so the user sees it during the whole provider
    ''' call. The version is captured right after incrementing, and any later invalidation or newer
    ''' load changes the shared counter.
    ''' </summary>
    Private Async Function EnsureLoadedAsync() As Task
        If _disposed OrElse _loaded OrElse _loading OrElse _candidateProvider Is Nothing Then Return

        EnsureMenuShell()
        EnsurePageGroups()
        ShowStatus("جاري تجهيز الاختصارات...", VelratoWorkspaceShortcutMenuState.Loading)
        _loading = True
        Dim loadVersion = Interlocked.Increment(_loadVersion)

        Try
            Dim loadedCandidates = Await _candidateProvider.Invoke()
            ' A result that arrives after an invalidation, after disposal or after the form or
            ' ribbon has gone is dropped; Finally still runs.
            If loadVersion <> _loadVersion OrElse _disposed OrElse _owner Is Nothing OrElse _owner.IsDisposed OrElse _ribbon.IsDisposed Then Return

            ' Keeps allowed candidates with a valid route that does not target a module
            ' application, then removes duplicate Keys ignoring case, keeping the first
            ' occurrence; "Sales" followed by "SALES" leaves only the first.
            PopulateMenu(If(loadedCandidates, Enumerable.Empty(Of VelratoWorkspaceShortcutCandidate)()).
                Where(Function(candidate) candidate IsNot Nothing AndAlso
                                          candidate.Allowed AndAlso
                                          candidate.Route IsNot Nothing AndAlso
                                          candidate.Route.IsValid AndAlso
                                          candidate.Route.TargetKind <> SilaWorkspaceShortcutTargetKind.ModuleApplication).
                GroupBy(Function(candidate) candidate.Key, StringComparer.OrdinalIgnoreCase).
                Select(Function(group) group.First()).
                ToList())
            _loaded = True
        Catch ex As Exception
            ' Only the current load may show an error, and _loaded stays False so the next
            ' activation or a retry loads again.
            If loadVersion = _loadVersion AndAlso Not _disposed Then
                ShowErrorState(ex.Message)
                _loaded = False
            End If
        Finally
            ' An outdated load leaves _loading alone, because the flag now belongs to the newer
            ' load or was already cleared by InvalidateCandidates.
            If loadVersion = _loadVersion Then
                _loading = False
            End If
        End Try
    End Function

    Private Async Sub RetryItem_ItemClick(sender As Object, e As ItemClickEventArgs)
        Await RefreshCandidatesAsync()
    End Sub

    ''' <summary>
    ''' Optimistic toggle: the requested state is shown at once and the item is disabled so that it
    ''' cannot send overlapping requests. An exception from setPinned becomes a failed result.
    ''' Example: clicking an unpinned item shows it checked; if saving fails, it goes back to
    ''' unchecked and a warning appears.
    ''' </summary>
    Private Async Sub Candidate_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim item = TryCast(e.Item, BarCheckItem)
        Dim candidate = If(item Is Nothing, Nothing, TryCast(item.Tag, VelratoWorkspaceShortcutCandidate))
        If candidate Is Nothing OrElse Not candidate.Enabled OrElse _setPinned Is Nothing Then Return

        Dim previousPinned = candidate.IsPinned
        Dim requestedPinned = Not previousPinned
        ApplyCandidateVisualState(item, candidate, requestedPinned)
        item.Enabled = False

        Dim result As VelratoWorkspaceShortcutOperationResult = Nothing
        Try
            result = Await _setPinned.Invoke(candidate, requestedPinned)
        Catch ex As Exception
            result = VelratoWorkspaceShortcutOperationResult.Failed(ex.Message)
        Finally
            ' Re-enables the item only while the binder and form are alive; otherwise the item may
            ' already be disposed.
            If Not _disposed AndAlso _owner IsNot Nothing AndAlso Not _owner.IsDisposed Then
                item.Enabled = candidate.Enabled
            End If
        End Try

        If result IsNot Nothing AndAlso result.Success Then
            candidate.IsPinned = requestedPinned
            ApplyCandidateVisualState(item, candidate, requestedPinned)
            ShowOperationSuccess(candidate, requestedPinned)
        Else
            candidate.IsPinned = previousPinned
            ApplyCandidateVisualState(item, candidate, previousPinned)
            ShowOperationFailure(If(result Is Nothing, String.Empty, result.ErrorMessage))
        End If
        UpdateMenuAppearance()
    End Sub

    ''' <summary>
    ''' Unlike a check-item click, this changes nothing until setPinned succeeds, and on failure
    ''' IsPinned stays as it was. UpdateMenuAppearance then copies the new state to the check item
    ''' that shares this candidate.
    ''' </summary>
    Private Async Sub ContextShortcutItem_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim candidate = If(_contextShortcutItem Is Nothing, Nothing, TryCast(_contextShortcutItem.Tag, VelratoWorkspaceShortcutCandidate))
        If candidate Is Nothing OrElse Not candidate.Enabled OrElse _setPinned Is Nothing Then Return

        Dim requestedPinned = Not candidate.IsPinned
        Dim result As VelratoWorkspaceShortcutOperationResult = Nothing
        Try
            result = Await _setPinned.Invoke(candidate, requestedPinned)
        Catch ex As Exception
            result = VelratoWorkspaceShortcutOperationResult.Failed(ex.Message)
        End Try
        If result IsNot Nothing AndAlso result.Success Then
            candidate.IsPinned = requestedPinned
            ShowOperationSuccess(candidate, requestedPinned)
        Else
            ShowOperationFailure(If(result Is Nothing, String.Empty, result.ErrorMessage))
        End If
        UpdateMenuAppearance()
    End Sub
End Class
