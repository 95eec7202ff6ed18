' Drives the home workspace control: collapsible section headers, theme colouring, the religious
' footer card, the workspace logo and the floating My Day card. Section state is kept in
' _collapsedSections, and header icons and layout are refreshed from it whenever a header is
' clicked. Theme changes that arrive while BeginPresentationUpdate is open are held in
' _themeUpdatePending and applied once by the matching EndPresentationUpdate. Layout runs in two
' steps: first a synchronous pass, then a pass posted with BeginInvoke that runs after WinForms
' has settled the child sizes. Flags such as _appsLayoutQueued and _myDayLayoutQueued keep at most
' one posted pass pending at a time.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Tile
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public Class UcSilaWorkspaceHome
    Inherits XtraUserControl

    ''' <summary>
    ''' Toggles the section whose header was clicked, and ignores senders that SectionKeyOf maps to
    ''' an empty key. Collapsing stores True under the key, while expanding removes the entry, so
    ''' the dictionary only ever holds collapsed sections. The headers and the layout are refreshed
    ''' before the event is raised, so subscribers already see the new state on screen.
    ''' </summary>
    Private Sub SectionHeader_Click(sender As Object, e As EventArgs) Handles lblApplicationsSection.Click,
                                                                              lblShortcutsSection.Click,
                                                                              lblQuickCommands.Click,
                                                                              lblGroupShortcuts.Click

        Dim key As String = SectionKeyOf(sender)
        If key.Length = 0 Then Return

        Dim nowCollapsed As Boolean = Not IsSectionCollapsed(key)
        If nowCollapsed Then
            _collapsedSections(key) = True
        Else
            _collapsedSections.Remove(key)
        End If

        UpdateSectionHeaders()
        LayoutAppsSurface()
        RaiseEvent SectionCollapseChanged(key, nowCollapsed)

    End Sub
    ''' <summary>
    ''' Both SVG icons are loaded together on the first call only, from the control's resources. If
    ''' the expanded icon fails to load, it stays Nothing and loading is tried again on the next
    ''' call.
    ''' </summary>
    Private Sub UpdateSectionHeaders()
        If _sectionExpandedSvg Is Nothing Then
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(UcSilaWorkspaceHome))
            _sectionExpandedSvg = LoadSectionSvg(resources, "SectionExpandedSvg")
            _sectionCollapsedSvg = LoadSectionSvg(resources, "SectionCollapsedSvg")
        End If
        Dim sectionHeaders As LabelControl() = {lblApplicationsSection,
                                                lblGroupShortcuts,
                                                lblShortcutsSection,
                                                lblQuickCommands}
        For Each headerLabel As LabelControl In sectionHeaders
            Dim isCollapsed As Boolean = IsSectionCollapsed(SectionKeyOf(headerLabel))
            Dim currentImage As SvgImage = If(isCollapsed, _sectionCollapsedSvg, _sectionExpandedSvg)
            ' When an icon is missing, the header keeps whatever image it already had. An image is
            ' assigned only when it differs, which avoids repainting the header with the same
            ' object.
            If currentImage IsNot Nothing AndAlso headerLabel.ImageOptions.SvgImage IsNot currentImage Then
                headerLabel.ImageOptions.SvgImage = currentImage
            End If
            headerLabel.ToolTip = If(isCollapsed, "القسم مطوي. انقر لإظهاره", "انقر لطي القسم")
        Next
    End Sub
    ''' <summary>
    ''' The resource holds SVG markup as a string, and it is encoded as UTF-8 into a memory stream.
    ''' A resource that is missing, not a string, or blank gives Nothing.
    ''' </summary>
    Private Shared Function LoadSectionSvg(resources As ComponentResourceManager, key As String) As SvgImage
        Dim markup As String = TryCast(resources.GetObject(key), String)
        If String.IsNullOrWhiteSpace(markup) Then Return Nothing
        Return SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(markup)))
    End Function

    ''' <summary>
    ''' Calls nest through a depth counter. Only the outermost call suspends layout and starts
    ''' updates on both grids, and every call must be paired with EndPresentationUpdate.
    ''' </summary>
    Friend Sub BeginPresentationUpdate()
        _presentationUpdateDepth += 1
        If _presentationUpdateDepth <> 1 Then Return

        SuspendLayout()
        gridApps.BeginUpdate()
        gridAdministration.BeginUpdate()
    End Sub
    ''' <summary>
    ''' A call made when the depth is already zero is ignored, so the counter never goes negative.
    ''' Only the outermost close does any work: it applies a deferred theme, then ends the grid
    ''' updates in reverse order and resumes layout in Finally, even if the theme pass throws.
    ''' </summary>
    Friend Sub EndPresentationUpdate()
        If _presentationUpdateDepth = 0 Then Return

        _presentationUpdateDepth -= 1
        If _presentationUpdateDepth <> 0 Then Return

        Try
            If _themeUpdatePending Then
                ' The pending flag is cleared before the theme is applied, so a theme pass that
                ' throws is not retried by a later End call.
                _themeUpdatePending = False
                ApplyWorkspaceTheme()
            End If
        Finally
            gridAdministration.EndUpdate()
            gridApps.EndUpdate()
            ResumeLayout(True)
        End Try
    End Sub

    Public Sub New()

        InitializeComponent()

        ' The 200 ms search timer is created in the designer's components container.
        _searchDelay = New Timer(components) With {.Interval = 200}
        ' The untouched designer style strings are captured once here. ApplyTileHtmlTheme always
        ' rewrites from these originals, because after one rewrite the colour codes it searches
        ' for are no longer in the live template.
        _appsDesignerStyles = tileViewApps.TileHtmlTemplate.Styles
        _administrationDesignerStyles = tileViewAdministration.TileHtmlTemplate.Styles
        ' Set before BindHomeUtilities. QueueSettledAppsLayout and LayoutMyDayCard do nothing
        ' until this flag is True.
        _designerLayoutReady = True
        BindHomeUtilities(False, Nothing, Nothing, Nothing)

        ' The scroll coordinator exists only at runtime. At design time it stays Nothing, and
        ' LayoutMyDayCard checks for that before using it.
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then
            _scrollCoordinator = New VelratoWorkspaceHomeScrollCoordinator(Me, scrollApps)
        End If

        ' The theme is applied right away as well, so the first paint matches the current skin and
        ' does not wait for a style change.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()

    End Sub

    ''' <summary>
    ''' _religiousPresentationMode is reset to -1 so ApplyReligiousWorkspacePresentation cannot
    ''' short-circuit. It therefore hands the new runtime to the panel even when visibility is
    ''' unchanged. The panel is requested only when a runtime is given and its settings enable the
    ''' panel.
    ''' </summary>
    Public Sub AttachReligiousRuntime(runtime As VelratoReligiousRuntimeService, canManageCompanySettings As Boolean)
        _religiousRuntime = runtime
        religiousPanelWorkspaceHorizontal.CanManageCompanySettings = canManageCompanySettings
        _religiousPanelRequestedVisible = runtime IsNot Nothing AndAlso runtime.EffectiveSettings.PanelEnabled
        _religiousPresentationMode = -1
        ApplyReligiousWorkspacePresentation()
        UpdateReligiousPanelLayout()
        LayoutAppsSurface()
        QueueSettledAppsLayout()
    End Sub
    ''' <summary>
    ''' The presentation mode is not reset here. Requesting the visibility the panel already has
    ''' leaves the attached runtime untouched, and only the layout is redone.
    ''' </summary>
    Public Sub SetReligiousPanelVisible(visible As Boolean)
        _religiousPanelRequestedVisible = visible
        ApplyReligiousWorkspacePresentation()
        UpdateReligiousPanelLayout()
        LayoutAppsSurface()
        QueueSettledAppsLayout()
    End Sub
    ''' <summary>
    ''' The mode is reset to -1, so the next ApplyReligiousWorkspacePresentation computes 0, sees a
    ''' change and calls DetachRuntime once more.
    ''' </summary>
    Public Sub DetachReligiousRuntime()
        religiousPanelWorkspaceHorizontal.DetachRuntime()
        _religiousRuntime = Nothing
        _religiousPanelRequestedVisible = False
        _religiousPresentationMode = -1
        pnlReligiousWorkspaceFooterHost.Visible = False
        LayoutAppsSurface()
        QueueSettledAppsLayout()
    End Sub
    ''' <summary>
    ''' While a presentation update is open, the change is only recorded. EndPresentationUpdate then
    ''' applies it once, however many style changes arrived meanwhile.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        If _presentationUpdateDepth > 0 Then
            _themeUpdatePending = True
            Return
        End If

        ApplyWorkspaceTheme()
    End Sub
    ''' <summary>
    ''' Returns at once on a disposed control, because the look-and-feel event it subscribes to is
    ''' shared and can still fire. In a light theme both base colours are white. Hover and pressed
    ''' colours blend the primary colour into the base colour with weights 0.08 and 0.2.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        If IsDisposed OrElse Disposing Then Return

        Dim baseColor As Color = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.ControlColor, Color.White)
        Dim windowsColor As Color = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.WindowColor, Color.White)
        Dim primaryTextColor As Color = VelratoWorkspaceThemeHelper.GetTextColor(baseColor)
        Dim mutedTextColor As Color = VelratoWorkspaceThemeHelper.GetMutedTextColor(baseColor)
        Dim borderColor As Color = VelratoWorkspaceThemeHelper.BorderColor
        Dim hoverColor As Color = VelratoWorkspaceThemeHelper.Blend(baseColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.08F)
        Dim pressedColor As Color = VelratoWorkspaceThemeHelper.Blend(baseColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.2F)

        Appearance.BackColor = baseColor
        Appearance.Options.UseBackColor = True

        ' ApplyPanel runs first, and the explicit appearance colours set below then take effect on
        ' top of it.
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlHomeHeader, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlHeaderText, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlUtilities, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlAppsViewport, False, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlAppsAndFooter, False, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlAppsSurface, False, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlShortcutsHost, False, False)

        For Each panel As PanelControl In {pnlHomeHeader,
                                           pnlHeaderText,
                                           pnlUtilities}
            panel.Appearance.BackColor = baseColor
            panel.Appearance.ForeColor = primaryTextColor
        Next

        pnlAppsViewport.Appearance.BackColor = baseColor
        pnlAppsViewport.Appearance.Options.UseBackColor = True
        pnlAppsAndFooter.Appearance.BackColor = baseColor
        pnlAppsAndFooter.Appearance.Options.UseBackColor = True
        pnlAppsSurface.Appearance.BackColor = baseColor
        pnlAppsSurface.Appearance.Options.UseBackColor = True
        pnlShortcutsHost.Appearance.BackColor = baseColor
        pnlShortcutsHost.Appearance.Options.UseBackColor = True
        scrollApps.Appearance.BackColor = baseColor
        scrollApps.Appearance.Options.UseBackColor = True

        tblHomeSections.BackColor = baseColor

        lblTitle.Appearance.ForeColor = primaryTextColor
        lblSubtitle.Appearance.ForeColor = mutedTextColor
        lblApplicationsSection.Appearance.ForeColor = primaryTextColor
        lblShortcutsSection.Appearance.ForeColor = primaryTextColor
        lblGroupShortcuts.Appearance.ForeColor = primaryTextColor
        lblQuickCommands.Appearance.ForeColor = primaryTextColor

        ApplyMyDayCardTheme(borderColor)

        separatorHeader.LineColor = borderColor
        separatorSections.LineColor = borderColor
        separatorAdministration.LineColor = borderColor

        gridApps.BackColor = baseColor
        gridAdministration.BackColor = baseColor

        shortcutRibbonSurface.ApplyWorkspaceTheme()
        groupShortcutSurface.ApplyWorkspaceTheme()

        ' Tile appearances are set before the HTML template colours. RefreshData then redraws the
        ' tiles with the rewritten templates.
        ApplyTileViewTheme(tileViewApps, baseColor, hoverColor, pressedColor)
        ApplyTileViewTheme(tileViewAdministration, baseColor, hoverColor, pressedColor)
        ApplyTileHtmlTheme(windowsColor, primaryTextColor, borderColor)
        tileViewApps.RefreshData()
        tileViewAdministration.RefreshData()

        ' The logo's background follows the footer panel's colour. The dark or light logo is
        ' picked from that same surface, and the image is reassigned only when it changes.
        picWorkspaceLogo.Properties.Appearance.BackColor = pnlAppsAndFooter.Appearance.BackColor
        picWorkspaceLogo.Properties.Appearance.Options.UseBackColor = True
        Dim logoSvg As SvgImage = If(VelratoWorkspaceThemeHelper.IsDarkSurface(pnlAppsAndFooter.Appearance.BackColor), workspaceLogoDark, workspaceLogoLight)
        If picWorkspaceLogo.SvgImage IsNot logoSvg Then
            picWorkspaceLogo.SvgImage = logoSvg
        End If

        Invalidate(True)

    End Sub
    ''' <summary>
    ''' The My Day card always uses the theme's window colour, even in a light theme where the rest
    ''' of the page is white. Row separators blend 10% of the text colour into the card colour.
    ''' </summary>
    Private Sub ApplyMyDayCardTheme(borderColor As Color)

        Dim cardColor As Color = VelratoWorkspaceThemeHelper.WindowColor
        Dim textColor As Color = VelratoWorkspaceThemeHelper.GetTextColor(cardColor)
        pnlMyDay.Appearance.BackColor = cardColor
        pnlMyDay.Appearance.ForeColor = textColor
        pnlMyDay.Appearance.BorderColor = borderColor
        pnlMyDay.Appearance.Options.UseBackColor = True
        pnlMyDay.Appearance.Options.UseForeColor = True
        pnlMyDay.Appearance.Options.UseBorderColor = True

        pnlMyDayHeader.Appearance.BackColor = cardColor
        pnlMyDayHeader.Appearance.Options.UseBackColor = True
        lblMyDayTitle.Appearance.ForeColor = textColor
        lblMyDayEmpty.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(cardColor)
        lblMyDayEmpty.Appearance.BackColor = cardColor
        lblMyDayEmpty.Appearance.Options.UseBackColor = True

        gcMyDay.BackColor = cardColor
        gvMyDay.Appearance.Empty.BackColor = cardColor
        gvMyDay.Appearance.Empty.Options.UseBackColor = True
        gvMyDay.Appearance.Row.BackColor = cardColor
        gvMyDay.Appearance.Row.ForeColor = textColor
        gvMyDay.Appearance.Row.Options.UseBackColor = True
        gvMyDay.Appearance.Row.Options.UseForeColor = True
        gvMyDay.Appearance.HorzLine.BackColor = VelratoWorkspaceThemeHelper.Blend(cardColor, textColor, 0.1F)
        gvMyDay.Appearance.HorzLine.Options.UseBackColor = True
        pnlMyDayHandle.Appearance.BorderColor = borderColor
        pnlMyDayHandle.Appearance.Options.UseBorderColor = True

    End Sub
    ''' <summary>
    ''' A Nothing view is ignored. Normal items are transparent so the empty-space colour shows
    ''' through them, and only hover and press tint a tile.
    ''' </summary>
    Private Shared Sub ApplyTileViewTheme(view As TileView, backgroundColor As Color, hoverColor As Color, pressedColor As Color)
        If view Is Nothing Then Return

        view.Appearance.EmptySpace.BackColor = backgroundColor
        view.Appearance.EmptySpace.Options.UseBackColor = True
        view.Appearance.ItemNormal.BackColor = Color.Transparent
        view.Appearance.ItemNormal.Options.UseBackColor = True
        view.Appearance.ItemHovered.BackColor = hoverColor
        view.Appearance.ItemHovered.Options.UseBackColor = True
        view.Appearance.ItemPressed.BackColor = pressedColor
        view.Appearance.ItemPressed.Options.UseBackColor = True
    End Sub
    ''' <summary>
    ''' Icon surfaces are derived from the window colour, and hover and active states blend in the
    ''' primary colour with weights 0.1 and 0.22. The muted colour is taken from the control's own
    ''' BackColor, which ApplyWorkspaceTheme has already set to the base colour before this call.
    ''' </summary>
    Private Sub ApplyTileHtmlTheme(iconSurface As Color, textColor As Color, borderColor As Color)

        Dim iconBackground As String = ColorTranslator.ToHtml(iconSurface)
        Dim iconHoverBackground As String = ColorTranslator.ToHtml(
            VelratoWorkspaceThemeHelper.Blend(iconSurface, VelratoWorkspaceThemeHelper.PrimaryColor, 0.1F))
        Dim iconActiveBackground As String = ColorTranslator.ToHtml(
            VelratoWorkspaceThemeHelper.Blend(iconSurface, VelratoWorkspaceThemeHelper.PrimaryColor, 0.22F))
        Dim captionColor As String = ColorTranslator.ToHtml(textColor)
        Dim outlineColor As String = ColorTranslator.ToHtml(borderColor)
        Dim mutedColor As String = ColorTranslator.ToHtml(VelratoWorkspaceThemeHelper.GetMutedTextColor(Appearance.BackColor))

        tileViewApps.TileHtmlTemplate.Styles = ApplyTemplateColors(_appsDesignerStyles, iconBackground, iconHoverBackground,
                                                                  iconActiveBackground, captionColor, mutedColor, outlineColor)
        tileViewAdministration.TileHtmlTemplate.Styles = ApplyTemplateColors(_administrationDesignerStyles, iconBackground, iconHoverBackground,
                                                                             iconActiveBackground, captionColor, mutedColor, outlineColor)
    End Sub
    ''' <summary>
    ''' Does plain, case-sensitive text replacement of the colour codes written in the designer
    ''' styles, so a code written in any other case or format stays as it is. Two outline codes map
    ''' to one outline colour, and two caption codes map to one caption colour. A Nothing style
    ''' string gives an empty string.
    ''' </summary>
    Private Shared Function ApplyTemplateColors(designerStyles As String, iconBackground As String, iconHoverBackground As String,
                                                iconActiveBackground As String, captionColor As String, mutedColor As String,
                                                outlineColor As String) As String
        Return (If(designerStyles, String.Empty)) _
            .Replace("#ffffff", iconBackground) _
            .Replace("#d8e0e8", outlineColor) _
            .Replace("#dce4eb", outlineColor) _
            .Replace("#172033", captionColor) _
            .Replace("#263244", captionColor) _
            .Replace("#657184", mutedColor) _
            .Replace("#e8eef7", iconHoverBackground) _
            .Replace("#d6e2f2", iconActiveBackground)
    End Function

    ''' <summary>
    ''' The footer is sized first, because the logo's fitted size and the My Day space depend on it.
    ''' A synchronous layout follows, and then a queued pass runs after docking has settled.
    ''' </summary>
    Private Sub WorkspaceHomeLayoutChanged(sender As Object, e As EventArgs) Handles Me.Load,
                                                                                     pnlAppsViewport.SizeChanged,
                                                                                     scrollApps.SizeChanged
        UpdateReligiousPanelLayout()
        LayoutAppsSurface()
        QueueSettledAppsLayout()
    End Sub
    ''' <summary>
    ''' Only becoming visible triggers the queued layout and the My Day load. Hiding the control
    ''' does nothing here.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Not Visible Then Return
        QueueSettledAppsLayout()
        QueueMyDayLoad()
    End Sub
    ''' <summary>
    ''' Keeps at most one pass pending. It needs a window handle for BeginInvoke, and if BeginInvoke
    ''' throws InvalidOperationException the flag is cleared so later calls can queue again.
    ''' </summary>
    Private Sub QueueSettledAppsLayout()
        If Not _designerLayoutReady OrElse _appsLayoutQueued OrElse Not IsHandleCreated OrElse IsDisposed OrElse Disposing Then Return

        _appsLayoutQueued = True
        Try
            BeginInvoke(New MethodInvoker(
                Sub()
                    Try
                        If IsDisposed OrElse Disposing Then Return
                        ' Docked children are laid out first, so LayoutAppsSurface reads their
                        ' final sizes.
                        Me.pnlAppsAndFooter.PerformLayout()
                        LayoutAppsSurface()
                    Finally
                        ' Cleared in Finally, so an early return on disposal or a layout that
                        ' throws still allows later passes to queue.
                        _appsLayoutQueued = False
                    End Try
                End Sub))
        Catch ex As InvalidOperationException
            _appsLayoutQueued = False
        End Try
    End Sub

    Private Sub UpdateReligiousPanelLayout()
        ' The _layingOutReligiousFooter flag makes a re-entrant call return at once while the card
        ' and logo are being resized. Missing or disposed panels are skipped.
        If _layingOutReligiousFooter OrElse pnlReligiousWorkspaceFooterHost Is Nothing OrElse
           pnlReligiousWorkspaceFooterHost.IsDisposed OrElse pnlAppsAndFooter Is Nothing OrElse
           pnlAppsAndFooter.IsDisposed Then
            Return
        End If

        _layingOutReligiousFooter = True
        Try
            Dim plan As SilaWorkspaceFooterPlan = ResolveFooterPlan()
            Dim margin As Integer = SilaReligiousPanelLayoutPolicy.GetBottomRightMargin(Me)
            If pnlReligiousWorkspaceFooterHost.Size <> plan.CardSize Then
                pnlReligiousWorkspaceFooterHost.Size = plan.CardSize
            End If

            SizeWorkspaceLogo(plan.LogoSize, margin)

            ApplyReligiousWorkspacePresentation()
        Finally
            _layingOutReligiousFooter = False
        End Try
    End Sub
    ''' <summary>
    ''' Mode 1 means shown, 0 means hidden, and -1 means unknown, which forces the next call to act.
    ''' Because this runs on every layout pass, the runtime is attached or detached only when the
    ''' mode actually changes.
    ''' </summary>
    Private Sub ApplyReligiousWorkspacePresentation()
        If pnlReligiousWorkspaceFooterHost Is Nothing OrElse pnlReligiousWorkspaceFooterHost.IsDisposed Then Return

        Dim presentationMode As Integer = If(_religiousPanelRequestedVisible, 1, 0)
        If _religiousPresentationMode = presentationMode Then Return
        _religiousPresentationMode = presentationMode

        Dim shouldShow As Boolean = presentationMode = 1
        pnlReligiousWorkspaceFooterHost.Visible = shouldShow
        If shouldShow Then
            religiousPanelWorkspaceHorizontal.AttachRuntime(_religiousRuntime)
        Else
            religiousPanelWorkspaceHorizontal.DetachRuntime()
        End If
    End Sub
    ''' <summary>
    ''' Panel dimensions are clamped to at least 1, so a panel not yet laid out never passes 0 to
    ''' the policy.
    ''' </summary>
    Private Function ResolveFooterPlan() As SilaWorkspaceFooterPlan
        Return SilaReligiousPanelLayoutPolicy.GetWorkspaceFooterPlan(
            Me,
            Math.Max(1, pnlAppsAndFooter.ClientSize.Width),
            Math.Max(1, pnlAppsAndFooter.ClientSize.Height))
    End Function
    Private Sub SizeWorkspaceLogo(requestedLogoSize As Size, margin As Integer)
        Dim fittedLogoSize As Size = FitLogoToFreeViewportWidth(requestedLogoSize, margin)
        picWorkspaceLogo.Size = fittedLogoSize
    End Sub
    ''' <summary>
    ''' Scales uniformly to fit. The width budget is the client width, minus the religious card
    ''' width when the card is requested, minus the scroll-bar allowance, minus three margins. The
    ''' height budget is the client height minus two margins. The factor is capped at 1, so the logo
    ''' is never enlarged. For example, a 300×100 request with a 150 width budget and a 200 height
    ''' budget gives ratios 0.5 and 2, so the result is 150×50.
    ''' </summary>
    Private Function FitLogoToFreeViewportWidth(requestedSize As Size, margin As Integer) As Size
        Dim maximumWidth As Integer = Math.Max(
            1,
            pnlAppsAndFooter.ClientSize.Width - If(_religiousPanelRequestedVisible, pnlReligiousWorkspaceFooterHost.Width, 0) -
                LogoScrollBarAllowance() - margin * 3)
        Dim maximumHeight As Integer = Math.Max(1, pnlAppsAndFooter.ClientSize.Height - margin * 2)
        Dim fitRatio As Double = Math.Min(1.0R, Math.Min(
            maximumWidth / CDbl(Math.Max(1, requestedSize.Width)),
            maximumHeight / CDbl(Math.Max(1, requestedSize.Height))))
        Return New Size(
            Math.Max(1, CInt(Math.Floor(requestedSize.Width * fitRatio))),
            Math.Max(1, CInt(Math.Floor(requestedSize.Height * fitRatio))))
    End Function
    ''' <summary>
    ''' Pins the religious card to the bottom-right and the logo to the bottom-left, shifted right
    ''' by the scroll-bar allowance. For example, a height of 400 and a margin of 10 give a bottom
    ''' of 390, so a 120-tall card starts at y=270. Every coordinate is clamped to at least the
    ''' margin, so a small panel never pushes them negative.
    ''' </summary>
    Private Sub LayoutWorkspaceBranding(availableWidth As Integer, margin As Integer)

        SizeWorkspaceLogo(ResolveFooterPlan().LogoSize, margin)

        Dim footerSize As Size = pnlReligiousWorkspaceFooterHost.Size
        Dim bottom As Integer = Math.Max(margin, pnlAppsAndFooter.ClientSize.Height - margin)
        Dim footerTop As Integer = Math.Max(margin, bottom - footerSize.Height)
        pnlReligiousWorkspaceFooterHost.Location = New Point(
            Math.Max(margin, availableWidth - margin - footerSize.Width),
            footerTop)
        Dim logoTop As Integer = Math.Max(margin, bottom - picWorkspaceLogo.Height)
        picWorkspaceLogo.Location = New Point(margin + LogoScrollBarAllowance(), logoTop)

    End Sub
    ''' <summary>
    ''' Non-zero only while the apps scroller's vertical bar is visible. The logo and the My Day
    ''' card both shift by this width.
    ''' </summary>
    Private Function LogoScrollBarAllowance() As Integer
        If scrollApps Is Nothing OrElse scrollApps.IsDisposed OrElse Not scrollApps.VerticalScroll.Visible Then
            Return 0
        End If

        Return SystemInformation.VerticalScrollBarWidth
    End Function
    ''' <summary>
    ''' Returns the bottom space kept clear for branding: the footer plan's height when the
    ''' religious panel is requested, otherwise the logo height plus a margin above and below.
    ''' </summary>
    Private Function FloatingBrandReserve() As Integer
        Dim margin As Integer = SilaReligiousPanelLayoutPolicy.GetBottomRightMargin(Me)
        If _religiousPanelRequestedVisible Then
            Return ResolveFooterPlan().FooterHeight
        End If

        Return picWorkspaceLogo.Height + margin * 2
    End Function

    ''' <summary>
    ''' A stored or explicit choice wins. Without one, a missing or disposed panel counts as folded,
    ''' and otherwise the card folds below 1340 logical pixels. For example, 2400 px at scale 2 is
    ''' 1200, so the card is folded. Reading this property can reload the stored choice when the
    ''' session key has changed.
    ''' </summary>
    Public ReadOnly Property MyDayFolded As Boolean
        Get
            RefreshMyDayFoldChoice()
            If _myDayFoldChoice.HasValue Then Return _myDayFoldChoice.Value
            If pnlAppsAndFooter Is Nothing OrElse pnlAppsAndFooter.IsDisposed Then Return True

            Return pnlAppsAndFooter.ClientSize.Width / WorkspaceScale() < 1340.0F
        End Get
    End Property
    ''' <summary>
    ''' The session key is refreshed first, so the new choice is bound to the current key and a
    ''' later key refresh does not overwrite it at once. The choice is saved only when remember is
    ''' set and a key exists. Unfolding queues a second pass, which re-measures once the card is
    ''' visible.
    ''' </summary>
    Public Sub SetMyDayFolded(folded As Boolean, Optional remember As Boolean = True)
        If IsDisposed OrElse Disposing Then Return

        RefreshMyDayFoldChoice()
        _myDayFoldChoice = folded
        If remember AndAlso Not String.IsNullOrEmpty(_myDayFoldKey) Then
            VelratoWorkspaceHomeMyDayState.Save(_myDayFoldKey, folded)
        End If

        LayoutMyDayCard()
        If Not folded Then QueueMyDayCardLayout()
    End Sub
    ''' <summary>
    ''' Builds the key from the session's server, database and user number, and any failure gives an
    ''' empty key. Nothing is done while the key is unchanged. A new non-empty key loads its stored
    ''' choice. An empty key clears the choice only after the first lookup, so a choice set before
    ''' that first lookup (for example at design time) is kept.
    ''' </summary>
    Private Sub RefreshMyDayFoldChoice()
        Dim nextKey As String = String.Empty
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then
            Try
                Dim session As VelratoSessionContext = VelratoSessionContext.Current
                nextKey = VelratoWorkspaceHomeMyDayState.BuildKey(session.ServerName, session.DatabaseName, session.UserNumber)
            Catch ex As Exception
                nextKey = String.Empty
            End Try
        End If
        If _myDayFoldKey IsNot Nothing AndAlso String.Equals(nextKey, _myDayFoldKey, StringComparison.Ordinal) Then Return

        Dim firstLookup As Boolean = _myDayFoldKey Is Nothing
        _myDayFoldKey = nextKey
        If nextKey.Length > 0 Then
            _myDayFoldChoice = VelratoWorkspaceHomeMyDayState.Load(nextKey)
        ElseIf Not firstLookup Then
            _myDayFoldChoice = Nothing
        End If
    End Sub
    Private Sub btnMyDayFold_Click(sender As Object, e As EventArgs) Handles btnMyDayFold.Click
        SetMyDayFolded(True)
    End Sub
    Private Sub btnMyDayHandle_Click(sender As Object, e As EventArgs) Handles btnMyDayHandle.Click
        SetMyDayFolded(False)
    End Sub
    ''' <summary>
    ''' The card and its fold handle share one top-left location, and only one of them is visible at
    ''' a time. The handle is as wide as it is tall, plus the counter text width when items are
    ''' waiting. The _layingOutMyDay flag blocks re-entry while the sizes set here raise further
    ''' layout events.
    ''' </summary>
    Private Sub LayoutMyDayCard()
        If Not _designerLayoutReady OrElse _layingOutMyDay OrElse pnlMyDay Is Nothing OrElse pnlMyDay.IsDisposed OrElse
           pnlMyDayHandle Is Nothing OrElse pnlMyDayHandle.IsDisposed OrElse pnlAppsAndFooter Is Nothing OrElse pnlAppsAndFooter.IsDisposed Then
            Return
        End If
        _layingOutMyDay = True
        Try
            Dim folded As Boolean = MyDayFolded
            Dim margin As Integer = SilaReligiousPanelLayoutPolicy.ScaleLogical(Me, MyDayCardInset)
            Dim location As New Point(margin + LogoScrollBarAllowance(), margin)

            Dim counterText As String = If(_myDayWaitingTotal > 0, _myDayWaitingTotal.ToString(Globalization.CultureInfo.InvariantCulture), String.Empty)
            If Not String.Equals(btnMyDayHandle.Text, counterText, StringComparison.Ordinal) Then btnMyDayHandle.Text = counterText
            Dim handleWidth As Integer = pnlMyDayHandle.Height
            If counterText.Length > 0 Then handleWidth += TextRenderer.MeasureText(counterText, btnMyDayHandle.Appearance.Font).Width
            If pnlMyDayHandle.Width <> handleWidth Then pnlMyDayHandle.Width = handleWidth
            If pnlMyDayHandle.Location <> location Then pnlMyDayHandle.Location = location
            If pnlMyDay.Location <> location Then pnlMyDay.Location = location

            gcMyDay.Visible = _myDayRowCount > 0
            lblMyDayEmpty.Visible = _myDayEmptyShown
            pnlMyDay.Visible = Not folded
            pnlMyDayHandle.Visible = folded

            Dim listCapped As Boolean = False
            If Not folded Then
                ' Chrome is the card's border (outer height minus display height) plus the header.
                ' Content is the measured rows plus half a margin, or the empty label's height, or
                ' zero.
                Dim chromeHeight As Integer = Math.Max(0, pnlMyDay.Height - pnlMyDay.DisplayRectangle.Height) + pnlMyDayHeader.Height
                Dim contentHeight As Integer = 0
                If _myDayRowCount > 0 Then
                    contentHeight = MeasureMyDayRowsHeight() + margin \ 2
                ElseIf _myDayEmptyShown Then
                    contentHeight = lblMyDayEmpty.Height
                End If
                Dim desiredHeight As Integer = chromeHeight + contentHeight
                Dim maximumHeight As Integer = CInt(Math.Floor(pnlAppsAndFooter.ClientSize.Height * MyDayCardMaximumHeightRatio))
                Dim availableHeight As Integer = picWorkspaceLogo.Top - margin - location.Y
                ' The height is capped by a share of the panel height and by the space above the
                ' logo, but never falls below the chrome. For example, chrome 40, desired 340,
                ' maximum 250 and available 200 give a height of 200, so the list is capped.
                ' Because available space reads picWorkspaceLogo.Top, the logo must already be
                ' placed.
                Dim height As Integer = Math.Max(chromeHeight, Math.Min(desiredHeight, Math.Min(maximumHeight, availableHeight)))
                listCapped = height < desiredHeight
                If pnlMyDay.Height <> height Then pnlMyDay.Height = height
            End If

            ' While the list is capped, gcMyDay is handed to the scroll coordinator as
            ' WheelPassThrough. Otherwise that setting is cleared.
            If _scrollCoordinator IsNot Nothing Then _scrollCoordinator.WheelPassThrough = If(listCapped, gcMyDay, Nothing)
            ApplyMyDayListScrollAllowance(listCapped)
        Finally
            _layingOutMyDay = False
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when the capped state changes. The base width is taken once from the count
    ''' column's MinWidth, and capping adds the system scroll-bar width plus 4 so the counts stay
    ''' clear of the bar.
    ''' </summary>
    Private Sub ApplyMyDayListScrollAllowance(capped As Boolean)
        If capped = _myDayListCapped Then Return
        _myDayListCapped = capped
        If _myDayCountBaseWidth <= 0 Then _myDayCountBaseWidth = colMyDayCount.MinWidth
        Dim width As Integer = _myDayCountBaseWidth + If(capped, SystemInformation.VerticalScrollBarWidth + 4, 0)
        gvMyDay.BeginUpdate()
        Try
            ' MinWidth is lowered first, then MaxWidth and MinWidth are set, so MinWidth never
            ' exceeds MaxWidth partway through. For example, going from 61 back to a base of 40
            ' drops MinWidth to 40 before MaxWidth becomes 40.
            colMyDayCount.MinWidth = Math.Min(colMyDayCount.MinWidth, width)
            colMyDayCount.MaxWidth = width
            colMyDayCount.MinWidth = width
            colMyDayCount.Width = width
        Finally
            gvMyDay.EndUpdate()
        End Try
        QueueMyDayCardLayout()
    End Sub
    ''' <summary>
    ''' Keeps at most one My Day pass pending. Unlike the apps pass, the flag is cleared at the
    ''' start of the callback, so the layout it runs can queue one more pass.
    ''' </summary>
    Private Sub QueueMyDayCardLayout()
        If _myDayLayoutQueued OrElse Not IsHandleCreated OrElse IsDisposed OrElse Disposing Then Return
        _myDayLayoutQueued = True
        Try
            BeginInvoke(New MethodInvoker(
                Sub()
                    _myDayLayoutQueued = False
                    If Not IsDisposed AndAlso Not Disposing Then LayoutMyDayCard()
                End Sub))
        Catch ex As InvalidOperationException
            _myDayLayoutQueued = False
        End Try
    End Sub
End Class
