' Builds the SQL WHERE fragments and SqlParameter lists that inventory report screens add to their
' queries, and blanks or hides money, cost and balance data the user may not see. Permission
' filtering runs from a document type through ReportResource to a permission resource, then
' through ResourceRowsPredicate into DocumentReportFilter's EXISTS clause, and
' MovementAccessFilter adds tree-cost and store limits read from the user row. Most builders
' return either an empty string or text starting with " AND ", so callers append them to an
' existing WHERE clause; a denial is written as the always-false 1=0. Data protection normalises
' column names once, then runs the same cost and amount tests over DataTables, grid columns and
' report data sources.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.XtraGrid.Columns
Imports PrivaFen.MainLibalary.OsamaLibalary

''' <summary>
''' يجمع قواعد الصلاحية التي تطبقها تقارير المخزون على الاستعلامات والبيانات المعروضة.
''' كما يعالج تطبيع المدخلات قبل إنشاء المعاملات في شاشات التقارير.
''' </summary>
Friend NotInheritable Class SilaInventoryReportQueryPolicy
    ''' <summary>
    ''' Document types whose rows feed the movement reports; both MovementAccessFilter overloads
    ''' pass this list to DocumentReportFilter, so a type left out here gets no scope branch and its
    ''' rows never appear.
    ''' </summary>
    Private Shared ReadOnly MovementDocumentTypes As Integer() = {1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24}

    ''' <summary>
    ''' All members are Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يقرأ معرّف نوع المستند من عنصر قائمة يحتوي قيمة عددية فقط، فلا يعتمد على الاسم المعروض.
    ''' </summary>
    Public Shared Function TryReadDocumentTypeValue(selectedItem As Object, ByRef documentType As Integer) As Boolean
        ' Reset first so every False return leaves the output at 0 and callers can't pick up a
        ' stale value.
        documentType = 0
        Dim listItem = TryCast(selectedItem, PrivaFen.MainLibalary.EvnolorLibalary.MyList1)
        If listItem Is Nothing Then Return False
        Dim parsedValue As Integer
        ' Parsing is invariant-culture and rejects zero and negatives: a Value1 of "13" yields 13,
        ' while "0" or "abc" return False.
        If Not Integer.TryParse(listItem.Value1, NumberStyles.Integer, CultureInfo.InvariantCulture, parsedValue) OrElse parsedValue <= 0 Then Return False
        documentType = parsedValue
        Return True
    End Function

    ''' <summary>
    ''' ينشئ شرط مجال زمني شبه مفتوح لمنع انزلاق الحدّ العلوي عند الأعمدة ذات الوقت الكامل.
    ''' </summary>
    Public Shared Function DateRange(column As String,
                                     fromValue As Object,
                                     toValue As Object,
                                     parameters As List(Of SqlParameter),
                                     prefix As String) As String
        ' Both bounds are cut down to whole days by ReadDate, so two times on the same day never
        ' trip the ordering check below.
        Dim fromDate = ReadDate(fromValue)
        Dim toDate = ReadDate(toValue)
        If fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value > toDate.Value Then
            Throw New ArgumentException("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.")
        End If

        Dim builder As New StringBuilder()
        If fromDate.HasValue Then
            ' The parameter names are the prefix plus a fixed suffix, e.g. prefix "@Mv" gives
            ' @MvFrom and @MvToExclusive, so two ranges in one query need different prefixes or
            ' the parameter names would clash.
            builder.Append(" AND ").Append(column).Append(">=").Append(prefix).Append("From")
            parameters.Add(New SqlParameter(prefix & "From", SqlDbType.Date) With {.Value = fromDate.Value})
        End If
        If toDate.HasValue Then
            ' A to-date of day D becomes column < D+1, so rows stamped at any time on day D still
            ' match, which an inclusive <= D against a datetime column would miss after midnight.
            builder.Append(" AND ").Append(column).Append("<").Append(prefix).Append("ToExclusive")
            parameters.Add(New SqlParameter(prefix & "ToExclusive", SqlDbType.Date) With {.Value = toDate.Value.AddDays(1)})
        End If
        Return builder.ToString()
    End Function

    Private Shared Function ReadDate(value As Object) As Date?
        ' Nothing, DBNull and blank text all mean "no bound", so DateRange leaves that side of the
        ' range out rather than failing.
        If value Is Nothing OrElse value Is DBNull.Value OrElse String.IsNullOrWhiteSpace(Convert.ToString(value)) Then Return Nothing
        ' Text is parsed with the current UI culture and the time part is dropped; a string that
        ' can't be parsed throws from Convert.ToDateTime.
        Return CDate(Convert.ToDateTime(value, CultureInfo.CurrentCulture).Date)
    End Function

    ''' <summary>
    ''' يبني شرط نص مطابق مع تقليم المسافات لتوحيد الحفظ والاستعلام.
    ''' </summary>
    Public Shared Function TextEquals(column As String,
                                      value As String,
                                      parameters As List(Of SqlParameter),
                                      name As String) As String
        ' A blank value adds neither a condition nor a parameter, so an empty search box leaves
        ' the query unfiltered on this column.
        If String.IsNullOrWhiteSpace(value) Then Return String.Empty
        ' Size -1 declares NVARCHAR(MAX); the same name is both the parameter name and the
        ' placeholder in the returned text.
        parameters.Add(New SqlParameter(name, SqlDbType.NVarChar, -1) With {.Value = value.Trim()})
        Return " AND " & column & "=" & name
    End Function

    ''' <summary>
    ''' يحدد إمكانية رؤية المبالغ عبر صلاحية المستخدم الحالي.
    ''' </summary>
    Public Shared Function CanViewAmounts() As Boolean
        Return VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
    End Function

    ''' <summary>
    ''' يحدد إمكانية رؤية أعمدة التكلفة الداخلية ضمن التقارير المصرّح برؤيتها.
    ''' </summary>
    Public Shared Function CanViewCosts() As Boolean
        ' Costs need both the amounts right and the legacy permission named here, so a user
        ' without amounts never sees costs.
        Return CanViewAmounts() AndAlso SilaPermissionEvaluator.EvaluateLegacyPermission("BarMojmalDakhl", False).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Normalises a column or field name for the cost and amount lists: lower-case it, strip a
    ''' leading "__number_" (9 characters) and drop trailing digits, so "UnitSar2" becomes "unitsar"
    ''' and "__Number_Sar" becomes "sar".
    ''' </summary>
    Private Shared Function ProtectedFieldName(field As String) As String
        Dim name = If(field, String.Empty).ToLowerInvariant()
        If name.StartsWith("__number_", StringComparison.Ordinal) Then name = name.Substring(9)
        Return System.Text.RegularExpressions.Regex.Replace(name, "\d+$", String.Empty)
    End Function

    Private Shared Function IsCostField(field As String) As Boolean
        Dim name = ProtectedFieldName(field)
        ' The first three tests match substrings, so any name containing itemcost, sarshra or
        ' rebah is a cost field; the rest need exact matches after normalising.
        Return name.Contains("itemcost") OrElse name.Contains("sarshra") OrElse name.Contains("rebah") OrElse
               name = "kmiacost" OrElse name = "itemqema" OrElse name = "marginbase" OrElse name = "costbase" OrElse
               name = "profitunallocatedbase" OrElse name = "altahmelqema" OrElse name = "currcost" OrElse
               name = "unitcost" OrElse name = "inventorycosttotal" OrElse name = "costbeforeexpenses" OrElse
               name = "costafterexpenses" OrElse name = "expenseallocated" OrElse name = "printentajsum" OrElse
               name = "printmanufacturingoutputsbasetotal" OrElse name = "printmanufacturingexpensebasetotal" OrElse
               name = "printmanufacturingoutputssummary"
    End Function

    Private Shared Function IsAmountField(field As String) As Boolean
        Dim name = ProtectedFieldName(field)
        ' Every cost field is also an amount field, so hiding amounts also hides costs.
        Return IsCostField(name) OrElse
               name = "sar" OrElse name = "currsar" OrElse name = "sum" OrElse name = "itemsar" OrElse
               name = "itemsarj" OrElse name = "itemsarjj" OrElse name = "unitsar" OrElse name = "unitsarj" OrElse
               name = "unitsarjj" OrElse name = "metrsar" OrElse name = "kmiaestelamqema" OrElse
               name = "fatoratotal" OrElse name = "fatoraalkhasm" OrElse name = "fatoraalsafy" OrElse
               name = "fatoraalmadfo" OrElse name = "fatoraalbaqy" OrElse name = "currfatoratotal" OrElse
               name = "currfatoraalkhasm" OrElse name = "currfatoraalsafy" OrElse name = "currfatoraalmadfo" OrElse
               name = "currfatoraalbaqy" OrElse name = "mandobqema" OrElse name = "allocateddiscountbase" OrElse
               name = "salesbase" OrElse name = "commissionbase" OrElse name = "discountbase" OrElse
               name = "itemalkhasm" OrElse name = "docsar" OrElse name = "docsum" OrElse name = "almadfo" OrElse
               name = "sumalmadfo" OrElse name = "fatoraalmadfocard" OrElse name = "currfatoraalmadfocard" OrElse
               name = "mandobsarnisba" OrElse name = "addsarnisba" OrElse name = "fatoramandobsarnisba" OrElse
               name = "fatoraaddsarnisba" OrElse name = "currrased" OrElse name = "itemsarpay" OrElse
               name = "itemsarpayj" OrElse name = "itemaledafat" OrElse name = "fatoraaledafat" OrElse
               name = "currfatoraaledafat" OrElse name = "sarshra" OrElse name = "maxsar" OrElse name = "minsar"
    End Function

    Public Shared Sub ProtectReportData(table As DataTable)
        ' Uses the current user's permissions; the Friend overload takes them as arguments.
        ProtectReportData(table, CanViewAmounts(), CanViewCosts())
    End Sub

    ''' <summary>
    ''' يفرغ الأعمدة المالية غير المصرّح بها في الجدول.
    ''' يسمح هذا المسار باختبار القيود دون الاعتماد على الحالة العامة للهوية الحالية.
    ''' </summary>
    Friend Shared Sub ProtectReportData(table As DataTable, amountsAllowed As Boolean, costsAllowed As Boolean)
        If table Is Nothing Then Exit Sub
        ' Costs are forced off without amounts, keeping cost fields a subset of what the amounts
        ' right governs.
        costsAllowed = costsAllowed AndAlso amountsAllowed
        If amountsAllowed AndAlso costsAllowed Then Exit Sub

        For Each column As DataColumn In table.Columns
            ' AndAlso binds tighter than OrElse, so this reads (no amounts and an amount field) or
            ' (no costs and a cost field).
            If Not amountsAllowed AndAlso IsAmountField(column.ColumnName) OrElse
               Not costsAllowed AndAlso IsCostField(column.ColumnName) Then
                ' يُحوَّل العمود المحمي إلى عمود مادي فارغ حتى لا يُقيَّم تعبيره عند الطباعة.
                column.Expression = String.Empty
                ' The column must be writable and nullable before DBNull can be stored in every
                ' row below.
                column.ReadOnly = False
                column.AllowDBNull = True
                For Each row As DataRow In table.Rows
                    ' Deleted rows are skipped because their current values can't be written.
                    If row.RowState <> DataRowState.Deleted Then row(column) = DBNull.Value
                Next
            End If
        Next
        ' AcceptChanges makes the blanked values the rows' committed state, so nothing shows as
        ' modified; it also removes rows marked Deleted from the table.
        table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' يحمي مصدر بيانات التقرير وتقاريره التفصيلية وقيم وسائطه قبل الطباعة أو التصدير بحسب الصلاحية الفعلية.
    ''' </summary>
    Friend Shared Sub ProtectInvoiceReport(report As DevExpress.XtraReports.UI.XtraReport,
                                            amountsAllowed As Boolean,
                                            costsAllowed As Boolean,
                                            balancesAllowed As Boolean)
        If report Is Nothing Then Exit Sub
        ' Protects the main data source first, then every nested detail report, so a sub-report
        ' bound to its own table is covered too.
        ProtectPrintDataSource(report.DataSource, amountsAllowed, costsAllowed, balancesAllowed)
        ProtectDetailBands(report.Bands, amountsAllowed, costsAllowed, balancesAllowed)
        If Not amountsAllowed Then
            ' تُفرَّغ قيم الوسائط المالية ليصبح كل رقم مالي ضمن الورقة فارغاً عند غياب صلاحية المبالغ.
            For Each key In {"CharTotal", "LblTreeMelsavel", "FatoraInfo", "TreeInfo", "FinalAlsafy"}
                ' Keys the report doesn't define come back as Nothing and are skipped.
                Dim parameter = report.Parameters(key)
                If parameter IsNot Nothing Then parameter.Value = ""
            Next
        End If
        ' The production-info label is cleared when either amounts or costs are withheld.
        If Not amountsAllowed OrElse Not costsAllowed Then
            ' The True argument makes FindControl search nested controls, not just the report's
            ' top level.
            Dim entajInfo = report.FindControl("XrLabelEntajInfo", True)
            If entajInfo IsNot Nothing Then entajInfo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Walks the band tree depth-first; only DetailReportBand entries carry their own data source
    ''' and child bands, so other band kinds are passed over.
    ''' </summary>
    Private Shared Sub ProtectDetailBands(bands As IEnumerable,
                                         amountsAllowed As Boolean,
                                         costsAllowed As Boolean,
                                         balancesAllowed As Boolean)
        For Each band As DevExpress.XtraReports.UI.Band In bands
            Dim detail = TryCast(band, DevExpress.XtraReports.UI.DetailReportBand)
            If detail Is Nothing Then Continue For
            ProtectPrintDataSource(detail.DataSource, amountsAllowed, costsAllowed, balancesAllowed)
            ProtectDetailBands(detail.Bands, amountsAllowed, costsAllowed, balancesAllowed)
        Next
    End Sub

    Private Shared Sub ProtectPrintDataSource(source As Object,
                                             amountsAllowed As Boolean,
                                             costsAllowed As Boolean,
                                             balancesAllowed As Boolean)
        ' A DataTable, every table of a DataSet, or the table behind a DataView is collected; any
        ' other source type yields no tables and is left untouched.
        Dim tables As New List(Of DataTable)
        If TypeOf source Is DataTable Then tables.Add(DirectCast(source, DataTable))
        If TypeOf source Is DataSet Then tables.AddRange(DirectCast(source, DataSet).Tables.Cast(Of DataTable)())
        ' For a DataView the whole underlying table is blanked, including rows the view filters
        ' out.
        If TypeOf source Is DataView Then tables.Add(DirectCast(source, DataView).Table)
        For Each table In tables
            ProtectReportData(table, amountsAllowed, costsAllowed)
            ' Amount and cost protection always runs; balance columns are cleared only when
            ' balances are withheld.
            If balancesAllowed Then Continue For
            For Each column As DataColumn In table.Columns
                ' The normalised name is used, so "__Number_ItemMelsavel1" still matches.
                Select Case ProtectedFieldName(column.ColumnName)
                    Case "itemrased", "storerased"
                        ' يُحوَّل عمود الرصيد إلى عمود مادي فارغ بدلاً من مجرد تفريغ تعبيره.
                        column.Expression = ""
                        column.ReadOnly = False
                        column.AllowDBNull = True
                        For Each row As DataRow In table.Rows
                            If row.RowState <> DataRowState.Deleted Then row(column) = DBNull.Value
                        Next
                End Select
            Next
            ' Commits the blanked balance values for this table, as in ProtectReportData.
            table.AcceptChanges()
        Next
    End Sub

    ''' <summary>
    ''' Hides grid columns rather than changing data: cost fields when costs are withheld, and
    ''' amount fields plus any extra names passed in when amounts are withheld.
    ''' </summary>
    Public Shared Sub ProtectAmountColumns(view As DevExpress.XtraGrid.Views.Grid.GridView, ParamArray fields As String())
        If view Is Nothing Then Exit Sub
        Dim amountsAllowed = CanViewAmounts()
        Dim costsAllowed = CanViewCosts()
        For Each column As GridColumn In view.Columns
            If (Not costsAllowed AndAlso IsCostField(column.FieldName)) OrElse
               (Not amountsAllowed AndAlso (IsAmountField(column.FieldName) OrElse fields.Contains(column.FieldName))) Then
                column.Visible = False
                ' Turning off show/hide and the customization form entry stops the user from
                ' bringing a hidden column back.
                column.OptionsColumn.AllowShowHide = False
                column.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the rows the grid currently shows, after its filter and in its display order, into a
    ''' new table with the source table's schema.
    ''' </summary>
    Public Shared Function CopyFilteredRows(view As DevExpress.XtraGrid.Views.Grid.GridView) As DataTable
        Dim sourceTable = TryCast(view.GridControl.DataSource, DataTable)
        ' When the grid source isn't a DataTable the copy starts without columns and takes its
        ' schema from the first row's table; if there are no rows it stays column-less.
        Dim values As DataTable = If(sourceTable Is Nothing, New DataTable(), sourceTable.Clone())
        For rowIndex = 0 To view.DataRowCount - 1
            Dim row = view.GetDataRow(rowIndex)
            If row IsNot Nothing Then
                If values.Columns.Count = 0 Then values = row.Table.Clone()
                ' ImportRow copies values and row state into the copy, leaving the grid's rows
                ' unchanged.
                values.ImportRow(row)
            End If
        Next
        Return values
    End Function

    Public Shared Function LockedStoreFilter(storeExpression As String) As String
        ' A store lock applies only when the user row has a positive StoreID and ChangeStore is 0;
        ' e.g. StoreID 3 gives " AND ISNULL(m.StoreID,0)=3", and rows with no store count as 0, so
        ' they are excluded.
        Dim storeID = SecurityNumber("StoreID")
        Return If(storeID > 0 AndAlso SecurityNumber("ChangeStore") = 0,
                  " AND ISNULL(" & storeExpression & ",0)=" & storeID.ToString(CultureInfo.InvariantCulture),
                  String.Empty)
    End Function

    ''' <summary>
    ''' Maps a document type to its permission resource key; an empty result tells callers to drop
    ''' that type from the scope.
    ''' </summary>
    Private Shared Function ReportResource(documentType As Integer, receipt As Boolean) As String
        Dim permissionKey = If(receipt, SilaPermissionCatalog.ReceiptPermissionKey(documentType, "Access"), SilaPermissionCatalog.DocumentPermissionKey(documentType, "Access"))
        ' For non-receipt types 7 and 24 the resource comes from the legacy field, not the catalog
        ' key computed above.
        If Not receipt AndAlso (documentType = 7 OrElse documentType = 24) Then
            ' نوعا المستند 7 و24 يأخذان مورد الصلاحية من الحقل القديم الخاص بكل منهما.
            Dim receiptDefinition = SilaPermissionCatalog.FindByLegacyField(If(documentType = 7, "BarItemJard", "BarItemJardMemo")).FirstOrDefault(Function(definition) definition.ActionName = "Access")
            Return If(receiptDefinition Is Nothing, String.Empty, receiptDefinition.ResourceKey)
        End If
        If receipt AndAlso (documentType = 21 OrElse documentType = 22) Then
            ' إيصالات النوعين 21 و22 تأخذ مورد الصلاحية من حقل "BarWelvezoEsalHajez" القديم.
            Dim requestDefinition = SilaPermissionCatalog.FindByLegacyField("BarWelvezoEsalHajez").FirstOrDefault(Function(definition) definition.ActionName = "Access")
            Return If(requestDefinition Is Nothing, String.Empty, requestDefinition.ResourceKey)
        End If
        Dim documentDefinition = SilaPermissionCatalog.Find(permissionKey)
        Return If(documentDefinition Is Nothing, String.Empty, documentDefinition.ResourceKey)
    End Function

    ''' <summary>
    ''' يبني شرط حصر صفوف المستندات المسموح بها لمورد الصلاحية.
    ''' يحصر الصفوف في ما حفظه المستخدم نفسه حيث يشترط الفرع ذلك.
    ''' </summary>
    Public Shared Function ResourceRowsPredicate(resourceKey As String,
                                                 sheetExpression As String,
                                                 ownerExpression As String,
                                                 Optional subject As SilaPermissionSubject = Nothing) As String
        Dim userNo = If(subject Is Nothing, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), subject.UserNo)
        ' A negative user number or blank resource always denies; callers get a predicate they can
        ' embed without a special case.
        If userNo < 0 OrElse String.IsNullOrWhiteSpace(resourceKey) Then Return "1=0"
        Dim scope = If(subject Is Nothing,
                       SilaPermissionEvaluator.ResourceScopePredicate(resourceKey, "Access"),
                       SilaPermissionEvaluator.ResourceScopePredicateFor(subject, resourceKey, "Access"))
        ' The scope must have been evaluated for this same user number; a scope bound to anyone
        ' else is treated as a denial.
        If scope.Failed OrElse scope.BoundUserNo <> userNo Then Return "1=0"
        ' Every allowed row must have a positive sheet value and an owner of at least 0, where a
        ' null owner counts as 0.
        Dim activeSheet = "(" & sheetExpression & ">0 AND ISNULL(" & ownerExpression & ",0)>=0)"
        If scope.Unrestricted Then Return activeSheet

        Dim branches As New List(Of String)
        For Each branch In scope.Branches
            ' Only positive book IDs are used, sorted so the generated SQL text is the same for
            ' the same assignment.
            Dim books = branch.AssignedBooks.Where(Function(id) id > 0).OrderBy(Function(id) id).ToArray()
            ' Branches with no usable books or flagged LegacyWorkOrderNonNullTree give no access
            ' here.
            If books.Length = 0 OrElse branch.LegacyWorkOrderNonNullTree Then Continue For
            Dim predicate = sheetExpression & " IN (" & String.Join(",", books.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")"
            ' Example: books {5, 2, 0}, own-rows-only, user 4 gives "(s IN (2,5) AND o=4)".
            If branch.OwnRowsOnly Then predicate &= " AND " & ownerExpression & "=" & userNo.ToString(CultureInfo.InvariantCulture)
            branches.Add("(" & predicate & ")")
        Next
        ' Branches are OR-ed and then AND-ed with the active-sheet test; with no usable branch the
        ' result is the deny predicate.
        Return If(branches.Count = 0, "1=0", "(" & activeSheet & " AND (" & String.Join(" OR ", branches) & "))")
    End Function

    ''' <summary>
    ''' يقيّد صفوف التقرير بأنواع المستندات التي يسمح بها كتالوج الصلاحيات للمستخدم.
    ''' </summary>
    Public Shared Function DocumentReportFilter(sheetExpression As String,
                                                ownerExpression As String,
                                                documentTypes As IEnumerable(Of Integer),
                                                receipt As Boolean,
                                                Optional subject As SilaPermissionSubject = Nothing) As String
        Dim userNo = If(subject Is Nothing, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), subject.UserNo)
        ' Missing document types or a negative user number deny every row.
        If userNo < 0 OrElse documentTypes Is Nothing Then Return " AND 1=0"
        Dim branches As New List(Of String)
        ' Each distinct type gets at most one branch; e.g. {1, 1, 2} where type 2 has no resource
        ' yields a branch for type 1 only.
        For Each documentType In documentTypes.Distinct()
            Dim resourceKey = ReportResource(documentType, receipt)
            If resourceKey = String.Empty Then Continue For
            ' The subject goes through unchanged, so a captured identity scopes every type the
            ' same way as the current one would.
            Dim predicate = ResourceRowsPredicate(resourceKey, sheetExpression, ownerExpression, subject)
            branches.Add("(reportScopeSheet.DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture) & " AND (" & predicate & "))")
        Next
        ' The EXISTS subquery joins dbo.TblSheet on the outer sheet expression, and the branch
        ' predicates refer to outer-query expressions, so the check is correlated per outer row.
        Return If(branches.Count = 0, " AND 1=0", " AND EXISTS (SELECT 1 FROM dbo.TblSheet reportScopeSheet WHERE reportScopeSheet.SheetID=" & sheetExpression & " AND (" & String.Join(" OR ", branches) & "))")
    End Function

    ''' <summary>
    ''' يحدد ما إذا كان للمستخدم فرع مسند إلى مستندات آخرين داخل نطاق التقرير الحالي.
    ''' يعتمد على رقم المستخدم لا على اسمه.
    ''' </summary>
    Public Shared Function CanShowOtherReportUsers(documentTypes As IEnumerable(Of Integer), receipt As Boolean, Optional selectedSheetId As Long = 0) As Boolean
        Dim userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNo < 0 OrElse documentTypes Is Nothing Then Return False
        Dim scopedDocumentTypes = documentTypes.Distinct().ToArray()
        ' With a selected sheet, the check narrows to that sheet's own document type, and a sheet
        ' that is deleted, missing or outside the requested types returns False.
        If selectedSheetId > 0 Then
            Try
                Using connection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                    Using command As New SqlCommand("SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@id AND ISNULL(Del,0)<>1", connection)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = selectedSheetId
                        connection.Open()
                        Dim value = command.ExecuteScalar()
                        If value Is Nothing OrElse IsDBNull(value) OrElse Not scopedDocumentTypes.Contains(Convert.ToInt32(value, CultureInfo.InvariantCulture)) Then Return False
                        scopedDocumentTypes = {Convert.ToInt32(value, CultureInfo.InvariantCulture)}
                    End Using
                End Using
            Catch ex As Exception
                ' Any database failure answers False, so the user picker stays locked rather than
                ' unlocking on an error.
                Return False
            End Try
        End If
        Dim sheetsByType As New Dictionary(Of Integer, HashSet(Of Long))
        Try
            Using connection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                ' Loads every non-deleted sheet ID (null Del counts as not deleted) grouped by
                ' document type, keeping only the types in scope.
                Using command As New SqlCommand("SELECT SheetID,DocumentType FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1", connection)
                    connection.Open()
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            If reader.IsDBNull(0) OrElse reader.IsDBNull(1) Then Continue While
                            Dim documentType = Convert.ToInt32(reader.GetValue(1), CultureInfo.InvariantCulture)
                            If Not scopedDocumentTypes.Contains(documentType) Then Continue While
                            If Not sheetsByType.ContainsKey(documentType) Then sheetsByType.Add(documentType, New HashSet(Of Long)())
                            sheetsByType(documentType).Add(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try

        For Each documentType In scopedDocumentTypes
            Dim resourceKey = ReportResource(documentType, receipt)
            If resourceKey = String.Empty Then Continue For
            ' Always uses the current user's scope; no captured subject is accepted here.
            Dim scope = SilaPermissionEvaluator.ResourceScopePredicate(resourceKey, "Access")
            If scope.Failed OrElse scope.BoundUserNo <> userNo Then Continue For
            Dim books As HashSet(Of Long) = Nothing
            If Not sheetsByType.TryGetValue(documentType, books) OrElse books.Count = 0 Then Continue For
            ' An unrestricted scope allows other users outright; otherwise some branch not limited
            ' to own rows must contain one of the loaded sheets, or the selected sheet when one is
            ' given.
            If scope.Unrestricted OrElse scope.Branches.Any(Function(branch)
                                                                Return Not branch.OwnRowsOnly AndAlso books.Any(Function(book) (selectedSheetId <= 0 OrElse book = selectedSheetId) AndAlso branch.ContainsBook(book))
                                                            End Function) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' يفعّل اختيار المستخدمين الآخرين في التقرير عند وجود صلاحية على مستندات غير المستخدم الحالي،
    ''' ويعيد الاختيار إلى البند الأول ويغلقه عند غيابها.
    ''' </summary>
    Public Shared Sub ApplyReportUserScope(editor As DevExpress.XtraEditors.ComboBoxEdit, documentTypes As IEnumerable(Of Integer), receipt As Boolean, Optional selectedSheetId As Long = 0)
        ' Remembers whether the editor was locked before the check, so the selection resets only
        ' on a change from locked to unlocked.
        Dim wasLocked = Not editor.Enabled
        Dim canSelect = CanShowOtherReportUsers(documentTypes, receipt, selectedSheetId)
        editor.Enabled = canSelect
        If canSelect Then
            ' Newly unlocked or with nothing selected, the editor moves to index 1; an editor that
            ' was already enabled keeps the user's choice.
            If wasLocked OrElse editor.SelectedIndex < 0 Then editor.SelectedIndex = 1
        Else
            ' Without permission the editor drops back to the first item and is disabled, so the
            ' report can't be run for other users.
            editor.SelectedIndex = 0
        End If
    End Sub

    Public Shared Function MovementAccessFilter(invoiceAlias As String, movementAlias As String) As String
        Dim filter = DocumentReportFilter(invoiceAlias & ".DocumentType", invoiceAlias & ".SaveUser", MovementDocumentTypes, False)
        ' Adds the cost-tree limit from the current user row and then the store lock, each only
        ' when its value is positive.
        Dim secureTreeID = SecurityNumber("TreeCostID")
        If secureTreeID > 0 Then filter &= " AND ISNULL(" & movementAlias & ".TreeCostID,0)=" & secureTreeID.ToString(CultureInfo.InvariantCulture)
        Return filter & LockedStoreFilter(movementAlias & ".StoreID")
    End Function

    ''' <summary>
    ''' يعيد بناء شرط حركات المخزون من نطاق الهدف الذي سُجّل مع الطلب.
    ''' يمنع تنفيذ الاستعلام بعد سحب أو تبديل هوية المستخدم الأساسي ما بين بدء الطلب وتنفيذه.
    ''' </summary>
    Friend Shared Function MovementAccessFilterCaptured(invoiceAlias As String, movementAlias As String, subject As SilaPermissionSubject, userRow As DataRow) As String
        ' A missing subject denies everything rather than falling back to the current user's
        ' global state.
        If subject Is Nothing Then Return " AND 1=0"
        Dim filter = DocumentReportFilter(invoiceAlias & ".DocumentType", invoiceAlias & ".SaveUser", MovementDocumentTypes, False, subject)
        ' Without a captured user row, only subject number 0 gets the document filter, and it gets
        ' it without tree or store limits; every other subject is denied.
        If userRow Is Nothing Then Return If(subject.UserNo = 0, filter, " AND 1=0")

        Dim treeID = CapturedSecurityNumber(userRow, "TreeCostID")
        If treeID > 0 Then filter &= " AND ISNULL(" & movementAlias & ".TreeCostID,0)=" & treeID.ToString(CultureInfo.InvariantCulture)
        Dim storeID = CapturedSecurityNumber(userRow, "StoreID")
        If storeID > 0 AndAlso CapturedSecurityNumber(userRow, "ChangeStore") = 0 Then
            filter &= " AND ISNULL(" & movementAlias & ".StoreID,0)=" & storeID.ToString(CultureInfo.InvariantCulture)
        End If
        Return filter
    End Function

    ''' <summary>
    ''' Unlike SecurityNumber, a missing column throws UnauthorizedAccessException instead of
    ''' counting as 0, so a captured row lacking a scope field can't quietly lift a limit; only a
    ''' DBNull value means no limit.
    ''' </summary>
    Private Shared Function CapturedSecurityNumber(row As DataRow, name As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then
            Throw New System.UnauthorizedAccessException("حقل نطاق المستخدم غير متاح: " & name)
        End If
        If IsDBNull(row(name)) Then Return 0
        Return Convert.ToInt64(row(name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reads the global user row; a missing row, table or column yields 0, which the callers treat
    ''' as no restriction.
    ''' </summary>
    Private Shared Function SecurityNumber(name As String) As Long
        If Not UserDr Is Nothing AndAlso Not UserDr.Table Is Nothing AndAlso UserDr.Table.Columns.Contains(name) Then
            Return CLng(OBJ.ToDec(UserDr(name), Nothing))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Modes 1–3 compare with zero, modes 4–7 with the threshold, and mode 8 with the minimum; any
    ''' other mode, including 0, lets every balance through.
    ''' </summary>
    Public Shared Function MatchesBalance(balance As Decimal, mode As Integer, threshold As Decimal, minimum As Decimal) As Boolean
        Select Case mode
            Case 1 : Return balance > 0D
            Case 2 : Return balance < 0D
            Case 3 : Return balance = 0D
            Case 4 : Return balance > threshold
            Case 5 : Return balance >= threshold
            Case 6 : Return balance < threshold
            Case 7 : Return balance <= threshold
            ' Mode 8 needs a nonzero minimum: minimum 5 with balance 5 matches, while minimum 0
            ' never matches.
            Case 8 : Return minimum <> 0D AndAlso balance <= minimum
            Case Else : Return True
        End Select
    End Function

    ''' <summary>
    ''' Sums movement rows per ItemID into a fresh table; the source needs ItemID, ItemName,
    ''' KmiaShra, KmiaPay and Sum columns, and output rows keep first-seen order.
    ''' </summary>
    Public Shared Function GroupMovementRows(source As DataTable) As DataTable
        Dim grouped As New DataTable()
        grouped.Columns.Add("ItemID", GetType(Long))
        grouped.Columns.Add("ItemName", GetType(String))
        For Each name In {"KmiaShra", "sum_KmiaShra", "KmiaPay", "sum_KmiaPay"}
            grouped.Columns.Add(name, GetType(Decimal))
        Next

        Dim rows As New Dictionary(Of Long, DataRow)
        ' A Nothing source still returns the empty table with the full schema.
        If source Is Nothing Then Return grouped
        For Each row As DataRow In source.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            ' When a DocumentType column exists, rows whose type reads as 0 are left out of the
            ' totals.
            If source.Columns.Contains("DocumentType") AndAlso VelratoInventoryReportFooterModel.ToDecimalSafe(row("DocumentType")) = 0D Then Continue For

            Dim itemID = Convert.ToInt64(VelratoInventoryReportFooterModel.ToDecimalSafe(row("ItemID")))
            Dim groupedRow As DataRow = Nothing
            If Not rows.TryGetValue(itemID, groupedRow) Then
                ' The item name comes from the first row seen for that ItemID.
                groupedRow = grouped.Rows.Add(itemID, Convert.ToString(row("ItemName")), 0D, 0D, 0D, 0D)
                rows.Add(itemID, groupedRow)
            End If

            Dim inputQty = VelratoInventoryReportFooterModel.ToDecimalSafe(row("KmiaShra"))
            Dim outputQty = VelratoInventoryReportFooterModel.ToDecimalSafe(row("KmiaPay"))
            Dim amount = VelratoInventoryReportFooterModel.ToDecimalSafe(row("Sum"))
            groupedRow("KmiaShra") = CDec(groupedRow("KmiaShra")) + inputQty
            groupedRow("KmiaPay") = CDec(groupedRow("KmiaPay")) + outputQty
            ' The Sum amount goes to the input total only for rows with input quantity and to the
            ' output total only for rows with output quantity; e.g. (in 10, sum 50) and (out 4,
            ' sum 20) give sum_KmiaShra 50 and sum_KmiaPay 20, and a row with both adds its amount
            ' to both.
            If inputQty <> 0D Then groupedRow("sum_KmiaShra") = CDec(groupedRow("sum_KmiaShra")) + amount
            If outputQty <> 0D Then groupedRow("sum_KmiaPay") = CDec(groupedRow("sum_KmiaPay")) + amount
        Next
        Return grouped
    End Function


    ''' <summary>
    ''' يحول كميات السطور من وحدة الأساس إلى الوحدة المختارة للتقرير.
    ''' </summary>
    Public Shared Sub ConvertMovementRowsToReportUnits(table As DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("ReportUnitDivisor") Then Return

        ' Both quantity columns are made writable before being overwritten in place.
        table.Columns("KmiaShra").ReadOnly = False
        table.Columns("KmiaPay").ReadOnly = False
        For Each row As DataRow In table.Rows
            Dim divisor = VelratoInventoryReportFooterModel.ToDecimalSafe(row("ReportUnitDivisor"))
            ' A zero, negative or unreadable divisor is treated as 1, leaving that row's
            ' quantities unchanged.
            If divisor <= 0D Then divisor = 1D
            ' Example: KmiaShra 24 with divisor 12 becomes 2; each call divides again, so a table
            ' must be converted only once, and the rows are left Modified.
            row("KmiaShra") = VelratoInventoryReportFooterModel.ToDecimalSafe(row("KmiaShra")) / divisor
            row("KmiaPay") = VelratoInventoryReportFooterModel.ToDecimalSafe(row("KmiaPay")) / divisor
        Next
    End Sub

    ''' <summary>
    ''' Lazily yields the live source rows the grid currently shows, the same rows CopyFilteredRows
    ''' copies, so edits to them change the grid's data; a Nothing view yields nothing.
    ''' </summary>
    Public Shared Iterator Function EnumerateFilteredRows(view As DevExpress.XtraGrid.Views.Grid.GridView) As IEnumerable(Of DataRow)
        If view Is Nothing Then Exit Function
        For index = 0 To view.DataRowCount - 1
            Dim row = view.GetDataRow(index)
            If row IsNot Nothing Then Yield row
        Next
    End Function

    Public Shared Async Function ResolveBarcodeItemIdAsync(barcode As String) As Task(Of Long)
        ' A blank barcode returns 0 without querying; 0 is also the result for no match or a null
        ' ItemID.
        If String.IsNullOrWhiteSpace(barcode) Then Return 0L
        Dim parameters = New List(Of SqlParameter) From {New SqlParameter("@ReportBarcode", SqlDbType.NVarChar, -1) With {.Value = barcode.Trim()}}
        ' The barcode is trimmed and sent as a parameter; ConfigureAwait(False) means the code
        ' after the await may run off the UI thread, so callers must switch back before touching
        ' controls.
        Dim table = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT TOP(1) ItemID FROM dbo.TblBarcode WHERE ItemBarcode=@ReportBarcode", parameters, 30, CancellationToken.None).ConfigureAwait(False)
        If table.Rows.Count = 0 OrElse table.Rows(0).IsNull("ItemID") Then Return 0L
        Return Convert.ToInt64(table.Rows(0)("ItemID"), CultureInfo.InvariantCulture)
    End Function
End Class
