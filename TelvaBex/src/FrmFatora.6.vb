' Builds and shows a modal preview of how a manufacturing valuation changes costs, journal lines
' and cost allocations, then reports whether the user accepted it. Each non-empty table of the
' preview becomes a tab holding a read-only grid whose columns are created from that table,
' captioned in Arabic and given number formats. Cost columns are removed first when the user lacks
' cost permission. The dialog is widened to fit its widest grid and clamped to the screen. A
' summary label and confirm/cancel buttons complete the layout, and the method returns True only
' for an OK dialog result.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.AppearanceObjectPaint
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraRichEdit.Export.Rtf
Imports DevExpress.XtraTab
Imports ZaldaTor.ZaldaTor.SDK
Imports ExcelDataReader
Imports Newtonsoft.Json
Imports PrivaFen.PrivaFen
Imports EloamDllDemo
Imports System.Drawing.Imaging


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' linkedWithdrawal chooses which change table feeds both the cost tab and the summary count.
    ''' proposedApproved only changes the caption of the EffectiveDate column. readOnlyView leaves a
    ''' single button, captioned as close.
    ''' </summary>
    Private Function ShowManufacturingValuationPreviewDialog(preview As VelratoInventoryValuationPreview, proposedApproved As Boolean, linkedWithdrawal As Boolean, readOnlyView As Boolean) As Boolean
        ' Starts False so that every way of leaving the dialog other than an OK result is reported
        ' as not accepted.
        Dim accepted As Boolean = False
        ' The Using block disposes the dialog and every control added to it once ShowDialog
        ' returns, so the outcome is copied into accepted before disposal.
        Using dialog As New DevExpress.XtraEditors.XtraForm With {
            .Name = "ManufacturingValuationPreviewDialog",
            .Text = "معاينة أثر التصنيع على التكلفة والقيود الأصلية",
            .Icon = Me.Icon,
            .Size = New System.Drawing.Size(1050, 570),
            .MinimumSize = New System.Drawing.Size(760, 420),
            .StartPosition = FormStartPosition.CenterParent,
            .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True,
            .MinimizeBox = False
        }
            Dim tabs As New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill}
            ' All four pages are created even when their tables are empty, so the identity checks
            ' below (Is changesPage, Is negativeBalancesPage, and so on) can tell which table a
            ' loop pass is rendering.
            Dim changesPage As New VelratoManufacturingPreviewPage("cost")
            Dim negativeBalancesPage As New VelratoManufacturingPreviewPage("negative")
            Dim journalPage As New VelratoManufacturingPreviewPage("journal")
            Dim allocationPage As New VelratoManufacturingPreviewPage("allocation")
            ' The dialog's starting width of 1050 is the floor, so the later Math.Max can only
            ' widen the dialog.
            Dim suggestedWidth As Integer = dialog.Width
            ' Tabs are added in this array's order (cost, journal, allocation, negative balances),
            ' not in the order the pages were created above.
            For Each page As Tuple(Of DevExpress.XtraTab.XtraTabPage, DataTable) In {
                Tuple.Create(Of DevExpress.XtraTab.XtraTabPage, DataTable)(changesPage, If(linkedWithdrawal, preview.EffectiveChanges, preview.Changes)),
                Tuple.Create(Of DevExpress.XtraTab.XtraTabPage, DataTable)(journalPage, preview.JournalChanges),
                Tuple.Create(Of DevExpress.XtraTab.XtraTabPage, DataTable)(allocationPage, preview.AllocationChanges),
                Tuple.Create(Of DevExpress.XtraTab.XtraTabPage, DataTable)(negativeBalancesPage, preview.NegativeBalances)
            }
                ' An empty table gets neither a tab nor a grid. If all four are empty, the tab
                ' control is shown with no pages.
                If page.Item2.Rows.Count = 0 Then Continue For
                tabs.TabPages.Add(page.Item1)
                Dim displayTable As DataTable = page.Item2
                ' Without cost permission the table is copied, so removing columns never alters
                ' the preview's own tables. The negative-balances page is exempt and keeps all its
                ' columns.
                If Not ManufacturingBatchCanSeeCosts() AndAlso page.Item1 IsNot negativeBalancesPage Then
                    displayTable = page.Item2.Copy()
                    For Each costColumn As String In {"OldUnitCost", "NewUnitCost", "OldCostTotal", "NewCostTotal",
                                                      "OldDebit", "NewDebit", "OldCredit", "NewCredit",
                                                      "OldCurrencyDebit", "NewCurrencyDebit", "OldCurrencyCredit", "NewCurrencyCredit",
                                                      "OldAmount", "NewAmount", "DesiredValue", "AcceptedValue", "PendingValue"}
                        If displayTable.Columns.Contains(costColumn) Then displayTable.Columns.Remove(costColumn)
                    Next
                    If page.Item1 Is changesPage Then changesPage.Text = "الحركات المتأثرة"
                End If
                Dim grid As New DevExpress.XtraGrid.GridControl With {
                    .Name = If(page.Item1 Is changesPage, "ManufacturingValuationChanges", If(page.Item1 Is negativeBalancesPage, "ManufacturingValuationNegativeBalances", If(page.Item1 Is journalPage, "ManufacturingValuationJournalChanges", "ManufacturingValuationAllocationChanges"))),
                    .Dock = DockStyle.Fill,
                    .RightToLeft = RightToLeft.Yes,
                    .DataSource = displayTable
                }
                Dim view As New GridView()
                grid.MainView = view
                grid.ViewCollection.Add(view)
                ' Automatic column population is off, so only the columns still present in
                ' displayTable are added below. Columns removed for permission therefore never
                ' reappear.
                view.OptionsBehavior.AutoPopulateColumns = False
                view.OptionsBehavior.Editable = False
                view.OptionsView.ShowGroupPanel = False
                view.OptionsView.ShowFooter = True
                view.OptionsView.ColumnAutoWidth = True
                view.Appearance.HeaderPanel.Options.UseTextOptions = True
                view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                view.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                ' A tall header row combined with word wrap lets long Arabic captions break onto
                ' several lines instead of widening columns.
                view.ColumnPanelRowHeight = 58
                For Each sourceColumn As DataColumn In displayTable.Columns
                    view.Columns.AddVisible(sourceColumn.ColumnName)
                Next
                For Each shownColumn As GridColumn In view.Columns
                    SilaGridAlignment.CenterColumn(shownColumn)
                    shownColumn.AppearanceCell.Options.UseTextOptions = True
                    shownColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    shownColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                    shownColumn.AppearanceHeader.Options.UseTextOptions = True
                    shownColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                    shownColumn.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
                    shownColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    shownColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                    ' Fields not listed keep the grid's default caption. CountAnchor is hidden and
                    ' also withheld from the customization form, while ContributionID is only
                    ' hidden.
                    Select Case shownColumn.FieldName
                        Case "MovementID", "IDNumber" : shownColumn.Caption = "رقم الحركة"
                        Case "SourceFatoraID" : shownColumn.Caption = "رقم المصدر"
                        Case "SourceDocumentType" : shownColumn.Caption = "دفتر المصدر"
                        Case "EventKind" : shownColumn.Caption = "نوع الأثر"
                        Case "DesiredQuantity" : shownColumn.Caption = "الكمية المطلوبة"
                        Case "AcceptedQuantity" : shownColumn.Caption = "الكمية المسجلة"
                        Case "PendingQuantity" : shownColumn.Caption = "فرق الكمية"
                        Case "DesiredValue" : shownColumn.Caption = "القيمة المطلوبة"
                        Case "AcceptedValue" : shownColumn.Caption = "القيمة المسجلة"
                        Case "PendingValue" : shownColumn.Caption = "فرق القيمة"
                        Case "NominalDate" : shownColumn.Caption = "تاريخ المصدر"
                        ' The same column reads as the correction's effective date when
                        ' proposedApproved is True, and as the withdrawal date otherwise.
                        Case "EffectiveDate" : shownColumn.Caption = If(proposedApproved, "تاريخ نفاذ التصحيح", "تاريخ سحب الأثر")
                        Case "CountAnchor" : shownColumn.Visible = False : shownColumn.OptionsColumn.ShowInCustomizationForm = False
                        Case "SheetID", "DocumentType" : shownColumn.Caption = "رقم الدفتر"
                        Case "FatoraID" : shownColumn.Caption = "رقم الفاتورة"
                        Case "ItemID" : shownColumn.Caption = "رقم الصنف"
                        Case "OldCost", "OldUnitCost" : shownColumn.Caption = "تكلفة الوحدة السابقة"
                        Case "NewCost", "NewUnitCost" : shownColumn.Caption = "تكلفة الوحدة الجديدة"
                        Case "OldTotal", "OldCostTotal" : shownColumn.Caption = "إجمالي التكلفة السابق"
                        Case "NewTotal", "NewCostTotal" : shownColumn.Caption = "إجمالي التكلفة الجديد"
                        Case "Balance" : shownColumn.Caption = "الرصيد"
                        Case "QaidID" : shownColumn.Caption = "رقم القيد"
                        Case "JournalLineID" : shownColumn.Caption = "سطر القيد"
                        Case "TreeID" : shownColumn.Caption = "رقم الحساب"
                        Case "TreeCostID" : shownColumn.Caption = "رقم مركز التكلفة"
                        Case "CurrID" : shownColumn.Caption = "رقم العملة"
                        Case "ExchangeRate" : shownColumn.Caption = "سعر الصرف"
                        Case "OldDebit" : shownColumn.Caption = "المدين السابق"
                        Case "NewDebit" : shownColumn.Caption = "المدين الجديد"
                        Case "OldCredit" : shownColumn.Caption = "الدائن السابق"
                        Case "NewCredit" : shownColumn.Caption = "الدائن الجديد"
                        Case "OldCurrencyDebit" : shownColumn.Caption = "مدين العملة السابق"
                        Case "NewCurrencyDebit" : shownColumn.Caption = "مدين العملة الجديد"
                        Case "OldCurrencyCredit" : shownColumn.Caption = "دائن العملة السابق"
                        Case "NewCurrencyCredit" : shownColumn.Caption = "دائن العملة الجديد"
                        Case "OldAmount" : shownColumn.Caption = "المبلغ السابق"
                        Case "NewAmount" : shownColumn.Caption = "المبلغ الجديد"
                        Case "Component" : shownColumn.Caption = "بند التكلفة"
                        Case "ChangeKind" : shownColumn.Caption = "التغيير"
                        Case "OutputLineID" : shownColumn.Caption = "سطر الناتج"
                        Case "ContributionID" : shownColumn.Visible = False
                        Case "StoreID" : shownColumn.Caption = "رقم المخزن"
                        Case "SlahiaDate" : shownColumn.Caption = "تاريخ الصلاحية"
                    End Select
                    ' The lookup by FieldName always finds a column, because every grid column was
                    ' created from a column of displayTable.
                    Dim columnType As Type = displayTable.Columns(shownColumn.FieldName).DataType
                    ' Minimum widths by type are Date 84, Decimal 78, String 90 and anything else
                    ' 62. For example, three Decimal columns and two String columns need 3×78 +
                    ' 2×90 = 414 pixels.
                    shownColumn.MinWidth = If(columnType Is GetType(Date), 84, If(columnType Is GetType(Decimal), 78, If(columnType Is GetType(String), 90, 62)))
                    ' When cost columns were stripped, their names simply no longer occur among
                    ' the grid's columns, so only Balance, ExchangeRate and the unstripped
                    ' OldCost/NewCost/OldTotal/NewTotal can still be formatted here.
                    If Array.IndexOf(New String() {
                        "OldCost", "NewCost", "OldUnitCost", "NewUnitCost",
                        "OldTotal", "NewTotal", "OldCostTotal", "NewCostTotal",
                        "OldDebit", "NewDebit", "OldCredit", "NewCredit",
                        "OldCurrencyDebit", "NewCurrencyDebit", "OldCurrencyCredit", "NewCurrencyCredit",
                        "OldAmount", "NewAmount", "DesiredValue", "AcceptedValue", "PendingValue",
                        "Balance", "ExchangeRate"
                    }, shownColumn.FieldName) >= 0 Then
                        shownColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        ' ExchangeRate gets four decimals. Names containing "Cost" but not "Total"
                        ' (NewUnitCost, OldCost) get six decimals. Everything else gets three:
                        ' OldCostTotal contains "Total" and so falls to n3, as does OldDebit.
                        shownColumn.DisplayFormat.FormatString = If(shownColumn.FieldName = "ExchangeRate", "n4", If(shownColumn.FieldName.Contains("Cost") AndAlso Not shownColumn.FieldName.Contains("Total"), "n6", "n3"))
                    End If
                Next
                ' Only the allocation grid gets this display-text handler, attached before the
                ' grid is placed on its page.
                If page.Item1 Is allocationPage Then AddHandler view.CustomColumnDisplayText, AddressOf SilaGridAlignment.ShowSingleLineColumnTotal
                page.Item1.Controls.Add(grid)
                ' Hidden columns drop out of VisibleColumns, so CountAnchor and ContributionID add
                ' no width. For example, sixteen String columns need 16×90 + 76 = 1516 pixels,
                ' while ten Decimal columns need 856, which leaves the width at 1050.
                suggestedWidth = Math.Max(suggestedWidth, view.VisibleColumns.Cast(Of GridColumn)().Sum(Function(visibleColumn) visibleColumn.MinWidth) + 76)
            Next
            ' The width is capped at the screen's working width minus 20, but never below the 760
            ' minimum. With a working width of 1366 the cap is 1346, so 1516 shrinks to 1346.
            dialog.Width = Math.Min(suggestedWidth, Math.Max(dialog.MinimumSize.Width, Screen.FromControl(Me).WorkingArea.Width - 20))
            ' This test uses preview.Changes even when linkedWithdrawal showed EffectiveChanges.
            ' In every other case the first tab added stays selected.
            If preview.Changes.Rows.Count = 0 AndAlso preview.NegativeBalances.Rows.Count > 0 Then tabs.SelectedTabPage = negativeBalancesPage
            Dim summary As DevExpress.XtraEditors.LabelControl
            ' The negative-balance count is appended only when there is at least one such row. The
            ' memo date is taken as the text currently in DocumentDate.
            summary = New DevExpress.XtraEditors.LabelControl With {
                .Dock = DockStyle.Top,
                .Height = 56,
                .Padding = New Padding(10, 4, 10, 4),
                .AutoSizeMode = LabelAutoSizeMode.Horizontal,
                .Text = "تاريخ المذكرة: " & DocumentDate.Text & Environment.NewLine &
                "حركات التكلفة: " & If(linkedWithdrawal, preview.EffectiveChanges, preview.Changes).Rows.Count & "  ·  تعديلات القيد: " & preview.JournalChanges.Rows.Count & "  ·  توزيع التكلفة: " & preview.AllocationChanges.Rows.Count &
                If(preview.NegativeBalances.Rows.Count > 0, "  ·  أرصدة سالبة للمراجعة: " & preview.NegativeBalances.Rows.Count, "")}
            summary.Name = "ManufacturingValuationSummary"
            summary.Appearance.Options.UseTextOptions = True
            summary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            summary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            ' The panel is right-to-left with a left-to-right flow, so the buttons follow the
            ' form's right-to-left direction.
            Dim buttons As New FlowLayoutPanel() With {
                .Dock = DockStyle.Bottom,
                .Height = 46,
                .Padding = New Padding(8),
                .RightToLeft = Windows.Forms.RightToLeft.Yes,
                .FlowDirection = FlowDirection.LeftToRight
            }
            Dim confirmButton As New VelratoManufacturingDialogCommand("Confirm") With {.Name = "ConfirmManufacturingValuation"}
            Dim cancelButton As New VelratoManufacturingDialogCommand("Cancel") With {.Name = "CancelManufacturingValuation"}
            ' In read-only mode the confirm button is relabelled as close and is the only button.
            ' It also becomes the CancelButton below, so Esc activates it.
            If readOnlyView Then
                confirmButton.Text = "إغلاق"
                confirmButton.AccessibleName = confirmButton.Text
                buttons.Controls.Add(confirmButton)
            Else
                buttons.Controls.Add(confirmButton)
                buttons.Controls.Add(cancelButton)
            End If
            ' The Fill-docked tabs are added before the Top and Bottom controls so that docking
            ' gives the summary and buttons their strips first. Adding tabs last would let the
            ' grids extend underneath them.
            dialog.Controls.Add(tabs)
            dialog.Controls.Add(summary)
            dialog.Controls.Add(buttons)
            dialog.CancelButton = If(readOnlyView, DirectCast(confirmButton, IButtonControl), CType(cancelButton, IButtonControl))
            ' Only DialogResult.OK counts as acceptance. Any other result, including closing from
            ' the title bar, leaves accepted False.
            accepted = dialog.ShowDialog(Me) = DialogResult.OK
        End Using

        ' Read after the Using block has disposed the dialog, so the result depends only on the
        ' captured Boolean.
        Return accepted
    End Function

End Class
