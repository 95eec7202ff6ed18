' Marble-detail rules for the invoice form's grid and save path. They decide which grid lines
' carry marble data, using the HasMarbleDetails header field and each row's MarbleGroupID,
' ExpenseItemType and MarbleBaseLine, and which cells on those lines may be edited in place. Most
' checks read the DataTable bound to GridControl1, skip deleted rows and match lines by IDNumber.
' IsMarbleLine is the gate the other line checks call first, so nothing counts as marble until the
' header flag is 1. Other members build SQL fragments that keep marble lines out of merge and
' ratio queries, rename a service line together with its marble operation, and set the marble menu
' items by form type and permission. CaptureMarblePostingAction captures a posting action that the
' caller later runs on its own connection and transaction, guarded against a company, user or
' scope change in between.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shared fields are held once for every instance of the form. The dictionaries and set compare
    ''' keys ordinally, so keys that differ only in case stay distinct.
    ''' </summary>
    Private Shared ReadOnly ApproveNoWaitDisplayLock As Object = New Object()
    Private Shared ReadOnly ApprovalLeftoverScanned As New HashSet(Of String)(StringComparer.Ordinal)
    Private Shared ReadOnly ItemCodeColumnByCompany As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
    Private Shared ReadOnly ItemEntrySearchColumnsByCompany As New Dictionary(Of String, HashSet(Of String))(StringComparer.Ordinal)
    Private Shared _giftLinkReadyFor As String = String.Empty
    ''' <summary>
    ''' Matches an approval note and captures the bracketed document title and the digits of the id
    ''' that follows it. Whitespace between the fixed words is optional, and the lazy title group
    ''' ends at the first closing bracket that is followed by the number label.
    ''' </summary>
    Private Shared ReadOnly ConvertedNoteRegex As New Regex("تم\s*الإعتماد\s*كـ\s*\[\s*(?<title>.*?)\s*\]\s*رقم:\s*\[\s*(?<id>\d+)\s*\]", RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Gives the same two captures for a release note. The optional group allows an extra invoice
    ''' word plus one token before the bracketed title.
    ''' </summary>
    Private Shared ReadOnly ReleasedNoteRegex As New Regex("أُلغي\s*ترحيلها\s*من\s*(?:فاتورة\s+\S+\s*)?\[\s*(?<title>.*?)\s*\]\s*رقم:\s*\[\s*(?<id>\d+)\s*\]", RegexOptions.CultureInvariant)

    Private Function IsMarbleServiceLine(ByVal lineID As Long) As Boolean
        If Not IsMarbleLine(lineID) Then Return False
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        ' A marble line that cannot be classified, because the grid lacks ExpenseItemType or no
        ' live row has this id, is treated as a service line rather than as material.
        If table Is Nothing OrElse Not table.Columns.Contains("ExpenseItemType") Then Return True
        Dim line As DataRow = table.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) row.RowState <> DataRowState.Deleted AndAlso
                                                                                          OBJ.ToDec(row("IDNumber")) = lineID)
        If line Is Nothing OrElse line.RowState = DataRowState.Deleted Then Return True
        Return IsMarbleServiceChildRow(line)
    End Function

    Private Function IsMarbleServiceChildRow(ByVal row As DataRow) As Boolean
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return False
        If Not row.Table.Columns.Contains("MarbleGroupID") OrElse row.IsNull("MarbleGroupID") Then Return False
        ' A service child needs a marble group and ExpenseItemType exactly 1. For example,
        ' MarbleGroupID=5 with ExpenseItemType=1 is a child unless MarbleBaseLine is 1, which
        ' marks the base material line of the group.
        If Not row.Table.Columns.Contains("ExpenseItemType") OrElse OBJ.ToDec(row("ExpenseItemType")) <> 1D Then Return False
        If row.Table.Columns.Contains("MarbleBaseLine") Then Return OBJ.ToDec(row("MarbleBaseLine")) <> 1D
        Return True
    End Function

    ''' <summary>
    ''' Returns True, after telling the user to edit through the marble details, whenever the line
    ''' is marble. Callers are expected to cancel the pending quantity, size or unit change when it
    ''' returns True.
    ''' </summary>
    Private Function BlockMarbleGeometryMutation(ByVal lineID As Long) As Boolean
        If Not IsMarbleLine(lineID) Then Return False
        XtraMessageBox.Show(Me, "عدّل كمية الرخام والمقاسات والوحدة من «تفاصيل الرخام» حتى تبقى المصنعيات وحساب الفني متطابقة.",
                            "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    Private Function MarbleGridRow(ByVal lineID As Long) As DataRow
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        ' Returns Nothing for unsaved ids (zero or negative) or an unusable grid. Otherwise
        ' returns the first live row with that IDNumber.
        If table Is Nothing OrElse lineID <= 0 OrElse Not table.Columns.Contains("IDNumber") Then Return Nothing
        Return table.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) row.RowState <> DataRowState.Deleted AndAlso
                                                                            OBJ.ToDec(row("IDNumber")) = lineID)
    End Function

    Private Shared Function MarbleGridNumber(ByVal row As DataRow, ByVal columnName As String) As Decimal
        ' A missing column or a DBNull reads as 0, so callers can compare against 0 without null
        ' checks.
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return 0D
        Return CDec(OBJ.ToDec(row(columnName)))
    End Function

    Private Function IsMarbleBaseGridLine(ByVal lineID As Long) As Boolean
        If Not IsMarbleLine(lineID) Then Return False
        Dim row As DataRow = MarbleGridRow(lineID)
        Return row IsNot Nothing AndAlso MarbleGridNumber(row, "MarbleBaseLine") = 1D
    End Function

    ''' <summary>
    ''' On a marble line, ItemName is always editable. Other fields stay locked unless the line is
    ''' the base line, and on the base line the shape of the row decides. With Altol=2.4 and
    ''' Alard=0.6, the three size fields edit in place but quantity and unit do not. With both at 0,
    ''' only FatoraKmia and UnitName do. With Altol=2 and Alard=0, neither set does.
    ''' </summary>
    Private Function MarbleGridCellEditsInPlace(ByVal lineID As Long, ByVal fieldName As String) As Boolean
        If Not IsMarbleLine(lineID) Then Return False
        If String.Equals(fieldName, "ItemName", StringComparison.Ordinal) Then Return True
        If Not IsMarbleBaseGridLine(lineID) Then Return False
        Dim row As DataRow = MarbleGridRow(lineID)
        Dim hasDimensions As Boolean = MarbleGridNumber(row, "Altol") > 0D AndAlso MarbleGridNumber(row, "Alard") > 0D
        If String.Equals(fieldName, "Altol", StringComparison.Ordinal) OrElse
           String.Equals(fieldName, "Alard", StringComparison.Ordinal) OrElse
           String.Equals(fieldName, "Aladad", StringComparison.Ordinal) Then
            Return hasDimensions
        End If
        If String.Equals(fieldName, "FatoraKmia", StringComparison.Ordinal) OrElse
           String.Equals(fieldName, "UnitName", StringComparison.Ordinal) Then
            ' Quantity and unit are free only when no positive dimension exists, because a
            ' positive length or width means the quantity follows the dimensions.
            Return MarbleGridNumber(row, "Altol") <= 0D AndAlso Not (MarbleGridNumber(row, "Alard") > 0D)
        End If
        Return False
    End Function

    Private Function IsMarbleBaseDimensionField(ByVal fieldName As String) As Boolean
        Return String.Equals(fieldName, "Altol", StringComparison.Ordinal) OrElse
               String.Equals(fieldName, "Alard", StringComparison.Ordinal) OrElse
               String.Equals(fieldName, "Aladad", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' A service line on a saved invoice also carries the service name in TblMarbleOperation. Both
    ''' updates go through one invoice mutation batch so the grid text and the marble operation name
    ''' change together. The call blocks on the async batch and returns its string result.
    ''' </summary>
    Private Function RunItemRenameSql(ByVal lineSql As String, ByVal lineID As Long, ByVal newName As String) As String
        Dim invoice As Long = CLng(OBJ.ToDec(FatoraID.Text))
        Dim sheet As Long = CLng(DocumentType_Sheet)
        If invoice > 0 AndAlso Not IsManufacturingBatchUiActive AndAlso IsMarbleServiceLine(lineID) AndAlso
           SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString) Then
            ' Ids are formatted with the invariant culture so the numeric SQL literals do not
            ' depend on the user's regional settings. Only rows not marked Del are renamed.
            Dim serviceSql As String = "UPDATE dbo.TblMarbleOperation SET ServiceName=" & InvoiceCellSqlText(newName) &
                                       " WHERE FatoraID=" & invoice.ToString(CultureInfo.InvariantCulture) &
                                       " AND DocumentType=" & sheet.ToString(CultureInfo.InvariantCulture) &
                                       " AND InvoiceLineID=" & lineID.ToString(CultureInfo.InvariantCulture) & " AND Del=0"
            Return OBJ.InvoiceMutationBatchAsync(invoice, sheet, New String() {lineSql, serviceSql}).GetAwaiter().GetResult()
        End If
        Return RunInvoiceMovementCellSql(lineSql)
    End Function

    ''' <summary>
    ''' Builds a fresh draft that keeps the group's identity fields (group, invoice, sheet and
    ''' material line) and takes the new length, width and piece count. Any other draft property is
    ''' left at its default, not copied.
    ''' </summary>
    Private Shared Function MarbleGeometryOf(ByVal group As VelratoMarbleGroupDraft, ByVal lengthCm As Decimal, ByVal widthCm As Decimal, ByVal count As Decimal) As VelratoMarbleGroupDraft
        Return New VelratoMarbleGroupDraft() With {
            .GroupID = group.GroupID,
            .FatoraID = group.FatoraID,
            .SheetID = group.SheetID,
            .MaterialLineID = group.MaterialLineID,
            .LengthCm = lengthCm,
            .WidthCm = widthCm,
            .PieceCount = count
        }
    End Function

    ''' <summary>
    ''' Aladad is a piece count, so it must be a positive whole number: 3 passes, while 2.5 and 0
    ''' are rejected. Length and width need only be above zero. Each rejection shows a message and
    ''' returns False.
    ''' </summary>
    Private Function IsMarbleDimensionNumber(ByVal fieldName As String, ByVal value As Decimal) As Boolean
        If String.Equals(fieldName, "Aladad", StringComparison.Ordinal) Then
            If value > 0D AndAlso value = Decimal.Truncate(value) Then Return True
            XtraMessageBox.Show(Me, "عدد القطع لازم يكون رقمًا صحيحًا أكبر من صفر.",
                                "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If value > 0D Then Return True
        XtraMessageBox.Show(Me, "المقاس لازم يكون أكبر من صفر.",
                            "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    ''' <summary>
    ''' Only material marble lines qualify. Service children are excluded even though they are
    ''' marble lines.
    ''' </summary>
    Private Function IsMarbleRawSalePriceField(ByVal lineID As Long, ByVal fieldName As String) As Boolean
        Return IsMarbleLine(lineID) AndAlso Not IsMarbleServiceLine(lineID) AndAlso
               (String.Equals(fieldName, "CurrSar", StringComparison.Ordinal) OrElse String.Equals(fieldName, "Sum", StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' A source table counts as marble-bearing if any live row has HasMarbleDetails equal to 1 or
    ''' any non-null MarbleGroupID. A Nothing table counts as having none.
    ''' </summary>
    Private Shared Function MarbleSourceHasDetails(ByVal table As DataTable) As Boolean
        If table Is Nothing Then Return False
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            If table.Columns.Contains("HasMarbleDetails") AndAlso Not row.IsNull("HasMarbleDetails") AndAlso
               Convert.ToDecimal(row("HasMarbleDetails")) = 1D Then
                Return True
            End If
            If table.Columns.Contains("MarbleGroupID") AndAlso Not row.IsNull("MarbleGroupID") Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' منع النسخ من مصدر آخر عندما يكون المستند الحالي نفسه يحتوي على تفاصيل رخام مرتبطة ببنوده.
    ''' </summary>
    Private Function BlockMarbleLegacyCopyOrReplacement(Optional ByVal source As DataTable = Nothing) As Boolean
        ' The current document's header flag is checked first. When no source is passed, only that
        ' flag decides.
        If Not HasSavedMarbleDetails() AndAlso Not MarbleSourceHasDetails(source) Then Return False
        XtraMessageBox.Show(Me, "في هذا المستند مقاسات ومصنعيات رخام مرتبطة ببنوده؛ لا يمكن إدراج بنود من مصدر آخر فوقها. أنشئ مستندًا جديدًا أو احذف تفاصيل الرخام أولًا.",
                            "فواتير الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>
    ''' يقرأ HasMarbleDetails من الكائن المفتوح ولا من قاعدة البيانات.
    ''' </summary>
    Private Function HasSavedMarbleDetails() As Boolean
        Return OBJ.ToDec(HasMarbleDetails.Text) = 1D
    End Function

    ''' <summary>
    ''' يحدد هل السطر يحمل تفاصيل رخام اعتماد على البيانات المعروضة.
    ''' </summary>
    Private Function IsMarbleLine(ByVal lineID As Long) As Boolean
        ' Checking the header flag first means grid rows with a MarbleGroupID are ignored until
        ' the document itself is flagged as having marble details.
        If lineID <= 0 OrElse Not HasSavedMarbleDetails() Then Return False
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("MarbleGroupID") Then Return False
        Return table.Rows.Cast(Of DataRow)().Any(Function(row) row.RowState <> DataRowState.Deleted AndAlso
                                                               OBJ.ToDec(row("IDNumber")) = lineID AndAlso
                                                               Not row.IsNull("MarbleGroupID"))
    End Function

    ''' <summary>
    ''' استثناء أي سطر من التجميع إذا كان له تفاصيل رخام.
    ''' </summary>
    Private Function MarbleMergeExclusion(ByVal aliasName As String) As String
        ' Returns an empty fragment, so the query is left unchanged, when the document has no
        ' marble flag and marble is disabled for the connection, or when the marble schema is
        ' missing. Otherwise, with aliasName "h", it yields " AND h.MarbleGroupID IS NULL " with
        ' padding so it can be appended directly to a WHERE clause.
        If Not HasSavedMarbleDetails() AndAlso Not SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString) Then
            Return String.Empty
        End If
        If Not SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString) Then
            Return String.Empty
        End If
        Return " AND " & aliasName & ".MarbleGroupID IS NULL "
    End Function

    ''' <summary>
    ''' The fragment assumes the caller's query aliases the invoice line table as h and the item
    ''' table as i. A grouped line is kept only if its item type converts to a value other than 1.
    ''' When the schema exists, lines that are the material line of an active marble group on the
    ''' same invoice and document type are also dropped.
    ''' </summary>
    Private Function MarbleRatioExclusion() As String
        If Not HasSavedMarbleDetails() Then Return String.Empty
        Dim guard As String = String.Empty
        If SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString) Then
            guard = " AND NOT EXISTS(SELECT 1 FROM dbo.TblMarbleGroup mg " & _
                    "WHERE mg.MaterialLineID=h.IDNumber AND mg.FatoraID=h.FatoraID " & _
                    "AND mg.DocumentType=h.DocumentType AND mg.Del=0)"
        End If
        Return " AND (h.MarbleGroupID IS NULL OR TRY_CONVERT(int,i.ItemType)<>1)" & guard & " "
    End Function

    Private Sub UpdateMarbleMenuState()
        ' Marble menu items apply only to form types 1, 3, 5 and 17.
        Dim canSaleLine = FormType_Number = 1 OrElse FormType_Number = 3 OrElse FormType_Number = 5 OrElse FormType_Number = 17
        Dim marbleVisible = canSaleLine AndAlso SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString)
        BarMarbleDimensions.Visibility = If(marbleVisible, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        ' The dimensions editor can be visible but disabled while the invoice is still loading,
        ' while an item entry is pending, or when the user lacks Edit permission.
        BarMarbleDimensions.Enabled = marbleVisible AndAlso Not InvoiceInitialLoadPending AndAlso Not HasPendingItemEntry() AndAlso
                                      SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", False)
        ' Print items need a saved marble flag and Print permission. The customer, wages and
        ' internal prints each add the matching view right, and the internal print needs both
        ' wages and sale prices.
        Dim marblePrintable = canSaleLine AndAlso HasSavedMarbleDetails() AndAlso
                              SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Print", False)
        Dim wagesVisible = marblePrintable AndAlso SilaMarbleRuntime.CanViewWages()
        Dim salePricesVisible = marblePrintable AndAlso SilaMarbleRuntime.CanViewSalePrices()
        BarMarblePrint.Visibility = If(marblePrintable, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarblePrintCustomer.Visibility = If(salePricesVisible, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarblePrintSketch.Visibility = If(marblePrintable, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarbleWagesInternal.Visibility = If(wagesVisible, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarblePrintInternal.Visibility = If(wagesVisible AndAlso salePricesVisible, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarbleHeaderCustomer.Visibility = If(marblePrintable, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        ' The section headers are derived from item visibility set just above, so they must be
        ' computed after those items. The workers header shows if either the sketch or the wages
        ' print shows.
        BarMarbleHeaderWorkers.Visibility = If(BarMarblePrintSketch.Visibility = DevExpress.XtraBars.BarItemVisibility.Always OrElse BarMarbleWagesInternal.Visibility = DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BarMarbleHeaderManagement.Visibility = BarMarblePrintInternal.Visibility
        RefreshPrintMenuButton()
        EntryRefreshSaveColumnWidth()
    End Sub

    ''' <summary>
    ''' The connection string, user id and scope are captured now. The returned action throws if any
    ''' of them differs when it runs, which aborts the save that invokes it.
    ''' </summary>
    Private Function MarbleCompanyGuard(ByVal connection As String, ByVal actor As Long, ByVal scope As String) As Action
        Return Sub()
                   If Not String.Equals(OBJ.SQLconn.ConnectionString, connection, StringComparison.Ordinal) OrElse
                      CLng(OBJ.ToDec(User)) <> actor OrElse VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() <> scope Then
                       Throw New InvalidOperationException("حوكمة الرخام: تغيّرت جلسة الشركة قبل اكتمال الحفظ.")
                   End If
               End Sub
    End Function

    Private Function CaptureMarblePostingAction(ByVal invoice As Long, ByVal sheet As Long, ByVal waitState As Decimal, ByVal baseCurrency As Long, ByVal actor As Long, ByVal connection As String) As Action(Of SqlConnection, SqlTransaction)
        ' Only form types 1 and 3 take raw sale prices. Other types get at most Nothing from this
        ' function.
        Dim rawSalePriceEntry = FormType_Number = 1 OrElse FormType_Number = 3
        Dim factoryAction As Action(Of SqlConnection, SqlTransaction) = Nothing
        If HasSavedMarbleDetails() AndAlso rawSalePriceEntry Then
            Dim guard = MarbleCompanyGuard(connection, actor, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity())
            Dim service As New SilaMarbleFactoryService(connection, actor, guard)
            ' BuildMarbleGeometryDrafts runs inside the action, so the drafts reflect the grid at
            ' posting time, while the guard was fixed when this function was called. The header
            ' flag is written before the groups are replaced, within the same transaction.
            factoryAction = Sub(dbConnection As SqlConnection, dbTransaction As SqlTransaction)
                                service.SetInvoiceHeaderHasMarbleDetails(dbConnection, dbTransaction, invoice, sheet, True)
                                service.ReplaceCumulativeGroups(dbConnection, dbTransaction, invoice, sheet, waitState,
                                                                BuildMarbleGeometryDrafts(VelratoWorkspaceAuthorizationService.CurrentCompanyIndex()),
                                                                baseCurrency)
                            End Sub
        End If
        ' Without active waste for this connection there is no waste check, and the result is the
        ' factory action, which may be Nothing.
        If Not rawSalePriceEntry OrElse Not SilaMarbleRuntime.WasteActive(connection) Then Return factoryAction
        Dim decisionPresent = FormType_Number = 3
        ' Form type 3 always counts as carrying a waste decision. Other types count if the grid is
        ' unavailable or any live row has a MarbleWastePercent above zero.
        If Not decisionPresent Then
            Dim gridTable As DataTable = TryCast(GridControl1.DataSource, DataTable)
            If gridTable Is Nothing Then
                decisionPresent = True
            ElseIf gridTable.Columns.Contains("MarbleWastePercent") Then
                For Each row As DataRow In gridTable.Rows
                    If row.RowState = DataRowState.Deleted OrElse row.IsNull("MarbleWastePercent") Then Continue For
                    If OBJ.ToDec(row("MarbleWastePercent")) > 0D Then
                        decisionPresent = True
                        Exit For
                    End If
                Next
            End If
        End If
        ' Putting a document into wait state also counts as a decision unless the original header
        ' already had DocumentWait 1. For example, waitState=1 with an original DocumentWait of 0,
        ' or with no original header, triggers the probe. An original DocumentWait of 1 does not.
        If waitState = 1D AndAlso Not decisionPresent Then
            Dim originalHeader As DataRow = GetInvoiceOriginalHeader()
            decisionPresent = originalHeader Is Nothing OrElse Not originalHeader.Table.Columns.Contains("DocumentWait") OrElse
                              OBJ.ToDec(originalHeader("DocumentWait")) <> 1D
        End If
        If Not decisionPresent Then Return factoryAction
        ' The factory work runs first, then the probe in the same transaction. The probe service
        ' and its guard are built when the action runs, from the connection string and scope
        ' current at that moment. The probe looks for live waste allocations on this invoice that
        ' have a source line but ProductionLineID 0.
        Return Sub(dbConnection As SqlConnection, dbTransaction As SqlTransaction)
                   If factoryAction IsNot Nothing Then factoryAction(dbConnection, dbTransaction)
                   Dim guardedService As New SilaMarbleFactoryService(OBJ.SQLconn.ConnectionString, actor,
                                                                      MarbleCompanyGuard(OBJ.SQLconn.ConnectionString, actor, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()))
                   guardedService.InvokeWasteTranslationProbe(dbConnection, dbTransaction,
                                                              "SELECT 1 FROM dbo.TblMarbleWasteAllocation WHERE FatoraID=" & invoice.ToString(CultureInfo.InvariantCulture) &
                                                              " AND DocumentType=" & sheet.ToString(CultureInfo.InvariantCulture) & " AND Del=0 AND ProductionLineID=0 AND WasteSourceLineID IS NOT NULL")
               End Sub
    End Function

    ''' <summary>
    ''' Only the cached original header row is changed, not the database. The method does nothing
    ''' when there is no header or no HasMarbleDetails column.
    ''' </summary>
    Private Sub AcceptOwnMarbleHeaderFlag(ByVal hasDetails As Boolean)
        Dim header As DataRow = GetInvoiceOriginalHeader()
        If header IsNot Nothing AndAlso header.Table.Columns.Contains("HasMarbleDetails") Then header("HasMarbleDetails") = If(hasDetails, 1, 0)
    End Sub

    ''' <summary>
    ''' تحويل أبعاد السطر من وحدة الشاشة إلى قيمة تفاصيل الرخام.
    ''' </summary>
    Private Shared Function LineMetresToCentimetres(ByVal line As DataRow, ByVal columnName As String) As Decimal
        ' A missing column or null value gives 0. The Alertefa column is flagged to the converter
        ' so it is converted differently from the other dimension columns.
        If Not line.Table.Columns.Contains(columnName) OrElse line.IsNull(columnName) Then Return 0D
        Dim displayValue = OBJ.ToDec(line(columnName))
        Return SilaMarbleFactoryService.StoredSlabValueToCentimetres(displayValue, String.Equals(columnName, "Alertefa", StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' تجهيز صفوف الفاتورة التي يعدلها محرر الرخام.
    ''' </summary>
    Private Function MarbleEditorGridRows(ByVal openedLine As DataRow, ByVal editorItemID As Long, ByVal catalog As VelratoMarbleCatalog) As List(Of DataRow)
        ' Collects the saved, live rows that share the editor's ItemID. Service children are left
        ' out, and so are ExpenseItemType 1 rows when the catalog defines that item as a service.
        ' If the grid is unusable or nothing matches, the opened line alone is returned, so the
        ' list always has at least one entry.
        Dim result As New List(Of DataRow)()
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("IDNumber") OrElse Not table.Columns.Contains("ItemID") Then
            result.Add(openedLine)
            Return result
        End If
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted OrElse CLng(OBJ.ToDec(row("IDNumber"))) <= 0 Then Continue For
            If CLng(OBJ.ToDec(row("ItemID"))) <> editorItemID OrElse IsMarbleServiceChildRow(row) Then Continue For
            If row.Table.Columns.Contains("ExpenseItemType") AndAlso OBJ.ToDec(row("ExpenseItemType")) = 1D AndAlso catalog.Services.Any(Function(serviceDefinition) serviceDefinition.ServiceItemID = editorItemID) Then Continue For
            result.Add(row)
        Next
        If result.Count = 0 Then result.Add(openedLine)
        Return result
    End Function

    ''' <summary>
    ''' Uses the same form types and saved-flag test as the print menu, but without the permission
    ''' checks that UpdateMarbleMenuState applies.
    ''' </summary>
    Private Function CanUseMarblePrint() As Boolean
        Return (FormType_Number = 1 OrElse FormType_Number = 3 OrElse FormType_Number = 5 OrElse FormType_Number = 17) AndAlso HasSavedMarbleDetails()
    End Function
End Class
