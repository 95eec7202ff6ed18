' Lets an account statement grid expand fatora rows into their item lines and keeps those detail
' columns in line with the program settings. BindStatementWithFatoraDetails copies the statement
' into a DataSet related to a FatoraDetails table on the DocumentID/DocumentType pair, and records
' in _fatoraDetailKeys which pairs have child rows. The MasterRowEmpty, CustomDrawCell and
' expanding handlers read that set. On first expansion, EnsureFatoraDetailsLoaded queries the item
' lines of one fatora, replaces its child rows and caches the key. ApplyFatoraDetailColumnRules
' sets the car and dimension flags that BuildFatoraDetailColumns later reads. The rest loads an
' account from a hospital entry number and computes a difference summary.
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Finds the account (TreeID) of a hospital entry number, fills the account fields and reruns
    ''' the search. It does nothing when the statement account may not be changed or hospital
    ''' columns are off.
    ''' </summary>
    Private Sub LoadHospitalEnterNoAccount()
        If Not CanChangeStatementAccount() OrElse Not HospitalColumns Then Exit Sub

        Dim enterNo = OBJ.ToDec(FromEnterNo.Text, Nothing)
        ' A zero entry number ends the method without any message.
        If enterNo = 0 Then Exit Sub

        ' Del<>1 skips rows marked as deleted. TOP(1) keeps a single TreeID when several entry
        ' rows share the number.
        Dim sql = "SELECT TOP(1) s.TreeID" &
            " FROM TblEwa e JOIN TblSick s ON e.SickNo =s.SickNo" &
            " WHERE e.EnterNo =" & enterNo & " AND e.Del<>1 " &
            "ORDER BY e.EnterNo DESC"
        Dim fileTreeId = OBJ.ToDec(OBJ.GetValue(sql, "TreeID"), Nothing)
        ' Zero here means no matching entry. Only a warning is shown and the account fields keep
        ' their old values.
        If fileTreeId = 0 Then
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم مـلـف الـدخـول", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            TreeID.Text = fileTreeId
            TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & fileTreeId, "TreeName")
            TreeMelsavel.Text = ""
            ' Builds the number as country code plus mobile number with one leading zero dropped.
            ' For example, ContCode "20" and MobileNo "0100" give "20100", while "100" stays
            ' "20100".
            Dim mobileSql = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & fileTreeId
            MobileNo.Text = OBJ.GetValue(mobileSql, "MobileNo")
            ' Calls the search click handler directly with no sender or event arguments, so the
            ' statement reloads for the new account.
            BtnSearch_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' At the Finalize stage of the colMelsavel summary, sets the total to the colma summary minus
    ''' the colda summary, so 1500 and 400 give 1100. If either column or its summary item is
    ''' missing, the total is 0. Other stages and other summaries are left untouched.
    ''' </summary>
    Private Sub CustomSummaryHandler(sender As Object, e As CustomSummaryEventArgs)
        If e.SummaryProcess = CustomSummaryProcess.Finalize AndAlso e.Item.FieldName = colMelsavel.FieldName Then
            Dim col1 = GridView1.Columns(colma.FieldName)
            Dim col2 = GridView1.Columns(colda.FieldName)

            If col1 IsNot Nothing AndAlso col1.SummaryItem IsNot Nothing AndAlso col2 IsNot Nothing AndAlso col2.SummaryItem IsNot Nothing Then
                Dim value1 As Decimal = Convert.ToDecimal(col1.SummaryItem.SummaryValue)
                Dim value2 As Decimal = Convert.ToDecimal(col2.SummaryItem.SummaryValue)

                e.TotalValue = value1 - value2
            Else
                e.TotalValue = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only these form type numbers count as fatora forms. Any other number, including 0, returns
    ''' False.
    ''' </summary>
    Private Shared Function IsFatoraFormType(formTypeNumber As Long) As Boolean
        ' Accepted parent rows are direct fatora forms, not every financial receipt/payment row.
        Select Case formTypeNumber
            Case 1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Builds the lookup key used by both key sets. For example, fatora 1200 of type 3 gives
    ''' "1200_3". Invariant culture keeps group separators out, so keys built in different places
    ''' always match.
    ''' </summary>
    Private Shared Function FatoraDetailKey(fatoraID As Long, documentType As Long) As String
        Return fatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & "_" &
            documentType.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds the IsDataRow check to RowHasFatoraDetails, so group rows and negative handles can
    ''' never expand.
    ''' </summary>
    Private Function RowCanShowFatoraDetails(rowHandle As Integer) As Boolean
        If rowHandle < 0 OrElse Not GridView1.IsDataRow(rowHandle) Then Return False
        Return RowHasFatoraDetails(rowHandle)
    End Function

    Private Function RowHasFatoraDetails(rowHandle As Integer) As Boolean
        If rowHandle < 0 Then Return False

        ' Values are read from the grid row by field name, so the bound table must carry
        ' DocumentID, DocumentType and FormType_Number.
        Dim fatoraID As Long = OBJ.ToDec(GridView1.GetRowCellValue(rowHandle, "DocumentID"), Nothing)
        Dim fatoraDocumentType As Long = OBJ.ToDec(GridView1.GetRowCellValue(rowHandle, "DocumentType"), Nothing)
        Dim formTypeNumber As Long = OBJ.ToDec(GridView1.GetRowCellValue(rowHandle, "FormType_Number"), Nothing)

        ' True only when both IDs are positive, the form type is accepted and the key was recorded
        ' when the statement was bound. It makes no database call, which matters because it runs
        ' for every drawn cell.
        Return fatoraID > 0 AndAlso
            fatoraDocumentType > 0 AndAlso
            IsFatoraFormType(formTypeNumber) AndAlso
            _fatoraDetailKeys.Contains(FatoraDetailKey(fatoraID, fatoraDocumentType))
    End Function

    ''' <summary>
    ''' Maps each detail field to the number kind that the formatting hook should apply to it. Field
    ''' names are matched with exact case.
    ''' </summary>
    Private Shared Function FatoraDetailNumberFields() As IDictionary(Of String, VelratoNumberKind)
        Return New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
            {"FatoraKmia", VelratoNumberKind.Quantity},
            {"Altol", VelratoNumberKind.Quantity},
            {"Alard", VelratoNumberKind.Quantity},
            {"Aladad", VelratoNumberKind.Quantity},
            {"Sar", VelratoNumberKind.Price},
            {"Sum", VelratoNumberKind.Amount}
        }
    End Function

    ''' <summary>
    ''' A new detail view can appear on each expansion, so this runs every time. The IsGridAttached
    ''' check stops the same view from being hooked twice.
    ''' </summary>
    Private Sub AttachFatoraDetailNumberFormat(view As DevExpress.XtraGrid.Views.Grid.GridView)
        If view Is Nothing OrElse VelratoNumberDisplayHooks.IsGridAttached(view) Then Exit Sub
        VelratoNumberDisplayHooks.AttachGrid(Me, view,
                                          OBJ.SQLconn.ConnectionString,
                                          Function() OBJ.SQLconn.ConnectionString,
                                          FatoraDetailNumberFields(),
                                          Nothing,
                                          Nothing)
    End Sub

    Private Sub ApplyFatoraDetailColumnRules()
        ' The car column applies only when SystemEdit_Car is 1. Dimensions apply when ShowAlbaad
        ' is 1 or when the sheet check below succeeds.
        _detailCarApplies = (OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1)
        _detailDimensionsApply = (OBJ.ToDec(ProgDr("ShowAlbaad"), Nothing) = 1)

        If Not _detailDimensionsApply Then
            ' The current setting may be disabled while a sheet row still
            ' carries the dimension flag, so answer that lookup once here.
            Try
                ' Any TblSheet row with ShowAlbaad=1 is enough to turn dimensions on.
                Dim sheetDt = OBJ.GetDataTable("SELECT TOP(1) 1 AS X FROM TblSheet WHERE ISNULL(ShowAlbaad,0)=1")
                _detailDimensionsApply = sheetDt IsNot Nothing AndAlso sheetDt.Rows.Count > 0
            Catch ex As Exception
                ' If the sheet query fails, the failure is logged and the dimension columns stay
                ' hidden instead of stopping the form.
                VelratoFailureDiagnostics.Capture(ex, "FrmTreeHaraka.DetailColumns", "", Nothing)
                _detailDimensionsApply = False
            End Try
        End If

        ' The customization flags are switched together with Visible, so a user cannot bring back
        ' a column the settings exclude.
        colDetailCarIDNo.Visible = _detailCarApplies
        colDetailCarIDNo.OptionsColumn.AllowShowHide = _detailCarApplies
        colDetailCarIDNo.OptionsColumn.ShowInCustomizationForm = _detailCarApplies

        For Each column In {colDetailLength, colDetailWidth, colDetailCount}
            column.Visible = _detailDimensionsApply
            column.OptionsColumn.AllowShowHide = _detailDimensionsApply
            column.OptionsColumn.ShowInCustomizationForm = _detailDimensionsApply
        Next

        ' Detail note stays available to the user, but never occupies detail
        ' grid space by default.
        colDetailNote.Visible = False
        ' Unlike the setting-driven columns, the note column stays available in the customization
        ' form even though it starts hidden.
        colDetailNote.OptionsColumn.AllowShowHide = True
        colDetailNote.OptionsColumn.ShowInCustomizationForm = True

        ' Normalize the visible order of the detail columns once.
        FatoraDetailsView.BeginUpdate()
        Try
            ' Hidden columns are skipped, so visible positions stay consecutive. With car and
            ' dimensions both off, the order is ItemName 0, UnitName 1, Quantity 2, Price 3, Total
            ' 4.
            Dim visibleIndex = 0
            For Each column In {colDetailItemName, colDetailCarIDNo, colDetailUnitName, colDetailLength,
                                colDetailWidth, colDetailCount, colDetailQuantity, colDetailPrice, colDetailTotal}
                If column.Visible Then
                    column.VisibleIndex = visibleIndex
                    visibleIndex += 1
                End If
            Next
        Finally
            FatoraDetailsView.EndUpdate()
        End Try

        Dim numbers = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
        ' Summary decimals follow the captured overrides and fall back to 3 when none is set. An
        ' override of 2 gives "{0:n2}".
        Dim quantityDecimals = numbers.GetOverride(VelratoNumberKind.Quantity).GetValueOrDefault(3)
        Dim amountDecimals = numbers.GetOverride(VelratoNumberKind.Amount).GetValueOrDefault(3)
        colDetailQuantity.SummaryItem.DisplayFormat =
            "{0:n" & quantityDecimals.ToString(Globalization.CultureInfo.InvariantCulture) & "}"
        colDetailTotal.SummaryItem.DisplayFormat =
            "{0:n" & amountDecimals.ToString(Globalization.CultureInfo.InvariantCulture) & "}"
        ' The handler is detached when the form closes, so the layout service stops calling a
        ' closed form.
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OnFatoraDetailsLayoutRestored
        AddHandler FormClosed, Sub() RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OnFatoraDetailsLayoutRestored
    End Sub

    ''' <summary>
    ''' Hides the car and dimension columns again after a saved layout is restored, because a layout
    ''' can make them visible.
    ''' </summary>
    Private Sub OnFatoraDetailsLayoutRestored(view As Object)
        If IsDisposed OrElse Disposing Then Exit Sub

        Dim gridView = TryCast(view, GridView)
        ' Accepts the detail pattern view itself or any clone whose SourceView is that pattern,
        ' since each expanded row gets its own clone.
        If gridView Is Nothing OrElse
           (gridView IsNot FatoraDetailsView AndAlso
            CType(gridView, BaseView).SourceView IsNot FatoraDetailsView) Then Exit Sub

        ' Restored layouts may bring hidden system columns into visible
        ' positions. Re-apply the screen policy.
        If Not _detailCarApplies Then colDetailCarIDNo.Visible = False
        ' This only hides columns. It does not reorder columns or show any column that the
        ' settings allow.
        If Not _detailDimensionsApply Then
            For Each column In {colDetailLength, colDetailWidth, colDetailCount}
                column.Visible = False
            Next
        End If
    End Sub

    Private Sub GridView1_MasterRowEmpty(sender As Object, e As MasterRowEmptyEventArgs) Handles GridView1.MasterRowEmpty
        ' Any relation other than 0 is always reported as empty. Relation 0 is empty unless the
        ' row's key was recorded, which hides the expand button on rows without item lines.
        e.IsEmpty = e.RelationIndex <> 0 OrElse Not RowHasFatoraDetails(e.RowHandle)
    End Sub

    Private Sub GridView1_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        ' On rows without details, the document date cell is filled and its text drawn directly,
        ' and Handled stops the default drawing.
        If e.Column Is colDocumentDate AndAlso Not RowHasFatoraDetails(e.RowHandle) Then
            e.Cache.FillRectangle(e.Appearance.GetBackBrush(e.Cache), e.Bounds)
            e.Appearance.DrawString(e.Cache, e.DisplayText, e.Bounds)
            e.Handled = True
        End If
    End Sub

    Private Sub GridView1_MasterRowExpanded(sender As Object, e As CustomMasterRowEventArgs) Handles GridView1.MasterRowExpanded
        ' The detail view only exists once the row has expanded, so number formatting is attached
        ' here and not earlier.
        AttachFatoraDetailNumberFormat(TryCast(GridView1.GetDetailView(e.RowHandle, e.RelationIndex), GridView))
    End Sub

    ''' <summary>
    ''' Returns an OR of one clause per document type, matching only real pairs. For example, rows
    ''' (10,1), (12,1) and (7,3) with alias b give "(b.DocumentType=1 AND b.FatoraID IN (10,12)) OR
    ''' (b.DocumentType=3 AND b.FatoraID IN (7))". It returns "" when a key column is missing or no
    ''' row qualifies.
    ''' </summary>
    Private Function BuildFatoraKeyPredicate(statement As DataTable, aliasName As String) As String
        ' Ordinary fatora forms and financial documents share the same
        ' statement grid. Every requested parent row must be a fatora form
        ' with a valid DocumentID/DocumentType pair.
        If statement Is Nothing OrElse
           Not statement.Columns.Contains("DocumentID") OrElse
           Not statement.Columns.Contains("DocumentType") OrElse
           Not statement.Columns.Contains("FormType_Number") Then Return ""

        ' The sorted dictionary and the ordered IDs make the text the same for the same rows. The
        ' HashSet removes duplicate IDs.
        Dim keysByDocumentType As New SortedDictionary(Of Long, HashSet(Of Long))
        For Each row As DataRow In statement.Rows
            Dim documentID As Long = OBJ.ToDec(row("DocumentID"), Nothing)
            Dim documentType As Long = OBJ.ToDec(row("DocumentType"), Nothing)
            Dim formTypeNumber As Long = OBJ.ToDec(row("FormType_Number"), Nothing)
            If documentID <= 0 OrElse documentType <= 0 OrElse Not IsFatoraFormType(formTypeNumber) Then Continue For

            Dim values As HashSet(Of Long) = Nothing
            If Not keysByDocumentType.TryGetValue(documentType, values) Then
                values = New HashSet(Of Long)
                keysByDocumentType(documentType) = values
            End If
            values.Add(documentID)
        Next

        ' Expand parent/document-type pairs only, not the cross product
        ' of all document types and all IDs.
        Dim clauses As New List(Of String)
        For Each pair In keysByDocumentType
            Dim ids As New List(Of String)
            For Each fatoraID In pair.Value.OrderBy(Function(value) value)
                ids.Add(fatoraID.ToString(Globalization.CultureInfo.InvariantCulture))
            Next

            clauses.Add("(" & aliasName & ".DocumentType=" &
                pair.Key.ToString(Globalization.CultureInfo.InvariantCulture) & " AND " &
                aliasName & ".FatoraID IN (" & String.Join(",", ids.ToArray) & "))")
        Next

        Return String.Join(" OR ", clauses.ToArray)
    End Function

    ''' <summary>
    ''' The parent key columns reuse the statement's own data types so the DataRelation can compare
    ''' them. The statement must contain DocumentID and DocumentType.
    ''' </summary>
    Private Function CreateFatoraDetailsTable(statement As DataTable) As DataTable
        Dim detailTable As New DataTable("FatoraDetails")
        detailTable.Columns.Add("__ParentDocumentID", statement.Columns("DocumentID").DataType)
        detailTable.Columns.Add("__ParentDocumentType", statement.Columns("DocumentType").DataType)
        detailTable.Columns.Add("ItemName", GetType(String))
        detailTable.Columns.Add("UnitName", GetType(String))
        detailTable.Columns.Add("CarIDNo", GetType(String))
        detailTable.Columns.Add("Altol", GetType(Decimal))
        detailTable.Columns.Add("Alard", GetType(Decimal))
        detailTable.Columns.Add("Aladad", GetType(Decimal))
        detailTable.Columns.Add("FatoraKmia", GetType(Decimal))
        detailTable.Columns.Add("Sar", GetType(Decimal))
        detailTable.Columns.Add("Sum", GetType(Decimal))
        detailTable.Columns.Add("FatoraGridNote", GetType(String))
        ' Rows where this flag is True are hidden by the filter set in
        ' BindStatementWithFatoraDetails.
        detailTable.Columns.Add("__VelratoPlaceholder", GetType(Boolean))
        Return detailTable
    End Function

    Private Sub BindStatementWithFatoraDetails(statement As DataTable, details As DataTable)
        ' Detaches the grid before disposing the previous DataSet so the grid never reads from a
        ' disposed source.
        GridControl1.DataSource = Nothing
        If _statementDetailsDataSet IsNot Nothing Then _statementDetailsDataSet.Dispose()

        Dim statementDetailDataSet As New DataSet("AccountStatement") With {
            .EnforceConstraints = False
        }
        ' Adds a copy of the statement, so the caller's table does not join this DataSet. The
        ' details table is added as it is, so it must not already belong to another DataSet.
        Dim statementTable = statement.Copy
        statementTable.TableName = "Statement"
        statementDetailDataSet.Tables.Add(statementTable)
        statementDetailDataSet.Tables.Add(details)

        ' Constraints are off both here and on the DataSet, so child rows need no matching parent
        ' and parent key pairs may repeat.
        statementDetailDataSet.Relations.Add(
            name:="FatoraDetails",
            parentColumns:={statementTable.Columns("DocumentID"), statementTable.Columns("DocumentType")},
            childColumns:={details.Columns("__ParentDocumentID"), details.Columns("__ParentDocumentType")},
            createConstraints:=False)

        _statementDetailsDataSet = statementDetailDataSet
        ' Keys come from the detail rows present at bind time. Resetting the loaded set forces a
        ' fresh query on each fatora's first expansion.
        _fatoraDetailKeys = New HashSet(Of String)(StringComparer.Ordinal)
        For Each relation As DataRow In details.Rows
            _fatoraDetailKeys.Add(FatoraDetailKey(
                OBJ.ToDec(relation("__ParentDocumentID"), Nothing),
                OBJ.ToDec(relation("__ParentDocumentType"), Nothing)))
        Next
        _loadedFatoraDetailKeys = New HashSet(Of String)(StringComparer.Ordinal)
        _allFatoraDetailsLoaded = False
        ' Shows only real item lines. AddDetailRows always writes False into this flag.
        FatoraDetailsView.ActiveFilterString = "[__VelratoPlaceholder] = False"
        GridControl1.DataSource = statementTable
    End Sub

    Private Function BuildFatoraDetailColumns() As String
        Dim unitName = "ISNULL((SELECT UnitName FROM TblUnity WHERE UnitID=b.UnitID),N'')"
        Dim carIDNo = If(_detailCarApplies,
            "ISNULL((SELECT CarIDNo FROM TblItem WHERE ItemID=b.ItemID),N'')",
            "N''")
        Dim lengthSource = If(_detailDimensionsApply, "ISNULL(b.Altol,0)", "0")
        Dim widthSource = If(_detailDimensionsApply, "ISNULL(b.Alard,0)", "0")
        Dim countSource = If(_detailDimensionsApply, "ISNULL(b.Aladad,0)", "0")
        ' With no currency selected (CurrID 0), the stored price and total are used. Otherwise the
        ' price is CurrSar and the total is quantity × CurrSar, so 4 × 2.5 gives 10.
        Dim priceSource = If(OBJ.ToDec(CurrID.Text, Nothing) = 0, "ISNULL(b.Sar,0)", "ISNULL(b.CurrSar,0)")
        Dim totalSource = If(OBJ.ToDec(CurrID.Text, Nothing) = 0, "ISNULL(b.Sum,0)", "ISNULL(b.FatoraKmia,0)*ISNULL(b.CurrSar,0)")

        ' Every number is converted to decimal(38,6) to match the Decimal detail columns. Disabled
        ' car or dimension columns come back as an empty string or 0.
        Return "ISNULL(b.ItemName,N'') AS ItemName," &
            unitName & " AS UnitName," &
            carIDNo & " AS CarIDNo," &
            "CONVERT(decimal(38,6),ISNULL(b.FatoraKmia,0)) AS FatoraKmia," &
            "CONVERT(decimal(38,6)," & lengthSource & ") AS Altol," &
            "CONVERT(decimal(38,6)," & widthSource & ") AS Alard," &
            "CONVERT(decimal(38,6)," & countSource & ") AS Aladad," &
            "CONVERT(decimal(38,6)," & priceSource & ") AS Sar," &
            "CONVERT(decimal(38,6)," & totalSource & ") AS Sum," &
            "ISNULL(a.FatoraGridNote,N'') AS FatoraGridNote"
    End Function

    Private Function BuildFatoraDetailsSql(predicate As String) As String
        ' The predicate is wrapped in parentheses so its OR clauses cannot get around the HideRow
        ' filter. Ordering by IDNumber keeps each fatora's lines in entry order.
        Return "SELECT " & BuildFatoraDetailColumns() &
            ",b.FatoraID AS __ParentDocumentID,b.DocumentType AS __ParentDocumentType" &
            " FROM TblFatora a JOIN TblFatoraHaraka b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType" &
            " WHERE ISNULL(b.HideRow,0)=0 AND (" & predicate & ")" &
            " ORDER BY b.DocumentType,b.FatoraID,b.IDNumber"
    End Function

    ''' <summary>
    ''' With fatoraID 0, every detail row is removed. Otherwise only the rows of that fatora and
    ''' document type are removed. Removal runs backwards so the remaining indexes stay valid.
    ''' </summary>
    Private Sub AddDetailRows(raw As DataTable, Optional fatoraID As Long = 0, Optional documentType As Long = 0)
        If _statementDetailsDataSet Is Nothing Then Exit Sub

        Dim details = _statementDetailsDataSet.Tables("FatoraDetails")
        For index = details.Rows.Count - 1 To 0 Step -1
            Dim row = details.Rows(index)
            If fatoraID = 0 OrElse
               (OBJ.ToDec(row("__ParentDocumentID"), Nothing) = fatoraID AndAlso
                OBJ.ToDec(row("__ParentDocumentType"), Nothing) = documentType) Then
                details.Rows.RemoveAt(index)
            End If
        Next

        ' A Nothing result only clears rows and exits without refreshing the grid.
        If raw Is Nothing Then Exit Sub

        For Each parentRow As DataRow In raw.Rows
            Dim row = details.NewRow
            For Each columnName In {"ItemName", "UnitName", "CarIDNo", "Altol", "Alard", "Aladad",
                                     "FatoraKmia", "Sar", "Sum", "FatoraGridNote",
                                     "__ParentDocumentID", "__ParentDocumentType"}
                ' Each value is converted to the detail column's type with invariant culture, and
                ' nulls stay DBNull. The source table must contain every listed column, as
                ' BuildFatoraDetailsSql provides.
                row(columnName) = If(parentRow.IsNull(columnName), DBNull.Value,
                    Convert.ChangeType(parentRow(columnName), details.Columns(columnName).DataType, Globalization.CultureInfo.InvariantCulture))
            Next
            row("__VelratoPlaceholder") = False
            details.Rows.Add(row)
        Next

        ' Accepting the changes marks the new rows as unchanged before the grid reloads its data.
        details.AcceptChanges()
        GridControl1.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Returns True for an already loaded fatora without querying. Otherwise it queries that fatora
    ''' alone and replaces its child rows. The counter rises on every attempt, including failures.
    ''' </summary>
    Private Function EnsureFatoraDetailsLoaded(fatoraID As Long, documentType As Long) As Boolean
        Dim key = FatoraDetailKey(fatoraID, documentType)
        If _loadedFatoraDetailKeys.Contains(key) Then Return True

        Dim raw As DataTable = Nothing
        Try
            _fatoraDetailsQueryCount += 1
            raw = OBJ.GetDataTable(BuildFatoraDetailsSql("b.FatoraID=" &
                fatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
                " AND b.DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)))
            AddDetailRows(raw, fatoraID, documentType)
            ' An empty result returns False and is not cached, so the next expansion queries
            ' again.
            If raw Is Nothing OrElse raw.Rows.Count = 0 Then Return False
            _loadedFatoraDetailKeys.Add(key)
            Return True
        Catch ex As Exception
            ' On failure, the error is logged and a retry message appears in
            ' ReportAdvancedSummary. Returning False blocks the expansion.
            VelratoFailureDiagnostics.Capture(ex, "FrmTreeHaraka.InvoiceDetails", "", Nothing)
            ReportAdvancedSummary.Text =
                "تعذر عرض أصناف الفاتورة رقم " & fatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & "؛ أعد المحاولة"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Blocks expansion for rows that cannot show details. Otherwise it allows expansion only if
    ''' item lines were found, loading them on demand.
    ''' </summary>
    Private Sub GridView1_MasterRowExpanding(sender As Object, e As MasterRowCanExpandEventArgs)
        If Not RowCanShowFatoraDetails(e.RowHandle) Then
            e.Allow = False
            Exit Sub
        End If

        Dim fatoraID As Long = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, "DocumentID"), Nothing)
        Dim documentType As Long = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, "DocumentType"), Nothing)
        e.Allow = EnsureFatoraDetailsLoaded(fatoraID, documentType)
    End Sub

    Private Sub CollapseAllFatoraRows()
        ' Wraps the collapses in BeginUpdate/EndUpdate so the grid repaints once. Finally makes
        ' sure EndUpdate runs even if a collapse throws.
        GridView1.BeginUpdate()
        Try
            For rowHandle = 0 To GridView1.DataRowCount - 1
                If GridView1.GetMasterRowExpanded(rowHandle) Then
                    GridView1.CollapseMasterRow(rowHandle)
                End If
            Next
        Finally
            GridView1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Toolbar command that collapses every expanded fatora row.
    ''' </summary>
    Private Sub BarCollapseAllRows_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCollapseAllRows.ItemClick
        CollapseAllFatoraRows()
    End Sub

End Class
