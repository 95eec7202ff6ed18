' Shows a final-accounts statement in a DevExpress tree with two sections, the debit (or assets)
' side followed by the credit (or liabilities) side, and lets the user choose how deeply the tree
' is expanded. Display turns each side's projected lines into StatementRow records, binds them,
' and fills the level picker from the deepest node level. It then reapplies the remembered depth
' through SetExpansion. Every change in expansion, whether from the picker, the buttons or a node
' toggle, recomputes which column each row's amount sits in, refits the amount columns and resyncs
' the level commands. The _updatingLevels flag mutes the picker and tree handlers while the code
' itself changes selection or expansion.
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Friend Class UcSilaFinalAccountSides

    Public Event AccountRequested(ByVal sender As Object, ByVal accountId As Long)
    Public Event InventoryRequested(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ExportRequested(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DesignRequested(ByVal sender As Object, ByVal e As EventArgs)

    Private _statement As SilaFinalAccountsStatement
    Private _maximumLevel As Integer
    ''' <summary>
    ''' Depth that Display reapplies after each rebind. A value of 1 shows each section's direct
    ''' lines collapsed, and Integer.MaxValue opens every branch.
    ''' </summary>
    Private _preferredLevel As Integer = 1
    ''' <summary>
    ''' True while code changes the picker or node expansion, so the change handlers ignore the
    ''' events this raises.
    ''' </summary>
    Private _updatingLevels As Boolean
    Private Const StatementReadingWidth As Integer = 1220
    ''' <summary>
    ''' Cached pixel width of the widest amount text. A value of -1 makes the next
    ''' FitStatementColumns measure again.
    ''' </summary>
    Private _widestAmountPixels As Integer = -1
    ''' <summary>
    ''' Fonts created by LevelFont are kept here and reused on every cell-style request instead of
    ''' being created per cell.
    ''' </summary>
    Private ReadOnly _levelFonts As New Dictionary(Of Integer, Font)

    Friend Property Statement As SilaFinalAccountsStatement
        Get
            Return _statement
        End Get
        Private Set(ByVal value As SilaFinalAccountsStatement)
            _statement = value
        End Set
    End Property

    ''' <summary>
    ''' The balance sheet uses its own caption pair; every other statement uses the generic
    ''' debit/credit captions. The captions also build the section total headings.
    ''' </summary>
    Friend ReadOnly Property DebitCaption As String
        Get
            If Statement <> SilaFinalAccountsStatement.BalanceSheet Then
                Return "المدين"
            End If
            Return "الأصول"
        End Get
    End Property

    Friend ReadOnly Property CreditCaption As String
        Get
            If Statement <> SilaFinalAccountsStatement.BalanceSheet Then
                Return "الدائن"
            End If
            Return "الخصوم وحقوق الملكية"
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub StatementLayoutChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StatementViewport.SizeChanged,
                                                                                             Commands.VisibleChanged
        ApplyStatementLayout()
    End Sub

    ''' <summary>
    ''' Caps the viewport's middle column at the reading width scaled for DPI. For example, at 144
    ''' DPI the scale is 1.5, so the cap is 1830 pixels, or less if the client is narrower. The
    ''' guard is needed because column index 1 is written.
    ''' </summary>
    Private Sub ApplyStatementLayout()
        If StatementViewport Is Nothing OrElse StatementViewport.ColumnStyles.Count < 3 OrElse Commands Is Nothing Then
            Exit Sub
        End If

        Dim dpiScale As Double = DeviceDpiOf(StatementViewport) / 96.0
        Dim sheetWidth As Integer = Math.Min(CInt(StatementReadingWidth * dpiScale), StatementViewport.ClientSize.Width)
        If sheetWidth <= 0 Then
            Exit Sub
        End If

        ' Values are written only when they differ, which avoids needless relayout passes from
        ' SizeChanged.
        If StatementViewport.ColumnStyles(1).Width <> sheetWidth Then
            StatementViewport.ColumnStyles(1).Width = sheetWidth
        End If

        ' The command bar is at least 44 logical pixels high (66 at scale 1.5), or taller if its
        ' contents want more height at the sheet width.
        Dim commandsHeight As Integer = Math.Max(CInt(44 * dpiScale), Commands.GetPreferredSize(New Size(sheetWidth, 0)).Height)
        If Commands.Height <> commandsHeight Then
            Commands.Height = commandsHeight
        End If
    End Sub

    Friend Sub Display(ByVal result As SilaFinalAccountsResult,
                       ByVal statement As SilaFinalAccountsStatement,
                       ByVal amountFormat As String)
        ' Statement must be set first, because AddSection and the caption properties read it.
        Me.Statement = statement
        DesignButton.Visible = CLng(OBJ.ToDec(User, Nothing)) = 0
        ApplyStatementLayout()

        Dim isBalanceSheet As Boolean = (statement = SilaFinalAccountsStatement.BalanceSheet)
        DifferenceLabel.Text = If(result.HasFilters,
                                  result.BalanceDifferenceCaption,
                                  "قد يرجع فرق الأرصدة إلى سنوات سابقة لم تُقفل أو إلى رصيد إنتاج تحت التشغيل.")
        ' The difference note appears only on the balance sheet, and only when the result reports
        ' a material difference.
        DifferenceLabel.Visible = isBalanceSheet AndAlso result.HasMaterialBalanceDifference

        Dim accountingFormat As String = SilaFinalAccountsOutputService.AccountingAmountFormat(amountFormat)
        StatementTree.Columns.ColumnByFieldName("PartialAmount").Format.FormatString = accountingFormat
        StatementTree.Columns.ColumnByFieldName("TotalAmount").Format.FormatString = accountingFormat

        ' The debit section is added before the credit section. Both share one list, so the credit
        ' ids continue after the debit ids.
        Dim rows As New List(Of StatementRow)
        AddSection(rows, result, SilaFinalAccountsSide.Debit, "إجمالي " & DebitCaption)
        AddSection(rows, result, SilaFinalAccountsSide.Credit, "إجمالي " & CreditCaption)

        ' The flag stops clearing and refilling the picker from triggering SetExpansion through
        ' SelectedIndexChanged.
        _updatingLevels = True
        Try
            StatementTree.DataSource = rows.ToArray()
            StatementTree.ForceInitialize()
            ' Section headers sit at level 0. If the deepest line is at level 3, then
            ' _maximumLevel is 3 and the picker gets the items level 2, level 3 and all levels.
            _maximumLevel = StatementTree.GetNodeList.Select(Function(node) node.Level).DefaultIfEmpty(0).Max()

            DisplayLevel.Properties.Items.Clear()
            For depth As Integer = 2 To _maximumLevel
                DisplayLevel.Properties.Items.Add("المستوى " & depth.ToString())
            Next
            If _maximumLevel > 0 Then
                DisplayLevel.Properties.Items.Add("كل المستويات")
            End If
            DisplayLevel.Properties.NullText = If(_maximumLevel = 0, "لا توجد مستويات", "عرض مخصص")
        Finally
            _updatingLevels = False
        End Try
        ' Reapplies the user's last chosen depth so that a re-display keeps the same view.
        SetExpansion(_preferredLevel)
        ' Amounts have changed, so the cached width must be measured again.
        _widestAmountPixels = -1
        FitStatementColumns()
    End Sub

    ''' <summary>
    ''' Appends one section header row followed by its lines. Each line id is offset by baseId, so
    ''' top-level lines (ParentNodeId 0) hang under the header. For example, if the debit side adds
    ''' a header and 5 lines, the credit header gets baseId 7.
    ''' </summary>
    Private Sub AddSection(ByVal rows As List(Of StatementRow),
                           ByVal result As SilaFinalAccountsResult,
                           ByVal side As SilaFinalAccountsSide,
                           ByVal caption As String)
        Dim lines As IReadOnlyList(Of VelratoFinalAccountsLine) = SilaFinalAccountsTreeProjection.Build(result, Statement, side)
        Dim baseId As Integer = rows.Count + 1
        ' The header total adds only the top-level line totals; nested lines are not added again.
        Dim total As Decimal = lines.Where(Function(line) line.ParentNodeId = 0).Sum(Function(line) line.TotalAmount)
        rows.Add(New StatementRow(baseId, 0, side, caption, total))
        For Each line As VelratoFinalAccountsLine In lines
            rows.Add(New StatementRow(baseId + line.NodeId, baseId + line.ParentNodeId, side, line.Caption, line.TotalAmount, line))
        Next
    End Sub

    ''' <summary>
    ''' Lists a side's lines in tree order, skipping the section header and descending only into
    ''' expanded nodes, so collapsed children are left out just as they are on screen.
    ''' </summary>
    Friend Function DisplayedRows(ByVal side As SilaFinalAccountsSide) As IReadOnlyList(Of VelratoFinalAccountsLine)
        Dim rows As New List(Of VelratoFinalAccountsLine)
        For Each node As TreeListNode In StatementTree.Nodes
            Dim row As StatementRow = ReadRow(node)
            If row IsNot Nothing AndAlso row.Side = side Then
                AppendDisplayedRows(node.Nodes, rows)
            End If
        Next
        Return rows
    End Function

    Private Sub AppendDisplayedRows(ByVal nodes As TreeListNodes,
                                     ByVal rows As List(Of VelratoFinalAccountsLine))
        For Each node As TreeListNode In nodes
            Dim row As StatementRow = ReadRow(node)
            If row IsNot Nothing AndAlso row.Line IsNot Nothing Then
                rows.Add(row.Line)
                If node.Expanded Then
                    AppendDisplayedRows(node.Nodes, rows)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for any node whose record is not a StatementRow.
    ''' </summary>
    Private Function ReadRow(ByVal node As TreeListNode) As StatementRow
        Return TryCast(StatementTree.GetDataRecordByNode(node), StatementRow)
    End Function

    ''' <summary>
    ''' Section roots are always expanded, and depth is applied from their children down.
    ''' BeginUpdate batches the redraw, and the flag mutes AfterExpand/AfterCollapse. Placements are
    ''' therefore refreshed once afterwards, before the refit, because the column measurement reads
    ''' display text that depends on placement.
    ''' </summary>
    Private Sub SetExpansion(ByVal depth As Integer)
        _updatingLevels = True
        StatementTree.BeginUpdate()
        Try
            For Each node As TreeListNode In StatementTree.Nodes
                node.Expanded = True
                For Each child As TreeListNode In node.Nodes
                    SetBranchExpansion(child, depth)
                Next
            Next
        Finally
            StatementTree.EndUpdate()
            _updatingLevels = False
        End Try
        RefreshAllPlacements(StatementTree.Nodes)
        RefitAmountColumns()
        SyncLevelCommands()
    End Sub

    ''' <summary>
    ''' Leaves are skipped. A branch stays open only while depth is above 1, and depth drops by one
    ''' per level. With depth 2, level-1 branches open and level-2 branches close.
    ''' </summary>
    Private Shared Sub SetBranchExpansion(ByVal node As TreeListNode, ByVal depth As Integer)
        If Not node.HasChildren Then
            Exit Sub
        End If
        node.Expanded = depth > 1
        For Each child As TreeListNode In node.Nodes
            SetBranchExpansion(child, depth - 1)
        Next
    End Sub

    ''' <summary>
    ''' Walks only visible branches. deepestOpen becomes the highest Level of an expanded branch,
    ''' and firstClosed the lowest Level of a collapsed one. The children of collapsed nodes are not
    ''' inspected.
    ''' </summary>
    Private Shared Sub ReadVisibleExpansion(ByVal nodes As TreeListNodes,
                                            ByRef deepestOpen As Integer,
                                            ByRef firstClosed As Integer)
        For Each node As TreeListNode In nodes
            If Not node.HasChildren Then
                Continue For
            End If
            If node.Expanded Then
                deepestOpen = Math.Max(deepestOpen, node.Level)
                ReadVisibleExpansion(node.Nodes, deepestOpen, firstClosed)
            Else
                firstClosed = Math.Min(firstClosed, node.Level)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picker index 0 means depth 1. The last item (index _maximumLevel - 1) means all levels. For
    ''' example, with maximum 3, index 1 gives depth 2 and index 2 gives Integer.MaxValue.
    ''' </summary>
    Private Function DepthFromLevelIndex(ByVal index As Integer) As Integer
        If _maximumLevel > 0 AndAlso index >= _maximumLevel - 1 Then
            Return Integer.MaxValue
        End If
        Return index + 1
    End Function

    ''' <summary>
    ''' The inverse of DepthFromLevelIndex. Any depth at or beyond _maximumLevel maps to the last
    ''' item, and the result is never below 0.
    ''' </summary>
    Private Function LevelIndexFromDepth(ByVal depth As Integer) As Integer
        If depth >= _maximumLevel Then
            Return Math.Max(0, _maximumLevel - 1)
        End If
        Return Math.Max(0, depth - 1)
    End Function

    Private Sub SyncLevelCommands()
        Dim deepestOpen As Integer = 0
        Dim firstClosed As Integer = Integer.MaxValue
        ' The walk starts below the section roots, so their forced expansion never counts as open.
        For Each node As TreeListNode In StatementTree.Nodes
            ReadVisibleExpansion(node.Nodes, deepestOpen, firstClosed)
        Next

        ' Expand is enabled while any visible branch is closed. Collapse is enabled while any
        ' branch below a section is open. The picker is enabled only when there is more than one
        ' level to choose from.
        Dim canExpand As Boolean = (firstClosed <> Integer.MaxValue)
        ExpandButton.Enabled = canExpand
        CollapseButton.Enabled = (deepestOpen > 0)
        DisplayLevel.Enabled = (_maximumLevel > 1)

        _updatingLevels = True
        Try
            ' If a closed branch sits at or above an open one, the view matches no single depth,
            ' so the picker falls back to its null text. Otherwise the depth is deepestOpen + 1.
            ' For example, level 1 open and level 2 closed gives depth 2, which is index 1. When
            ' nothing is closed, the last item is selected.
            If _maximumLevel = 0 OrElse firstClosed <= deepestOpen Then
                DisplayLevel.EditValue = Nothing
            Else
                DisplayLevel.SelectedIndex = If(canExpand, LevelIndexFromDepth(deepestOpen + 1), _maximumLevel - 1)
            End If
        Finally
            _updatingLevels = False
        End Try
    End Sub

    Private Sub DisplayLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DisplayLevel.SelectedIndexChanged
        ' SelectedIndex is -1 after EditValue is cleared, and that case is ignored.
        If _updatingLevels OrElse DisplayLevel.SelectedIndex < 0 Then
            Exit Sub
        End If
        _preferredLevel = DepthFromLevelIndex(DisplayLevel.SelectedIndex)
        SetExpansion(_preferredLevel)
    End Sub

    Private Sub ExpandButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpandButton.Click
        _preferredLevel = Integer.MaxValue
        SetExpansion(_preferredLevel)
    End Sub

    Private Sub CollapseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CollapseButton.Click
        _preferredLevel = 1
        SetExpansion(_preferredLevel)
    End Sub

    ''' <summary>
    ''' A user toggle changes only this node's placement, so only its two cells are refreshed. Bulk
    ''' changes from SetExpansion are skipped here because SetExpansion refreshes everything itself.
    ''' </summary>
    Private Sub StatementTree_ExpansionChanged(ByVal sender As Object, ByVal e As NodeEventArgs) Handles StatementTree.AfterExpand,
                                                                                                        StatementTree.AfterCollapse
        If _updatingLevels Then
            Exit Sub
        End If

        If ApplyPlacement(e.Node) Then
            RefreshPlacementCells(e.Node)
            RefitAmountColumns()
        End If
        SyncLevelCommands()
    End Sub

    ' Records whether the row shows its children. Returns whether that state changed.
    Private Function ApplyPlacement(ByVal node As TreeListNode) As Boolean
        Dim row As StatementRow = ReadRow(node)
        If row Is Nothing OrElse row.Line Is Nothing Then
            Return False
        End If
        ' A leaf never counts as showing children, even if its Expanded flag is set. Section
        ' headers have no Line and therefore no placement.
        Dim [partial] As Boolean = node.HasChildren AndAlso node.Expanded
        If row.HasDisplayedChildren = [partial] Then
            Return False
        End If
        row.HasDisplayedChildren = [partial]
        Return True
    End Function

    Private Sub RefreshPlacementCells(ByVal node As TreeListNode)
        StatementTree.RefreshCell(node, StatementTree.Columns.ColumnByFieldName("PartialAmount"))
        StatementTree.RefreshCell(node, StatementTree.Columns.ColumnByFieldName("TotalAmount"))
    End Sub

    ''' <summary>
    ''' The amount texts have moved between columns, so the cached width is cleared before
    ''' refitting.
    ''' </summary>
    Private Sub RefitAmountColumns()
        _widestAmountPixels = -1
        FitStatementColumns()
    End Sub

    Private Sub RefreshAllPlacements(ByVal nodes As TreeListNodes)
        For Each node As TreeListNode In nodes
            If ApplyPlacement(node) Then
                RefreshPlacementCells(node)
            End If
            If node.HasChildren Then
                RefreshAllPlacements(node.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides the expand button on the section roots. Together with BeforeCollapse, this keeps the
    ''' sections permanently open, as SetExpansion expects.
    ''' </summary>
    Private Sub StatementTree_CustomDrawNodeButton(ByVal sender As Object, ByVal e As CustomDrawNodeButtonEventArgs) Handles StatementTree.CustomDrawNodeButton
        If e.Node.ParentNode Is Nothing Then
            e.Handled = True
        End If
    End Sub

    Private Sub StatementTree_BeforeCollapse(ByVal sender As Object, ByVal e As BeforeCollapseEventArgs) Handles StatementTree.BeforeCollapse
        If e.Node.ParentNode Is Nothing Then
            e.CanCollapse = False
        End If
    End Sub

    Private Sub ExportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportButton.Click
        RaiseEvent ExportRequested(Me, e)
    End Sub

    Private Sub DesignButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DesignButton.Click
        RaiseEvent DesignRequested(Me, e)
    End Sub

    Private Sub StatementTree_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles StatementTree.MouseDoubleClick
        If e.Button <> MouseButtons.Left Then
            Exit Sub
        End If
        ' Only hits on a row or cell count, so double-clicks on buttons, indents or headers do
        ' nothing.
        Dim hit As TreeListHitInfo = StatementTree.CalcHitInfo(e.Location)
        If hit.Node Is Nothing OrElse
           (hit.HitInfoType <> HitInfoType.Row AndAlso hit.HitInfoType <> HitInfoType.Cell) Then
            Exit Sub
        End If
        ActivateRow(hit.Node)
    End Sub

    Private Sub StatementTree_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles StatementTree.KeyDown
        If e.KeyCode <> Keys.Enter OrElse StatementTree.FocusedNode Is Nothing Then
            Exit Sub
        End If
        ActivateRow(StatementTree.FocusedNode)
        ' Marks Enter as handled so it is not processed further after activation.
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Order matters here. Any branch toggles, an inventory-closing leaf raises InventoryRequested,
    ''' and other leaves raise AccountRequested only when they have a positive account id. Headers
    ''' and remaining rows do nothing.
    ''' </summary>
    Private Sub ActivateRow(ByVal node As TreeListNode)
        Dim row As StatementRow = ReadRow(node)
        If row Is Nothing OrElse row.Line Is Nothing Then
            Exit Sub
        End If

        If node.HasChildren Then
            ' A double-click toggles the subtree; it never drills into the account.
            node.Expanded = Not node.Expanded
            Exit Sub
        End If

        If row.Line.Kind = SilaFinalAccountsLineKind.InventoryClosing Then
            RaiseEvent InventoryRequested(Me, EventArgs.Empty)
            Exit Sub
        End If

        If row.Line.AccountId.HasValue AndAlso row.Line.AccountId.Value > 0 Then
            RaiseEvent AccountRequested(Me, row.Line.AccountId.Value)
        End If
    End Sub

    Private Sub StatementTree_NodeCellStyle(ByVal sender As Object, ByVal e As GetCustomNodeCellStyleEventArgs) Handles StatementTree.NodeCellStyle
        Dim row As StatementRow = ReadRow(e.Node)
        If row Is Nothing Then
            Exit Sub
        End If

        ' Headers get the base size plus 1.5 in bold. Lines grow by 0.5 per depth, capped at 3
        ' levels, and are bold from depth 1. For example, with a base of 9pt, depth 2 gives 10pt
        ' bold and depth 0 gives 9pt regular.
        Dim baseSize As Single = StatementTree.Appearance.Row.Font.SizeInPoints
        If row.Line Is Nothing Then
            e.Appearance.Font = LevelFont(baseSize + 1.5F, True)
            Exit Sub
        End If

        Dim depth As Integer = row.Line.Depth
        e.Appearance.Font = LevelFont(baseSize + 0.5F * Math.Min(Math.Max(depth, 0), 3), depth >= 1)
    End Sub

    ''' <summary>
    ''' Splits the tree width between the caption column and the two amount columns, so that the
    ''' widest amount fits and any leftover space goes to the amounts.
    ''' </summary>
    Private Sub FitStatementColumns()
        If StatementTree Is Nothing OrElse StatementTree.Columns.Count < 3 Then
            Exit Sub
        End If

        Dim availableWidth As Integer = StatementTree.ClientSize.Width
        If availableWidth <= 0 Then
            Exit Sub
        End If

        Dim dpiScale As Double = DeviceDpiOf(StatementTree) / 96.0
        ' Only the six longest texts are measured, using the header font, which is the largest and
        ' bold.
        If _widestAmountPixels < 0 Then
            Dim amountFont As Font = LevelFont(StatementTree.Appearance.Row.Font.SizeInPoints + 1.5F, True)
            Dim displayedAmounts As New List(Of String)
            For Each columnName As String In {"PartialAmount", "TotalAmount"}
                Dim column As TreeListColumn = StatementTree.Columns.ColumnByFieldName(columnName)
                For Each node As TreeListNode In StatementTree.GetNodeList()
                    Dim displayText As String = node.GetDisplayText(column)
                    If Not String.IsNullOrEmpty(displayText) Then
                        displayedAmounts.Add(displayText)
                    End If
                Next
            Next
            _widestAmountPixels = 0
            For Each amountText As String In displayedAmounts.OrderByDescending(Function(text) text.Length).Take(6)
                _widestAmountPixels = Math.Max(_widestAmountPixels,
                                               TextRenderer.MeasureText(amountText, amountFont,
                                                   New Size(Integer.MaxValue, 0),
                                                   TextFormatFlags.NoPadding).Width)
            Next
        End If
        Dim widestAmount As Integer = _widestAmountPixels

        ' For example, with a width of 1000, scale 1 and a widest amount of 120: amounts get
        ' max(170,156)=170, the caption gets min(500,660)=500 (at least 200), and the amounts then
        ' widen to (1000-500)\2=250 each.
        Dim amountWidth As Integer = Math.Max(CInt(170 * dpiScale),
                                              widestAmount + CInt(36 * dpiScale))
        Dim captionWidth As Integer = Math.Min(availableWidth \ 2, availableWidth - 2 * amountWidth)
        captionWidth = Math.Max(captionWidth, CInt(200 * dpiScale))
        amountWidth = Math.Max(amountWidth, (availableWidth - captionWidth) \ 2)

        StatementTree.BeginUpdate()
        Try
            For Each name As String In {"PartialAmount", "TotalAmount"}
                Dim column As TreeListColumn = StatementTree.Columns.ColumnByFieldName(name)
                ' MinWidth is lowered first so that the Width assignment is not clamped by an
                ' earlier larger minimum.
                column.MinWidth = Math.Min(column.MinWidth, amountWidth)
                column.Width = amountWidth
            Next
            StatementTree.Columns.ColumnByFieldName("Caption").Width = captionWidth
        Finally
            StatementTree.EndUpdate()
        End Try
    End Sub

    Private Sub StatementTree_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StatementTree.SizeChanged
        FitStatementColumns()
    End Sub

    ''' <summary>
    ''' The key packs the size in tenths with a bold bit. For example, 10.5pt bold gives
    ''' 105*2+1=211, and the same size regular gives 210.
    ''' </summary>
    Private Function LevelFont(ByVal size As Single, ByVal bold As Boolean) As Font
        Dim key As Integer = CInt(size * 10) * 2 + If(bold, 1, 0)
        Dim font As Font = Nothing
        If _levelFonts.TryGetValue(key, font) Then
            Return font
        End If
        font = New Font(StatementTree.Appearance.Row.Font.FontFamily, size, If(bold, FontStyle.Bold, FontStyle.Regular))
        _levelFonts.Add(key, font)
        Return font
    End Function

    ''' <summary>
    ''' The record bound to the tree. Its Caption, PartialAmount and TotalAmount properties are read
    ''' by the columns with those field names. Section headers carry no Line.
    ''' </summary>
    Private NotInheritable Class StatementRow
        Private ReadOnly _totalAmount As Decimal

        Friend Sub New(ByVal id As Integer,
                       ByVal parentId As Integer,
                       ByVal side As SilaFinalAccountsSide,
                       ByVal caption As String,
                       ByVal total As Decimal,
                       Optional ByVal line As VelratoFinalAccountsLine = Nothing)
            NodeId = id
            ParentNodeId = parentId
            Me.Side = side
            Me.Caption = caption
            _totalAmount = total
            Me.Line = line
        End Sub

        Public ReadOnly Property NodeId As Integer
        Public ReadOnly Property ParentNodeId As Integer
        Public ReadOnly Property Side As SilaFinalAccountsSide
        Public ReadOnly Property Caption As String
        Public ReadOnly Property Line As VelratoFinalAccountsLine
        ''' <summary>
        ''' Set by ApplyPlacement from the node's expansion. The projection uses it to choose which
        ''' column shows the amount.
        ''' </summary>
        Public Property HasDisplayedChildren As Boolean

        ''' <summary>
        ''' A header returns its stored section total. A line asks the projection for its placement
        ''' and shows the amount here only when it is not placed in the partial column, so each
        ''' line's amount appears in exactly one of the two columns.
        ''' </summary>
        Public ReadOnly Property TotalAmount As Decimal?
            Get
                If Line Is Nothing Then
                    Return _totalAmount
                End If
                Dim placement As VelratoFinalAccountsPlacement = SilaFinalAccountsTreeProjection.Placement(Line, HasDisplayedChildren)
                If placement.InPartial Then
                    Return Nothing
                End If
                Return placement.Amount
            End Get
        End Property

        ''' <summary>
        ''' The counterpart of TotalAmount. It is always empty for headers and carries the amount
        ''' only when the placement is in the partial column.
        ''' </summary>
        Public ReadOnly Property PartialAmount As Decimal?
            Get
                If Line Is Nothing Then
                    Return Nothing
                End If
                Dim placement As VelratoFinalAccountsPlacement = SilaFinalAccountsTreeProjection.Placement(Line, HasDisplayedChildren)
                If Not placement.InPartial Then
                    Return Nothing
                End If
                Return placement.Amount
            End Get
        End Property
    End Class
End Class
