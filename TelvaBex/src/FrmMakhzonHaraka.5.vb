' Resets, prints and filters a stock-movement report grid, and manages which single item the
' report is limited to. An item is chosen either through the search dialog or by typing an ID and
' pressing Enter; ApplyReportItemSelection checks it against the current item scope and the
' database, then writes ID, name and barcode while _applyingReportItemSelection is set. Any real
' change to the item clears the grid and the footer totals through ClearReportItemResults.
' _itemSelectionRevision is shared state that resets, ID edits, clears and form closing advance,
' so a pick captured before such an event is rejected. Printing builds a titled frame from the
' applied filters and footer totals and shows it in a modal preview.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports System.Data.SqlClient

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Maps a column's field name to a fixed integer weight for printing; any field not listed
    ''' falls through to 90, so a new column still gets a value without a new case.
    ''' </summary>
    Private Shared Function MovementPrintWeight(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "ItemName"
                Return 230
            Case "TreeName"
                Return 170
            Case "FatoraNote"
                Return 120
            Case "DocumentDateTime"
                Return 185
            Case "DocumentTypeName"
                Return 125
            Case "StoreName", "CarIDNo", "SlahiaDate", "Sum", "ItemCostSum"
                Return 90
            Case "DocumentNo", "ItemID"
                Return 120
            Case "Sar", "ItemCost"
                Return 80
            Case "KmiaShra", "KmiaPay", "Melsavel"
                Return 70
            Case "UnitName"
                Return 60
            Case Else
                Return 90
        End Select
    End Function

    ''' <summary>
    ''' Returns Nothing, meaning no document-type filter, when nothing or the first entry is
    ''' selected; BtnNew inserts the "all invoices" entry at index 0 for this. If the selected entry
    ''' can't be read as a type value, a positive SheetID quietly drops the filter; otherwise an
    ''' ArgumentException is thrown, which callers must be ready to handle.
    ''' </summary>
    Private Function ReadSelectedDocumentType() As Integer?
        If DocumentTypeName.SelectedIndex <= 0 Then
            Return Nothing
        End If

        Dim documentType As Integer
        If Not SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.SelectedItem, documentType) Then
            If TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing) > 0 Then
                Return Nothing
            End If

            Throw New ArgumentException("أعد اختيار نوع المستند من القائمة قبل البحث.")
        End If

        Return documentType
    End Function

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        ' Advancing the revision first makes any item pick still in flight fail its currency
        ' check.
        _itemSelectionRevision += 1
        Dim db As String
        ' Store ID and name are captured before ClearControls wipes them, and are restored only
        ' when the store name editor is disabled, so a locked store survives the reset.
        Dim StoreTxt = StoreID.Text
        Dim StoreNameTxt = StoreName.Text
        Dim StopStore = StoreName.Enabled = False
        _resettingReportFilters = True
        _selectedItemCategoryID = Nothing
        TelvaBexModule.OBJ.ClearControls(Me, "CLEAR")
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        If StopStore Then
            StoreID.Text = StoreTxt
            StoreName.Text = StoreNameTxt
        End If
        _resettingReportFilters = False
        If _itemFilterController IsNot Nothing Then
            _itemFilterController.Clear()
        End If

        ' Applies the user's own cost centre as the default whenever it is non-zero.
        If Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("TreeCostID") <> 0 Then
            TreeCostID.Text = TelvaBexModule.UserDr("TreeCostID")
            TreeCostName.Text = TelvaBexModule.OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & TelvaBexModule.UserDr("TreeCostID"), "TreeCostName")
        End If

        ' The cost centre can be changed only when the user has form access and their
        ' ChangeTreeCost value is non-zero.
        If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse
           (Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If

        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        GridControl1.DataSource = Nothing
        ' The date range defaults to the fiscal year start through today.
        FromDate.EditValue = SilaInventoryReportDateDefaults.FiscalYearStart(TelvaBexModule.ProgDr, Today)

        ToDate.EditValue = Today

        ' A fixed set of document type codes is excluded, and the workflow settings can hide
        ' further types.
        db = "SELECT * FROM TblDocumentType WHERE DocumentType<>7 AND DocumentType<>8 AND DocumentType<>9 AND DocumentType<>11 AND DocumentType<>12 AND DocumentType<>19 AND DocumentType<>20 AND DocumentType<>21" & VelratoOrderWorkflowSettings.HiddenDocumentTypeFilter("DocumentType", "AND") & "ORDER BY DocumentType"
        TelvaBexModule.OBJ.FillDxList(DocumentTypeName, db, "DocumentTypeName", "DocumentType")
        ' The "all invoices" entry is inserted after the list is filled so it sits at index 0,
        ' which ReadSelectedDocumentType treats as no filter.
        DocumentTypeName.Properties.Items.Insert(0, "كل الفواتير")
        DocumentTypeName.SelectedIndex = 0
        FatoraType.SelectedIndex = 0
        If ItemOnPayFilter IsNot Nothing AndAlso ItemOnPayFilter.Properties.Items.Count > 0 Then
            ItemOnPayFilter.SelectedIndex = 0
        End If
        ' EnsureReportPresentation is called before the footer presenter is used.
        EnsureReportPresentation()
        _reportFooterPresenter.Clear()
        ItemName.Select()
    End Sub

    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        EnsureReportPresentation()
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "تقرير حركة المخزون",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }

        ' The order line is added only when both the sheet and invoice IDs are positive.
        If SelectedOrderSheetID > 0L AndAlso SelectedOrderFatoraID > 0L Then
            frame.FilterLines.Add("حركة المخزون للأمر رقم " & OrderScopeCaption())
        End If

        ' The filter title stored at the last search takes precedence; once ClearReportItemResults
        ' resets it to Nothing, printing falls back to a fresh snapshot of the filter controls.
        frame.AddFilters(If(_appliedReportFilterTitle, _reportFilterPresentation.Snapshot()))
        ' The dictionary links the incoming and outgoing quantity footer labels to the KmiaShra
        ' and KmiaPay columns.
        frame.AddFooterModel(
            _reportFooterPresenter.Model,
            AddressOf _reportFooterPresenter.FormatMetric,
            New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                {"الكمية|الوارد", "KmiaShra"},
                {"الكمية|الصادر", "KmiaPay"}
            }
        )
        Return frame
    End Function

    ''' <summary>
    ''' Prints through a new PrintingSystem with the grid as the component; right-to-left layout and
    ''' the report frame are applied before the document is created.
    ''' </summary>
    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim Print As New PrintableComponentLink(ps)
        ps.Links.Add(Print)
        Print.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(Print)
        PreparePrintLink(Print)
        Print.RightToLeftLayout = True
        VelratoReportFrame.Apply(Print, BuildPrintFrame())
        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة المخزون"

        ' The link is set as the viewer's source before CreateDocument so the preview shows the
        ' generated pages.
        FrmReport.docViewer.DocumentSource = Print
        FrmReport.docViewer.Refresh()
        Print.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The shared viewer's source is cleared before the link and printing system are disposed,
        ' so the viewer is not left holding a disposed link.
        FrmReport.docViewer.DocumentSource = Nothing
        Print.Dispose()
        ps.Dispose()
        TelvaBexModule.SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]   عند الساعة: " & Now & " ")
    End Sub

    ''' <summary>
    ''' Runs on both row-count and column-filter changes, so footer totals follow only the rows
    ''' still visible after grid filtering; with no rows the footer is cleared, and any exception is
    ''' ignored, leaving the footer as it was.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.RowCountChanged, GridView1.ColumnFilterChanged
        Try
            Dim dt = SilaInventoryReportQueryPolicy.CopyFilteredRows(GridView1)
            EnsureReportPresentation()
            If Not IsDBNull(dt) AndAlso dt.Rows.Count > 0 Then
                _reportFooterPresenter.SetModel(VelratoInventoryReportFooterModel.FromMovementRows(dt, colSum.Visible, SilaInventoryReportQueryPolicy.CanViewCosts()))
            Else
                _reportFooterPresenter.Clear()
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Item picker wiring"

    ''' <summary>
    ''' Advancing _searchVersion lets a search started before this call be told apart from later
    ''' ones; the grid and footer are emptied so results never show beside an item they were not run
    ''' for.
    ''' </summary>
    Private Sub ClearReportItemResults()
        _searchVersion += 1
        _appliedReportFilterTitle = Nothing
        If GridControl1 IsNot Nothing Then
            GridControl1.DataSource = Nothing
        End If
        If _reportFooterPresenter IsNot Nothing Then
            _reportFooterPresenter.Clear()
        End If
    End Sub

    ''' <summary>
    ''' When the flag is set, the change comes from this form's own selection code, so the name and
    ''' barcode it just wrote are kept; a user edit clears them because they no longer match the ID.
    ''' </summary>
    Private Sub ReportItemIdentityChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ItemID.EditValueChanged
        _itemSelectionRevision += 1
        If _applyingReportItemSelection Then
            Return
        End If

        If ItemName IsNot Nothing Then
            ItemName.Text = ""
        End If
        If TxtItemBarcode IsNot Nothing Then
            TxtItemBarcode.Text = ""
        End If
        ClearReportItemResults()
    End Sub

    ''' <summary>
    ''' Advancing the revision on close makes a pending selection fail its revision check.
    ''' </summary>
    Private Sub ReportItemPickerClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _itemSelectionRevision += 1
    End Sub

    Private Function CanEditReportItemSelection() As Boolean
        Return Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso ItemName IsNot Nothing AndAlso Not ItemName.IsDisposed AndAlso ItemName.Enabled AndAlso Not ItemName.Properties.ReadOnly
    End Function

    Private Sub ClearReportItemSelectionFromEditor()
        If Not CanEditReportItemSelection() Then
            Return
        End If

        ClearReportItemSelection()
    End Sub

    Private Sub ClearReportItemSelection()
        _itemSelectionRevision += 1
        _applyingReportItemSelection = True
        Try
            ItemID.Text = ""
            ItemName.Text = ""
            TxtItemBarcode.Text = ""
        Finally
            _applyingReportItemSelection = False
        End Try
        ClearReportItemResults()
    End Sub

    ''' <summary>
    ''' A request stays current only while the form is alive, no revision change has happened since
    ''' it was captured, and the connection string is unchanged by ordinal comparison.
    ''' </summary>
    Private Function IsCurrentItemSelectionRequest(ByVal connectionString As String, ByVal revision As Integer) As Boolean
        Return Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso revision = _itemSelectionRevision AndAlso
               TelvaBexModule.OBJ.SQLconn IsNot Nothing AndAlso
               String.Equals(connectionString, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Rejects non-positive IDs, items outside the current item scope and items that are deleted or
    ''' missing; the name is read with a parameterised query.
    ''' </summary>
    Private Function ApplyReportItemSelection(ByVal selectedID As Long, ByVal barcode As String, ByVal connectionString As String, ByVal revision As Integer) As Boolean
        If selectedID <= 0 OrElse Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, revision) Then
            Return False
        End If

        Try
            If Not SilaItemMasterQueryHelper.MatchesItem(connectionString, selectedID, CurrentItemScope()) Then
                XtraMessageBox.Show("الصنف غير متاح ضمن فلاتر الأصناف الحالية.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Dim selectedItemName As String
            Using conn As New SqlConnection(connectionString)
                Using cmd As New SqlCommand("SELECT ItemName FROM dbo.TblItem WHERE ItemID=@ItemID AND ISNULL(Del,0)=0", conn)
                    cmd.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = selectedID
                    conn.Open()
                    Dim result = cmd.ExecuteScalar()
                    If result Is Nothing OrElse IsDBNull(result) Then
                        XtraMessageBox.Show("تعذر العثور على الصنف المحدد.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                    selectedItemName = Convert.ToString(result)
                End Using
            End Using

            ' Editability and currency are checked again after the database work, before any
            ' control is written.
            If Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, revision) Then
                Return False
            End If

            ' The change is worked out before writing. For example, if ItemID already reads 15
            ' with the same name and a blank barcode, and barcode is Nothing (treated as ""),
            ' filterChanged is False and the grid is kept.
            Dim filterChanged = CLng(TelvaBexModule.OBJ.ToDec(ItemID.Text, Nothing)) <> selectedID OrElse
                                Not String.Equals(ItemName.Text, selectedItemName, StringComparison.Ordinal) OrElse
                                Not String.Equals(TxtItemBarcode.Text, If(barcode, ""), StringComparison.Ordinal)
            ' The revision is advanced before writing, so any request captured under the old value
            ' becomes stale.
            _itemSelectionRevision += 1
            _applyingReportItemSelection = True
            Try
                ItemID.Text = selectedID.ToString(Globalization.CultureInfo.InvariantCulture)
                ItemName.Text = selectedItemName
                TxtItemBarcode.Text = If(barcode, "")
            Finally
                _applyingReportItemSelection = False
            End Try

            If filterChanged Then
                ClearReportItemResults()
            End If
            Return True
        Catch ex As Exception
            ' The error is shown only if the request is still current, so a stale pick fails
            ' silently.
            If IsCurrentItemSelectionRequest(connectionString, revision) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر اختيار الصنف.",
                    ex,
                    "FrmMakhzonHaraka.ApplyReportItemSelection",
                    Me,
                    "تعذر اختيار الصنف." & vbCrLf & ex.Message,
                    MessageBoxIcon.Error,
                    "")
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while a barcode lookup is running. The connection string and revision are
    ''' captured before the modal dialog, so a reset, ID edit or close while it is open makes the
    ''' selection be refused.
    ''' </summary>
    Private Sub SelectReportItem()
        If Not CanEditReportItemSelection() OrElse _itemBarcodeLookupRunning Then
            Return
        End If

        Dim connectionString = If(TelvaBexModule.OBJ.SQLconn Is Nothing, "", TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Dim revision = _itemSelectionRevision
        Using FrmS As New FrmSearchItem
            Dim scope = CurrentItemScope()
            FrmS.SelectedItemCategoryID = scope.ItemCategoryID
            FrmS.SelectedItemFilterGroupID = scope.ItemFilterGroupID
            FrmS.SelectedItemFilterClassificationID = scope.ItemFilterClassificationID
            FrmS.RememberStateKey = "FrmMakhzonHaraka"
            FrmS.ShowDialog(Me)
            ' On success focus moves on to FromDate; otherwise it returns to ItemName if the form
            ' still exists.
            If FrmS.ItemID > 0 AndAlso ApplyReportItemSelection(FrmS.ItemID, "", connectionString, revision) Then
                FromDate.Select()
            ElseIf Not Me.IsDisposed AndAlso Not Me.Disposing Then
                ItemName.Select()
            End If
        End Using
    End Sub

    Private Sub ItemID_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemID.KeyDown
        ' A Nothing argument is treated as Enter, so this handler can also be called directly.
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then
            Return
        End If

        Dim selectedID As Long = CLng(TelvaBexModule.OBJ.ToDec(ItemID.Text, Nothing))
        If selectedID <= 0 Then
            Return
        End If

        Dim connectionString = If(TelvaBexModule.OBJ.SQLconn Is Nothing, "", TelvaBexModule.OBJ.SQLconn.ConnectionString)
        ' The revision is read at call time, since no dialog intervenes here.
        If ApplyReportItemSelection(selectedID, "", connectionString, _itemSelectionRevision) Then
            FromDate.Select()
        End If
    End Sub

    Private Sub BtnSearchItem_Click(ByVal _sender As Object, ByVal _e As EventArgs) Handles BtnSearchItem.Click
        SelectReportItem()
    End Sub

    Private Sub ItemName_KeyDown(ByVal _sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemName.KeyDown
        If e.Handled OrElse e.KeyCode <> Keys.Enter OrElse Not CanEditReportItemSelection() Then
            Return
        End If

        ' The key is marked handled and suppressed so the editor does not also act on Enter; an
        ' empty name opens the search dialog, while a filled name just moves focus to FromDate.
        e.Handled = True
        e.SuppressKeyPress = True
        If ItemName.Text.Trim = "" Then
            SelectReportItem()
        Else
            FromDate.Select()
        End If
    End Sub

#End Region

End Class
