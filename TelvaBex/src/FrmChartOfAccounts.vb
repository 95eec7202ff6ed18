''' <summary>
''' Sets up the chart-of-accounts editor: it moves the designer's tree and balance grid into their
''' host panels, fills the command menus, binds the account detail editors, and then keeps the
''' tree's column chooser in line with the user's rights. The column rules run once in the
''' constructor while _chartColumnsLive is False. OnLoad then switches that flag on and runs them
''' again through ChartColumnsChanged, which also calls ChartBalanceScopeTick. The same path runs
''' whenever a tree column moves or the layout service restores this tree's layout.
''' _guardingChartColumns stops ApplyChartColumnRules from re-entering itself while it changes
''' column visibility.
''' </summary>
Friend NotInheritable Class FrmChartOfAccounts
    Inherits VelratoAccountEditorForm

    ''' <summary>
    ''' Stays False until OnLoad finishes outside the designer; while False, ChartColumnsChanged
    ''' does nothing, and ApplyChartColumnRules treats amounts and cost centers as not allowed but
    ''' leaves those two columns visible if they already are.
    ''' </summary>
    Private _chartColumnsLive As Boolean
    ''' <summary>
    ''' True only while ApplyChartColumnRules runs, so column events raised during that pass return
    ''' early instead of starting a second pass.
    ''' </summary>
    Private _guardingChartColumns As Boolean

    Public Sub New()
        InitializeComponent()

        ' Places the tree and grid in their panels and fills the bar menus before anything below
        ' uses them, including the assignment of AccountRecordCommands to PopupMenu1.
        ApplyDesignerRuntimeLayout()
        BindDesignedAccountFields(AccountNumberDisplay, _
                                  AccountLevelDisplay, _
                                  AccountVisibilityChoice, _
                                  ChartAccountName, _
                                  ChartParentDisplay)

        PopupMenu1 = AccountRecordCommands
        InitializeEditor(HeaderLabel, True)
        RecordStatus.Visible = False
        ConfigureChartActions(Me)
        ' This pass runs with _chartColumnsLive False, so the amounts and cost-center columns keep
        ' their designed visibility until OnLoad repeats it.
        ApplyChartColumnRules()
        ' Gives the column chooser window the same caption text that is set on BarChoseColumns and
        ' on the header menu item.
        AddHandler TreeList1.ShowCustomizationForm, _
            Sub(sender As Object, e As EventArgs)
                DirectCast(TreeList1.CustomizationForm, DevExpress.XtraEditors.XtraForm).Text = "اختيار الأعمدة"
            End Sub
        AddHandler TreeList1.PopupMenuShowing, AddressOf LocalizeChartColumnMenu
        AddHandler TreeList1.CustomColumnDisplayText, AddressOf FormatChartAccountName
        AddHandler TreeList1.ColumnPositionChanged, AddressOf ChartColumnsChanged
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf ChartLayoutRestored
        ' The LayoutRestored handler is removed again on Disposed, so later restores no longer
        ' call into a disposed form.
        AddHandler Me.Disposed, _
            Sub(sender As Object, e As EventArgs)
                RemoveHandler VelratoScreenLayoutService.LayoutRestored, _
                    AddressOf ChartLayoutRestored
            End Sub
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Skips the live pass in the designer and when the form was disposed during base loading;
        ' in those cases the amount and cost-center columns keep the constructor's result.
        If Not Me.DesignMode AndAlso Not ComponentModel.LicenseManager.UsageMode = ComponentModel.LicenseUsageMode.Designtime AndAlso Not Me.IsDisposed Then
            ' Set before the call, because ChartColumnsChanged returns immediately while the flag
            ' is False.
            _chartColumnsLive = True
            ChartColumnsChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub LocalizeChartColumnMenu(sender As Object, e As DevExpress.XtraTreeList.PopupMenuShowingEventArgs)
        ' Only the column-header menu carries the customization item; menus of other types are
        ' left as they are.
        If e.MenuType <> DevExpress.XtraTreeList.Menu.TreeListMenuType.Column Then Return
        Dim item = e.Menu.Find(DevExpress.XtraTreeList.Localization.TreeListStringId.MenuColumnColumnCustomization)
        If item IsNot Nothing Then item.Caption = "اختيار الأعمدة"
    End Sub

    Friend Shared Sub FormatChartAccountName(sender As Object, e As DevExpress.XtraTreeList.CustomColumnDisplayTextEventArgs)
        ' Leaves other columns, missing nodes and the auto-filter row untouched, so the filter row
        ' shows what the user typed rather than the combined text.
        If e.Column Is Nothing OrElse e.Column.FieldName <> "TreeName" OrElse e.Node Is Nothing OrElse CType(sender, DevExpress.XtraTreeList.TreeList).IsAutoFilterNode(e.Node) Then Return
        ' Convert.ToString turns a Nothing or DBNull number or name into an empty string, so a
        ' node without TreeNum is still formatted without throwing.
        e.DisplayText = SilaAccountDisplay.NumberAndName(Convert.ToString(e.Node.GetValue("TreeNum")), Convert.ToString(e.Value))
    End Sub

    Private Sub ChartLayoutRestored(view As Object)
        ' Restores for other views are ignored; a restored layout for this tree can change column
        ' visibility, so the rules run again.
        If Object.ReferenceEquals(TreeList1, view) Then
            ChartColumnsChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub ChartColumnsChanged(sender As Object, e As EventArgs)
        ' Returns before load, during a rules pass and while the form is being torn down, so
        ' column events raised in those phases change nothing.
        If Not _chartColumnsLive OrElse _guardingChartColumns OrElse Me.IsDisposed OrElse Me.Disposing Then Return
        ApplyChartColumnRules()
        ' Passes on the original sender and args, so ChartBalanceScopeTick gets the form itself as
        ' sender when called from OnLoad or a layout restore.
        ChartBalanceScopeTick(sender, e)
    End Sub

    Friend Sub ApplyChartColumnRules()
        ' A nested call from an event raised further down returns here instead of starting a
        ' second pass.
        If _guardingChartColumns Then Return
        _guardingChartColumns = True
        Try
            colTreeNumDoted.Caption = "رقم الحساب الهرمي"
            colTreeName.AppearanceCell.Options.UseTextOptions = True
            colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            ' Tied to _chartColumnsLive so the authorization service is not asked during
            ' construction; before load this is always False.
            Dim canReadAmounts = _chartColumnsLive AndAlso VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
            For Each column As DevExpress.XtraTreeList.Columns.TreeListColumn In TreeList1.Columns
                ' The five number, level, type and group columns are always offered.
                ' colTreeMelsavel and colTreeCostName are offered only after load and with the
                ' matching right. colSubLedgerBadge follows ChartHasSubLedgerControls. Every other
                ' column, colTreeName included, is kept out of the chooser and cannot be moved.
                Dim chooserVisible = If(column Is colTreeNum OrElse column Is colTreeNumDoted OrElse column Is colTreeLevel OrElse column Is colTreeType OrElse column Is colTreeGroup _
                    OrElse (column Is colTreeMelsavel AndAlso canReadAmounts) _
                    OrElse (column Is colTreeCostName AndAlso _chartColumnsLive AndAlso CanChangeAccountCostCenter()), _
                    True, _
                    If(column Is colSubLedgerBadge, _
                    ChartHasSubLedgerControls, _
                    False))
                column.OptionsColumn.ShowInCustomizationForm = chooserVisible
                column.OptionsColumn.AllowMove = chooserVisible
                column.OptionsColumn.AllowMoveToCustomizationForm = chooserVisible
                ' colTreeName is forced visible, and its display-text filter matches the
                ' number-and-name text built by FormatChartAccountName rather than the raw name.
                If column Is colTreeName Then
                    If Not column.Visible Then column.Visible = True
                    column.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
                ElseIf Not chooserVisible AndAlso column.Visible AndAlso (_chartColumnsLive OrElse Not (column Is colTreeMelsavel OrElse column Is colTreeCostName)) Then
                    column.Visible = False
                End If
            Next
        Finally
            ' Reset in Finally so an exception part-way through does not leave every later pass
            ' returning early.
            _guardingChartColumns = False
        End Try
    End Sub

    Private Sub ApplyDesignerRuntimeLayout()
        ' Suspends layout while controls are moved between panels; ResumeLayout(False) skips an
        ' immediate layout pass.
        SuspendLayout()

        AccountBalancesPage.Controls.Add(GridControl1)
        GridControl1.Dock = DockStyle.Fill
        GridView1.RowHeight = 30
        GridView1.OptionsView.ShowIndicator = False
        GridView1.OptionsView.ShowGroupPanel = False
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        colCurrName.AppearanceHeader.Options.UseTextOptions = True
        colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrName.AppearanceCell.Options.UseTextOptions = True
        colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrMelsavel.AppearanceHeader.Options.UseTextOptions = True
        colCurrMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrMelsavel.AppearanceCell.Options.UseTextOptions = True
        colCurrMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BarChoseColumns.Caption = "اختيار الأعمدة"

        AccountWorkspace.Controls.Add(TreeList1)
        TreeList1.OptionsBehavior.AllowExpandOnDblClick = False
        TreeList1.Dock = DockStyle.Fill
        TreeList1.KeyFieldName = "TreeID"
        TreeList1.ParentFieldName = "TreeParentID"
        TreeList1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        TreeList1.Appearance.Row.Options.UseFont = True
        TreeList1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        TreeList1.Appearance.HeaderPanel.Options.UseFont = True
        TreeList1.RowHeight = 30
        TreeList1.ColumnPanelRowHeight = 34
        TreeList1.OptionsView.ShowVertLines = False
        TreeList1.OptionsSelection.EnableAppearanceFocusedCell = False
        TreeList1.OptionsView.ShowIndicator = False
        ' Each control is brought to the front of its new parent, so it draws above that parent's
        ' designer-placed siblings.
        GridControl1.BringToFront()
        TreeList1.BringToFront()
        SilaAccountMenuIcons.Apply(BarExpand, "ExpandSvg")
        SilaAccountMenuIcons.Apply(BarClose, "CollapseSvg")
        SilaAccountMenuIcons.Apply(BarChoseColumns, "ChartColumnsSvg")
        ResumeLayout(False)

        ' Replaces the editor's designed buttons with one glyph button that reuses
        ' EditAccountItem's SVG icon at 20 by 20 pixels.
        AccountNumberDisplay.Properties.Buttons.Clear()
        Dim accountActionIcon As New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        accountActionIcon.SvgImage = EditAccountItem.ImageOptions.SvgImage
        accountActionIcon.SvgImageSize = New System.Drawing.Size(20, 20)
        Dim accountRenameButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        accountRenameButton.ImageOptions.Assign(accountActionIcon)
        accountRenameButton.Width = 29
        accountRenameButton.ToolTip = "تغيير رقم الحساب"
        AccountNumberDisplay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {accountRenameButton})
        ' Rebuilds the tab list so only these two pages show, in this order, with the first one
        ' selected.
        XtraTabControl1.TabPages.Clear()
        XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {XtraTabPage1, AccountBalancesPage})
        XtraTabControl1.SelectedTabPage = XtraTabPage1
        ' Items are registered with BarManager1 before the menus below link to them.
        BarManager1.Items.Add(LevelsItem)
        BarManager1.Items.Add(NewRoot)
        BarManager1.Items.Add(NewChild)
        BarManager1.Items.Add(NewPeer)
        BarManager1.Items.Add(EditAccountItem)
        BarManager1.Items.Add(LedgerItem)
        BarManager1.Items.Add(AnalyticsItem)
        BarManager1.Items.Add(ChangeNumberItem)
        BarManager1.Items.Add(RenumberItem)
        BarManager1.Items.Add(ReparentItem)
        BarManager1.Items.Add(MoveActivity)
        BarManager1.Items.Add(DeleteItem)
        BarManager1.Items.Add(ExportItem)
        BarManager1.Items.Add(LegacyItem)
        ' Each level item is registered and then linked into LevelsItem in turn, so the submenu
        ' lists Level0 to Level9 from top to bottom.
        BarManager1.Items.Add(Level0)
        LevelsItem.ItemLinks.Add(Level0)
        BarManager1.Items.Add(Level1)
        LevelsItem.ItemLinks.Add(Level1)
        BarManager1.Items.Add(Level2)
        LevelsItem.ItemLinks.Add(Level2)
        BarManager1.Items.Add(Level3)
        LevelsItem.ItemLinks.Add(Level3)
        BarManager1.Items.Add(Level4)
        LevelsItem.ItemLinks.Add(Level4)
        BarManager1.Items.Add(Level5)
        LevelsItem.ItemLinks.Add(Level5)
        BarManager1.Items.Add(Level6)
        LevelsItem.ItemLinks.Add(Level6)
        BarManager1.Items.Add(Level7)
        LevelsItem.ItemLinks.Add(Level7)
        BarManager1.Items.Add(Level8)
        LevelsItem.ItemLinks.Add(Level8)
        BarManager1.Items.Add(Level9)
        LevelsItem.ItemLinks.Add(Level9)
        NewAccountCommands.ItemLinks.Add(NewRoot)
        NewAccountCommands.ItemLinks.Add(NewChild)
        NewAccountCommands.ItemLinks.Add(NewPeer)
        MoreAccountCommands.ItemLinks.Add(LevelsItem)
        MoreAccountCommands.ItemLinks.Add(BarChoseColumns)
        MoreAccountCommands.ItemLinks.Add(AnalyticsItem)
        ' The True argument starts a new group, which puts a separator before ChangeNumberItem,
        ' MoveActivity and ExportItem.
        MoreAccountCommands.ItemLinks.Add(ChangeNumberItem, True)
        MoreAccountCommands.ItemLinks.Add(RenumberItem)
        MoreAccountCommands.ItemLinks.Add(ReparentItem)
        MoreAccountCommands.ItemLinks.Add(MoveActivity, True)
        MoreAccountCommands.ItemLinks.Add(DeleteItem)
        MoreAccountCommands.ItemLinks.Add(ExportItem, True)
        MoreAccountCommands.ItemLinks.Add(LegacyItem)
        ' The record popup links the same item objects as the other menus, so enabling or
        ' captioning an item affects every menu it appears in.
        AccountRecordCommands.ItemLinks.Add(EditAccountItem)
        AccountRecordCommands.ItemLinks.Add(LedgerItem)
        AccountRecordCommands.ItemLinks.Add(NewChild, True)
        AccountRecordCommands.ItemLinks.Add(NewPeer)
        AccountRecordCommands.ItemLinks.Add(ChangeNumberItem, True)
        AccountRecordCommands.ItemLinks.Add(RenumberItem)
        AccountRecordCommands.ItemLinks.Add(ReparentItem)
        AccountRecordCommands.ItemLinks.Add(MoveActivity, True)
        AccountRecordCommands.ItemLinks.Add(DeleteItem)
        AccountRecordCommands.ItemLinks.Add(BarExpand, True)
        AccountRecordCommands.ItemLinks.Add(BarClose)
        AccountRecordCommands.ItemLinks.Add(BarChoseColumns)
        ' Indexes in LevelItems match level numbers; for example, LevelItems(3) is Level3.
        LevelItems = {Level0, Level1, Level2, Level3, Level4, Level5, Level6, Level7, Level8, Level9}
        TreeList1.Name = "ChartAccountsTree"
        ' Raised last so it sits above its siblings after the controls above were moved.
        AccountsContent.BringToFront()
    End Sub

End Class
