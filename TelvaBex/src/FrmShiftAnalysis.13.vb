' Checks a user's permission to open a document sheet and configures the DevExpress grids of the
' shift analysis form. CheckDocumentSecurity reads the user's flag for the document type from
' TelvaBexModule.UserDr. When that flag is 1, a SQL existence query must confirm that the sheet
' belongs to the user's group; on denial it shows a message box and returns False. The grid
' helpers act only on the GridView passed in: one applies a read-only, centred, memo-edited style;
' one sizes the visible columns from widths derived from field names and captions and shares out
' any spare client width; one groups cash and bank tabs by TreeName. The two width functions both
' depend on IsShiftGridNumericColumn, so numeric columns are checked before any name rule.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports DevExpress.Spreadsheet

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

#Region "001 Security Check / Permission ======================================"

    ''' <summary>
    ''' Checks if the current user has permission for the given document type and sheet.
    ''' When the user's flag for the document type is 1, the sheet must belong to the user's group.
    ''' Uses OBJ.CheckRecordExsist to look up the group's sheets.
    ''' Shows a message and returns False when permission is missing.
    ''' </summary>
    Private Function CheckDocumentSecurity(ByVal formTypeNumber As Long,
                                           ByVal documentTypeSheet As Long) As Boolean
        ' Starting at 1 means a formTypeNumber that no Case matches still goes through the
        ' group-sheet query below rather than being denied outright.
        Dim BarValue As Decimal = 1
        Try
            ' With no loaded user row, access is granted at once, with no query and no message.
            If TelvaBexModule.UserDr Is Nothing Then Return True

            ' Each Case maps a document type number to the user-row column holding that type's
            ' flag. Case 24 sits between 7 and 8, but the cases are exclusive values, so their
            ' order has no effect.
            Select Case formTypeNumber
                Case 1
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraPay"))
                Case 2
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraShra"))
                Case 3
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraReturnPay"))
                Case 4
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraReturnShra"))
                Case 5
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraTempPay"))
                Case 6
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraFirst"))
                Case 7
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarItemJard"))
                Case 24
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarItemJardMemo"))
                Case 8
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarEsalQabd"))
                Case 9
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarEsalSarf"))
                Case 10
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraStore"))
                Case 11
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarQaidMaly"))
                Case 12
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarEsalTahweel"))
                Case 13
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraTempShra"))
                Case 14
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraEntaj"))
                Case 15
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraSarf"))
                Case 16
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraEstelam"))
                Case 17
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraGarmetraPayNo"))
                Case 18
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarFatoraGarmetraShraNo"))
                Case 19
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarCurrencyEsalShra"))
                Case 20
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarCurrencyEsalPay"))
                Case 21
                    BarValue = TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("BarWelvezoEsalHajez"))
            End Select

            ' Only a flag of exactly 1 adds the sheet restriction. A flag of 0 skips the query and
            ' is denied below, and any other value skips the query and is allowed. For example, a
            ' flag of 2 returns True without touching TblSheet.
            If BarValue = 1 Then
                ' The row must be a sheet not marked deleted (Del<>1), of this document type, with
                ' this SheetID, and listed in TblGroupAndSheet for the GroupNo of the current
                ' TelvaBexModule.User. The values are concatenated into the SQL text.
                Dim SqlText As Object = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & TelvaBexModule.OBJ.ToDec(formTypeNumber) & " " &
                    "AND SheetID=" & TelvaBexModule.OBJ.ToDec(documentTypeSheet) & " " &
                    "AND SheetID IN (" &
                        "SELECT SheetID FROM TblGroupAndSheet " &
                        "WHERE GroupNo=(" &
                            "SELECT GroupNo FROM TblUser WHERE UserNo=" & TelvaBexModule.User & "))"

                ' No matching row turns a restricted flag into a denial.
                If Not TelvaBexModule.OBJ.CheckRecordExsist(SqlText) Then
                    BarValue = 0
                End If
            End If
        Catch
            ' Any exception is treated as a denial, including a missing flag column in the user
            ' row or a failing query, so errors never grant access.
            BarValue = 0
        End Try

        ' The message box is shown here before False is returned, so callers get a denial that the
        ' user has already been told about.
        If BarValue = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة",
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "058 Grid Styling & Column Helpers ========================================"

    ''' <summary>
    ''' Get decimal value from grid cell, safely handling type conversion.
    ''' </summary>
    Private Function GetCellDecimal(ByVal view As GridView, ByVal rowHandle As Integer,
                                    ByVal fieldName As String) As Decimal
        Try
            ' A field that is not a column of the view returns 0 without reading the row.
            If view.Columns.ColumnByFieldName(fieldName) Is Nothing Then Return 0D
            Return TelvaBexModule.OBJ.ToDec(view.GetRowCellValue(rowHandle, fieldName))
        Catch
            ' A failed read or conversion also yields 0, so a caller cannot tell a missing or bad
            ' value from a real zero.
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Apply the standard grid styling to any GridView.
    ''' Centers columns, enables footer, group panel, auto-filter.
    ''' Adds a RepositoryItemMemoEdit for all columns.
    ''' </summary>
    Private Sub ApplyVelratoGridStyle(ByVal view As GridView)
        ' Adding rows, deleting rows and editing are all switched off, so the grid only displays
        ' data.
        view.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        view.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True

        ' The focused-cell highlight is turned off, so focus shows on the row rather than on a
        ' single cell.
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DrawFocusRectStyle.CellFocus

        view.OptionsView.ShowAutoFilterRow = True
        view.OptionsView.ShowFooter = True
        view.OptionsView.ShowGroupPanel = True
        ' Auto width is turned off so that columns keep their set widths; when they overflow, the
        ' automatic horizontal scroll bar takes over.
        view.OptionsView.ColumnAutoWidth = False
        view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        view.GroupPanelText = "اسحب العمود هنا للتجميع"

        ' Master-detail is enabled, but the detail tabs are hidden and empty details cannot be
        ' expanded.
        view.OptionsDetail.EnableMasterViewMode = True
        view.OptionsDetail.ShowDetailTabs = False
        view.OptionsDetail.AllowExpandEmptyDetails = False

        view.Appearance.HeaderPanel.Options.UseTextOptions = True
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.Options.UseTextOptions = True
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.FocusedRow.Options.UseTextOptions = True
        view.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.SelectedRow.Options.UseTextOptions = True
        view.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupRow.Options.UseTextOptions = True
        view.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.FooterPanel.Options.UseTextOptions = True
        view.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupFooter.Options.UseTextOptions = True
        view.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        ' The print appearance repeats the screen's centring for printed headers, rows, group rows
        ' and footers.
        view.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        view.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        view.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.Row.Options.UseTextOptions = True
        view.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.GroupRow.Options.UseTextOptions = True
        view.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        view.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        ' Printed output includes detail views and the active filter text, and goes through a
        ' print preview.
        view.OptionsPrint.PrintDetails = True
        view.OptionsPrint.PrintFilterInfo = True
        view.OptionsPrint.PrintPreview = True

        ' Create a memo edit repository item for all cells
        Dim rMemo As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        ' The editor has to be registered with the GridControl before columns can use it. Each
        ' call creates and adds a new item, so styling the same view twice leaves two items in the
        ' repository.
        view.GridControl.RepositoryItems.Add(rMemo)

        ' Only columns that exist at the time of the call are styled. Columns added later keep
        ' their default focus, read-only and alignment settings.
        For Each c As GridColumn In view.Columns
            c.OptionsColumn.AllowFocus = False
            c.OptionsColumn.ReadOnly = True
            c.AppearanceCell.Options.UseTextOptions = True
            c.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            c.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            c.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            c.AppearanceHeader.Options.UseTextOptions = True
            c.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            c.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            ' One shared memo editor shows every cell as wrapped, multi-line text, and it works
            ' with the WordWrap setting above.
            c.ColumnEdit = rMemo   ' for ALL columns
        Next
    End Sub

    ''' <summary>
    ''' Gives each visible column a minimum width and a grown width, then spreads any unused client
    ''' width across them. It returns early for a null view or when no column is visible.
    ''' </summary>
    Private Sub ApplyShiftGridColumnWidthPolicy(ByVal view As GridView)
        If view Is Nothing Then Exit Sub

        view.OptionsView.ColumnAutoWidth = False
        view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        view.Appearance.HeaderPanel.Options.UseTextOptions = True
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.Options.UseTextOptions = True
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.FooterPanel.Options.UseTextOptions = True
        view.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupRow.Options.UseTextOptions = True
        view.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupFooter.Options.UseTextOptions = True
        view.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        ' Hidden columns are left out. Ordering by VisibleIndex makes the leftover pixels below go
        ' to the first columns in display order.
        Dim visibleCols As List(Of GridColumn) = view.Columns.Cast(Of GridColumn)() _
            .Where(Function(c) c.Visible) _
            .OrderBy(Function(c) c.VisibleIndex) _
            .ToList()

        If visibleCols.Count = 0 Then Exit Sub

        Dim totalWidth As Integer = 0
        For Each col As GridColumn In visibleCols
            Dim minimumWidth As Integer = GetShiftGridMinWidth(col)
            ' The preferred width is raised to the minimum if it is lower, so a column is never
            ' sized below its MinWidth.
            Dim preferredWidth As Integer = Math.Max(GetShiftGridPreferredWidth(col), minimumWidth)

            col.MinWidth = minimumWidth
            ' Widths only grow here; a column already wider than its preferred width keeps its
            ' current width.
            col.Width = Math.Max(col.Width, preferredWidth)
            col.AppearanceCell.Options.UseTextOptions = True
            col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            col.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            col.AppearanceHeader.Options.UseTextOptions = True
            col.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            col.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            totalWidth += col.Width
        Next

        ' The method reserves 24 pixels of the control's client width. A view with no GridControl
        ' gets 0, which ends the method on the next check.
        Dim availableWidth As Integer = If(view.GridControl Is Nothing, 0, view.GridControl.ClientSize.Width - 24)
        ' When the columns already fill or exceed the space, nothing is stretched and the
        ' horizontal scroll bar handles the overflow.
        If availableWidth <= totalWidth Then Exit Sub

        Dim extraWidth As Integer = availableWidth - totalWidth
        ' For example, 103 spare pixels over 4 columns give 25 each with a remainder of 3, so the
        ' first three columns get 26. That totals 103.
        Dim widthPerColumn As Integer = CInt(Math.Floor(CDbl(extraWidth) / visibleCols.Count))
        Dim remainder As Integer = extraWidth Mod visibleCols.Count

        For Each col As GridColumn In visibleCols
            col.Width += widthPerColumn
            If remainder > 0 Then
                col.Width += 1
                remainder -= 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Numeric columns get a minimum of 70 pixels and all others 90, which is why numeric columns
    ''' can be narrower than text columns.
    ''' </summary>
    Private Function GetShiftGridMinWidth(ByVal col As GridColumn) As Integer
        If IsShiftGridNumericColumn(col) Then Return 70
        Return 90
    End Function

    ''' <summary>
    ''' The checks run in order and the first match wins. Numeric columns get 80 even if their name
    ''' contains Note. ItemName and TreeName get 150 before the general Name rule, so a field such
    ''' as CustomerName falls to 120, and a plain field with a caption longer than 14 characters
    ''' also gets 120.
    ''' </summary>
    Private Function GetShiftGridPreferredWidth(ByVal col As GridColumn) As Integer
        ' Null field names and captions are turned into empty strings so the IndexOf and Contains
        ' checks below cannot fail on them.
        Dim fieldName As String = If(col.FieldName, "")
        Dim captionText As String = If(col.Caption, "")

        If IsShiftGridNumericColumn(col) Then Return 80
        If fieldName.IndexOf("Note", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse captionText.Contains("ملاحظة") _
            OrElse captionText.Contains("البيان") Then
            Return 170
        End If

        If fieldName.IndexOf("Member", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse captionText.Contains("المشار") Then
            Return 170
        End If

        If fieldName.IndexOf("TreeName", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse fieldName.IndexOf("Account", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse captionText.Contains("الحساب") Then
            Return 150
        End If

        If fieldName.IndexOf("ItemName", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse captionText.Contains("الصنف") Then
            Return 150
        End If

        If fieldName.IndexOf("Name", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse captionText.Length > 14 Then
            Return 120
        End If

        Return 95
    End Function

    ''' <summary>
    ''' A column counts as numeric if IsAmountField or IsCountField accept its field name, or if its
    ''' data type is one of the five numeric CLR types listed. A null column is not numeric.
    ''' </summary>
    Private Function IsShiftGridNumericColumn(ByVal col As GridColumn) As Boolean
        If col Is Nothing Then Return False

        Return IsAmountField(col.FieldName) OrElse
               IsCountField(col.FieldName) OrElse
               col.ColumnType Is GetType(Integer) OrElse
               col.ColumnType Is GetType(Long) OrElse
               col.ColumnType Is GetType(Decimal) OrElse
               col.ColumnType Is GetType(Double) OrElse
               col.ColumnType Is GetType(Single)
    End Function

    ''' <summary>
    ''' Applies only to Khazena and BankMovement tabs. For those it makes TreeName the single
    ''' ascending group level and removes the Melsavel totals.
    ''' </summary>
    Private Sub EnforceRequiredShiftGrouping(ByVal info As ShiftTabInfo)
        If info Is Nothing OrElse info.View Is Nothing Then Exit Sub

        ' Tabs of any other kind keep whatever grouping they already have.
        If info.Kind <> ShiftTabKind.Khazena AndAlso info.Kind <> ShiftTabKind.BankMovement Then Exit Sub

        Dim colName As GridColumn = info.View.Columns.ColumnByFieldName("TreeName")
        If colName Is Nothing Then Exit Sub
        ' A TreeName column that is both hidden and kept out of the customization form is left
        ' alone, so grouping is never forced onto a column the user cannot reach.
        If Not colName.OptionsColumn.ShowInCustomizationForm AndAlso Not colName.Visible Then Exit Sub

        ' Clearing first ensures that TreeName, at GroupIndex 0, is the only grouping level, not
        ' one added on top of an existing one.
        info.View.ClearGrouping()
        colName.Visible = True
        colName.GroupIndex = 0
        colName.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

        ' Melsavel totals are removed from both the footer and the group rows, so the grouped view
        ' shows no summed Melsavel values.
        Dim effectDebitCol As GridColumn = info.View.Columns.ColumnByFieldName("Melsavel")
        If effectDebitCol IsNot Nothing Then
            effectDebitCol.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.None
        End If

        ' The loop walks backwards so that RemoveAt does not shift the indices still to be
        ' visited. Field names are matched without regard to case.
        For i As Integer = info.View.GroupSummary.Count - 1 To 0 Step -1
            Dim groupSummaryItem As GridGroupSummaryItem = TryCast(info.View.GroupSummary(i), GridGroupSummaryItem)
            If groupSummaryItem IsNot Nothing AndAlso
               String.Equals(groupSummaryItem.FieldName, "Melsavel", StringComparison.OrdinalIgnoreCase) Then
                info.View.GroupSummary.RemoveAt(i)
            End If
        Next
    End Sub

#End Region

End Class
