' Turns the sheets tab into a three-row layout: a status line, a strip of command buttons, and a
' grid grouped by document type. The grid gains an assignment checkbox column and a branch column,
' and groups are ordered by a hidden rank field. InitializeSheetWorkbench relies on the
' designer-created tab, buttons, group control, grid view and sheet columns already existing,
' because it moves and reconfigures them. Small data-holder types for the permission screens live
' alongside a helper that builds SVG icons from resource strings. A tree data-source handler adds
' the fiscal-year permission row once, using the shared PermissionTreeData table and the
' PermissionFieldNames set.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports System.ComponentModel
Imports System.Text

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Because ToString returns Caption, list controls and string conversions show the caption
    ''' rather than the type name.
    ''' </summary>
    Private NotInheritable Class PermissionDepartmentEntry
        Public Property Key As String
        Public Property Caption As String
        Public Property ApplicationRowID As Integer
        ''' <summary>
        ''' The initializer gives each new instance an empty list, so callers can add IDs without a
        ''' Nothing check; PermissionIDs below has no initializer and stays Nothing until assigned.
        ''' </summary>
        Public Property RequirementIDs As New List(Of Integer)
        Public Property Icon As Image

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Private NotInheritable Class PermissionFunctionEntry
        Public Property RowID As Integer
        Public Property ModuleKey As String
        Public Property Caption As String
        Public Property Area As String
        Public Property SearchText As String
        Public Property State As String
        Public Property PermissionIDs As List(Of Integer)
        Public Property IsApplication As Boolean
        Public Property PinRoute As SilaWorkspaceRouteDescriptor
        Public Property Pinned As Boolean
        Public Property Granted As Object
        Public Property BookResource As String
        Public Property BookSummary As String
    End Class

    Partial Private NotInheritable Class SecurityGroupClipboard
    End Class


    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this setup code instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeSheetWorkbench()
        SheetCommands = New Windows.Forms.FlowLayoutPanel
        BtnCopyGroupSheets = New DevExpress.XtraEditors.SimpleButton
        BtnGrantBranchSheets = New DevExpress.XtraEditors.SimpleButton
        SheetStatus = New DevExpress.XtraEditors.LabelControl
        colSheetAssigned = New DevExpress.XtraGrid.Columns.GridColumn
        SilaGridAlignment.CenterColumn(colSheetAssigned)
        colSheetBranch = New DevExpress.XtraGrid.Columns.GridColumn
        SilaGridAlignment.CenterColumn(colSheetBranch)
        SheetAssignedEditor = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        Dim layout As New Windows.Forms.TableLayoutPanel

        ' The three controls are detached from the tab page so that the layout panel is its only
        ' child; they are then re-hosted in the layout's rows and the command strip.
        XtraTabPageSheet.Controls.Remove(BtnAddSheet)
        XtraTabPageSheet.Controls.Remove(BtnRemoveSheet)
        XtraTabPageSheet.Controls.Remove(GroupControl1)

        layout.Dock = Windows.Forms.DockStyle.Fill
        ' Right-to-left mirrors the layout for the Arabic captions.
        layout.RightToLeft = Windows.Forms.RightToLeft.Yes
        layout.Padding = New Windows.Forms.Padding(4)
        layout.ColumnCount = 1
        layout.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100.0!))
        layout.RowCount = 3
        ' Row heights: 36 px for the status line, and 49 px for the commands, which is the 41 px
        ' button height from ConfigureSheetCommand plus 4 px top and 4 px bottom padding; the grid
        ' takes the rest.
        layout.RowStyles.Add(New Windows.Forms.RowStyle(Windows.Forms.SizeType.Absolute, 36.0!))
        layout.RowStyles.Add(New Windows.Forms.RowStyle(Windows.Forms.SizeType.Absolute, 49.0!))
        layout.RowStyles.Add(New Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 100.0!))
        layout.Controls.Add(SheetStatus, 0, 0)
        layout.Controls.Add(SheetCommands, 0, 1)
        layout.Controls.Add(GroupControl1, 0, 2)
        XtraTabPageSheet.Controls.Add(layout)

        SheetStatus.Name = "SheetStatus"
        SheetStatus.Dock = Windows.Forms.DockStyle.Fill
        SheetStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        SheetStatus.Appearance.Font = New Drawing.Font("Segoe UI", 9.5!)
        SheetStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SheetStatus.Appearance.Options.UseTextOptions = True
        SheetStatus.Text = "اختر الدفاتر التي تعمل بها المجموعة. صفِّ بالبحث أو بالنوع ثم أضف أو أزل الظاهر دفعة واحدة."

        SheetCommands.Name = "SheetCommands"
        SheetCommands.Dock = Windows.Forms.DockStyle.Fill
        SheetCommands.Padding = New Windows.Forms.Padding(0, 4, 0, 4)
        ' The strip flows right to left, so the first button added (BtnAddSheet) sits at the right
        ' edge. The panel's own RightToLeft is No so the direction is not mirrored a second time.
        SheetCommands.FlowDirection = Windows.Forms.FlowDirection.RightToLeft
        SheetCommands.RightToLeft = Windows.Forms.RightToLeft.No
        ' With wrapping off, all buttons stay on one row; four visible buttons need 4 × (144 + 4)
        ' = 592 px.
        SheetCommands.WrapContents = False
        ConfigureSheetCommand(BtnAddSheet, _
                              "إضافة الظاهر", _
                              "إضافة كل الدفاتر الظاهرة في الجدول (بعد البحث والتصفية) إلى المجموعة", _
                              "PermGrantAllSvg", _
                              144)
        ConfigureSheetCommand(BtnRemoveSheet, _
                              "إزالة الظاهر", _
                              "إزالة كل الدفاتر الظاهرة في الجدول (بعد البحث والتصفية) من المجموعة", _
                              "PermRevokeAllSvg", _
                              144)
        ConfigureSheetCommand(BtnCopyGroupSheets, _
                              "نسخ دفاتر مجموعة", _
                              "اجعل دفاتر هذه المجموعة مثل دفاتر مجموعة أخرى تختارها", _
                              "GroupCopySvg", _
                              144)
        ' ConfigureSheetCommand never assigns Name, so the two buttons created in this method are
        ' named here.
        BtnCopyGroupSheets.Name = "BtnCopyGroupSheets"
        ConfigureSheetCommand(BtnGrantBranchSheets, _
                              "منح دفاتر الفروع", _
                              "أضف دفاتر الفروع لكل نوع مستند للمجموعة دفتره المشترك؛ لا يُحفظ شيء قبل «تخزين»", _
                              "PermGrantAllSvg", _
                              144)
        BtnGrantBranchSheets.Name = "BtnGrantBranchSheets"
        ' The branch-grant button starts hidden; a hidden control takes no space in the flow
        ' panel, so the other three buttons close up.
        BtnGrantBranchSheets.Visible = False
        SheetCommands.Controls.AddRange(New Windows.Forms.Control() {BtnAddSheet, BtnRemoveSheet, BtnCopyGroupSheets, BtnGrantBranchSheets})

        ' Dock Fill takes precedence over Anchor, so the group control fills the third layout row.
        GroupControl1.Anchor = Windows.Forms.AnchorStyles.None
        GroupControl1.Dock = Windows.Forms.DockStyle.Fill
        GroupControl1.ShowCaption = False

        GridView1.OptionsView.ShowGroupPanel = False
        ' The auto-filter row and the always-visible find panel drive the "visible rows" that the
        ' add and remove buttons act on, as the status text explains.
        GridView1.OptionsView.ShowAutoFilterRow = True
        GridView1.OptionsBehavior.AutoExpandAllGroups = True
        ' The view must be editable for the Assigned checkbox to toggle; every other column is
        ' locked individually with AllowEdit False.
        GridView1.OptionsBehavior.Editable = True
        GridView1.OptionsFind.AlwaysVisible = True
        GridView1.OptionsFind.ShowFindButton = False
        GridView1.OptionsFind.FindNullPrompt = "ابحث باسم الدفتر أو نوعه أو فرعه..."
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.RowHeight = 30

        ' In the group format, {1} is the group value's display text and {2} the group summary, so
        ' the column caption is left out.
        GridView1.GroupFormat = "{1} {2}"
        ' Counting SheetID per group means a document type with 12 sheets shows its name followed
        ' by "(12 دفتر)".
        GridView1.GroupSummary.Add( _
            New DevExpress.XtraGrid.GridGroupSummaryItem( _
                DevExpress.Data.SummaryItemType.Count, _
                "SheetID", _
                Nothing, _
                "({0} دفتر)"))

        SheetAssignedEditor.Name = "SheetAssignedEditor"
        ' The check editor is registered in the grid control's repository before colSheetAssigned
        ' uses it as its ColumnEdit.
        GridControl1.RepositoryItems.Add(SheetAssignedEditor)

        colSheetAssigned.Name = "colSheetAssigned"
        colSheetAssigned.Caption = "مخصص"
        colSheetAssigned.FieldName = "Assigned"
        colSheetAssigned.ColumnEdit = SheetAssignedEditor
        colSheetAssigned.Width = 70
        colSheetAssigned.OptionsColumn.FixedWidth = True
        colSheetAssigned.OptionsFilter.AllowFilter = True

        colSheetBranch.Name = "colSheetBranch"
        colSheetBranch.Caption = "الفرع"
        colSheetBranch.FieldName = "BranchName"
        colSheetBranch.Width = 160
        colSheetBranch.OptionsColumn.AllowEdit = False
        colSheetBranch.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colSheetBranch.AppearanceCell.Options.UseTextOptions = True

        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colSheetAssigned, colSheetBranch})

        ' Final visible order: Assigned at 0, sheet name at 1, branch at 2, sheet ID at 3.
        colSheetAssigned.Visible = True
        colSheetAssigned.VisibleIndex = 0

        colSheetName.VisibleIndex = 1

        colSheetBranch.Visible = True
        colSheetBranch.VisibleIndex = 2

        colSheetID.Visible = True
        colSheetID.VisibleIndex = 3
        colSheetID.Width = 90
        colSheetID.OptionsColumn.FixedWidth = True
        colSheetID.OptionsColumn.AllowEdit = False
        colSheetName.OptionsColumn.AllowEdit = False
        colDocumentTypeName.OptionsColumn.AllowEdit = False
        ' Rows are grouped by document type name, but FieldNameSortGroup orders the groups by
        ' DocumentTypeRank rather than alphabetically by name.
        colDocumentTypeName.GroupIndex = 0
        colDocumentTypeName.FieldNameSortGroup = "DocumentTypeRank"
        ' The hidden rank column puts the DocumentTypeRank field into the view's columns without
        ' displaying it.
        colDocumentTypeRank = New DevExpress.XtraGrid.Columns.GridColumn
        colDocumentTypeRank.Name = "colDocumentTypeRank"
        colDocumentTypeRank.FieldName = "DocumentTypeRank"
        colDocumentTypeRank.Visible = False
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colDocumentTypeRank})

        XtraTabPageSheet.Text = "الدفاتر"
    End Sub


    ''' <summary>
    ''' Gives every command button the same font, light paint style and 41 px height, which fits the
    ''' 49 px command row, with a 20 × 20 SVG icon at the top right looked up by key in
    ''' PermissionWorkbenchImages.
    ''' </summary>
    Private Sub ConfigureSheetCommand(
        ByVal button As DevExpress.XtraEditors.SimpleButton, _
        ByVal caption As String, _
        ByVal hint As String, _
        ByVal iconKey As String, _
        ByVal width As Integer)
        button.Anchor = Windows.Forms.AnchorStyles.None
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Drawing.Size(width, 41)
        button.Margin = New Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        button.Appearance.Font = New Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = PermissionWorkbenchImages(iconKey)
        button.ImageOptions.SvgImageSize = New Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        ' With TabStop off, keyboard tabbing skips the command buttons.
        button.TabStop = False
    End Sub


    ''' <summary>
    ''' Reads an SVG document stored as a string resource and parses it into an SvgImage. A missing
    ''' resource (GetString yields Nothing) or a blank one returns Nothing instead of raising an
    ''' error.
    ''' </summary>
    Private Shared Function LoadSecuritySvg( _
        ByVal resources As System.ComponentModel.ComponentResourceManager, _
        ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Dim content As String = resources.GetString(key)
        If String.IsNullOrWhiteSpace(content) Then
            Return Nothing
        End If
        ' The text is encoded as UTF-8 bytes for the parser, and the memory stream is disposed
        ' when the function returns.
        Using stream As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(content))
            Return DevExpress.Utils.Svg.SvgImage.FromStream(stream)
        End Using
    End Function

    ''' <summary>
    ''' Its fields are ReadOnly and are set only in the constructor, so an instance cannot change
    ''' after it is built.
    ''' </summary>
    Private Class PermissionGroupDefinition
        Public ReadOnly GroupKey As String
        Public ReadOnly Caption As String
        Public ReadOnly ScopeTag As String

        Public Sub New(ByVal groupKey As String, ByVal caption As String, ByVal scopeTag As String)
            Me.GroupKey = groupKey
            Me.Caption = caption
            Me.ScopeTag = scopeTag
        End Sub
    End Class

    ''' <summary>
    ''' Like PermissionGroupDefinition, this is immutable after construction and adds a FieldName
    ''' alongside the group key.
    ''' </summary>
    Private Class ProgrammaticPermissionDefinition
        Public ReadOnly FieldName As String
        Public ReadOnly Caption As String
        Public ReadOnly GroupKey As String
        Public ReadOnly ScopeTag As String

        Public Sub New(ByVal fieldName As String, ByVal caption As String, ByVal groupKey As String, ByVal scopeTag As String)
            Me.FieldName = fieldName
            Me.Caption = caption
            Me.GroupKey = groupKey
            Me.ScopeTag = scopeTag
        End Sub
    End Class

    ''' <summary>
    ''' Runs on every DataSourceChanged. The Contains check is the only thing that stops a second
    ''' row from being added on a later raise, so it relies on the field name being in
    ''' PermissionFieldNames after the first run.
    ''' </summary>
    Private Sub AddFiscalYearZeroOnlyPermission(ByVal sender As Object, ByVal e As EventArgs) Handles TreeListPermissions.DataSourceChanged
        If PermissionTreeData Is Nothing OrElse PermissionTreeData.Columns.Count = 0 OrElse PermissionFieldNames.Contains("AllowFiscalYearZeroOnly") Then
            Return
        End If

        ' The parent is found by an exact ordinal caption match. If no row has that caption, the
        ' method returns before registering the field, so no row is added.
        Dim parentRow As DataRow = PermissionTreeData.AsEnumerable().FirstOrDefault(Function(row) String.Equals(Convert.ToString(row("Caption")), "صلاحيات تشغيل الحسابات", StringComparison.Ordinal))
        If parentRow Is Nothing Then
            Return
        End If

        RegisterKnownPermission("AllowFiscalYearZeroOnly")

        ' The new ID is the current maximum plus one; for example, rows with IDs 1 through 57 give
        ' 58.
        Dim permissionId As Integer = If(PermissionTreeData.Rows.Count = 0, 1, PermissionTreeData.AsEnumerable().Max(Function(row) CInt(row("ID"))) + 1)
        AddPermissionRow(permissionId, CInt(parentRow("ID")), "AllowFiscalYearZeroOnly", "تصفير الحركة وفتح سنة جديدة", "تشغيل", True, ScopeGeneral)
        ' RefreshDataSource makes the tree display the row that was just added to the underlying
        ' table.
        TreeListPermissions.RefreshDataSource()
    End Sub

End Class
