' Three toolbar handlers act on the item focused in GridView1, and each returns at once when
' MedicalPricesRestricted is set. The first adds that item as a one-unit line to a pending invoice
' of a book. It picks the book from TblSheet, filtered by branch and the user's group, and reuses
' the newest pending invoice of that book. If there is none, it creates one: first a row in the
' book's number table, then a TblFatora header. It then prices the line from the last purchase and
' inserts it into TblFatoraHaraka. The other two handlers build a query, set the captions on a
' FrmSearch instance and show it modally: one for the item's price tiers, cost and last purchase
' price, and one for its units.
Imports DevExpress.XtraEditors

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    '================================= اضافة الصنف الي فاتورة مؤقتة =================================
    'Add Item To Temp Fatora
    Private Sub BarAddToFatoraTempShra_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarAddToFatoraTempShra.ItemClick
        ' The flag is checked before anything else and exits without a message, so a restricted
        ' session gets no response at all.
        If MedicalPricesRestricted Then Exit Sub
        Try
            ' The permission column is read only when a user row is loaded; with UserDr Nothing
            ' the check is skipped and the handler carries on.
            If IsNothing(UserDr) = False Then
                If UserDr("BarFatoraTempShra") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            '''''''''''''''''''' Book Details '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim DocumentType As Integer = 13
            Dim SheetID As Integer = 0
            Dim TblFatoraName As String = ""
            Dim SheetName As String = ""
            Dim TblSheet As New DataTable

            ' Where is an " AND ..." fragment appended after the DocumentType condition: first the
            ' branch scope, then a group restriction when the user number is nonzero.
            Dim Where As String = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User, Nothing) <> 0 Then
                Where &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            End If
            ' The cache key holds the document type and the whole Where text, so each branch and
            ' group filter gets its own cached table.
            TblSheet = VelratoReadOnlyDataLoader.GetCachedDataTable("TblSheet.DocumentType|" & DocumentType & "|" & Where,
                                                                 "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType & Where, 30)
            If IsNothing(TblSheet) OrElse TblSheet.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim CountSheetsRows As Integer = TblSheet.Rows.Count
            ' With several books the user picks one; Col5 carries TblNoName, the table whose new
            ' row supplies the invoice number further down.
            If CountSheetsRows > 1 Then ' there are more than one book so user must select one
                Using GetSheet As New FrmSearch
                    GetSheet.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet" &
                        " WHERE Del<>1 AND DocumentType=" & DocumentType & Where & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")

                    GetSheet.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    GetSheet.Height = 400
                    GetSheet.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    GetSheet.ShowDialog()
                    ' Closing the picker without a choice leaves ReturnedNo Nothing or 0 and
                    ' aborts before anything is written.
                    If GetSheet.ReturnedNo = Nothing OrElse GetSheet.ReturnedNo = 0 Then Exit Sub
                    SheetID = OBJ.ToDec(GetSheet.ReturnedNo, Nothing)
                    SheetName = GetSheet.ReturnedName
                    TblFatoraName = GetSheet.ReturnedCol5
                End Using
                ' TblSheet is reloaded for the chosen SheetID so that Rows(0) below is the
                ' selected book and not the first one in the list.
                TblSheet = VelratoReadOnlyDataLoader.GetCachedDataTable("TblSheet.SheetID|" & SheetID,
                                                                     "SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & SheetID, 30)
                If IsNothing(TblSheet) OrElse TblSheet.Rows.Count = 0 Then
                    XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            ElseIf CountSheetsRows = 1 Then
                SheetID = OBJ.ToDec(TblSheet.Rows(0)("SheetID"), Nothing)
                SheetName = TblSheet.Rows(0)("SheetName")
                TblFatoraName = TblSheet.Rows(0)("TblNoName")
            End If
            ' This catches a book whose TblNoName is empty; without a number table there is
            ' nowhere to get a FatoraID from.
            If (IsNothing(TblSheet) OrElse TblSheet.Rows.Count = 0) Or SheetID = 0 Or TblFatoraName = "" Then
                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim TblSheetRow As DataRow = TblSheet.Rows(0)
            '''''''''''''''''''' Book Details '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim ResultString As String = ""
            ' TreeCostID stays 0 unless the user row carries a nonzero value; it is written on
            ' both the header and the line.
            Dim TreeCostID As Integer = 0

            If IsNothing(UserDr) = False Then
                If UserDr("TreeCostID") <> 0 Then
                    TreeCostID = UserDr("TreeCostID")
                End If
            End If

            ' When StockLookupIsCurrent returns False the handler stops before any insert; the
            ' store used below comes from _stockLookupScope.
            If Not StockLookupIsCurrent() Then Exit Sub

            Dim SheetStoreID As Long = _stockLookupScope.WorkStoreID
            ' The line is always in the system currency at rate 1, so dividing and multiplying by
            ' CurrencyKmia below leaves the amounts unchanged.
            Dim CurrencyID As Long = SysCurrID
            Dim CurrencyKmia As Decimal = 1
            Dim ItemID As Long = 0
            Dim StoreItemNo As String = ""
            Dim ExpireDate As String = ""

            Dim UnityID As Long = 0
            Dim UnitKmia As Decimal = 0
            Dim FatoraKmia As Decimal = 0
            Dim Kmia As Decimal = 0
            Dim KmiaShra As Decimal = 0
            Dim KmiaPay As Decimal = 0

            Dim CurrSar As Decimal = 0
            Dim Sum As Decimal = 0

            Dim ItemCost As Decimal = 0

            Dim Note As String = ""

            Dim RecNote As String = Format(Now, "yyMMddHHmmss")
            Dim SQLText As String = ""

            Dim _FatoraID As Object
            ' The book's SheetID is stored in TblFatora.DocumentType; the newest undeleted invoice
            ' with DocumentWait nonzero is reused, so repeated clicks append lines to one pending
            ' invoice.
            SQLText = "SELECT FatoraID FROM TblFatora a WHERE DocumentType=" & SheetID & " AND a.DocumentWait<>0 AND a.Del<>1 ORDER BY FatoraID DESC"
            _FatoraID = OBJ.ToDec(OBJ.GetValue(SQLText, "FatoraID"), Nothing)

            ' No pending invoice: a row stamped with SaveUser is added to the book's number table,
            ' its FatoraID is read back, and a header with DocumentWait=1 is created under that
            ' number.
            If OBJ.ToDec(_FatoraID, Nothing) = 0 Then
                ERR = OBJ.AddFieldRow(TblFatoraName, New Dictionary(Of String, Object) From {
                    {"SaveUser", User}
                    })
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "لم يتم حفظ السجل" & ControlChars.NewLine & ERR.Trim,
                        "FrmSearchItem.BarAddToFatoraTempShra_ItemClick",
                        Me,
                        MessageBoxIcon.Error)
                    Exit Sub
                Else
                    ' Taking the highest FatoraID among rows saved by this user picks up the row
                    ' inserted just above.
                    _FatoraID = OBJ.ToDec(OBJ.GetMaxID(TblFatoraName, "FatoraID", "WHERE SaveUser=" & User), Nothing)
                End If

                ERR = OBJ.AddFieldRow("TblFatora", New Dictionary(Of String, Object) From {
                    {"FatoraID", _FatoraID},
                    {"DocumentType", SheetID},
                    {"TreeCostID", TreeCostID},
                    {"DocumentDate", Format(Now, "yyyy-MM-dd")},
                    {"DocumentWait", 1},
                    {"StoreID", SheetStoreID},
                    {"SaveUser", User},
                    {"SaveDate", Format(Now, "yyyy-MM-dd")},
                    {"SaveTime", Format(Now, "HH:mm:ss")},
                    {"CurrID", OBJ.ToDec(CurrencyID, Nothing)},
                    {"CurrSarf", OBJ.ToDec(CurrencyKmia, Nothing)},
                    {"Del", 0}
                    })
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "لم يتم حفظ السجل" & ControlChars.NewLine & ERR.Trim,
                        "FrmSearchItem.BarAddToFatoraTempShra_ItemClick",
                        Me,
                        MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            ' The item ID is parsed from the focused row's display text; a zero result is refused
            ' at the ID check before saving.
            ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            ' DBNull.Value.ToString returns an empty string, so the error messages show only the
            ' item ID.
            StoreItemNo = DBNull.Value.ToString

            ' Only the item's default unit (UnitDefult=1) is used; an item with none gives UnityID
            ' 0 and the save is refused.
            UnityID = OBJ.ToDec(OBJ.GetValue("SELECT UnitID FROM TblUnity WHERE ItemID=" & ItemID & " AND UnitDefult=1", "UnitID"), Nothing)

            ' The line is always one unit with factor 1, and nothing is marked as paid.
            UnitKmia = 1
            FatoraKmia = 1
            Kmia = FatoraKmia
            KmiaShra = Kmia
            KmiaPay = 0

            ' Last purchase price per base unit: Sar is divided by the line's UnitKmia, and a zero
            ' or NULL factor counts as 1. Only undeleted lines of posted invoices
            ' (DocumentWait<>1) in sheets of document types 2, 6 or 14 count, taken first by
            ' b.DocumentType and then by newest FatoraID. Example: Sar 120 with UnitKmia 12 gives
            ' 10; with UnitKmia 0 it gives 120.
            SQLText = "SELECT TOP(1) (Sar/ISNULL(NULLIF(UnitKmia, 0), 1)) AS LastItemSarShra FROM TblFatoraHaraka a" &
                " JOIN TblFatora b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)" &
                " JOIN TblSheet s ON a.DocumentType=s.SheetID" &
                "   WHERE a.ItemID=" & ItemID & " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14)" &
                " AND b.DocumentWait<>1 AND b.Del<>1 " &
                " ORDER BY b.DocumentType, b.FatoraID DESC"
            Dim LastItemSarShra As Object = OBJ.ToDec(OBJ.GetValue(SQLText, "LastItemSarShra"), Nothing)

            ' Example: last price 10, CurrencyKmia 1 and UnitKmia 1 give CurrSar 10, Sum 10×1 = 10
            ' and Sar 10; an item never purchased gives all zeros.
            CurrSar = OBJ.ToDec((OBJ.ToDec(LastItemSarShra, Nothing) / CurrencyKmia) * OBJ.ToDec(UnitKmia, Nothing), Nothing)
            Sum = CurrSar * Kmia

            ' Cost is taken from the grid cell's display text, not from the database.
            ItemCost = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemCost), Nothing)
            Note = ""

            ' The timestamp is taken again here, so RecNote reflects the time of the insert rather
            ' than the start of the handler.
            RecNote = Format(Now, "yyMMddHHmmss")

            If OBJ.ToDec(ItemID, Nothing) = 0 Or OBJ.ToDec(UnityID, Nothing) = 0 Then
                ResultString &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemID, Nothing) & " - " & StoreItemNo & " ] " & ControlChars.NewLine
                XtraMessageBox.Show(ResultString, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim ExpireDateSQL As String = ""
            ' The expiry fragment is built only when ExpireDate parses as a date, and it is
            ' written as yyyy-MM-dd.
            If Information.IsDate(ExpireDate.Trim) Then
                ExpireDateSQL = ", SlahiaDate=" & Format(CDate(ExpireDate), "yyyy-MM-dd")
            End If
            ' The line carries the same FatoraID and DocumentType pair as its header, which is the
            ' join key used by the purchase-price queries.
            Dim row = SilaDataAccess.WithGeneratedExpiryField(New Dictionary(Of String, Object) From {
                {"FatoraID", OBJ.ToDec(_FatoraID, Nothing)},
                {"DocumentType", SheetID},
                {"TreeCostID", OBJ.ToDec(TreeCostID, Nothing)},
                {"ItemID", OBJ.ToDec(ItemID, Nothing)},
                {"UnitID", OBJ.ToDec(UnityID, Nothing)},
                {"UnitKmia", OBJ.ToDec(UnitKmia, Nothing)},
                {"FatoraKmia", OBJ.ToDec(FatoraKmia, Nothing)},
                {"Kmia", OBJ.ToDec(Kmia, Nothing)},
                {"KmiaShra", OBJ.ToDec(KmiaShra, Nothing)},
                {"KmiaPay", OBJ.ToDec(KmiaPay, Nothing)},
                {"CurrSar", OBJ.ToDec(CurrSar, Nothing)},
                {"Sar", OBJ.ToDec((CurrSar * CurrencyKmia), Nothing)},
                {"Sum", OBJ.ToDec(Sum, Nothing)},
                {"ItemCost", OBJ.ToDec(ItemCost, Nothing)},
                {"Note", Note},
                {"RecNote", RecNote},
                {"CurrID", OBJ.ToDec(CurrencyID, Nothing)},
                {"CurrSarf", OBJ.ToDec(CurrencyKmia, Nothing)},
                {"StoreID", OBJ.ToDec(SheetStoreID, Nothing)},
                {"HideRow", 0}
                }, ExpireDateSQL)
            ERR = OBJ.AddFieldRow("TblFatoraHaraka", row)
            ' A failed line insert does not remove a header created earlier in this call, so that
            ' pending invoice remains for the next attempt.
            If ERR.Trim <> "" Then
                ResultString &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemID, Nothing) & " - " & StoreItemNo & " ] " & ControlChars.NewLine
                XtraMessageBox.Show("خـطأ في حفظ بيانات الصـنف في [ " & SheetName & " ] ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                XtraMessageBox.Show("تم حفظ بيانات الصـنف في [ " & SheetName & " ]  بنجاح ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Any exception in the whole flow is shown with the handler's name as context instead
            ' of propagating.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmSearchItem.BarAddToFatoraTempShra_ItemClick",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub


    ''''''''''''''' Show Item Price ''''''''''''''''''''''
    Private Sub BarShowItemPrice_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemPrice.ItemClick
        If MedicalPricesRestricted Then Exit Sub
        Try
            ' Amount permission gates the whole dialog; without it only a warning is shown.
            If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
                ' A missing or zero item ID exits quietly, before any query is built.
                If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing) = 0 Then
                    Exit Sub
                End If
                Dim ItemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
                ' Single quotes in the currency name are doubled because the name is embedded
                ' inside N'...' literals.
                Dim ItemCurrName As Object = Convert.ToString(GridView1.GetFocusedRowCellValue(colItemCurrName)).Replace("'", "''")

                Using GetReport As New FrmSearch

                    ' Each UNION part yields one row: SortOrder, the ID twice for i and no, a
                    ' label in Col5, and the value formatted 'n3' (three decimals with group
                    ' separators).
                    Dim rowPart1 As Object = "SELECT 1 AS SortOrder, ItemID AS i, ItemID AS no, Col5=N'السعر الأول - " & ItemCurrName & "', FORMAT(ItemSar,'n3') AS name FROM TblItem WHERE ItemID=" & ItemID

                    Dim rowPart2 As Object = " UNION ALL SELECT 2, ItemID, ItemID, N'السعر الثاني - " & ItemCurrName & "', FORMAT(ItemSarJ,'n3') FROM TblItem WHERE ItemID=" & ItemID

                    Dim rowPart3 As Object = " UNION ALL SELECT 3, ItemID, ItemID, N'السعر الثالث - " & ItemCurrName & "', FORMAT(ItemSarJJ,'n3') FROM TblItem WHERE ItemID=" & ItemID

                    Dim query As Object = rowPart1 & rowPart2 & rowPart3

                    ' Cost and last purchase rows are added only with cost permission. Row 5
                    ' follows the same rules as the add handler, but uses CurrSar in the invoice's
                    ' currency with its name appended; it is NULL when the item was never
                    ' purchased.
                    If SilaInventoryReportQueryPolicy.CanViewCosts() Then
                        Dim rowPart4 As Object = " UNION ALL SELECT 4, ItemID, ItemID, N'سعر التكلفة', FORMAT(ItemCost,'n3') FROM TblItem WHERE ItemID=" & ItemID
                        Dim rowPart5 As Object = " UNION ALL SELECT 5, ItemID, ItemID, N'أخر سعر شراء', (SELECT TOP(1) CONVERT(nvarchar,FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia,0),1),'n3')) + ' ' + (SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=" & ItemID & " AND (s.DocumentType IN (2,6,14)) AND b.DocumentWait<>1 AND b.Del<>1 " & "ORDER BY b.DocumentType,b.FatoraID DESC) FROM TblItem WHERE ItemID=" & ItemID
                        query &= rowPart4 & rowPart5
                    End If
                    ' The parts are wrapped and ordered by SortOrder, so the rows appear as tiers
                    ' 1 to 5 regardless of how the union returns them.
                    GetReport.Query = "SELECT * FROM (" & query & ") AS ItemSar ORDER BY SortOrder"

                    GetReport.GridView1.Columns.ColumnByName("colCol5").Visible = True
                    GetReport.GridView1.Columns.ColumnByName("colCol5").Caption = "الاسـم"
                    GetReport.GridView1.Columns.ColumnByName("colCol5").MinWidth = LargeSearchGridRowAutoHeightLimit

                    GetReport.GridView1.Columns.ColumnByName("colName").Caption = "الـسـعـر"
                    GetReport.GridView1.Columns.ColumnByName("colName").MinWidth = 100
                    GetReport.GridView1.Columns.ColumnByName("colName").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

                    GetReport.GridView1.BestFitColumns()
                    GetReport.ShowDialog()
                End Using

            Else
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmSearchItem.BarShowItemPrice_ItemClick",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' The item's units are listed with their conversion factor and price, with the default unit
    ''' first and the rest by UnitID.
    ''' </summary>
    Private Sub BarShowItemUnity_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemUnity.ItemClick
        If MedicalPricesRestricted Then Exit Sub
        Dim ItemIDInt As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)

        ' A zero or unparsable focused item ID opens nothing.
        If ItemIDInt = 0 Then Exit Sub
        Using GetReport As New FrmSearch
            ' Col6 is UnitSar×CurrSarf rounded to three decimals. For example, 2.5×3.75 gives
            ' 9.375. Because of the LEFT JOIN, an item with no currency row still lists its units,
            ' but with a NULL price.
            GetReport.Query = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, CONVERT(decimal(18,3), ROUND(UnitSar * d.CurrSarf, 3)) AS Col6 FROM TblUnity a " &
                " JOIN TblItem b On a.ItemID=b.ItemID" &
                " LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID WHERE a.ItemID=" & ItemIDInt &
                " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC"
            GetReport.PreserveSourceOrder = True
            GetReport.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
            GetReport.GridView1.Columns.ColumnByName("colCol5").Visible = True
            GetReport.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
            GetReport.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

            GetReport.GridView1.Columns.ColumnByName("colCol6").Visible = True
            GetReport.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
            GetReport.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            GetReport.ShowDialog()
        End Using
    End Sub

End Class
