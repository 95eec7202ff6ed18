''' <summary>
''' Searches TblEsal rows, filtered by date range, cost centre, project, branch, saving user,
''' optional linked Fatora and sheet type, and hands back the chosen row. In classic mode it sets
''' EsalID and DocumentType and closes; in workspace mode it raises events and stays open. In
''' workspace mode, BuildWorkspaceRibbon shows or hides the pages and groups for types 8, 9, 12, 11
''' and 1011 from WorkspaceDocumentTypes and WorkspaceRibbonCommands, and adds one button per
''' permitted TblSheet row; the selected page then decides which type the grid lists. Load builds
''' the layout, so WorkspaceMode and its lists must be set before the form loads. FillGrid is
''' asynchronous and is reached from Load and from every filter change; _isInitializing mutes those
''' calls during setup, and a version counter plus a cancellation token ensure only the newest query
''' binds.
''' </summary>
Public Class FrmSearchEsal
    Public Property IncludeDeletedDocuments As Boolean

    Public Property DocumentType_Sheet = 0
    Public Property TempFatoraID = 0
    Public Property TempFatoraDocumentType = 0
    Public Property EsalID As Long
    Public Property DocumentType As Long
    Public Property WorkspaceMode As Boolean = False
    Public Property ModuleType As String = ""
    Public Property WorkspaceDocumentTypes() As Integer()
    Public Property WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)

    Private Class WorkspaceEsalSheetCommand
        Public Property DocumentType As Integer
        Public Property SheetID As Integer
        Public Property SheetName As String
        Public Property Caption As String
    End Class

    Public Event WorkspaceEsalRequested(ownerForm As Form, formTypeNumber As Integer, formTitle As String, selectedEsalID As Long, selectedDocumentTypeSheet As Integer)
    Public Event WorkspaceTaswyaRequested(ownerForm As Form, taswyaType As String, formTitle As String)
    Public Event WorkspaceReportRequested(ownerForm As Form, moduleType As String)

    Private _isInitializing As Boolean = False
    Private _isBindingGrid As Boolean = False
    Private _fillGridRequestVersion As Integer = 0
    Private _fillGridCTS As System.Threading.CancellationTokenSource

    ''' <summary>
    ''' Returns the distinct positive entries of WorkspaceDocumentTypes in their original order. A
    ''' null array gives an empty list, and zero or negative entries are dropped, so {8, 0, 8, 9}
    ''' yields [8, 9].
    ''' </summary>
    Private Function GetWorkspaceDocumentTypes() As List(Of Integer)
        Dim documentTypes = New List(Of Integer)()
        Dim supportedDocumentTypes = WorkspaceDocumentTypes
        If supportedDocumentTypes Is Nothing Then
            Return documentTypes
        End If

        For Each item In supportedDocumentTypes
            If item > 0 AndAlso Not documentTypes.Contains(item) Then
                documentTypes.Add(item)
            End If
        Next

        Return documentTypes
    End Function

    ''' <summary>
    ''' Outside workspace mode every type counts as visible. Inside it, a type listed in
    ''' WorkspaceDocumentTypes is visible even if its command is disabled; an unlisted type needs a
    ''' matching command that is both Visible and Enabled.
    ''' </summary>
    Private Function IsWorkspaceDocumentTypeVisible(docType As Integer) As Boolean
        If Not WorkspaceMode Then Return True
        If GetWorkspaceDocumentTypes().Contains(docType) Then Return True
        Dim command = GetWorkspaceRibbonCommand(docType)
        Return command IsNot Nothing AndAlso command.Visible AndAlso command.Enabled
    End Function

    Private Sub SetWorkspaceGroupVisible(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup, docType As Integer)
        If group Is Nothing Then Return
        group.Visible = IsWorkspaceDocumentTypeVisible(docType)
    End Sub

    Private Sub SetWorkspacePageVisible(page As DevExpress.XtraBars.Ribbon.RibbonPage, docType As Integer)
        If page Is Nothing Then Return
        page.Visible = IsWorkspaceDocumentTypeVisible(docType)
    End Sub

    ''' <summary>
    ''' Linear search that returns the first non-null command whose DocumentType matches; later
    ''' duplicates are ignored, and a null list gives Nothing.
    ''' </summary>
    Private Function GetWorkspaceRibbonCommand(docType As Integer) As SilaWorkspaceRibbonCommand
        If WorkspaceRibbonCommands Is Nothing Then Return Nothing

        For Each command As SilaWorkspaceRibbonCommand In WorkspaceRibbonCommands
            If command IsNot Nothing AndAlso command.DocumentType = docType Then
                Return command
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the name stored in the database for the type and falls back to the fixed title from
    ''' GetEsalTitleByDocumentType.
    ''' </summary>
    Private Function GetWorkspaceDocumentCaption(docType As Integer) As String
        Return GetDocumentTypeDisplayName(docType, GetEsalTitleByDocumentType(docType))
    End Function

    ''' <summary>
    ''' Per-form cache keyed by document type. It also stores fallback titles, so a failed or empty
    ''' lookup is not retried while the form lives.
    ''' </summary>
    Private ReadOnly _documentTypeNameCache As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Any exception from the lookup is swallowed and treated as an empty name, which then takes
    ''' the fallback text.
    ''' </summary>
    Private Function GetDocumentTypeDisplayName(docType As Integer, fallbackText As String) As String
        If _documentTypeNameCache.ContainsKey(docType) Then Return _documentTypeNameCache(docType)

        Dim displayName As String = ""
        Try
            displayName = Convert.ToString(OBJ.GetValue("SELECT TOP(1) DocumentTypeName FROM TblDocumentType WHERE DocumentType=" & OBJ.ToDec(docType, Nothing), "DocumentTypeName")).Trim()
        Catch
        End Try

        If String.IsNullOrWhiteSpace(displayName) Then displayName = fallbackText
        _documentTypeNameCache(docType) = displayName
        Return displayName
    End Function

    ''' <summary>
    ''' The page icon is cleared when no command exists for the type, and the 18x18 size and caption
    ''' are applied either way.
    ''' </summary>
    Private Sub ApplyWorkspacePageSource(page As DevExpress.XtraBars.Ribbon.RibbonPage, docType As Integer)
        If page Is Nothing Then Return
        Dim command = GetWorkspaceRibbonCommand(docType)
        page.ImageOptions.SvgImage = If(command Is Nothing, Nothing, command.SvgImage)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
        page.Text = GetWorkspaceDocumentCaption(docType)
    End Sub

    ''' <summary>
    ''' Style and width are applied even without a command; Enabled and the 32x32 icon come only
    ''' from a command, and a command without an SvgImage leaves the current icon in place.
    ''' </summary>
    Private Sub ApplyWorkspaceButtonSource(item As DevExpress.XtraBars.BarButtonItem, command As SilaWorkspaceRibbonCommand, Optional applyCaption As Boolean = False)
        If item Is Nothing Then Return
        item.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        item.LargeWidth = 100
        If command Is Nothing Then Return

        item.Enabled = command.Enabled
        If command.SvgImage IsNot Nothing Then
            item.ImageOptions.SvgImage = command.SvgImage
            item.ImageOptions.SvgImageSize = New Size(32, 32)
        End If
    End Sub

    ''' <summary>
    ''' Keys here must match GetWorkspacePage, GetWorkspaceDocumentTypeByPage and the type arrays in
    ''' BuildWorkspaceRibbon; any type not listed has no group, and its sheet rows are skipped.
    ''' </summary>
    Private Function GetWorkspaceGroup(docType As Integer) As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Select Case docType
            Case 8 : Return rpgWorkspaceEsalQabd
            Case 9 : Return rpgWorkspaceEsalSarf
            Case 12 : Return rpgWorkspaceEsalTahweel
            Case 11 : Return rpgWorkspaceEsalTaswya
            Case 1011 : Return rpgWorkspaceEsalTaswyaCard
            Case Else : Return Nothing
        End Select
    End Function

    Private Function GetWorkspacePage(docType As Integer) As DevExpress.XtraBars.Ribbon.RibbonPage
        Select Case docType
            Case 8 : Return ribbonPageWorkspaceEsal
            Case 9 : Return ribbonPageWorkspaceEsalSarf
            Case 12 : Return ribbonPageWorkspaceEsalTahweel
            Case 11 : Return ribbonPageWorkspaceEsalTaswyaKhazena
            Case 1011 : Return ribbonPageWorkspaceEsalTaswyaCard
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Reverse of GetWorkspacePage by reference comparison. It returns 0 for Nothing or any
    ''' unmapped page, and callers treat 0 as "no type".
    ''' </summary>
    Private Function GetWorkspaceDocumentTypeByPage(page As DevExpress.XtraBars.Ribbon.RibbonPage) As Integer
        If page Is Nothing Then Return 0
        If page Is ribbonPageWorkspaceEsal Then Return 8
        If page Is ribbonPageWorkspaceEsalSarf Then Return 9
        If page Is ribbonPageWorkspaceEsalTahweel Then Return 12
        If page Is ribbonPageWorkspaceEsalTaswyaKhazena Then Return 11
        If page Is ribbonPageWorkspaceEsalTaswyaCard Then Return 1011
        Return 0
    End Function

    ''' <summary>
    ''' Only 8, 9 and 12 list rows in the grid; the 11 and 1011 pages only carry buttons.
    ''' </summary>
    Private Function IsWorkspaceGridDocumentType(docType As Integer) As Boolean
        Return docType = 8 OrElse docType = 9 OrElse docType = 12
    End Function

    ''' <summary>
    ''' Checks the pages in the fixed order 8, 9, 12 and returns the first visible one. It returns 0
    ''' when none is visible, which makes GetDocumentTypeFilter return no rows.
    ''' </summary>
    Private Function GetFirstVisibleWorkspaceGridDocumentType() As Integer
        For Each gridType As Integer In New Integer() {8, 9, 12}
            Dim page = GetWorkspacePage(gridType)
            If page IsNot Nothing AndAlso page.Visible Then Return gridType
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The grid type currently listed in workspace mode. SelectedPageChanged compares against it so
    ''' that selecting a page with the same resulting type does not reload.
    ''' </summary>
    Private _workspaceActiveDocumentType As Integer = 0
    ''' <summary>
    ''' Buttons created from TblSheet rows by BuildWorkspaceRibbon, kept so the next build can
    ''' unhook and dispose them.
    ''' </summary>
    Private ReadOnly WorkspaceGeneratedButtons As New List(Of DevExpress.XtraBars.BarButtonItem)

    ''' <summary>
    ''' Prefers the page mapped from DocumentType_Sheet when it is visible. Otherwise it keeps the
    ''' current selection if visible, or picks the first visible page in ribbon order. Either way it
    ''' then refreshes the cached active type.
    ''' </summary>
    Private Sub SelectFirstVisibleWorkspacePage()
        Dim allowedPage = GetWorkspacePage(OBJ.ToDec(DocumentType_Sheet, Nothing))
        If allowedPage IsNot Nothing AndAlso allowedPage.Visible Then
            ribbonWorkspaceEsal.SelectedPage = allowedPage
            _workspaceActiveDocumentType = GetWorkspaceActiveDocumentType()
            Return
        End If

        If ribbonWorkspaceEsal.SelectedPage IsNot Nothing AndAlso ribbonWorkspaceEsal.SelectedPage.Visible Then Return
        For Each page As DevExpress.XtraBars.Ribbon.RibbonPage In ribbonWorkspaceEsal.Pages
            If page.Visible Then
                ribbonWorkspaceEsal.SelectedPage = page
                Exit For
            End If
        Next
        _workspaceActiveDocumentType = GetWorkspaceActiveDocumentType()
    End Sub

    ''' <summary>
    ''' In workspace mode, a mapped page decides the type: a visible grid type (8, 9 or 12) becomes
    ''' active, while 11, 1011 or a hidden type gives 0. For example, selecting the 11 page returns
    ''' 0, and GetDocumentTypeFilter then yields "1=0". For an unmapped page, the last active type
    ''' is kept if still visible, else the first visible grid page is used.
    ''' </summary>
    Private Function GetWorkspaceActiveDocumentType() As Integer
        If Not WorkspaceMode Then Return OBJ.ToDec(DocumentType_Sheet, Nothing)

        Dim pageDocumentType = GetWorkspaceDocumentTypeByPage(ribbonWorkspaceEsal.SelectedPage)
        If pageDocumentType > 0 Then
            _workspaceActiveDocumentType = If(IsWorkspaceGridDocumentType(pageDocumentType) AndAlso IsWorkspaceDocumentTypeVisible(pageDocumentType), pageDocumentType, 0)
            Return _workspaceActiveDocumentType
        End If

        If _workspaceActiveDocumentType > 0 AndAlso IsWorkspaceDocumentTypeVisible(_workspaceActiveDocumentType) Then
            Return _workspaceActiveDocumentType
        End If

        _workspaceActiveDocumentType = GetFirstVisibleWorkspaceGridDocumentType()
        Return _workspaceActiveDocumentType
    End Function

    ''' <summary>
    ''' Combines the branch condition with a restriction to sheets granted to the current user's
    ''' group; a User value of 0 skips the group part. The result starts with AND, so it is appended
    ''' after an existing condition.
    ''' </summary>
    Private Function GetWorkspaceSheetSecurityFilter() As String
        Dim sql = VelratoBranchScope.ViewBookCondition("BranchID")
        If OBJ.ToDec(User, Nothing) = 0 Then Return sql
        Return " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))" & sql
    End Function

    ''' <summary>
    ''' Each generated button is unhooked, its links are removed from every group, and it is removed
    ''' from the ribbon items and disposed. The link loop runs backwards so a removal does not shift
    ''' indexes not yet visited. Removal errors are swallowed so Dispose still runs, and the list is
    ''' emptied at the end.
    ''' </summary>
    Private Sub ClearWorkspaceSheetButtons()
        For Each btn In WorkspaceGeneratedButtons
            RemoveHandler btn.ItemClick, AddressOf WorkspaceSheetButton_ItemClick
            Try
                For Each page As DevExpress.XtraBars.Ribbon.RibbonPage In ribbonWorkspaceEsal.Pages
                    For Each grp As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                        For idx = grp.ItemLinks.Count - 1 To 0 Step -1
                            If grp.ItemLinks(idx).Item Is btn Then grp.ItemLinks.Remove(grp.ItemLinks(idx))
                        Next
                    Next
                Next
                ribbonWorkspaceEsal.Items.Remove(btn)
            Catch
            End Try
            btn.Dispose()
        Next
        WorkspaceGeneratedButtons.Clear()
    End Sub

    ''' <summary>
    ''' Order matters. Page visibility must be set before SelectFirstVisibleWorkspacePage reads it,
    ''' and group visibility before the sheet loop, which skips hidden groups. Old generated buttons
    ''' are cleared first so repeated builds do not duplicate them.
    ''' </summary>
    Private Sub BuildWorkspaceRibbon()
        If Not WorkspaceMode Then Return

        ClearWorkspaceSheetButtons()

        For Each pageType As Integer In New Integer() {8, 9, 12, 11, 1011}
            ApplyWorkspacePageSource(GetWorkspacePage(pageType), pageType)
            SetWorkspacePageVisible(GetWorkspacePage(pageType), pageType)
            SetWorkspaceGroupVisible(GetWorkspaceGroup(pageType), pageType)
        Next

        ApplyWorkspaceButtonSource(barWorkspaceEsalTaswyaKhazena, GetWorkspaceRibbonCommand(11), True)
        ApplyWorkspaceButtonSource(barWorkspaceEsalTaswyaCard, GetWorkspaceRibbonCommand(1011), True)
        barWorkspaceEsalTaswyaKhazena.Caption = GetWorkspaceDocumentCaption(11)
        barWorkspaceEsalTaswyaCard.Caption = GetWorkspaceDocumentCaption(1011)
        barWorkspaceEsalTaswyaKhazena.Visibility = If(IsWorkspaceDocumentTypeVisible(11), DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        barWorkspaceEsalTaswyaCard.Visibility = If(IsWorkspaceDocumentTypeVisible(1011), DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)

        ' The reports group is hidden here regardless of commands.
        rpgWorkspaceEsalReports.Visible = False

        SelectFirstVisibleWorkspacePage()

        Dim allowedGridTypes = New List(Of Integer)
        For Each gridType As Integer In New Integer() {8, 9, 12}
            If IsWorkspaceDocumentTypeVisible(gridType) Then allowedGridTypes.Add(gridType)
        Next
        ' With none of 8, 9, 12 visible, no sheet query is run and no buttons are generated.
        If allowedGridTypes.Count = 0 Then Return

        Dim securityFilter = GetWorkspaceSheetSecurityFilter()
        Dim allowed As String = String.Join(",", allowedGridTypes)
        ' The CASE ordering keeps types 8, 9, 12 in that order and then sorts by SheetID, so
        ' buttons within each group appear by SheetID.
        Dim sheetsSql As String = "SELECT SheetID, SheetName, TblNoName, DocumentType FROM TblSheet WHERE Del<>1 AND DocumentType IN (" & allowed & ") " & securityFilter & " ORDER BY CASE DocumentType WHEN 8 THEN 1 WHEN 9 THEN 2 WHEN 12 THEN 3 ELSE 20 END, SheetID"
        Dim dt As DataTable = OBJ.GetDataTable(sheetsSql)
        If dt Is Nothing Then Return

        For Each dr As DataRow In dt.Rows
            Dim rowDocType = OBJ.ToDec(dr("DocumentType"), Nothing)
            Dim grp As DevExpress.XtraBars.Ribbon.RibbonPageGroup = GetWorkspaceGroup(rowDocType)
            ' Rows whose type has no group, or whose group was hidden above, produce no button.
            If grp Is Nothing OrElse Not grp.Visible Then Continue For

            Dim btn As New DevExpress.XtraBars.BarButtonItem()
            btn.Caption = Convert.ToString(dr("SheetName"))
            ' Each button takes an Id above the ribbon's MaxItemId, and MaxItemId is then advanced
            ' past it so the next button gets a fresh Id; for example, MaxItemId 40 gives Id 41
            ' and leaves MaxItemId at 42.
            btn.Id = ribbonWorkspaceEsal.MaxItemId + 1
            ribbonWorkspaceEsal.MaxItemId = btn.Id + 1
            btn.Name = "barWorkspaceEsalSheet" & OBJ.ToDec(dr("SheetID"), Nothing)
            ' The Tag carries the base type, sheet id and caption, so the click handler can raise
            ' the event without another query.
            btn.Tag = New WorkspaceEsalSheetCommand() With {.DocumentType = rowDocType, .SheetID = OBJ.ToDec(dr("SheetID"), Nothing), .SheetName = Convert.ToString(dr("SheetName")), .Caption = GetWorkspaceDocumentCaption(rowDocType)}
            ApplyWorkspaceButtonSource(btn, GetWorkspaceRibbonCommand(rowDocType), False)
            AddHandler btn.ItemClick, AddressOf WorkspaceSheetButton_ItemClick
            ribbonWorkspaceEsal.Items.Add(btn)
            grp.ItemLinks.Add(btn)
            WorkspaceGeneratedButtons.Add(btn)
        Next
    End Sub

    ''' <summary>
    ''' The ribbon panel and GroupControl1 are mutually exclusive; the ribbon is only built in
    ''' workspace mode.
    ''' </summary>
    Private Sub ApplyWorkspaceLayout()
        pnlWorkspaceRibbon.Visible = WorkspaceMode
        GroupControl1.Visible = Not WorkspaceMode
        If WorkspaceMode Then BuildWorkspaceRibbon()
    End Sub

    ''' <summary>
    ''' In classic mode the grid is filtered to the single value in DocumentType_Sheet. In workspace
    ''' mode TblEsal.DocumentType is matched against every non-deleted sheet of the active base type
    ''' that the user may see, and an active type of 0 gives "1=0", an empty result.
    ''' </summary>
    Private Function GetDocumentTypeFilter() As String
        If Not WorkspaceMode Then Return "DocumentType=" & DocumentType_Sheet

        Dim activeDocumentType = GetWorkspaceActiveDocumentType()
        If activeDocumentType <= 0 Then Return "1=0"

        Return "DocumentType IN (SELECT SheetID FROM TblSheet WHERE Del<>1 AND DocumentType=" & activeDocumentType & GetWorkspaceSheetSecurityFilter() & ")"
    End Function

    ''' <summary>
    ''' Resolves a sheet id to its base type through TblSheet. If the sheet id is 0, the result is
    ''' 0. If no type is found, the found type is 0, or the query fails, the sheet id itself is
    ''' returned, so an unknown sheet 8 comes back as 8.
    ''' </summary>
    Private Function GetBaseDocumentTypeFromSheet(sheetID As Integer) As Integer
        If sheetID = 0 Then Return 0

        Try
            Dim relationDocumentType = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) DocumentType FROM TblSheet WHERE SheetID=" & sheetID, "DocumentType"), Nothing)
            If relationDocumentType <> 0 Then Return relationDocumentType
        Catch
        End Try

        Return sheetID
    End Function

    Private Function GetEsalTitleByDocumentType(docType As Integer) As String
        Select Case docType
            Case 8 : Return "إيصال قبض"
            Case 9 : Return "إيصال صرف"
            Case 12 : Return "إيصال تحويل"
            Case 11 : Return "تسوية خزينة"
            Case 1011 : Return "تسوية بطاقة"
            Case Else : Return "إيصال"
        End Select
    End Function

    ''' <summary>
    ''' Everything inside the Try runs with _isInitializing set, so filter edits made here do not
    ''' each trigger FillGrid; a single FillGrid runs after the flag is cleared in Finally.
    ''' </summary>
    Private Sub FrmSearchEsal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If VelratoDocumentNumbering.CompanyUsesPrefixes() Then
            ' في وضع البادئة يتم عرض الرقم التسلسلي فقط
            colEsalID.Visible = False
        End If

        _isInitializing = True
        Try
            ApplyWorkspaceLayout()
            GridView1.OptionsView.RowAutoHeight = False

            ' Any column whose FieldName contains "name" or "note", in any letter case, gets
            ' no-wrap cell text and a memo editor.
            For Each processingColumn As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                Dim baseColumn As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(processingColumn.Name)
                Dim lowerColumnName As String = (baseColumn.FieldName & "").ToLowerInvariant()
                If lowerColumnName.Contains("name") OrElse lowerColumnName.Contains("note") Then
                    baseColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
                    Dim repositoryNote As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
                    baseColumn.ColumnEdit = repositoryNote
                End If
            Next

            Dim gridDateColumn As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(colDocumentDate.Name)
            gridDateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            gridDateColumn.DisplayFormat.FormatString = SysDateFormat

            ' A user with a fixed cost-centre filter starts with that centre's id and name filled
            ' in.
            If Not IsNothing(UserDr) Then
                If SilaBranchSession.UserCostCentreFilter() <> 0 Then
                    TreeCostID.Text = SilaBranchSession.UserCostCentreFilter()
                    Dim costCenterId As Long = SilaBranchSession.UserCostCentreFilter()
                    Dim costCenterKey As String = "Static.TreeCostName|" & costCenterId
                    Dim costCenterSql As String = "SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & costCenterId
                    Me.TreeCostName.Text = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar(costCenterKey, costCenterSql, 30))
                End If
            End If
            ' The cost-centre picker is disabled when the cost-centre form is not accessible, or
            ' when the user row's ChangeTreeCost is 0.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                TreeCostName.Enabled = False
            Else
                TreeCostName.Enabled = True
            End If
            SilaReportDimensions.WireCostCenterFilter(TreeCostID, TreeCostName, LabelControl27, New Control() {})

            ' فلاتر المشروع / الفرع حسب الإعداد (افتراضي: مخفية)
            If SilaDimensionUi.WireProjectFilter(ProjectID, ProjectName, LabelProject) Then
                SilaDimensionUi.GrowToShow(ProjectName, 8)
            End If
            If SilaDimensionUi.WireBranchFilter(BranchID, BranchName, LabelBranch, True) Then
                SilaDimensionUi.GrowToShow(BranchName, 8)
            End If

            ' Both dates default to today, so the first load lists only today's documents.
            FromDate.EditValue = Now.Date
            ToDate.EditValue = Now.Date

            ' Users whose ShowAllDocument is 1, or with no user row, may choose the search type.
            ' Others are locked to index 0, which FillGrid limits to documents they saved.
            If IsNothing(UserDr) OrElse UserDr("ShowAllDocument") = 1 Then
                EsalSaarchType.Enabled = True
                EsalSaarchType.SelectedIndex = 1
            Else
                EsalSaarchType.Enabled = False
                EsalSaarchType.SelectedIndex = 0
            End If

            ' Results are reset so that closing without a selection reports 0.
            EsalID = 0
            DocumentType = 0
        Finally
            _isInitializing = False
        End Try
        FillGrid()
    End Sub

    ''' <summary>
    ''' Reads the id and sheet from the focused row's display text; an id of 0 means no usable row.
    ''' In workspace mode it raises WorkspaceEsalRequested with the base type, its caption, the id
    ''' and the sheet id, and keeps the form open. Otherwise it closes with EsalID and DocumentType
    ''' set for the caller.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim rowEsalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colEsalID), Nothing)
            Dim rowDocumentType = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing)
            If rowEsalID = 0 Then Return
            Me.EsalID = rowEsalID
            Me.DocumentType = rowDocumentType
            If WorkspaceMode Then
                Dim baseDocumentType = GetBaseDocumentTypeFromSheet(CInt(rowDocumentType))
                RaiseEvent WorkspaceEsalRequested(Me, baseDocumentType, GetWorkspaceDocumentCaption(baseDocumentType), CLng(rowEsalID), CInt(rowDocumentType))
                Return
            End If
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchEsal.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the double-click but only for Enter; a Nothing argument is treated like Enter,
    ''' and an empty grid is ignored.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        Try
            If Not IsNothing(e) AndAlso e.KeyCode <> Keys.Enter Then Return
            If GridView1.RowCount = 0 Then Return
            Dim rowEsalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colEsalID), Nothing)
            Dim rowDocumentType = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing)
            If rowEsalID = 0 Then Return
            Me.EsalID = rowEsalID
            Me.DocumentType = rowDocumentType
            If WorkspaceMode Then
                Dim baseDocumentType = GetBaseDocumentTypeFromSheet(CInt(rowDocumentType))
                RaiseEvent WorkspaceEsalRequested(Me, baseDocumentType, GetWorkspaceDocumentCaption(baseDocumentType), CLng(rowEsalID), CInt(rowDocumentType))
                Return
            End If
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchEsal.GridView1_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub


    ''' <summary>
    ''' Up or Down moves focus into the grid. Escape clears both results to 0 before closing, so the
    ''' caller sees no selection.
    ''' </summary>
    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.EsalID = 0
            Me.DocumentType = 0
            Me.Close()
        End If
    End Sub

    ' تكليف بالبيانات تلقائياً عند تغيير التاريخ أو اختيار المستخدم
    ' _isBindingGrid يمنع إعادة التشغيل داخل FillGrid عند التلاعب بصفوف الشبكة
    Private Sub FromDate_EditValueChanged(sender As Object, e As EventArgs) Handles FromDate.EditValueChanged, ToDate.EditValueChanged
        If _isInitializing OrElse _isBindingGrid Then Exit Sub
        FillGrid()
    End Sub

    Private Sub EsalSaarchType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EsalSaarchType.SelectedIndexChanged
        If _isInitializing OrElse _isBindingGrid Then Exit Sub
        FillGrid()
    End Sub

    ''' <summary>
    ''' A delete-button press is routed to KeyDown with Delete, which clears the fields. Otherwise
    ''' FrmTreeCost opens modally, and a non-zero ReturnedNo is copied with its name. Setting
    ''' TreeCostID.Text then reloads the grid through TreeCostID_TextChanged.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If Me.TreeCostName.ReadOnly Then Exit Sub
        Dim Na As String = Me.TreeCostName.Text.Trim

        Using FormSearch = New FrmTreeCost

            FormSearch.FormBorderStyle = FormBorderStyle.FixedToolWindow
            FormSearch.ShowDialog()
            If FormSearch.ReturnedNo <> 0 Then

                Me.TreeCostID.Text = FormSearch.ReturnedNo
                Me.TreeCostName.Text = FormSearch.ReturnedName
                Me.TreeCostName.Text.Trim()
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Enter on empty text, Up or Down opens the picker. Back or Delete clears both the name and
    ''' the id, unless the editor uses the Standard text style, where those keys simply edit the
    ''' text.
    ''' </summary>
    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        Dim KEY = False
        Dim keyDel = False

        If (e.KeyCode = Keys.Enter And Me.TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            KEY = True
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            keyDel = True
        End If

        If KEY Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf keyDel AndAlso Me.TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            Me.TreeCostName.Text = ""
            Me.TreeCostID.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' A click opens the picker unless it was already handled as a delete-button click or the
    ''' editor uses the Standard text style.
    ''' </summary>
    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) OrElse Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Return
        TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Branch, project and cost-centre id changes all reload the grid, except during initialization
    ''' or while the grid is being bound.
    ''' </summary>
    Private Sub BranchID_TextChanged(sender As Object, e As EventArgs) Handles BranchID.TextChanged
        If _isInitializing OrElse _isBindingGrid Then Exit Sub
        FillGrid()
    End Sub

    Private Sub ProjectID_TextChanged(sender As Object, e As EventArgs) Handles ProjectID.TextChanged
        If _isInitializing OrElse _isBindingGrid Then Exit Sub
        FillGrid()
    End Sub

    Private Sub TreeCostID_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged
        If _isInitializing OrElse _isBindingGrid Then Exit Sub
        FillGrid()
    End Sub

    ' إلغاء أي تحميل GridControl جارٍ عند إغلاق النموذج
    Private Sub FrmSearchEsal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' A FillGrid still awaiting holds this token, which stays cancelled after disposal, so its
        ' late result is dropped.
        If _fillGridCTS IsNot Nothing Then
            _fillGridCTS.Cancel()
            _fillGridCTS.Dispose()
            _fillGridCTS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Non-numeric DocumentWait display text is overwritten with 0. Rows whose value is 1 get a
    ''' semi-transparent orange second background colour; other rows get a second colour equal to
    ''' the first.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        If Not IsNumeric(GridView1.GetRowCellDisplayText(e.RowHandle, colDocumentWait)) Then
            GridView1.SetRowCellValue(e.RowHandle, colDocumentWait, 0)
        End If
        If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colDocumentWait), Nothing) = 1 Then

            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves focus by one row, up for a positive Delta and down otherwise,
    ''' stopping at the first and last rows. It is marked Handled so the grid itself does not also
    ''' scroll.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount <= 0 Then Exit Sub
        GridView1.Focus()
        Dim FocusIndex = GridView1.FocusedRowHandle
        If e.Delta > 0 Then
            If FocusIndex > 0 Then GridView1.FocusedRowHandle = FocusIndex - 1
        Else
            If FocusIndex < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = FocusIndex + 1
        End If
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
    End Sub

    ''' <summary>
    ''' Walks the InnerException chain. It returns true at the first cancellation exception type, or
    ''' at the first message containing one of the listed cancellation words, compared
    ''' case-insensitively.
    ''' </summary>
    Private Shared Function IsCancellationFailure(ex As Exception) As Boolean
        Dim current As Exception = ex
        While current IsNot Nothing
            If TypeOf current Is OperationCanceledException OrElse TypeOf current Is Threading.Tasks.TaskCanceledException Then
                Return True
            End If
            Dim message = If(current.Message, String.Empty)
            If message.IndexOf("canceled", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               message.IndexOf("cancelled", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               message.IndexOf("إلغاء", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If
            current = current.InnerException
        End While
        Return False
    End Function

    ''' <summary>
    ''' Sheet buttons raise WorkspaceEsalRequested with EsalID 0 and the sheet id and caption from
    ''' the Tag; items without that Tag type are ignored.
    ''' </summary>
    Private Sub WorkspaceSheetButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim command = TryCast(e.Item.Tag, WorkspaceEsalSheetCommand)
        If command Is Nothing Then Return
        RaiseEvent WorkspaceEsalRequested(Me, command.DocumentType, command.Caption, 0, command.SheetID)
    End Sub

    ''' <summary>
    ''' The settlement buttons raise WorkspaceTaswyaRequested with fixed type strings and the
    ''' caption for 11 or 1011 respectively.
    ''' </summary>
    Private Sub barWorkspaceEsalTaswyaKhazena_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barWorkspaceEsalTaswyaKhazena.ItemClick
        RaiseEvent WorkspaceTaswyaRequested(Me, "QaidTaswyaKhazena", GetWorkspaceDocumentCaption(11))
    End Sub

    Private Sub barWorkspaceEsalTaswyaCard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barWorkspaceEsalTaswyaCard.ItemClick
        RaiseEvent WorkspaceTaswyaRequested(Me, "QaidTaswyaCard", GetWorkspaceDocumentCaption(1011))
    End Sub

    Private Sub barWorkspaceEsalReport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barWorkspaceEsalReport.ItemClick
        RaiseEvent WorkspaceReportRequested(Me, ModuleType)
    End Sub

    ''' <summary>
    ''' Reloads only in workspace mode, after initialization, and when the active type actually
    ''' changes. Non-grid and unmapped pages map to 0, so moving between two such pages does not
    ''' reload.
    ''' </summary>
    Private Sub ribbonWorkspaceEsal_SelectedPageChanged(sender As Object, e As EventArgs) Handles ribbonWorkspaceEsal.SelectedPageChanged
        If WorkspaceMode AndAlso Not _isInitializing Then
            Dim activeDocumentType = GetWorkspaceDocumentTypeByPage(ribbonWorkspaceEsal.SelectedPage)
            Dim newActive = If(IsWorkspaceGridDocumentType(activeDocumentType), activeDocumentType, 0)
            If newActive <> _workspaceActiveDocumentType Then
                _workspaceActiveDocumentType = newActive
                FillGrid()
            End If
        End If
    End Sub

    Private Sub barWorkspaceEsalRefresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barWorkspaceEsalRefresh.ItemClick
        FillGrid()
    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for the data. It builds the WHERE clause from the current
    ''' filters, and only the most recent call may bind its result.
    ''' </summary>
    Public Async Sub FillGrid()
        If _isInitializing OrElse IsDisposed Then Exit Sub

        ' فلاتر مراكز التكلفة
        Dim TreeCostFilter As String = ""
        ' A non-zero cost centre must match both the _ma and the _da cost-centre columns.
        If OBJ.ToDec(Me.TreeCostID.Text, Nothing) <> 0 Then
            TreeCostFilter = TreeCostFilter & " AND a.TreeCostID_ma=" & OBJ.ToDec(Me.TreeCostID.Text, Nothing) & " AND a.TreeCostID_da=" & OBJ.ToDec(Me.TreeCostID.Text, Nothing)
        End If

        TreeCostFilter += SilaDimensionTags.ProjectCondition("a.ProjectID", Me.ProjectID.Text)
        TreeCostFilter += VelratoBranchScope.DocumentCondition("a.BranchID")  ' فلتر الفرع على وثيقة الستند
        TreeCostFilter += VelratoBranchScope.ReportFilter("a.BranchID", Me.BranchID.Text)  ' فلتر اختياري للفرع في الشاشة

        ' Search type index 0 limits the list to documents saved by the current user.
        If Me.EsalSaarchType.SelectedIndex = 0 Then
            TreeCostFilter = TreeCostFilter + " AND a.SaveUser=" & User
        End If

        ' Both dates are formatted as yyyy-MM-dd for a BETWEEN range that includes both end days.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            TreeCostFilter = TreeCostFilter + " AND DocumentDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If

        ' When both values are set, the list is limited to receipts linked in TblEsalAndFatora to
        ' that Fatora id and type.
        If TempFatoraID <> 0 And TempFatoraDocumentType <> 0 Then
            TreeCostFilter = TreeCostFilter & " AND  EsalID IN (SELECT EsalID FROM TblEsalAndFatora WHERE FatoraID=" & TempFatoraID & " AND FatoraDocumentType=" & TempFatoraDocumentType & ") "
        End If

        Dim sheetFilter As String = GetDocumentTypeFilter()
        ' Deleted rows are included only when IncludeDeletedDocuments is set, and the state column
        ' is shown only then. For sheets whose base type is 21 or 22, TreeName_da comes from the
        ' row itself rather than from TblTree.
        Dim sql = "SELECT (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma, CASE WHEN (SELECT DocumentType FROM TblSheet WHERE SheetID=a.DocumentType) IN (21,22) THEN a.TreeName_da ELSE (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) END AS TreeName_da, *, CASE WHEN ISNULL(a.Del,0)=1 THEN N'مستند محذوف' WHEN ISNULL(a.DocumentWait,0)=1 THEN N'معلق' ELSE N'معتمد' END AS DocumentStateName FROM TblEsal a  WHERE " & If(IncludeDeletedDocuments, "", "Del<>1 AND ") & sheetFilter & " " & TreeCostFilter
        Me.colDocumentStateName.Visible = IncludeDeletedDocuments

        ' The previous load is cancelled before a new one starts. The version number also lets a
        ' stale reply be dropped if its loader ignored the token: if request 1 returns after
        ' request 2 has begun, 1 is not equal to 2, so it is discarded.
        If _fillGridCTS IsNot Nothing Then
            _fillGridCTS.Cancel()
            _fillGridCTS.Dispose()
        End If
        _fillGridRequestVersion += 1
        Dim requestVersionNow = _fillGridRequestVersion
        _fillGridCTS = New System.Threading.CancellationTokenSource()
        Dim ct = _fillGridCTS.Token

        Try
            Dim dt As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(sql, 30, ct)
            If ct.IsCancellationRequested OrElse requestVersionNow <> _fillGridRequestVersion OrElse IsDisposed Then Exit Sub
            ' While binding, _isBindingGrid makes the change handlers skip FillGrid, so rebinding
            ' cannot start another load.
            _isBindingGrid = True
            GridView1.BeginDataUpdate()
            Try
                GridControl1.DataSource = dt
            Finally
                GridView1.EndDataUpdate()
                _isBindingGrid = False
            End Try
        Catch ex As OperationCanceledException
            Return
        Catch ex As Exception
            ' Failures from cancelled, superseded or disposed loads, or that look like
            ' cancellation, stay silent; only other errors are shown.
            If ct.IsCancellationRequested OrElse requestVersionNow <> _fillGridRequestVersion OrElse IsDisposed OrElse Disposing OrElse FrmSearchEsal.IsCancellationFailure(ex) Then Exit Sub
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل الإيصالات.", ex, "FrmSearchEsal.FillGrid", Me, "خطأ أثناء تحميل الإيصالات: " & ex.Message, MessageBoxIcon.Exclamation, "")
            Exit Sub
        End Try

        ' Runs only after a successful bind: focus moves to the grid, the focused row handle is
        ' set to this fixed value, and its editor is opened.
        Me.GridControl1.Select()
        Me.GridView1.FocusedRowHandle = -2147483646
        Me.GridView1.ShowEditor()
    End Sub
End Class
