' Manages the order-tracking grid's money columns, its difference columns and its quick-filter
' chips. Value columns are hidden and kept out of the customization form when _showValues is
' false. After a saved layout is restored for either grid view, those rules are queued to run
' again so the restored layout cannot undo them. Each chip's caption shows how many loaded order
' rows pass the filter with the chip's index.
Imports System.Data
Imports System.Globalization
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property InitialPurchaseSide As Boolean?

    ''' <summary>
    ''' Any exception from the permission check counts as no permission, so amounts stay hidden when
    ''' the check fails.
    ''' </summary>
    Private Shared Function CanViewValues() As Boolean
        Try
            Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        Catch
            Return False
        End Try
    End Function

    Private Sub ApplyOrderValueRules()
        Dim columns() As GridColumn = {colOrderedValue, colFulfilledValue, colBilledValue, colRemainingValue}

        For Each column As GridColumn In columns
            column.OptionsColumn.AllowShowHide = _showValues
            column.OptionsColumn.ShowInCustomizationForm = _showValues
            ' Columns are only ever hidden here, never shown again, so a layout restore cannot
            ' reveal amounts.
            If Not _showValues Then
                column.Visible = False
            End If
        Next
    End Sub

    Private Sub OrderTrackingLayoutRestored(view As Object)
        If view IsNot OrdersView AndAlso view IsNot LinesView Then Return
        ' BeginInvoke throws if the window handle does not exist, so disposed or not-yet-shown
        ' forms are skipped.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return

        If view Is OrdersView Then
            ' Deferred through the message queue so the rules run after the current layout-restore
            ' call returns.
            BeginInvoke(CType(Sub() ApplyOrderValueRules(), MethodInvoker))
        End If
        BeginInvoke(CType(Sub() ShowDifferenceColumnsAfterLayout(), MethodInvoker))
    End Sub

    Private Sub ShowDifferenceColumnsAfterLayout()
        ' The flag is set only when a column was actually made visible. If both columns were
        ' already visible, later restores check them again.
        If _differenceColumnsShownOnce Then
            Return
        End If

        If Not colDifferenceQty.Visible Then
            _differenceColumnsShownOnce = True
            colDifferenceQty.Visible = True
            ' Places the difference column just after remaining: if colRemainingQty is at visible
            ' index 5, colDifferenceQty goes to 6.
            colDifferenceQty.VisibleIndex = colRemainingQty.VisibleIndex + 1
        End If

        If Not colLineDifference.Visible Then
            _differenceColumnsShownOnce = True
            colLineDifference.Visible = True
            colLineDifference.VisibleIndex = colLineRemaining.VisibleIndex + 1
        End If
    End Sub

    Private Sub FrmOrderTracking_ValueRulesClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Detaches from the shared layout event so a closed form stops receiving restores.
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderTrackingLayoutRestored
    End Sub

    Private Function QuickChips() As CheckButton()
        ' The order of this array sets each chip's filter number: ChipAll is 0, ChipBillDone is 5.
        Return New CheckButton() {ChipAll, ChipFulfilWaiting, ChipFulfilPartial, ChipFulfilDone, ChipBillWaiting, ChipBillDone}
    End Function

    Friend Shared Function QuickFilterMatches(row As DataRow, quickFilter As Integer) As Boolean
        ' Filter 0, or a missing row, matches every row, so the first chip counts all rows.
        If quickFilter <= 0 OrElse row Is Nothing Then Return True
        Dim orderState As Integer = SilaOrderWorkflowSql.ToInt(row("OrderState"))
        Dim fulfilState As Integer = SilaOrderWorkflowSql.ToInt(row("FulfilState"))
        Dim closed As Boolean = orderState = 3
        Select Case quickFilter
            Case 1 : Return orderState = 1 AndAlso fulfilState <> 2
            Case 2 : Return Not closed AndAlso fulfilState = 1
            Case 3 : Return Not closed AndAlso fulfilState = 2
            Case 4
                ' A table without BillingPolicy falls back to policy 1. Under policy 2 or 3,
                ' ordered 10 and billed 4 matches while OrderState is 1; other policies compare
                ' fulfilled quantity with billed quantity instead.
                Dim pol As Integer = If(row.Table.Columns.Contains("BillingPolicy"), SilaOrderWorkflowSql.ToInt(row("BillingPolicy")), 1)
                If pol = 2 OrElse pol = 3 Then
                    Return orderState = 1 AndAlso SilaOrderWorkflowSql.ToDec(row("OrderedQty")) > SilaOrderWorkflowSql.ToDec(row("BilledQty"))
                End If
                Return Not closed AndAlso SilaOrderWorkflowSql.ToDec(row("FulfilledQty")) > SilaOrderWorkflowSql.ToDec(row("BilledQty"))
            Case 5 : Return Not closed AndAlso SilaOrderWorkflowSql.ToInt(row("BillState")) = 2
            Case Else : Return True
        End Select
    End Function

    Private Sub UpdateQuickChips()
        ' The three middle labels change wording when SideEditor index is 1, 2 or anything else.
        Dim names As String() = {"الكل",
            If(SideEditor.SelectedIndex = 1, "بانتظار الاستلام", If(SideEditor.SelectedIndex = 2, "بانتظار التسليم", "بانتظار التنفيذ")),
            If(SideEditor.SelectedIndex = 1, "مستلَم جزئيًا", If(SideEditor.SelectedIndex = 2, "مسلَّم جزئيًا", "منفَّذ جزئيًا")),
            If(SideEditor.SelectedIndex = 1, "مستلَم بالكامل", If(SideEditor.SelectedIndex = 2, "مسلَّم بالكامل", "منفَّذ بالكامل")),
            "بانتظار الفوترة", "مفوتر بالكامل"}
        Dim table As DataTable = TryCast(OrdersGrid.DataSource, DataTable)
        Dim chips() As CheckButton = QuickChips()
        QuickFilters.SuspendLayout()
        Try
            For i As Integer = 0 To chips.Length - 1
                ' With no DataTable bound, every chip shows a count of 0.
                Dim count As Integer = If(table Is Nothing, 0, table.Rows.Cast(Of DataRow)().Count(Function(r) QuickFilterMatches(r, i)))
                chips(i).AccessibleName = names(i)
                chips(i).Text = names(i) & " (" & count.ToString(CultureInfo.InvariantCulture) & ")"
                ' Width is the best-fit width plus 8, but never less than 104.
                chips(i).Width = Math.Max(chips(i).CalcBestSize().Width + 8, 104)
            Next
        Finally
            ' Runs in Finally so layout is resumed even if counting throws.
            QuickFilters.ResumeLayout(True)
        End Try
    End Sub

End Class
