' Builds the permission workbench on the security form's ribbon permissions tab. It is a
' right-to-left three-column table: a list of applications, a searchable grid of the chosen
' application's functions with grant-all and revoke-all buttons, and a detail pane with action
' checkboxes and a document-scope picker. Icons are loaded once from the form's resources into a
' shared SVG collection keyed by resource name, and the buttons and scope picker look them up by
' those keys. The grid stays inside BeginInit/EndInit with layout suspended while its columns,
' editors and the nested sheet workbench are set up. No event handlers are attached here, and the
' workbench starts hidden, so other form code must show, fill and enable it.
Partial Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Tells the debugger to step over this method, so stepping into form construction skips the
    ''' long run of property assignments.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializePermissionWorkbench()
        ' The container is created here if missing because both SVG image collections below are
        ' constructed with it as their owner; without it they would be handed Nothing.
        If components Is Nothing Then components = New System.ComponentModel.Container
        ' Resolves resources against FrmSecurity, so every key passed to LoadSecuritySvg is looked
        ' up in this form's resource set.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmSecurity))
        Me.PermissionWorkbench = New System.Windows.Forms.TableLayoutPanel()
        Me.PermissionDepartments = New DevExpress.XtraEditors.ListBoxControl()
        Me.PermissionSearch = New DevExpress.XtraEditors.ButtonEdit()
        Me.PermissionFunctions = New DevExpress.XtraGrid.GridControl()
        Me.PermissionFunctionsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PermissionActions = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.PermissionScope = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.PermissionScopeLabel = New DevExpress.XtraEditors.LabelControl() With {.Name = "PermissionScopeLabel"}
        Me.PermissionDetailTitle = New DevExpress.XtraEditors.LabelControl() With {.Name = "PermissionDetailTitle"}
        Me.PermissionGrantFunction = New DevExpress.XtraEditors.SimpleButton()
        Me.PermissionRevokeFunction = New DevExpress.XtraEditors.SimpleButton()
        Me.PermissionFunctionTitle = New DevExpress.XtraEditors.LabelControl() With {.Name = "PermissionFunctionTitle"}
        Me.PermissionEmpty = New DevExpress.XtraEditors.LabelControl() With {.Name = "PermissionEmpty"}
        Me.PermissionAllActions = New DevExpress.XtraEditors.CheckEdit()
        Me.PermissionDepartmentsTitle = New DevExpress.XtraEditors.LabelControl()
        Me.PermissionWorkbenchImages = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.PermissionBooksEditor = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.PermissionNoBooksEditor = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.LegacyFunctionBooks = New DevExpress.XtraEditors.SimpleButton()
        ' These four layout tables and the column objects are locals, so after this method they
        ' are reachable only through their parent's Controls or the view's Columns, not through
        ' fields.
        Dim tablePermissionsList As New System.Windows.Forms.TableLayoutPanel()
        Dim tablePermissionsFunctions As New System.Windows.Forms.TableLayoutPanel()
        Dim tableFunctionButtons As New System.Windows.Forms.TableLayoutPanel()
        Dim tablePermissionDetail As New System.Windows.Forms.TableLayoutPanel()
        Dim colFunctionGranted As New DevExpress.XtraGrid.Columns.GridColumn()
        Dim colFunctionCaption As New DevExpress.XtraGrid.Columns.GridColumn()
        Dim colFunctionArea As New DevExpress.XtraGrid.Columns.GridColumn()
        Dim colFunctionState As New DevExpress.XtraGrid.Columns.GridColumn()
        ' CenterColumn is applied to each column as it is created, including the pin and books
        ' columns added later, so a new column should get the same call.
        SilaGridAlignment.CenterColumn(colFunctionGranted)
        SilaGridAlignment.CenterColumn(colFunctionCaption)
        SilaGridAlignment.CenterColumn(colFunctionArea)
        SilaGridAlignment.CenterColumn(colFunctionState)
        ' Layout is suspended and the grid and view enter initialization together, so the many
        ' property changes below do not trigger a re-layout each; the matching EndInit and
        ' ResumeLayout calls close the method in reverse order.
        Me.PermissionWorkbench.SuspendLayout()
        CType(Me.PermissionFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PermissionFunctionsView, System.ComponentModel.ISupportInitialize).BeginInit()
        ' A 20x20 image size matches the SvgImageSize set on the grant and revoke buttons, which
        ' draw from this collection.
        Me.PermissionWorkbenchImages.ImageSize = New System.Drawing.Size(20, 20)

        ' Each key is stored under its own resource name, so the lookups further down
        ' ("PermGrantAllSvg", "PermRevokeAllSvg" and the three scope keys) only work if those
        ' names stay in this list; "TabBooksSvg" is not here and is loaded separately where used.
        For Each svgKey In {
                "PermAccessSvg", "PermCreateSvg", "PermEditSvg", "PermDeleteSvg",
                "PermPrintSvg", "PermApproveSvg", "PermCancelSvg", "PermLockSvg",
                "PermOtherSvg", "PermGrantAllSvg", "PermRevokeAllSvg",
                "PermScopeOwnSvg", "PermScopeAssignedSvg", "PermScopeAllSvg",
                "GroupCopySvg", "GroupPasteSvg", "SheetSearchSvg", "AppFallbackSvg"
            }
            PermissionWorkbenchImages.Add(svgKey, LoadSecuritySvg(resources, svgKey))
        Next

        ' 
        ' PermissionWorkbench
        ' 
        Me.PermissionWorkbench.Name = "PermissionWorkbench"
        ' Fill docking plus the later BringToFront lets the workbench take whatever space the
        ' bottom-docked legacy button leaves on the tab page.
        Me.PermissionWorkbench.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionWorkbench.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PermissionWorkbench.Padding = New System.Windows.Forms.Padding(4)
        ' Column widths are 230 and 290 pixels fixed, with the middle function column taking all
        ' remaining width, so at a 1000-pixel tab width the grid gets about 1000 - 8 padding - 520
        ' = 472 pixels.
        Me.PermissionWorkbench.ColumnCount = 3
        Me.PermissionWorkbench.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 230F)) ' قائمة التطبيقات (RTL: أقصى اليمين)
        Me.PermissionWorkbench.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F)) ' وظائف التطبيق
        Me.PermissionWorkbench.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 290F)) ' تفاصيل (أقصى اليسار)
        Me.PermissionWorkbench.RowCount = 1
        Me.PermissionWorkbench.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.PermissionWorkbench.Controls.Add(tablePermissionsList, 0, 0)
        Me.PermissionWorkbench.Controls.Add(tablePermissionsFunctions, 1, 0)
        Me.PermissionWorkbench.Controls.Add(tablePermissionDetail, 2, 0)
        ' 
        ' قائمة التطبيقات
        ' 
        tablePermissionsList.Dock = System.Windows.Forms.DockStyle.Fill
        tablePermissionsList.ColumnCount = 1
        tablePermissionsList.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tablePermissionsList.RowCount = 2
        ' A fixed 38-pixel title row sits above the list, which fills the rest of the height.
        tablePermissionsList.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38F))
        tablePermissionsList.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tablePermissionsList.Controls.Add(Me.PermissionDepartmentsTitle, 0, 0)
        tablePermissionsList.Controls.Add(Me.PermissionDepartments, 0, 1)
        Me.PermissionDepartmentsTitle.Name = "PermissionDepartmentsTitle"
        Me.PermissionDepartmentsTitle.Text = "التطبيقات"
        Me.PermissionDepartmentsTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PermissionDepartmentsTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionDepartmentsTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.PermissionDepartments.Name = "PermissionDepartments"
        Me.PermissionDepartments.Tag = "SKIP"
        Me.PermissionDepartments.Dock = System.Windows.Forms.DockStyle.Fill
        ' A 36-pixel item height gives the application list the same row rhythm as the 38-pixel
        ' title above it and the function grid rows.
        Me.PermissionDepartments.ItemHeight = 36
        Me.PermissionDepartments.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.PermissionDepartments.HighlightedItemStyle = DevExpress.XtraEditors.HighlightStyle.Skinned
        Me.PermissionDepartments.HorizontalScrollbar = False
        ' 
        ' وظائف التطبيق
        ' 
        tablePermissionsFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        tablePermissionsFunctions.ColumnCount = 1
        tablePermissionsFunctions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        ' Three rows, top to bottom: 38 pixels for the search box, 44 for the title-and-buttons
        ' strip, and the remaining height for the grid.
        tablePermissionsFunctions.RowCount = 3
        tablePermissionsFunctions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38F))
        tablePermissionsFunctions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44F))
        tablePermissionsFunctions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tablePermissionsFunctions.Controls.Add(Me.PermissionSearch, 0, 0)
        tablePermissionsFunctions.Controls.Add(tableFunctionButtons, 0, 1)
        tablePermissionsFunctions.Controls.Add(Me.PermissionFunctions, 0, 2)
        Me.PermissionSearch.Name = "PermissionSearch"
        Me.PermissionSearch.Dock = System.Windows.Forms.DockStyle.Fill
        ' With AutoHeight off the editor takes the full 38-pixel row height from Fill docking
        ' rather than its font-based height.
        Me.PermissionSearch.Properties.AutoHeight = False
        Me.PermissionSearch.Properties.NullValuePrompt = "ابحث في جميع الصلاحيات..."
        ' The default buttons are cleared before one Right-kind button is added, so the search box
        ' shows exactly one button instead of a default one plus the added one.
        Me.PermissionSearch.Properties.Buttons.Clear()
        Me.PermissionSearch.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right))
        Me.PermissionSearch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        ' 
        ' أزرار منح / إلغاء لكل التطبيق
        ' 
        tableFunctionButtons.Dock = System.Windows.Forms.DockStyle.Fill
        tableFunctionButtons.Margin = New System.Windows.Forms.Padding(0)
        ' The title column absorbs the leftover width, and each of the two action buttons keeps a
        ' fixed 138 pixels, so the buttons never shrink when the grid column narrows.
        tableFunctionButtons.ColumnCount = 3
        tableFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tableFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 138F))
        tableFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 138F))
        tableFunctionButtons.RowCount = 1
        tableFunctionButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tableFunctionButtons.Controls.Add(Me.PermissionFunctionTitle, 0, 0)
        tableFunctionButtons.Controls.Add(Me.PermissionGrantFunction, 1, 0)
        tableFunctionButtons.Controls.Add(Me.PermissionRevokeFunction, 2, 0)
        Me.PermissionFunctionTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionFunctionTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PermissionFunctionTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.PermissionFunctionTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PermissionFunctionTitle.Text = "الوظائف"
        Me.PermissionGrantFunction.Name = "PermissionGrantFunction"
        Me.PermissionGrantFunction.Text = "منح كل التطبيق"
        Me.PermissionGrantFunction.ToolTip = "منح كل وظائف التطبيق المختار وإجراءاتها ودخوله، واختيار «كل المستندات» للوظائف التي تدعم النطاق"
        Me.PermissionGrantFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionGrantFunction.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PermissionGrantFunction.ImageOptions.SvgImage = Me.PermissionWorkbenchImages("PermGrantAllSvg")
        Me.PermissionGrantFunction.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.PermissionRevokeFunction.Name = "PermissionRevokeFunction"
        Me.PermissionRevokeFunction.Text = "إلغاء كل التطبيق"
        Me.PermissionRevokeFunction.ToolTip = "إلغاء صلاحيات التطبيق المختار مع الحفاظ على متطلبات التطبيقات المشتركة الأخرى"
        Me.PermissionRevokeFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionRevokeFunction.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PermissionRevokeFunction.ImageOptions.SvgImage = Me.PermissionWorkbenchImages("PermRevokeAllSvg")
        Me.PermissionRevokeFunction.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.PermissionFunctions.Name = "PermissionFunctions"
        Me.PermissionFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        ' The grid and view are linked both ways, as MainView, as a ViewCollection entry and
        ' through the view's GridControl property, so the grid renders this view as its only view.
        Me.PermissionFunctions.MainView = Me.PermissionFunctionsView
        Me.PermissionFunctions.ViewCollection.Add(Me.PermissionFunctionsView)
        Me.PermissionFunctionsView.GridControl = Me.PermissionFunctions
        Me.PermissionFunctionsView.Name = "PermissionFunctionsView"
        ' Editing is allowed at view level, but the granted, caption, area and state columns all
        ' turn AllowEdit off below, so only the pin checkbox and the books button editor accept
        ' input.
        Me.PermissionFunctionsView.OptionsBehavior.Editable = True
        ' Master-detail is switched off and its buttons and tabs hidden, so rows never expand into
        ' child views even if the bound data has nested lists.
        Me.PermissionFunctionsView.OptionsDetail.EnableMasterViewMode = False
        Me.PermissionFunctionsView.OptionsDetail.ShowDetailTabs = False
        Me.PermissionFunctionsView.OptionsView.ShowDetailButtons = False
        Me.PermissionFunctionsView.OptionsView.ShowGroupPanel = False
        Me.PermissionFunctionsView.OptionsView.ShowIndicator = False
        Me.PermissionFunctionsView.OptionsView.ColumnAutoWidth = True
        Me.PermissionFunctionsView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.PermissionFunctionsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
        Me.PermissionFunctionsView.OptionsView.EnableAppearanceEvenRow = True
        Me.PermissionFunctionsView.OptionsSelection.EnableAppearanceFocusedCell = False
        ' Grouping, column moving, filtering and sorting are all disabled, so rows stay in the
        ' order the data source supplies and columns stay in the order fixed below.
        Me.PermissionFunctionsView.OptionsCustomization.AllowGroup = False
        Me.PermissionFunctionsView.OptionsCustomization.AllowColumnMoving = False
        Me.PermissionFunctionsView.OptionsCustomization.AllowFilter = False
        Me.PermissionFunctionsView.OptionsCustomization.AllowSort = False
        ' RowAutoHeight with the word-wrapping memo editor on the caption column lets a long
        ' function caption grow its row beyond the 38-pixel RowHeight instead of being cut off.
        Me.PermissionFunctionsView.RowHeight = 38
        Me.PermissionFunctionsView.OptionsView.RowAutoHeight = True

        ' The memo editor is registered in the grid's repository before it is assigned to the
        ' caption column; it is what makes caption text wrap.
        Dim wordWrapMemoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.PermissionFunctions.RepositoryItems.Add(wordWrapMemoEdit)
        Me.PermissionFunctionsView.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.PermissionFunctionsView.Appearance.Row.Options.UseFont = True
        Me.PermissionFunctionsView.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.PermissionFunctionsView.Appearance.HeaderPanel.Options.UseFont = True
        ' Row and header text is centered, and the UseTextOptions flags must be set for these
        ' alignments to take effect over the skin defaults.
        Me.PermissionFunctionsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PermissionFunctionsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PermissionFunctionsView.Appearance.Row.Options.UseTextOptions = True
        Me.PermissionFunctionsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PermissionFunctionsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PermissionFunctionsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        ' The memo editor's own Near alignment overrides the centered row alignment for the
        ' caption column only, so wrapped captions read from the line start.
        wordWrapMemoEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        wordWrapMemoEdit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        wordWrapMemoEdit.Appearance.Options.UseTextOptions = True

        ' AllowGrayed with ValueGrayed = Nothing makes a Nothing in the Granted field draw as the
        ' indeterminate check, True as checked and False as unchecked, so a function with only
        ' some actions granted can show a third state.
        Dim groupCheckEdit As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        groupCheckEdit.AllowGrayed = True
        groupCheckEdit.ValueGrayed = Nothing
        Me.PermissionFunctions.RepositoryItems.Add(groupCheckEdit)

        colFunctionGranted.Name = "colFunctionGranted"
        colFunctionGranted.Caption = "منح"
        colFunctionGranted.ToolTip = "اختر الوظيفة لمنح كل إجراءاتها، أو ألغِ الاختيار لسحبها. للتخصيص استعمل الإجراءات على اليسار."
        colFunctionGranted.FieldName = "Granted"
        colFunctionGranted.ColumnEdit = groupCheckEdit
        colFunctionGranted.Visible = True
        colFunctionGranted.VisibleIndex = 0
        ' The 48-pixel width is pinned with FixedWidth, so ColumnAutoWidth hands any extra grid
        ' width to the caption column instead of stretching the checkbox.
        colFunctionGranted.Width = 48
        colFunctionGranted.OptionsColumn.FixedWidth = True
        ' The Granted cell is not editable through the grid editor, so any change to it has to
        ' come from other form code acting on the row.
        colFunctionGranted.OptionsColumn.AllowEdit = False
        colFunctionCaption.Caption = "الوظيفة"
        colFunctionCaption.FieldName = "Caption"
        colFunctionCaption.Visible = True
        colFunctionCaption.VisibleIndex = 1
        colFunctionCaption.Width = 260
        colFunctionCaption.ColumnEdit = wordWrapMemoEdit
        colFunctionArea.Caption = "التصنيف"
        colFunctionArea.FieldName = "Area"
        ' The Area column is added to the view but hidden with no VisibleIndex, so its bound value
        ' stays available to code while taking no screen space.
        colFunctionArea.Visible = False
        colFunctionState.Caption = "الإجراءات"
        colFunctionState.FieldName = "State"
        colFunctionState.Visible = True
        colFunctionState.VisibleIndex = 2
        colFunctionState.Width = 72
        colFunctionState.OptionsColumn.FixedWidth = True
        ' AddRange sets the initial visible order from each column's VisibleIndex: Granted 0,
        ' Caption 1, State 2; Area stays hidden.
        Me.PermissionFunctionsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colFunctionGranted, colFunctionCaption, colFunctionArea, colFunctionState})
        colFunctionCaption.OptionsColumn.AllowEdit = False
        colFunctionArea.OptionsColumn.AllowEdit = False
        colFunctionState.OptionsColumn.AllowEdit = False
        Dim checkEditPinHome As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.PermissionFunctions.RepositoryItems.Add(checkEditPinHome)
        ' The pin column has no AllowEdit override, so with the view editable its checkbox is the
        ' one directly toggleable cell bound to the Pinned field.
        Dim colFunctionHomePin As New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colGroupHomePin", .Caption = "تثبيت بالرئيسية", .FieldName = "Pinned", .Visible = True, .VisibleIndex = 3, .Width = 105, .ColumnEdit = checkEditPinHome}
        colFunctionHomePin.OptionsColumn.FixedWidth = True
        Me.PermissionFunctionsView.Columns.Add(colFunctionHomePin)
        SilaGridAlignment.CenterColumn(colFunctionHomePin)

        ' HideTextEditor leaves only the glyph button visible in the cell, so the BookSummary text
        ' is not typed into.
        Me.PermissionBooksEditor.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ' Buttons(0) is the button a RepositoryItemButtonEdit creates by default; it is turned
        ' into a glyph button showing the books icon at 16x16.
        Me.PermissionBooksEditor.Buttons(0).Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
        Me.PermissionBooksEditor.Buttons(0).ImageOptions.SvgImage = LoadSecuritySvg(resources, "TabBooksSvg")
        Me.PermissionBooksEditor.Buttons(0).ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        ' The read-only text editor is registered in the repository alongside the books editor but
        ' is not set as any column's ColumnEdit here.
        Me.PermissionNoBooksEditor.ReadOnly = True
        Me.PermissionFunctions.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.PermissionBooksEditor, Me.PermissionNoBooksEditor})
        ' The books column asks for VisibleIndex 3, the slot the pin column already holds, so the
        ' final order is settled only when the pin column is moved to 4 below.
        Dim colFunctionBooks As New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colFunctionBooks", .Caption = "الدفاتر", .FieldName = "BookSummary", .Visible = True, .VisibleIndex = 3, .Width = 160, .ColumnEdit = PermissionBooksEditor}
        colFunctionBooks.OptionsColumn.FixedWidth = True
        ' ShowAlways draws the books button in every row, not only in the focused cell, so each
        ' function's books are reachable with one click.
        colFunctionBooks.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.PermissionFunctionsView.Columns.Add(colFunctionBooks)
        SilaGridAlignment.CenterColumn(colFunctionBooks)
        ' Setting the pin column to 4 fixes the final order as Granted 0, Caption 1, State 2,
        ' Books 3, Pin 4, whatever shuffle the two earlier adds caused.
        colFunctionHomePin.VisibleIndex = 4
        ' 
        ' تفاصيل مختصرة
        ' 
        tablePermissionDetail.Dock = System.Windows.Forms.DockStyle.Fill
        tablePermissionDetail.ColumnCount = 1
        tablePermissionDetail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        ' Six rows fill the 290-pixel detail pane: 64 for the title, 28 for the empty-state label,
        ' 32 for the all-actions check, the rest for the action list, then 28 for the scope label
        ' and 36 for the scope picker.
        tablePermissionDetail.RowCount = 6
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64F))
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28F))
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F))
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28F))
        tablePermissionDetail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F))
        tablePermissionDetail.Controls.Add(Me.PermissionDetailTitle, 0, 0)
        tablePermissionDetail.Controls.Add(Me.PermissionEmpty, 0, 1)
        tablePermissionDetail.Controls.Add(Me.PermissionAllActions, 0, 2)
        tablePermissionDetail.Controls.Add(Me.PermissionActions, 0, 3)
        tablePermissionDetail.Controls.Add(Me.PermissionScopeLabel, 0, 4)
        tablePermissionDetail.Controls.Add(Me.PermissionScope, 0, 5)
        Me.PermissionDetailTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionDetailTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PermissionDetailTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        ' NoWrap keeps the detail title on one line inside the fixed 290-pixel column instead of
        ' spilling into the 64-pixel row.
        Me.PermissionDetailTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.PermissionDetailTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PermissionDetailTitle.Text = "الصلاحيات"
        Me.PermissionEmpty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        ' The empty-state label uses the skin's disabled text colour and starts with no text, so
        ' the row shows nothing until code fills it in.
        Me.PermissionEmpty.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText
        Me.PermissionEmpty.Text = ""
        Me.PermissionAllActions.Name = "PermissionAllActions"
        Me.PermissionAllActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionAllActions.Properties.Caption = "كل إجراءات الوظيفة"
        ' The all-actions check has only checked and unchecked states; unlike the Granted column
        ' it cannot show indeterminate.
        Me.PermissionAllActions.Properties.AllowGrayed = False
        Me.PermissionAllActions.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.PermissionAllActions.ToolTip = "تحديد أو إلغاء جميع صلاحيات الوظيفة المعروضة فقط"
        Me.PermissionActions.Name = "PermissionActions"
        Me.PermissionActions.Dock = System.Windows.Forms.DockStyle.Fill
        ' CheckOnClick toggles an action with a single click rather than needing one click to
        ' select and a second to check.
        Me.PermissionActions.CheckOnClick = True
        Me.PermissionActions.ItemHeight = 32
        Me.PermissionActions.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.PermissionActions.HorizontalScrollbar = False
        Me.PermissionScopeLabel.Text = "نطاق المستندات"
        Me.PermissionScopeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionScopeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        ' The scope label and the scope picker start disabled together, so scope can only be
        ' chosen once other code enables them.
        Me.PermissionScopeLabel.Enabled = False
        Me.PermissionScope.Name = "PermissionScope"
        Me.PermissionScope.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionScope.Properties.AutoHeight = False
        Me.PermissionScope.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ' A second, 16x16 image collection reuses the three scope SVGs from the workbench
        ' collection under short keys; it is also owned by the form's container.
        Dim smallImages As New DevExpress.Utils.SvgImageCollection(Me.components)
        smallImages.ImageSize = New System.Drawing.Size(16, 16)
        smallImages.Add("own", Me.PermissionWorkbenchImages("PermScopeOwnSvg"))
        smallImages.Add("assigned", Me.PermissionWorkbenchImages("PermScopeAssignedSvg"))
        smallImages.Add("all", Me.PermissionWorkbenchImages("PermScopeAllSvg"))
        Me.PermissionScope.Properties.SmallImages = smallImages
        ' Each item is built from description, value and image index: choosing "all documents"
        ' sets EditValue to 3 and draws image index 2, the "all" icon, so values 1 to 3 and icons
        ' 0 to 2 must stay in step with the adds above.
        Me.PermissionScope.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {
            New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مستنداتي", 1, 0),
            New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نطاقات عملي المخصصة", 2, 1),
            New DevExpress.XtraEditors.Controls.ImageComboBoxItem("كل المستندات", 3, 2)
        })
        Me.PermissionScope.Enabled = False
        ' The workbench is added hidden, so the permissions tab shows nothing from it until other
        ' code makes it visible.
        Me.PermissionWorkbench.Visible = False
        Me.XtraTabPageRibbonPermissions.Controls.Add(Me.PermissionWorkbench)
        Me.LegacyFunctionBooks.Name = "LegacyFunctionBooks"
        Me.LegacyFunctionBooks.Text = "دفاتر الوظيفة"
        Me.LegacyFunctionBooks.AccessibleName = "دفاتر الوظيفة"
        ' The legacy books button's tooltip says nothing is saved before the store action and it
        ' grants no action permissions, so its handler must only stage book choices.
        Me.LegacyFunctionBooks.ToolTip = "دفاتر الوظيفة المركّزة في الشجرة (المختار / المتاح). لا يُحفظ شيء قبل «تخزين»، ولا يمنح صلاحيات الإجراءات."
        ' Bottom docking with a 41-pixel height reserves a strip under the workbench only when the
        ' button is made visible; it starts hidden.
        Me.LegacyFunctionBooks.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LegacyFunctionBooks.Height = 41
        Me.LegacyFunctionBooks.TabStop = True
        Me.LegacyFunctionBooks.Visible = False
        Me.LegacyFunctionBooks.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.LegacyFunctionBooks.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.LegacyFunctionBooks.ImageOptions.SvgImage = LoadSecuritySvg(resources, "TabBooksSvg")
        Me.LegacyFunctionBooks.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.XtraTabPageRibbonPermissions.Controls.Add(Me.LegacyFunctionBooks)
        ' WinForms docks controls from the back of the z-order forward, so bringing the Fill
        ' workbench to the front makes it dock last and take only the space left above the
        ' Bottom-docked button.
        Me.PermissionWorkbench.BringToFront()
        ' The sheet workbench is built while the function grid is still inside BeginInit and
        ' layout is still suspended, so its setup is laid out together with this one.
        Me.InitializeSheetWorkbench()
        ' EndInit runs on the view before the grid, the reverse of the BeginInit order, and
        ' ResumeLayout(False) then re-enables layout without forcing an immediate pass.
        CType(Me.PermissionFunctionsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PermissionFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionWorkbench.ResumeLayout(False)

    End Sub

End Class
