' Builds and refreshes the home page's "My Day" card and routes clicks and keystrokes on the home
' screen to the control's events. QueueMyDayLoad decides whether a reload is due and starts
' LoadMyDayAsync with a fresh cancellation token, a version number and the session cache key.
' ParseMyDayRows turns a result table into summary rows with captions and icons. RebindMyDay
' orders those rows with an alerts row, binds them to gcMyDay and updates the card's counters and
' layout. Icons are rendered per theme palette and cached, and typing in the search box is
' debounced by a timer before filtering, while Enter resolves a shortcut, a command or a module.
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg

Partial Public Class UcSilaWorkspaceHome
    Inherits DevExpress.XtraEditors.XtraUserControl


    Private Sub QueueMyDayLoad()
        ' A load is skipped until the designer layout is ready, while the control is disposed,
        ' disposing or hidden, at design time, and when the current user number is negative.
        If _designerLayoutReady = False OrElse
           IsDisposed OrElse Disposing OrElse
           Visible = False OrElse
           LicenseManager.UsageMode = LicenseUsageMode.Designtime OrElse
           VelratoWorkspaceAuthorizationService.CurrentUserNumber() < 0 Then
            Return
        End If

        ' A clean load less than 60 seconds old is reused: a call 45 seconds after a load returns
        ' here, and a call at 61 seconds reloads. A dirty flag or a never-set load time always
        ' reloads.
        If _myDayDirty = False AndAlso
           _myDayLoadedUtc <> Nothing AndAlso
           Date.UtcNow.Subtract(_myDayLoadedUtc).TotalSeconds < 60 Then
            Return
        End If

        _myDayDirty = False
        ' The version is copied into a local before the call, so each started load carries the
        ' number current at its start while the field keeps rising with later calls.
        _myDayLoadVersion += 1

        Dim myDayLoadVersion = _myDayLoadVersion
        Dim sessionKey = VelratoSessionContext.Current.CacheKey
        ' Any earlier token source is cancelled and disposed before it is replaced, so only the
        ' newest load holds a live token from this control.
        If _myDayCts IsNot Nothing Then
            _myDayCts.Cancel()
            _myDayCts.Dispose()
        End If

        _myDayCts = New CancellationTokenSource()
        ' Started without Await, so this method returns as soon as the load begins.
        LoadMyDayAsync(myDayLoadVersion, sessionKey, _myDayCts.Token)
    End Sub

    ''' <summary>Arabic noun phrase for the count of unapproved/pending documents of a module.</summary>
    Private Shared Function MyDayPendingCaption(moduleKey As String) As String

        ' Any key not listed, including an empty one, falls to the generic caption.
        Select Case moduleKey
            Case ModuleSales : Return "فواتير مبيعات لم تُعتمد"
            Case ModulePurchases : Return "فواتير مشتريات لم تُعتمد"
            Case ModuleStockDocuments : Return "مستندات مخزن لم تُعتمد"
            Case ModuleInventory : Return "أذونات استلام وصرف لم تُعتمد"
            Case ModuleManufacturing : Return "أوامر عمل لم تُعتمد"
            Case "Collections" : Return "سندات قبض لم تُعتمد"
            Case ModulePayments : Return "سندات صرف لم تُعتمد"
            Case ModuleSettlements : Return "سندات تسوية لم تُعتمد"
            Case ModuleAccounting : Return "قيود يومية لم تُعتمد"
            Case Else : Return "مستندات لم تُعتمد"
        End Select

    End Function

    ''' <summary>Arabic label of the document type for the "last document acted on" row.</summary>
    Private Shared Function MyDayDocumentName(moduleKey As String) As String

        Select Case moduleKey
            Case ModuleSales : Return "فاتورة مبيعات"
            Case ModulePurchases : Return "فاتورة مشتريات"
            Case ModuleStockDocuments : Return "مستند مخزني"
            Case ModuleInventory : Return "إذن مخزني"
            Case ModuleManufacturing : Return "أمر عمل"
            Case "Collections" : Return "سند قبض"
            Case ModulePayments : Return "سند صرف"
            Case ModuleSettlements : Return "سند تسوية"
            Case ModuleAccounting : Return "قيد يومية"
            Case Else : Return "مستند"
        End Select

    End Function

    ''' <summary>
    ''' A missing table gives an empty list. Rows are read by Kind: a pending row with Total 3
    ''' becomes a row showing "3", a pending row with Total 0 is dropped, a last row becomes a
    ''' navigation row, and any other Kind is ignored.
    ''' </summary>
    Private Function ParseMyDayRows(table As DataTable) As List(Of SilaWorkspaceMyDaySummaryRow)

        Dim targets = New List(Of SilaWorkspaceMyDaySummaryRow)()
        If table Is Nothing Then Return targets
        ' The SVGs are loaded first because last rows, and modules without a launcher icon, use
        ' _myDayLastSvg.
        EnsureMyDaySvgResources()

        For Each row As DataRow In table.Rows
            Dim kind = Convert.ToString(row("Kind")).Trim()
            Dim moduleKey = Convert.ToString(row("ModuleKey")).Trim()
            If String.Equals(kind, "pending", StringComparison.OrdinalIgnoreCase) Then
                Dim pendingCount As Integer = CInt(OBJ.ToDec(row("Total"), Nothing))
                If pendingCount > 0 Then
                    targets.Add(New SilaWorkspaceMyDaySummaryRow(
                        "pending", moduleKey, MyDayPendingCaption(moduleKey),
                        pendingCount.ToString(Globalization.CultureInfo.InvariantCulture),
                        pendingCount, 0, 0L, 0L, MyDayRowImage(MyDayModuleIcon(moduleKey))))
                End If
            ElseIf String.Equals(kind, "last", StringComparison.OrdinalIgnoreCase) Then
                Dim lastCaption = Convert.ToString(row("Caption")).Trim()
                ' The trimmed caption is appended after a space only when it is not empty;
                ' otherwise the line ends with the document name.
                Dim lastLine = "آخر مستند عملت عليه: " & MyDayDocumentName(moduleKey) &
                               If(lastCaption.Length > 0, " " & lastCaption, String.Empty)
                ' Last rows have an empty value text and a count of 0, but carry the document
                ' type, document ID and sheet ID that a row click passes on.
                targets.Add(New SilaWorkspaceMyDaySummaryRow(
                    "last", moduleKey, lastLine, String.Empty,
                    0, CInt(OBJ.ToDec(row("DocumentType"), Nothing)), CLng(OBJ.ToDec(row("DocumentID"), Nothing)), CLng(OBJ.ToDec(row("SheetID"), Nothing)),
                    MyDayRowImage(_myDayLastSvg)))
            End If
        Next

        Return targets

    End Function

    ''' <summary>
    ''' Rows are bound in a fixed order: pending rows in their loaded order, then one alerts row
    ''' when the alert count is positive, then the first last row.
    ''' </summary>
    Private Sub RebindMyDay()
        If _designerLayoutReady = False OrElse
           IsDisposed OrElse Disposing OrElse
           gcMyDay Is Nothing Then
            Return
        End If

        EnsureMyDaySvgResources()

        Dim rows As List(Of SilaWorkspaceMyDaySummaryRow) = New List(Of SilaWorkspaceMyDaySummaryRow)()

        For Each row In _myDayDocumentRows
            If String.Equals(row.Kind, "pending", StringComparison.OrdinalIgnoreCase) Then
                rows.Add(row)
            End If
        Next

        If _myDayAlertCount > 0 Then
            rows.Add(New SilaWorkspaceMyDaySummaryRow(
                "alerts",
                String.Empty,
                "تنبيهات تحتاج متابعة",
                _myDayAlertCount.ToString(Globalization.CultureInfo.InvariantCulture),
                _myDayAlertCount,
                0,
                0L,
                0L,
                MyDayRowImage(_myDayAlertsSvg)))
        End If

        ' Only the first last row is shown, even if the loaded rows hold several.
        Dim lastRow = _myDayDocumentRows.FirstOrDefault(Function(candidate) String.Equals(candidate.Kind, "last", StringComparison.OrdinalIgnoreCase))
        If lastRow IsNot Nothing Then rows.Add(lastRow)
        ' EndUpdate sits in Finally so the grid leaves update mode even if setting the data source
        ' throws.
        gcMyDay.BeginUpdate()
        Try
            gcMyDay.DataSource = rows
        Finally
            gcMyDay.EndUpdate()
        End Try

        ' The waiting total is the alert count plus every pending total: 2 alerts with pending
        ' rows of 3 and 4 give 9. Math.Max keeps it from going below 0.
        Dim pendingTotal = _myDayAlertCount
        For Each row In rows
            If String.Equals(row.Kind, "pending", StringComparison.OrdinalIgnoreCase) Then pendingTotal += row.Total
        Next
        _myDayRowCount = rows.Count
        _myDayWaitingTotal = Math.Max(0, pendingTotal)
        ' The empty state needs a recorded load time, so an empty grid before the first load does
        ' not show it.
        _myDayEmptyShown = _myDayLoadedUtc <> Nothing AndAlso rows.Count = 0
        ' The card is laid out now and again through the queued layout.
        LayoutMyDayCard()
        QueueMyDayCardLayout()

    End Sub

    ''' <summary>Loads the My Day SVGs from the control's resources once.</summary>
    Private Sub EnsureMyDaySvgResources()

        ' Only the alerts SVG is checked; both SVGs are loaded together from one resource manager.
        If _myDayAlertsSvg Is Nothing Then
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(UcSilaWorkspaceHome))
            _myDayAlertsSvg = LoadSectionSvg(resources, "MyDayAlertsSvg")
            _myDayLastSvg = LoadSectionSvg(resources, "MyDayLastSvg")
        End If

    End Sub

    ''' <summary>The launcher tile SVG for a module, used as the My Day row icon.</summary>
    Private Function MyDayModuleIcon(moduleKey As String) As SvgImage

        Dim icon As SvgImage = Nothing
        ' The launcher icon is looked up by module key only when the icon collection exists and
        ' the key is not blank; otherwise the last-document SVG is used.
        If svgLauncherIcons IsNot Nothing AndAlso String.IsNullOrWhiteSpace(moduleKey) = False Then icon = svgLauncherIcons(moduleKey)
        Return If(icon, _myDayLastSvg)

    End Function

    ''' <summary>Rasterizes a My Day icon SVG with the current theme palette at 24x24;
    ''' the images are cached per SVG and rebuilt when the palette changes.</summary>
    Private Function MyDayRowImage(svg As SvgImage) As Image

        If svg Is Nothing Then Return Nothing
        Dim palette = VelratoWorkspaceThemeHelper.IconPaletteKey
        ' The cache is keyed by SvgImage instance; a palette change clears all of it, so every
        ' icon is rendered again in the new theme colors.
        If _myDayIconPalette <> palette Then
            _myDayIconImages.Clear()
            _myDayIconPalette = palette
        End If
        Dim cached As Image = Nothing
        If _myDayIconImages.TryGetValue(svg, cached) Then Return cached
        Dim image = VelratoWorkspaceThemeHelper.RenderSvgIcon(svg, New Size(24, 24))
        _myDayIconImages.Add(svg, image)
        Return image

    End Function

    Private Sub gvMyDay_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles gvMyDay.RowClick

        RaiseMyDayRowRequested(gvMyDay.GetRow(e.RowHandle))

    End Sub

    Private Sub gvMyDay_KeyDown(sender As Object, e As KeyEventArgs) Handles gvMyDay.KeyDown

        ' Enter is marked handled and its key press suppressed so the grid does not act on it as
        ' well.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            RaiseMyDayRowRequested(gvMyDay.GetRow(gvMyDay.FocusedRowHandle))
        End If

    End Sub

    Private Sub RaiseMyDayRowRequested(row As Object)

        ' Rows that are not summary rows, such as Nothing from an invalid handle, raise nothing.
        If IsDisposed OrElse Disposing Then Return
        Dim myDayRow = TryCast(row, SilaWorkspaceMyDaySummaryRow)
        If myDayRow Is Nothing Then Return

        RaiseEvent MyDayItemRequested(myDayRow.Kind, myDayRow.ModuleKey, myDayRow.DocumentType, myDayRow.DocumentID, myDayRow.SheetID)
        ' Selection and focus are cleared after the event so no row stays highlighted.
        gvMyDay.ClearSelection()
        gvMyDay.FocusedRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle

    End Sub

    Private Sub tileViewApps_ItemClick(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs) Handles tileViewApps.ItemClick

        If e Is Nothing OrElse e.Item Is Nothing Then Return

        Dim moduleDefinition As VelratoWorkspaceModuleDefinition = TryCast(tileViewApps.GetRow(e.Item.RowHandle), VelratoWorkspaceModuleDefinition)
        If moduleDefinition IsNot Nothing Then RaiseEvent ModuleDefinitionRequested(moduleDefinition)

    End Sub

    Private Sub tileViewAdministration_ItemClick(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs) Handles tileViewAdministration.ItemClick

        If e Is Nothing OrElse e.Item Is Nothing Then Return

        Dim utility As VelratoWorkspaceHomeUtilityDefinition = TryCast(tileViewAdministration.GetRow(e.Item.RowHandle), VelratoWorkspaceHomeUtilityDefinition)
        ' Clicks on utilities that are not allowed are ignored.
        If utility IsNot Nothing AndAlso utility.Allowed Then RaiseEvent UtilityRequested(utility.Kind)

    End Sub

    Private Sub searchApps_TextChanged(sender As Object, e As EventArgs) Handles searchApps.TextChanged

        ' Each keystroke restarts the timer, so the filter runs once when typing pauses; without a
        ' timer, typing applies no filter here.
        If _searchDelay IsNot Nothing Then
            _searchDelay.Stop()
            _searchDelay.Start()
        End If

    End Sub

    Private Sub SearchDelay_Tick(sender As Object, e As EventArgs) Handles _searchDelay.Tick

        ' Stopped first so one pause produces one tick.
        _searchDelay.Stop()
        ApplySearchFilter()

    End Sub

    Private Sub searchApps_KeyDown(sender As Object, e As KeyEventArgs) Handles searchApps.KeyDown

        ' Enter applies the filter at once, then picks a single target: a personal shortcut first,
        ' then a command, then a module. The first match in each sorted list wins, and a blank
        ' text stops after filtering.
        If e.KeyCode = Keys.Enter Then
            _searchDelay.Stop()
            ApplySearchFilter()

            Dim filterText As String = If(searchApps.Text, String.Empty).Trim()
            If filterText.Length = 0 Then Return

            ' Only allowed, enabled shortcuts are considered, sorted by DisplayOrder with ties
            ' broken by caption, ignoring case.
            Dim shortcut As SilaWorkspaceShortcutDefinition = _personalShortcuts.Where(Function(candidate) candidate IsNot Nothing AndAlso
                                          candidate.Allowed AndAlso
                                          candidate.Enabled).OrderBy(Function(candidate) candidate.DisplayOrder).ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase).
                FirstOrDefault(Function(candidate) candidate.Matches(filterText))
            If shortcut IsNot Nothing Then
                e.Handled = True
                e.SuppressKeyPress = True
                RaiseEvent ShortcutRequested(shortcut)
                Return
            End If

            ' Commands are searched across _allModules, skipping null groups, null command lists
            ' and null commands; ItemOrder is compared across all modules, with ties broken by
            ' caption.
            Dim command As VelratoWorkspaceCommandDefinition =
                _allModules.SelectMany(Function(moduleDefinition) moduleDefinition.Groups).
                Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
                SelectMany(Function(group) group.Commands).
                Where(Function(candidate) candidate IsNot Nothing AndAlso
                                          candidate.Allowed AndAlso
                                          candidate.Enabled).OrderBy(Function(candidate) candidate.ItemOrder).ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase).
                FirstOrDefault(Function(candidate) candidate.MatchesFilter(filterText))
            If command Is Nothing Then
                ' The module fallback runs only when no command matched, and it searches _modules
                ' rather than _allModules.
                Dim moduleDefinition As VelratoWorkspaceModuleDefinition = _modules.OrderBy(Function(candidate) candidate.DisplayOrder).FirstOrDefault(Function(candidate) candidate.MatchesFilter(filterText))
                If moduleDefinition IsNot Nothing Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    RaiseEvent ModuleDefinitionRequested(moduleDefinition)
                End If
                ' When neither a command nor a module matches, Enter is left unhandled.
                Return
            End If
            e.Handled = True
            e.SuppressKeyPress = True
            RaiseEvent CommandRequested(command)
        End If

    End Sub

End Class
