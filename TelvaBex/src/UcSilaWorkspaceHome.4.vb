' Lays out the scrollable home surface and binds the modules, shortcuts, utilities and alert
' counts shown on it. LayoutAppsSurface drives the layout. It derives a scale from DPI and font,
' picks a visual density, fits tile columns to the viewport width, sets the ten row heights of
' tblHomeSections, then sizes the panels and scroll range, and finally restores the scroll offset.
' The bind methods replace the data behind the tiles and refresh through ApplySearchFilter, layout
' or the My Day queue. Tile images come on demand from unbound-column events through SourceImage,
' which caches rendered SVG icons per icon palette.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Tile
Imports TelvaBex.SilaFunctions


Partial Public Class UcSilaWorkspaceHome
    Inherits XtraUserControl

    ''' <summary>
    ''' Returns the real content height of the My Day grid, falling back to rowCount * (RowHeight +
    ''' 1). For example, 5 rows of height 24 give a fallback of 125. Any exception, a missing handle
    ''' or a missing GridViewInfo returns the fallback instead of failing the layout.
    ''' </summary>
    Private Function MeasureMyDayRowsHeight() As Integer
        Dim fallbackHeight = _myDayRowCount * (gvMyDay.RowHeight + 1)
        Try
            ' تتطابق قياسات اللوحة مع الواجهة الحالية ومقياس شاشتها ومنطقة لوحة اليوم المتوفرة، بدلًا من استخدام ارتفاع افتراضي ثابت يولد فراغًا داخل البطاقة.
            If Not gcMyDay.IsHandleCreated Then Return fallbackHeight
            Dim viewInfo = TryCast(gvMyDay.GetViewInfo(), GridViewInfo)
            If viewInfo Is Nothing Then Return fallbackHeight
            ' Measures inside a tall rectangle so the result is not clipped. With a fallback of
            ' 125, the bound is max(2000, 1000) = 2000. A result of zero or one reaching the bound
            ' is treated as unreliable and replaced by the fallback.
            Dim available = Math.Max(2000, fallbackHeight * 8)
            Dim availableWidth = Math.Max(1, pnlMyDay.DisplayRectangle.Width)
            Dim measured = viewInfo.CalcRealViewHeight(New Rectangle(0, 0, availableWidth, available), True)
            Return If(measured > 0 AndAlso measured < available, measured, fallbackHeight)
        Catch
            Return fallbackHeight
        End Try
    End Function

    Private Sub LayoutAppsSurface()
        ' Needs at least ten row styles because rows 0 through 9 are written below. The
        ' _layingOutApps check makes a nested call during this pass return immediately.
        If Not _designerLayoutReady OrElse _layingOutApps OrElse scrollApps Is Nothing OrElse pnlAppsSurface Is Nothing OrElse tblHomeSections Is Nothing OrElse scrollApps.IsDisposed OrElse tblHomeSections.RowStyles.Count < 10 Then Return
        ' A non-negative pending offset wins, then the coordinator's offset, then the negated
        ' AutoScrollPosition.Y. WinForms reports that position as negative, so -240 becomes 240.
        Dim preservedScrollY = If(_pendingScrollOffset >= 0, _pendingScrollOffset, If(_scrollCoordinator Is Nothing, Math.Max(0, 0 - scrollApps.AutoScrollPosition.Y), _scrollCoordinator.CurrentOffset))
        _layingOutApps = True
        Try
            LayoutUtilitySurface()
            Dim viewportWidth As Integer = Math.Max(1, scrollApps.ClientSize.Width)
            Dim viewportHeight As Integer = Math.Max(1, scrollApps.ClientSize.Height)
            ' Must run before the column math, because it may change ItemSize, IndentBetweenItems
            ' and Padding, which are read below.
            ApplyVisualDensity(viewportWidth)
            ' Copied after ApplyVisualDensity has updated shortcutRibbonSurface, so both surfaces
            ' share the same geometry.
            groupShortcutSurface.CopyLayoutProfileFrom(shortcutRibbonSurface)

            ' تتبع المقاسات داخل المساحة القابلة للتمرير حتى لا يضيع فراغ لمس أو شريط التحكم الرقمي في نطاق الشاشة على الحواسيب الأقل عرضًا.
            Dim preferredCenterWidth As Integer = Math.Min(CInt(1180 * WorkspaceScale()), Math.Max(1, viewportWidth - CInt(48 * WorkspaceScale())))
            ' Uses the unscaled width: 1280 or more allows 8 columns, 960 or more allows 6, and
            ' anything less allows 4.
            Dim maxAppColumns As Integer = If(viewportWidth / WorkspaceScale() >= 1280, 8, If(viewportWidth / WorkspaceScale() >= 960, 6, 4))
            ' Counts the tiles that fit as (width - horizontal padding + gap) \ (tile width +
            ' gap). For example, (952 - 40 + 8) \ (100 + 8) = 8, which the 6-column cap for a
            ' 1000-pixel viewport reduces to 6.
            Dim appColumnCount As Integer = Math.Max(1, Math.Min(maxAppColumns, (preferredCenterWidth - tileViewApps.OptionsTiles.Padding.Horizontal + tileViewApps.OptionsTiles.IndentBetweenItems) \ (tileViewApps.OptionsTiles.ItemSize.Width + tileViewApps.OptionsTiles.IndentBetweenItems)))
            ' appRowCount holds the app tile column count, limited by the number of visible
            ' modules. With 3 modules and 6 fitting columns it becomes 3, and it stays at least 1
            ' when there are none.
            Dim appRowCount As Integer = Math.Max(1, Math.Min(appColumnCount, Math.Max(1, _visibleModuleCount)))
            Dim shortcutRowCount As Integer = Math.Max(1, Math.Min(appColumnCount, Math.Max(1, _visibleShortcutCount)))
            If tileViewApps.OptionsTiles.ColumnCount <> appRowCount Then tileViewApps.OptionsTiles.ColumnCount = appRowCount
            shortcutRibbonSurface.ColumnCount = shortcutRowCount
            groupShortcutSurface.ColumnCount = Math.Max(1, Math.Min(appColumnCount, _visibleGroupShortcutCount))
            tileViewAdministration.OptionsTiles.ColumnCount = appColumnCount

            ' Reserves height for 8 utility tiles whatever the bound count is. With 6 columns,
            ' 112-pixel tiles, an 8-pixel gap and 28 pixels of padding: ceil(8/6) = 2 rows, so 28
            ' + 224 + 8 = 260.
            Dim utilityRowHeight As Integer = CalculateGridHeight(8, appColumnCount, tileViewAdministration.OptionsTiles.ItemSize.Height, tileViewAdministration.OptionsTiles.IndentBetweenItems, tileViewAdministration.OptionsTiles.Padding.Vertical + 8)
            Dim appsHidden As Boolean = IsSectionHidden("apps")
            Dim groupShortcutsHidden As Boolean = IsSectionHidden("groupshortcuts")
            Dim shortcutsHidden As Boolean = IsSectionHidden("shortcuts")
            Dim utilitiesHidden As Boolean = IsSectionHidden("quick")
            gridAdministration.Visible = Not utilitiesHidden
            If utilitiesHidden Then utilityRowHeight = 0
            ' If no modules are visible, CalculateGridHeight returns 40 rather than 0; only hiding
            ' the section collapses the row.
            Dim appRowHeight As Integer = If(appsHidden, 0, CalculateGridHeight(_visibleModuleCount, appRowCount, tileViewApps.OptionsTiles.ItemSize.Height, tileViewApps.OptionsTiles.IndentBetweenItems, tileViewApps.OptionsTiles.Padding.Top + tileViewApps.OptionsTiles.Padding.Bottom + 8))
            gridApps.Visible = Not appsHidden
            ' The separator and label follow whether any shortcuts exist, while the host and
            ' ribbon also honour the hidden "shortcuts" section.
            Dim shortcutGroupsVisible As Boolean = _visibleShortcutCount > 0
            separatorSections.Visible = shortcutGroupsVisible
            lblShortcutsSection.Visible = shortcutGroupsVisible
            pnlShortcutsHost.Visible = shortcutGroupsVisible AndAlso Not shortcutsHidden
            shortcutRibbonSurface.Visible = shortcutGroupsVisible AndAlso Not shortcutsHidden
            ' Never shorter than ShortcutSurfaceHeight, even when the ribbon prefers less.
            Dim shortcutRowHeight As Integer = If(shortcutGroupsVisible AndAlso Not shortcutsHidden, Math.Max(ShortcutSurfaceHeight, shortcutRibbonSurface.PreferredSurfaceHeight), 0)
            Dim groupShortcutVisible As Boolean = _visibleGroupShortcutCount > 0
            lblGroupShortcuts.Visible = groupShortcutVisible
            groupShortcutSurface.Visible = groupShortcutVisible AndAlso Not groupShortcutsHidden
            Dim groupShortcutRowHeight As Integer = If(groupShortcutVisible AndAlso Not groupShortcutsHidden, groupShortcutSurface.PreferredSurfaceHeight, 0)
            ' Each row height mirrors the visibility decided above, so hidden or empty sections
            ' collapse to zero instead of leaving gaps.
            tblHomeSections.RowStyles(0).Height = If(groupShortcutVisible, 38, 0)
            tblHomeSections.RowStyles(1).Height = groupShortcutRowHeight
            tblHomeSections.RowStyles(2).Height = If(shortcutGroupsVisible, 14, 0)
            tblHomeSections.RowStyles(3).Height = If(shortcutGroupsVisible, 38, 0)
            tblHomeSections.RowStyles(4).Height = shortcutRowHeight
            tblHomeSections.RowStyles(5).Height = CInt(18 * WorkspaceScale())
            tblHomeSections.RowStyles(6).Height = 38
            tblHomeSections.RowStyles(7).Height = appRowHeight
            tblHomeSections.RowStyles(8).Height = CInt(38 * WorkspaceScale())
            tblHomeSections.RowStyles(9).Height = utilityRowHeight
            ' حساب حدود الصفوف مباشرة بعد ضبطها لضمان ارتفاع لوحة المستخدم داخل المساحة القابلة للتمرير قبل تشغيل طبقة السكرول.
            Dim totalRowsHeight As Integer = If(groupShortcutVisible, 38 + groupShortcutRowHeight, 0) + If(shortcutGroupsVisible, 52 + shortcutRowHeight, 0) + CInt(18 * WorkspaceScale()) + 38 + appRowHeight + CInt(38 * WorkspaceScale()) + utilityRowHeight + 20
            tblHomeSections.Height = totalRowsHeight
            Dim centerWidth As Integer = preferredCenterWidth
            Dim totalHeight = totalRowsHeight + pnlAppsSurface.Padding.Vertical
            ' The centre panel takes the preferred centre width and the rows' total height plus
            ' its own vertical padding.
            pnlAppsSurface.Size = New Size(centerWidth, totalHeight)
            tblAppsCenter.Height = totalHeight
            ' The minimum size keeps the centring table from shrinking below the content while
            ' layout runs.
            tblAppsCenter.MinimumSize = New Size(0, totalHeight)
            tblAppsCenter.PerformLayout()
            UpdateReligiousPanelLayout()

            Dim rightMarginForReligiousPanel = SilaReligiousPanelLayoutPolicy.GetBottomRightMargin(Me)
            ' The scroll range is never less than the viewport height. Otherwise it is the content
            ' height plus 8 and the floating brand reserve. A width of 0 sets no horizontal
            ' minimum.
            scrollApps.AutoScrollMinSize = New Size(0, Math.Max(viewportHeight, totalHeight + 8 + FloatingBrandReserve()))
            LayoutWorkspaceBranding(pnlAppsAndFooter.ClientSize.Width, rightMarginForReligiousPanel)

            LayoutMyDayCard()
        Finally
            _layingOutApps = False
            ' Runs in Finally, so the offset is restored even if layout throws. Without a
            ' coordinator, the positive offset is assigned directly to AutoScrollPosition.
            If _scrollCoordinator IsNot Nothing Then _scrollCoordinator.RestoreOffset(preservedScrollY) Else scrollApps.AutoScrollPosition = New Point(0, preservedScrollY)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a density from the unscaled viewport width: under 900 is Compact, 1600 or more is
    ''' Approved, and anything else is Regular. For example, 1200 pixels at scale 1.5 gives 800,
    ''' which is Compact. If neither the density nor the scale changed, it returns early, so
    ''' geometry and theme are re-applied only on change.
    ''' </summary>
    Private Sub ApplyVisualDensity(ByVal viewportWidth As Integer)
        Dim scale = WorkspaceScale()
        Dim density = If(viewportWidth / scale < 900, WorkspaceHomeVisualDensity.Compact, If(viewportWidth / scale >= 1600, WorkspaceHomeVisualDensity.Approved, WorkspaceHomeVisualDensity.Regular))
        If _visualDensity = density AndAlso _visualScale = scale Then Return
        _visualDensity = density
        _visualScale = scale

        Dim compact = density = WorkspaceHomeVisualDensity.Compact
        ' Tiles are 100 by 112 pixels times the scale. Compact density narrows the gap from 8 to 6
        ' and the horizontal padding from 20 to MyDayCardInset.
        Dim itemSize = New Size(CInt(100 * scale), CInt(112 * scale))
        Dim gap = CInt((If(compact, 6, 8)) * scale)
        Dim padding = New Padding(CInt((If(compact, MyDayCardInset, 20)) * scale), CInt(8 * scale), CInt((If(compact, MyDayCardInset, 20)) * scale), CInt(12 * scale))
        ApplyTileGeometry(tileViewApps, itemSize, gap, padding)
        ApplyTileGeometry(tileViewAdministration, itemSize, gap, padding)
        shortcutRibbonSurface.ApplyLayoutProfile(itemSize, gap, padding, density = WorkspaceHomeVisualDensity.Compact)
        ' In a dark theme the tile background is the theme's window colour; otherwise it is white.
        ApplyTileHtmlTheme(If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.WindowColor, Color.White), VelratoWorkspaceThemeHelper.GetTextColor(Appearance.BackColor), VelratoWorkspaceThemeHelper.BorderColor)
    End Sub

    ''' <summary>
    ''' Takes the larger of the DPI ratio and the font ratio to a 9-point base. At 144 DPI with a
    ''' 9-point font this is 1.5; at 96 DPI with a 12-point font it is about 1.33.
    ''' </summary>
    Private Function WorkspaceScale() As Single
        Return Math.Max(CSng(DeviceDpiOf(Me) / 96), Font.SizeInPoints / 9.0F)
    End Function

    ''' <summary>
    ''' Called at the start of every layout pass; it only hides the header text panel.
    ''' </summary>
    Private Sub LayoutUtilitySurface()
        pnlHeaderText.Visible = False
    End Sub

    ''' <summary>يضبط الإجراءات الإدارية حسب مصدر البيانات الموجّه بصلاحية الوصول ويحتفظ برسائل الأدوات داخل نفس المجموعة.</summary>
    Public Sub BindHomeUtilities(ByVal authenticated As Boolean, ByVal permitted As Func(Of VelratoWorkspaceHomeUtilityKind, Boolean),
                                 Optional ByVal sourceSvg As Func(Of VelratoWorkspaceHomeUtilityKind, SvgImage) = Nothing,
                                 Optional ByVal sourceRaster As Func(Of VelratoWorkspaceHomeUtilityKind, Image) = Nothing)
        ' EndUpdate sits in Finally, so the grid leaves update mode even if building the snapshot
        ' throws. Layout is then re-run only once designer layout is ready.
        gridAdministration.BeginUpdate()
        Try
            gridAdministration.DataSource = VelratoWorkspaceHomeUtilityPolicy.CreateSnapshot(authenticated, permitted, sourceSvg, sourceRaster)
        Finally
            gridAdministration.EndUpdate()
        End Try
        If _designerLayoutReady Then LayoutAppsSurface()
    End Sub

    Public Sub ShowAppearanceMenu()
        ' Opens the popup at the horizontal centre of the administration grid's top edge,
        ' converted to screen coordinates.
        appearanceMenu.ShowPopup(gridAdministration.PointToScreen(New Point(gridAdministration.ClientSize.Width \ 2, 0)))
    End Sub

    ''' <summary>
    ''' A raster is returned only when no SVG is given, so a raster passed together with an SVG is
    ''' ignored. Without an SVG, the icon is looked up by fallbackKey. Rendered 64-by-64 images are
    ''' cached per SvgImage instance, and the whole cache is dropped when the palette key changes so
    ''' icons re-render in the new colours.
    ''' </summary>
    Private Function SourceImage(ByVal svg As SvgImage, ByVal raster As Image, ByVal fallbackKey As String) As Image
        If svg Is Nothing AndAlso raster IsNot Nothing Then Return raster
        If svg Is Nothing Then svg = svgLauncherIcons(fallbackKey)
        If svg Is Nothing Then Return Nothing
        Dim paletteKey = VelratoWorkspaceThemeHelper.IconPaletteKey
        If _sourceImagePalette <> paletteKey Then
            _sourceImages.Clear()
            _sourceImagePalette = paletteKey
        End If
        Dim image As Image = Nothing
        If _sourceImages.TryGetValue(svg, image) Then Return image
        image = VelratoWorkspaceThemeHelper.RenderSvgIcon(svg, New Size(64, 64))
        _sourceImages.Add(svg, image)
        Return image
    End Function

    Private Sub tileViewApps_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles tileViewApps.CustomUnboundColumnData
        ' Answers only get requests for the image column. The row index is checked against the
        ' bound module list before it is used.
        If Not e.IsGetData OrElse e.Column IsNot colTileImage Then Return
        Dim modules = TryCast(gridApps.DataSource, IList(Of VelratoWorkspaceModuleDefinition))
        If modules Is Nothing OrElse e.ListSourceRowIndex < 0 OrElse e.ListSourceRowIndex >= modules.Count Then Return
        Dim moduleDefinition = modules(e.ListSourceRowIndex)
        ' A module's own TileImage wins; otherwise the icon is found by the module key.
        e.Value = If(moduleDefinition.TileImage, SourceImage(Nothing, Nothing, moduleDefinition.Key))
    End Sub

    Private Sub tileViewAdministration_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles tileViewAdministration.CustomUnboundColumnData
        If Not e.IsGetData OrElse e.Column IsNot colAdministrationTileImage Then Return
        Dim utilities = TryCast(gridAdministration.DataSource, IList(Of VelratoWorkspaceHomeUtilityDefinition))
        If utilities Is Nothing OrElse e.ListSourceRowIndex < 0 OrElse e.ListSourceRowIndex >= utilities.Count Then Return
        Dim utility = utilities(e.ListSourceRowIndex)
        ' Settings always uses the fixed "UtilitySettings" icon key; other kinds use their own
        ' Key.
        Dim fallback = If(utility.Kind = VelratoWorkspaceHomeUtilityKind.Settings, "UtilitySettings", utility.Key)
        e.Value = SourceImage(utility.SvgImage, utility.RasterImage, fallback)
    End Sub

    Private Sub utilityToolTips_GetActiveObjectInfo(ByVal sender As Object, ByVal e As ToolTipControllerGetActiveObjectInfoEventArgs) Handles utilityToolTips.GetActiveObjectInfo
        If e.SelectedControl IsNot gridAdministration Then Return
        Dim hit = tileViewAdministration.CalcHitInfo(e.ControlMousePosition)
        ' When the pointer is not over a utility tile, the cast yields Nothing and no tooltip is
        ' set.
        Dim utility = TryCast(tileViewAdministration.GetRow(hit.RowHandle), VelratoWorkspaceHomeUtilityDefinition)
        If utility IsNot Nothing Then e.Info = New ToolTipControlInfo(utility, utility.ToolTip)
    End Sub

    ''' <summary>
    ''' Does nothing for a Nothing view; otherwise it writes the tile size, the gap and the padding.
    ''' </summary>
    Private Shared Sub ApplyTileGeometry(ByVal view As TileView, ByVal itemSize As Size, ByVal itemGap As Integer, ByVal contentPadding As Padding)
        If view Is Nothing Then Return
        view.OptionsTiles.ItemSize = itemSize
        view.OptionsTiles.IndentBetweenItems = itemGap
        view.OptionsTiles.Padding = contentPadding
    End Sub

    ''' <summary>
    ''' Zero or negative counts return a placeholder height of 40. Otherwise the height is padding +
    ''' rows * tileHeight + (rows - 1) * gap. For example, 10 items in 4 columns with 112-pixel
    ''' tiles, an 8-pixel gap and 28 pixels of padding give 3 rows: 28 + 336 + 16 = 380.
    ''' </summary>
    Private Shared Function CalculateGridHeight(ByVal itemCount As Integer, ByVal columnCount As Integer,
                                                ByVal tileHeight As Integer, ByVal tileGap As Integer,
                                                ByVal verticalPadding As Integer) As Integer
        If itemCount <= 0 Then Return 40
        Dim rowCount As Integer = CInt(Math.Ceiling(CDbl(itemCount) / CDbl(Math.Max(1, columnCount))))
        Return verticalPadding + rowCount * tileHeight + Math.Max(0, rowCount - 1) * tileGap
    End Function

    Private Sub ClearAppFocus()
        If IsDisposed Then Return
        tileViewApps.ClearSelection()
        ' Integer.MinValue is used as the focused handle, so no tile keeps focus in either view.
        tileViewApps.FocusedRowHandle = Integer.MinValue
        tileViewAdministration.ClearSelection()
        tileViewAdministration.FocusedRowHandle = Integer.MinValue
    End Sub

    <Category("Sila Workspace")>
    Public Property WorkspaceTitle As String
        Get
            Return lblTitle.Text
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string.
            lblTitle.Text = If(value, String.Empty)
        End Set
    End Property

    <Category("Sila Workspace")>
    Public Property WorkspaceSubtitle As String
        Get
            Return lblSubtitle.Text
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, as for the title.
            lblSubtitle.Text = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Keeps modules that have commands and a non-blank resolved caption, ordered by DisplayOrder
    ''' and then by caption, ignoring case. _allModules keeps the security module while _modules
    ''' excludes it. Because the My Day keys come from _modules, the security module is never
    ''' allowed there.
    ''' </summary>
    Public Sub BindModules(ByVal modules As IEnumerable(Of VelratoWorkspaceModuleDefinition))
        _shortcutBindingDirty = True
        _allModules.Clear()
        _allModules.AddRange(If(modules, Enumerable.Empty(Of VelratoWorkspaceModuleDefinition)()).
                             Where(Function(moduleDefinition)
                                       If moduleDefinition Is Nothing OrElse Not moduleDefinition.HasCommands Then Return False
                                       ' Writes the resolved caption back into the passed
                                       ' definition as it is filtered.
                                       moduleDefinition.Caption = ResolveModuleCaption(moduleDefinition)
                                       Return Not String.IsNullOrWhiteSpace(moduleDefinition.Caption)
                                   End Function).
                             OrderBy(Function(moduleDefinition) moduleDefinition.DisplayOrder).
                             ThenBy(Function(moduleDefinition) moduleDefinition.Caption, StringComparer.CurrentCultureIgnoreCase))
        _modules.Clear()
        _modules.AddRange(_allModules.Where(Function(moduleDefinition) Not IsCompatibilitySecurityModule(moduleDefinition)))

        For Each moduleDefinition In _allModules
            If String.IsNullOrWhiteSpace(moduleDefinition.Description) Then
                ' Fills a blank description from the first two distinct group captions, ignoring
                ' case. For example, groups "Sales", "sales" and "Stock" give "Sales  |  Stock".
                moduleDefinition.Description = String.Join("  |  ", moduleDefinition.Groups.
                                          Where(Function(group) group IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(group.Caption)).
                                          Select(Function(group) group.Caption.Trim()).
                                          Distinct(StringComparer.CurrentCultureIgnoreCase).
                                          Take(2))
            End If
        Next

        ApplySearchFilter()

        _myDayAllowedKeys.Clear()
        For Each allowedModule In _modules
            If Not String.IsNullOrWhiteSpace(allowedModule.Key) Then _myDayAllowedKeys.Add(allowedModule.Key)
        Next
        _myDayDirty = True
        ' The My Day data is marked dirty before the load is queued, so the queued load sees the
        ' new allowed keys.
        QueueMyDayLoad()
    End Sub

    ''' <summary>
    ''' Keeps allowed shortcuts with a caption and a route, except those targeting a module
    ''' application. They are ordered by DisplayOrder and then by caption, ignoring case, and the
    ''' search filter is re-applied.
    ''' </summary>
    Public Sub BindShortcuts(ByVal shortcuts As IEnumerable(Of SilaWorkspaceShortcutDefinition))
        _shortcutBindingDirty = True
        _personalShortcuts.Clear()
        _personalShortcuts.AddRange(If(shortcuts, Enumerable.Empty(Of SilaWorkspaceShortcutDefinition)()).
                                    Where(Function(shortcut) shortcut IsNot Nothing AndAlso shortcut.Allowed AndAlso
                                                               Not String.IsNullOrWhiteSpace(shortcut.Caption) AndAlso
                                                               shortcut.Route IsNot Nothing AndAlso
                                                               shortcut.Route.TargetKind <> SilaWorkspaceShortcutTargetKind.ModuleApplication).
                                    OrderBy(Function(shortcut) shortcut.DisplayOrder).
                                    ThenBy(Function(shortcut) shortcut.Caption, StringComparer.CurrentCultureIgnoreCase))
        ApplySearchFilter()
    End Sub

    Private Shared Function IsCompatibilitySecurityModule(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition) As Boolean
        ' Compares the key with ModuleSecurity ordinally, ignoring case.
        Return moduleDefinition IsNot Nothing AndAlso String.Equals(moduleDefinition.Key, ModuleSecurity, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Looks for a caption in order: the module caption, the source page text, then the first group
    ''' with a caption. All are trimmed, and an empty string is returned when none is found.
    ''' </summary>
    Private Shared Function ResolveModuleCaption(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition) As String
        If moduleDefinition Is Nothing Then Return String.Empty
        If Not String.IsNullOrWhiteSpace(moduleDefinition.Caption) Then Return moduleDefinition.Caption.Trim()
        If moduleDefinition.SourcePage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(moduleDefinition.SourcePage.Text) Then
            Return moduleDefinition.SourcePage.Text.Trim()
        End If
        If moduleDefinition.Groups Is Nothing Then Return String.Empty
        Dim firstGroup = moduleDefinition.Groups.FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(candidate.Caption))
        Return If(firstGroup Is Nothing, String.Empty, firstGroup.Caption.Trim())
    End Function

    ''' <summary>
    ''' Looks for a caption in order: DisplayCaption, Caption, the source item's caption, then the
    ''' group caption. All are trimmed, and an empty string is returned when none is found.
    ''' </summary>
    Private Shared Function ResolveCommandCaption(ByVal command As VelratoWorkspaceCommandDefinition, ByVal group As VelratoWorkspaceCommandGroupDefinition) As String
        If command Is Nothing Then Return String.Empty
        If Not String.IsNullOrWhiteSpace(command.DisplayCaption) Then Return command.DisplayCaption.Trim()
        If Not String.IsNullOrWhiteSpace(command.Caption) Then Return command.Caption.Trim()
        If command.SourceItem IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(command.SourceItem.Caption) Then Return command.SourceItem.Caption.Trim()
        Return If(group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Caption), String.Empty, group.Caption.Trim())
    End Function

    Public Sub ConfigureUtilityButtons(ByVal warningImage As SvgImage, ByVal notificationImage As SvgImage,
                                       ByVal assistantImage As SvgImage, ByVal assistantVisible As Boolean)
        ' A Nothing image leaves the button's current image in place; the assistant's visibility
        ' is always set.
        If warningImage IsNot Nothing Then btnWarnings.ImageOptions.SvgImage = warningImage
        If notificationImage IsNot Nothing Then btnNotifications.ImageOptions.SvgImage = notificationImage
        If assistantImage IsNot Nothing Then btnAssistant.ImageOptions.SvgImage = assistantImage
        btnAssistant.Visible = assistantVisible
    End Sub

    Public Sub RefreshUtilityState(ByVal warningVisible As Boolean, ByVal warningEnabled As Boolean, ByVal warningToolTip As String,
                                   ByVal notificationVisible As Boolean, ByVal notificationEnabled As Boolean, ByVal notificationToolTip As String,
                                   ByVal assistantVisible As Boolean, ByVal assistantEnabled As Boolean, ByVal assistantToolTip As String)
        btnWarnings.Visible = warningVisible
        btnWarnings.Enabled = warningEnabled
        ' Each tooltip becomes an empty string when Nothing is passed.
        btnWarnings.ToolTip = If(warningToolTip, String.Empty)
        btnNotifications.Visible = notificationVisible
        btnNotifications.Enabled = notificationEnabled
        btnNotifications.ToolTip = If(notificationToolTip, String.Empty)
        btnAssistant.Visible = assistantVisible
        btnAssistant.Enabled = assistantEnabled
        btnAssistant.ToolTip = If(assistantToolTip, String.Empty)
    End Sub

    Public Sub SetAlertCounts(ByVal warningCount As Integer, ByVal notificationCount As Integer, ByVal criticalCount As Integer)
        ' The warnings button shows only when there are warnings. The notifications button always
        ' shows, with a blank badge at zero.
        btnWarnings.Visible = warningCount > 0
        btnNotifications.Visible = True
        btnNotifications.Text = If(notificationCount > 0, notificationCount.ToString(CultureInfo.InvariantCulture), String.Empty)
        btnWarnings.ToolTip = "تنبيهات النظام" & If(warningCount > 0, " (" & warningCount & ")", String.Empty) & If(criticalCount > 0, " - عالية الخطورة: " & criticalCount, String.Empty)
        btnNotifications.ToolTip = "الإشعارات" & If(notificationCount > 0, " (" & notificationCount & ")", String.Empty)
        ' The critical count only appears in the tooltip. For example, 3 warnings, 2 critical and
        ' 0 notifications give a My Day alert count of 3.
        _myDayAlertCount = warningCount + notificationCount
        RebindMyDay()
    End Sub

    Public Sub ClearAlertCounts()
        ' Leaves the notifications button's visibility unchanged and rebinds My Day with a zero
        ' alert count.
        btnWarnings.Visible = False
        btnNotifications.Text = String.Empty
        _myDayAlertCount = 0
        RebindMyDay()
    End Sub
End Class
