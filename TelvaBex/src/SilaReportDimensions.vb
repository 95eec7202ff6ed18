Imports System.Runtime.CompilerServices
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

''' <summary>Report-side visibility rules for the cost-center, work-order, project and
''' branch dimensions, so every search screen gates them the same way. Hidden editors
''' are cleared so that they cannot keep filtering. Dimension columns are re-applied
''' after every layout restore through a rule registered once per grid view.</summary>
Public NotInheritable Class SilaReportDimensions
    ''' <summary>
    ''' Set once, under RulesLock, the first time any view registers a rule. One LayoutRestored
    ''' handler then serves every view.
    ''' </summary>
    Private Shared _layoutHandlerAttached As Boolean
    ''' <summary>One rule per GridView; the table is weak so closed forms drop out. The
    ''' lock is held only while registering or looking up a rule, never while it runs.</summary>
    Private Shared ReadOnly RegisteredRules As New ConditionalWeakTable(Of GridView, Action)
    Private Shared ReadOnly RulesLock As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Both conditions must hold: the scope is available and the cached setting is not explicitly
    ''' off.
    ''' </summary>
    Public Shared Function CostCentersVisible() As Boolean
        Return VelratoModuleAccessService.ScopeAvailable("CostCenters") AndAlso
            Not SilaCostCenterSettings.IsExplicitlyOffCached()
    End Function

    Public Shared Function WorkOrdersVisible() As Boolean
        Return VelratoModuleAccessService.ScopeAvailable("WorkOrders")
    End Function

    Public Shared Function ProjectsVisible() As Boolean
        Return SilaDimensionUi.ProjectsEnabled()
    End Function

    Public Shared Function BranchesVisible() As Boolean
        Return SilaBranchSession.Active()
    End Function

    ' A user locked to one tree (TreeCostID set with ChangeTreeCost=0).
    Public Shared Function UserLockedToCostCenter() As Boolean
        ' Without a user row the user is never treated as locked.
        If TelvaBexModule.UserDr Is Nothing Then Return False
        Return UserField("ChangeTreeCost") = 0 AndAlso UserField("TreeCostID") <> 0
    End Function

    ''' <summary>
    ''' A missing row, table or column, or any conversion failure, reads as 0. A user row without
    ''' TreeCostID is therefore never locked.
    ''' </summary>
    Private Shared Function UserField(column As String) As Decimal
        Try
            If TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing OrElse
                Not TelvaBexModule.UserDr.Table.Columns.Contains(column) Then Return 0
            Return Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr(column), Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A user locked to a tree keeps that selection even while the setting is explicitly off.
    ''' </summary>
    Private Shared Function ShouldClearCostCenter() As Boolean
        Return SilaCostCenterSettings.IsExplicitlyOffCached() AndAlso Not UserLockedToCostCenter()
    End Function

    ''' <summary>Shows or hides the cost-center name editor, its label and any companion
    ''' controls together. When the dimension is hidden the selection is reset (see
    ''' ResetCostCenterFilter).</summary>
    Public Shared Function WireCostCenterFilter(idEdit As Control, nameEdit As Control,
                                                label As Control,
                                                ParamArray companions() As Control) As Boolean
        Dim shown As Boolean = CostCentersVisible()
        SetVisible(shown, nameEdit, label)
        SetVisible(shown, companions)
        If Not shown Then ResetCostCenterFilter(idEdit, nameEdit)
        Return shown
    End Function

    ''' <summary>DevExpress layout variant of WireCostCenterFilter: the layout item and its
    ''' companion items follow the same visibility.</summary>
    Public Shared Function ApplyCostCenterLayoutFilter(idEdit As Control, nameEdit As Control,
                                                       item As LayoutControlItem,
                                                       ParamArray companionItems() As BaseLayoutItem) As Boolean
        ' Nothing is passed for the label because SetVisible skips null controls. The layout items
        ' below carry the visibility instead.
        Dim shown As Boolean = WireCostCenterFilter(idEdit, nameEdit, Nothing)
        ApplyLayoutItem(item, shown)
        If companionItems IsNot Nothing Then
            For Each loopItem In companionItems
                ApplyLayoutItem(loopItem, shown)
            Next
        End If
        Return shown
    End Function

    ''' <summary>Clears the cost-center editors while cost centers are hidden, the setting
    ''' is explicitly off and the user is not locked to a tree. Does nothing while cost
    ''' centers are visible.</summary>
    Public Shared Sub ResetCostCenterFilter(idEdit As Control, nameEdit As Control)
        ' Being hidden alone is not enough. If cost centers are hidden only because the scope is
        ' unavailable, and the setting is not explicitly off, the editors keep their values.
        If Not CostCentersVisible() AndAlso ShouldClearCostCenter() Then
            ClearEditors(idEdit, nameEdit)
        End If
    End Sub

    ''' <summary>Shows or hides a work-order pair, its label and optional extra controls;
    ''' when hidden, the pair and the extra controls are cleared as well.</summary>
    Public Shared Function WireWorkOrderFilter(idEdit As Control, nameEdit As Control,
                                               label As Control,
                                               ParamArray alsoClear() As Control) As Boolean
        Dim shown As Boolean = WorkOrdersVisible()
        SetVisible(shown, nameEdit, label)
        SetVisible(shown, alsoClear)
        If Not shown Then
            ' Unlike cost centers, a hidden work-order filter is always cleared, with no lock or
            ' setting check.
            ClearEditors(idEdit, nameEdit)
            ClearEditors(alsoClear)
        End If
        Return shown
    End Function

    Public Shared Function ApplyWorkOrderLayoutFilter(idEdit As Control, nameEdit As Control,
                                                      item As LayoutControlItem,
                                                      ParamArray companionItems() As BaseLayoutItem) As Boolean
        Dim shown As Boolean = WireWorkOrderFilter(idEdit, nameEdit, Nothing)
        ApplyLayoutItem(item, shown)
        If companionItems IsNot Nothing Then
            For Each loopItem In companionItems
                ApplyLayoutItem(loopItem, shown)
                Dim layoutItem = TryCast(loopItem, LayoutControlItem)
                If Not shown AndAlso layoutItem IsNot Nothing Then
                    ' A companion editor hosted only in the layout is cleared here too,
                    ' so no hidden selection is left behind.
                    ClearEditors(layoutItem.Control)
                End If
            Next
        End If
        Return shown
    End Function

    ''' <summary>
    ''' HideToCustomization is used only on items that have a parent. A parentless item just gets
    ''' Visibility Never.
    ''' </summary>
    Public Shared Sub ApplyLayoutItem(item As BaseLayoutItem, shown As Boolean)
        If item Is Nothing Then Return
        If shown Then
            item.Visibility = LayoutVisibility.Always
        ElseIf item.Parent IsNot Nothing Then
            item.HideToCustomization()
        Else
            item.Visibility = LayoutVisibility.Never
        End If
    End Sub

    Private Shared Sub SetVisible(shown As Boolean, ParamArray controls() As Control)
        If controls Is Nothing Then Return
        For Each ctl In controls
            If ctl IsNot Nothing Then ctl.Visible = shown
        Next
    End Sub

    ''' <summary>
    ''' Null arrays and null entries are skipped. Text is written only when non-empty, so an already
    ''' empty editor is left untouched.
    ''' </summary>
    Private Shared Sub ClearEditors(ParamArray controls() As Control)
        If controls Is Nothing Then Return
        For Each ctl In controls
            If ctl Is Nothing Then Continue For
            ' Pick-only combo boxes go back to their first entry instead of an empty text.
            Dim combo = TryCast(ctl, ComboBoxEdit)
            ' A pick-only combo with no items falls through to clearing its text.
            If combo IsNot Nothing AndAlso combo.Properties.Items.Count > 0 AndAlso
                combo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor Then
                If combo.SelectedIndex <> 0 Then combo.SelectedIndex = 0
            ElseIf ctl.Text <> "" Then
                ctl.Text = ""
            End If
        Next
    End Sub

    ''' <summary>Keeps the columns of dimensions the company does not use hidden and out of
    ''' the customization form. The rule is registered once per view (weakly) and
    ''' re-applied after every layout restore.</summary>
    Public Shared Sub ApplyDimensionColumns(view As GridView,
                                            Optional costCenterColumns() As GridColumn = Nothing,
                                            Optional projectColumns() As GridColumn = Nothing,
                                            Optional workOrderColumns() As GridColumn = Nothing,
                                            Optional branchColumns() As GridColumn = Nothing)
        If view Is Nothing Then Return
        ' Visibility is read once here and captured by the rule. Later layout restores reapply
        ' these same decisions until ApplyDimensionColumns is called again for the view.
        Dim costCentersShown As Boolean = CostCentersVisible()
        Dim projectsShown As Boolean = ProjectsVisible()
        Dim workOrdersShown As Boolean = WorkOrdersVisible()
        Dim branchesShown As Boolean = BranchesVisible()
        Dim rule As Action =
            Sub()
                ApplyColumns(costCenterColumns, costCentersShown)
                ApplyColumns(projectColumns, projectsShown)
                ApplyColumns(workOrderColumns, workOrdersShown)
                ApplyColumns(branchColumns, branchesShown)
            End Sub
        SyncLock RulesLock
            ' ConditionalWeakTable.Add throws on an existing key. Removing first lets a second
            ' call replace the view's earlier rule.
            RegisteredRules.Remove(view)
            RegisteredRules.Add(view, rule)
            If Not _layoutHandlerAttached Then
                AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OnLayoutRestored
                _layoutHandlerAttached = True
            End If
        End SyncLock
        ' Runs outside the lock, so the columns are set immediately as well as after each restore.
        rule()
    End Sub

    Private Shared Sub ApplyColumns(columns() As GridColumn, shown As Boolean)
        If columns Is Nothing Then Return
        For Each loopColumn In columns
            If loopColumn Is Nothing Then Continue For
            If shown Then
                ' A shown dimension only regains show/hide and customization access. Visible is
                ' not forced back on, so a restored layout keeps its own choice.
                loopColumn.OptionsColumn.AllowShowHide = True
                loopColumn.OptionsColumn.ShowInCustomizationForm = True
            Else
                ' Dimension this company does not carry: hide the column so end-user
                ' customization cannot show it again.
                loopColumn.Visible = False
                loopColumn.OptionsColumn.AllowShowHide = False
                loopColumn.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
    End Sub

    ' Re-applies the registered per-view rule after a layout restore; a disposed view is
    ' simply gone from the weak table.
    Private Shared Sub OnLayoutRestored(view As Object)
        ' Payloads that are not a GridView are ignored.
        Dim gridView = TryCast(view, GridView)
        If gridView Is Nothing Then Return
        Dim rule As Action = Nothing
        SyncLock RulesLock
            ' Returning inside SyncLock still releases the lock. A view with no registered rule is
            ' ignored.
            If Not RegisteredRules.TryGetValue(gridView, rule) Then Return
        End SyncLock
        rule()
    End Sub

End Class
