' Builds the printed header text and SQL used to print invoices, and saves or refreshes invoice
' drafts before posting. The two query builders join the invoice header, lines, items and units,
' keep only the current document type, and tack on any extra filter the caller passes. The text
' builders turn a data row or a FatoraPrintSnapshot into multi-line Arabic captions. The draft
' routines act through a draft tool opened for the form's invoice. They return False to stop the
' caller, and only fold the tool's snapshot back into the form when its invoice, type and
' connection still match the form.
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json.Linq
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports System.Management

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Prefers a ready-made outputs summary column and falls back to a single product line built
    ''' from the PrintEntaj* fields. It returns an empty string when there is no summary and the
    ''' product id is zero.
    ''' </summary>
    Private Function BuildEntajPrintInfo(row As DataRow, includeCost As Boolean) As String
        ' For form type 14, the cost-visibility check overrides whatever the caller asked for, so
        ' costs are never printed without that permission.
        If FormType_Number = 14 AndAlso Not ManufacturingBatchCanSeeCosts() Then
            includeCost = False
        End If
        Dim summaryColumn = If(includeCost, "PrintManufacturingOutputsSummary", "PrintManufacturingOutputsWithoutCost")
        If row.Table.Columns.Contains(summaryColumn) Then
            Dim summaryText = GetPrintText(row, summaryColumn, "").Trim
            If summaryText <> "" Then
                Dim info = "منتجات التصنيع:" & vbNewLine & summaryText
                ' The raw-materials figure is derived as outputs total minus expenses total. For
                ' example, outputs of 150 and expenses of 30 print raw materials 120, expenses 30
                ' and a manufacturing total of 150.
                If includeCost AndAlso row.Table.Columns.Contains("PrintManufacturingOutputsBaseTotal") Then
                    Dim outputsTotal = GetPrintDecimal(row, "PrintManufacturingOutputsBaseTotal", Decimal.Zero)
                    Dim expensesTotal = GetPrintDecimal(row, "PrintManufacturingExpenseBaseTotal", Decimal.Zero)
                    info &= vbNewLine & "الخامات: " & OBJ.ToDec(outputsTotal - expensesTotal, "n3") &
                        "  |  المصاريف: " & OBJ.ToDec(expensesTotal, "n3") &
                        "  |  إجمالي التصنيع: " & OBJ.ToDec(outputsTotal, "n3") & " " & SysCurrName & " (العملة الأساسية)"
                End If
                Return info
            End If
        End If
        ' Reached when the summary column is missing or its text is blank after trimming.
        Dim productItemId = GetPrintDecimal(row, "PrintEntajItemID", Decimal.Zero)
        If productItemId = 0 Then Return ""
        Dim productInfo = "اسم المنتج: " & productItemId & " - " & GetPrintText(row, "PrintEntajItemName", "").Trim &
            "  |  الكمية: " & OBJ.ToDec(GetPrintDecimal(row, "PrintEntajFatoraKmia", Decimal.Zero), "n3") & " " & GetPrintText(row, "PrintEntajUnitName", "")
        If includeCost Then productInfo &= "  |  التكلفة: " & OBJ.ToDec(GetPrintDecimal(row, "PrintEntajSum", Decimal.Zero), "n3") & " " & SysCurrName
        Return productInfo
    End Function

    ''' <summary>
    ''' The caller's column list is spliced between the UnitName column and the TreeName column. It
    ''' must therefore be empty or end with a comma, and any column it uses must be aggregated or be
    ''' in the GROUP BY list. Quantities are summed per item per document, and deleted and waiting
    ''' documents are excluded. The extra filter is appended as-is, so it must start with AND.
    ''' </summary>
    Private Function BuildGroupedFatoraPrintQuery(selectedSarTotal As String, extraWhere As String) As String
        Dim Sql = "SELECT DocumentNo, QaidID, a.FatoraID, a.DocumentType, a.SaveUser, a.TreeID, b.ItemID, " &
            "a.DocumentDate, a.SaveTime, b.Alhozma AS DefultItemBarcode, c.ItemName, '' AS Altol, '' AS Alard, '' AS Alertefa, " &
            "SUM(Aladad) AS Aladad, EstehqaqDate, DocumentDateTaslem, " &
            "(SELECT UnitName FROM TblUnity WHERE ItemID=b.ItemID AND UnitDefult=1) AS UnitName ,"
        Dim From = " (tr.TreeNum + '-' + tr.TreeName) AS TreeName  FROM TblFatora a JOIN TblFatoraHaraka b " &
            "ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) " &
            "JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
            "LEFT JOIN TblTree tr ON a.TreeID=tr.TreeID "
        Dim where = "WHERE a.Del<>1 AND a.DocumentType=" & DocumentType_Sheet & "  AND a.DocumentWait<>1 " & extraWhere
        ' For form type 14, production-output rows are kept only when the document has no other
        ' rows. A document that has raw-material rows therefore prints just those rows.
        If FormType_Number = 14 Then
            where &= " AND (ISNULL(b.IsEntajRow,0)<>1 OR NOT EXISTS(SELECT 1 FROM TblFatoraHaraka rawPrint WHERE rawPrint.FatoraID=a.FatoraID AND rawPrint.DocumentType=a.DocumentType AND ISNULL(rawPrint.IsEntajRow,0)<>1)) "
        End If
        Dim group = " GROUP BY a.DocumentType, a.SaveUser, a.TreeID, b.ItemID, c.ItemName, DocumentNo, " &
            "QaidID, a.FatoraID, EstehqaqDate, DocumentDateTaslem, CurrFatoraTotal, CurrFatoraAlkhasm, " &
            "CurrFatoraAlsafy, b.Alhozma, a.DocumentDate, a.SaveTime, tr.TreeNum, tr.TreeName"
        Return Sql & selectedSarTotal & From & where & group
    End Function

    ''' <summary>
    ''' Selects every column of one document, taken from the FatoraID text box, and skips rows whose
    ''' HideRow is set. Rows come back in line-insert order by IDNumber.
    ''' </summary>
    Private Function BuildSpecialTaslemPrintQuery(extraWhere As String) As String
        Dim Sql = "SELECT a.*, b.*, c.*, d.*, " &
            "ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup, " &
            "ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef, " &
            "c.ItemCode, REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory, " &
            "(tr.TreeNum + '-' + tr.TreeName) AS TreeName, " &
            "ISNULL(NULLIF(b.CysarexBarcode, ''), c.DefultItemBarcode) AS DefultItemBarcode, " &
            "tc.TreeCostName AS TreeCostName, " &
            "ftc.TreeCostName AS FromTreeCostName, " &
            "ttc.TreeCostName AS ToTreeCostName "
        Dim From = "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) " &
            "JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
            "LEFT JOIN TblTree tr ON a.TreeID=tr.TreeID " &
            "LEFT JOIN TblTreeCost tc ON a.TreeCostID=tc.TreeCostID " &
            "LEFT JOIN TblTreeCost ftc ON a.FromTreeCostID=ftc.TreeCostID " &
            "LEFT JOIN TblTreeCost ttc ON a.ToTreeCostID=ttc.TreeCostID "
        Dim where = "WHERE a.Del<>1 AND a.FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND a.DocumentType=" & DocumentType_Sheet & " AND (HideRow=0 OR HideRow IS NULL) " & extraWhere
        If FormType_Number = 14 Then
            where &= " AND (ISNULL(b.IsEntajRow,0)<>1 OR NOT EXISTS(SELECT 1 FROM TblFatoraHaraka rawPrint WHERE rawPrint.FatoraID=a.FatoraID AND rawPrint.DocumentType=a.DocumentType AND ISNULL(rawPrint.IsEntajRow,0)<>1)) "
        End If
        Dim OrderBy = " ORDER BY b.IDNumber ASC"
        Return Sql & From & where & OrderBy
    End Function

    ''' <summary>
    ''' The report design must contain XrLabelEntajInfo; otherwise this throws instead of printing
    ''' without the manufacturing header. The label is set to wrap and grow so a multi-line summary
    ''' fits.
    ''' </summary>
    Private Sub ApplyManufacturingPrintHeader(report As DevExpress.XtraReports.UI.XtraReport, productInfo As String)
        Dim productLabel = TryCast(report.FindControl("XrLabelEntajInfo", True), DevExpress.XtraReports.UI.XRLabel)
        If productLabel Is Nothing Then
            Throw New InvalidOperationException("تصميم التقرير لا يتضمن حقل منتجات التصنيع.")
        End If
        productLabel.Multiline = True
        productLabel.CanGrow = True
        productLabel.WordWrap = True
        productLabel.Text = productInfo
        ' For form type 14, the items caption and net caption are relabelled as raw materials.
        ' Either label may be missing from the design, and is then skipped.
        If FormType_Number = 14 Then
            Dim itemsLabel = TryCast(report.FindControl("XrLabel14", True), DevExpress.XtraReports.UI.XRLabel)
            If itemsLabel IsNot Nothing Then itemsLabel.Text = "الخامات:"
            Dim netLabel = TryCast(report.FindControl("XrLabelAlsafy", True), DevExpress.XtraReports.UI.XRLabel)
            If netLabel IsNot Nothing Then netLabel.Text = "صافي الخام:"
        End If
    End Sub

    ''' <summary>
    ''' Builds the block in this order: phone, store or hotel text, currency line, due-date info,
    ''' then any work-order name. Each part after the first is separated by a blank line.
    ''' </summary>
    Private Function BuildFatoraPrintTreeInfo(snapshot As FatoraPrintSnapshot, currName As String, currNote As String) As String
        Dim TreeTest = ""
        ' Store details are skipped when SystemType is 1 or 4. Form type 10 shows both the source
        ' and target stores, and adds cost-centre and keeper lines only when a source cost centre
        ' or keeper is set.
        If ProgDr("SystemType") <> 1 And ProgDr("SystemType") <> 4 Then
            If FormType_Number <> 10 Then
                TreeTest = "المخزن: " & snapshot.StoreName
            Else
                TreeTest = "مخزن الإخراج: " & snapshot.FromStoreName & "   |   مخزن الإدخال: " & snapshot.ToStoreName

                If snapshot.FromTreeCostID <> 0 Then
                    TreeTest &= vbNewLine & vbNewLine & "مركز تكلفة الإخراج: " & snapshot.FromTreeCostName & "   |   مركز تكلفة الإدخال: " & snapshot.ToTreeCostName
                End If

                If snapshot.FromStoreAmen.Trim <> "" Then
                    TreeTest &= vbNewLine & vbNewLine & "أمين مخزن الإخراج: " & snapshot.FromStoreAmen & "   |   أمين مخزن الإدخال: " & snapshot.ToStoreAmen
                End If
            End If
            TreeTest = vbNewLine & vbNewLine & TreeTest
        End If

        ' When the hotel flag is on and the user has room-management access, the booking details
        ' replace any store text built above.
        If Sheet_Fatora_Hotel = 1 Then
            If GlobalVariables.FormAccess("إدارة الغرف", False) = True Then
                TreeTest = "رقم الحجز : " & snapshot.HajezID & " - " & snapshot.RoomName & "   |   تاريخ الدخول: " & snapshot.CheckInDateText &
            "  |  تاريخ الخروج: " & snapshot.CheckOutDateText & "  |  تاريخ الخروج الفعلي: " & snapshot.RealCheckOutDateText
                TreeTest = vbNewLine & vbNewLine & TreeTest
            End If
        End If

        Dim MobileStr = ""
        ' A leading international +218 prefix is shown as a local 0.
        If snapshot.MobileNo.Trim <> "" Then MobileStr = vbNewLine & vbNewLine & "رقـم الـهـــاتـــف : " & snapshot.MobileNo.Replace("+218", "0")

        Dim BaseCurrencyText As String = ""

        ' SystemType 5 drops the currency line. The two newlines before it are still emitted, so
        ' the layout keeps the same gap.
        If OBJ.ToDec(ProgDr("SystemType")) <> 5 Then
            BaseCurrencyText = "عملـة الفاتورة : " & currName & currNote
        End If

        Dim GarmetraAmalText = ""

        If snapshot.GarmetraAmalID <> 0 Then
            GarmetraAmalText &= vbNewLine & vbNewLine & snapshot.GarmetraAmalName
        End If

        Return MobileStr & TreeTest & vbNewLine & vbNewLine & BaseCurrencyText & snapshot.EstehqaqInfo & GarmetraAmalText
    End Function

    ''' <summary>
    ''' Each part present gets its own blank-line-separated paragraph. Empty or whitespace parts are
    ''' omitted, and the type, group and classification line appears only when the type is not
    ''' blank.
    ''' </summary>
    Private Function BuildFatoraPrintExtraInfo(snapshot As FatoraPrintSnapshot) As String
        Dim TextInfo As String = ""
        If Not String.IsNullOrWhiteSpace(snapshot.AdmissionNoText) Then
            TextInfo &= vbNewLine & vbNewLine & "رقم الدخول : " & snapshot.AdmissionNoText.Trim
        End If
        If snapshot.FatoraDetailsNote.Trim <> "" Then TextInfo &= vbNewLine & vbNewLine & "البيـان: " & snapshot.FatoraDetailsNote.Trim & " | "
        If snapshot.TypeFatora.Trim <> "" Then TextInfo &= vbNewLine & vbNewLine & "نوع الفاتورة: " & snapshot.TypeFatora.Trim & " | " &
        "مجموعة الفاتورة: " & snapshot.GroupFatora.Trim & " | " &
        "تصنيف الفاتورة: " & snapshot.AltasnefFatora.Trim

        Return TextInfo
    End Function
    ''' <summary>
    ''' Returns the first booking for the room in RoomID that overlaps the form's check-in and
    ''' check-out dates. The dates are read from the form controls, not from the parameters. Only
    ''' booking headers count (FatoraID equal to HajezID and type equal to HajezDocumentType), and
    ''' the form's own invoice is excluded.
    ''' </summary>
    Public Function ConflictingRoomBookingID(itemID As Integer, newCheckIn As Date, newCheckOut As Date) As Long
        Dim conflictSql As String =
    "SELECT TOP(1) FatoraID FROM TblFatora AS F " &
    String.Format("WHERE F.RoomID = {0} AND F.Del <> 1 ", OBJ.ToDec(RoomID.Text)) &
    "AND F.DocumentWait <> 1  AND (FatoraID=HajezID AND DocumentType=HajezDocumentType) " &
    String.Format("AND FatoraID<> {0} AND
               (
                 CONVERT(date, '{1:yyyy-MM-dd}') < ISNULL(F.RealCheckOutDate, F.CheckOutDate)
                 AND DATEADD(DAY, -1, CONVERT(date, '{2:yyyy-MM-dd}')) >= F.CheckInDate
               )", OBJ.ToDec(FatoraID.Text), Me.CheckInDate.EditValue, Me.CheckOutDate.EditValue)
        ' Overlap rule: the new check-in falls before the existing effective check-out (the real
        ' check-out if set, else the planned one), and the day before the new check-out is on or
        ' after the existing check-in. For an existing stay of the 10th to the 13th, a new stay
        ' starting the 13th does not clash; the 8th to the 10th does not clash; the 8th to the
        ' 11th does.
        Return OBJ.ToDec(OBJ.GetValue(conflictSql, "FatoraID"))
    End Function

    ''' <summary>
    ''' False when the context is null, the form is being or has been disposed, or the invoice id,
    ''' document type, version counter or connection string (compared ordinally) no longer match the
    ''' form.
    ''' </summary>
    Private Function IsInvoiceDisplayIdentityCurrent(context As FatoraJournalContext) As Boolean
        Return context IsNot Nothing AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso
            context.FatoraID = CLng(OBJ.ToDec(FatoraID.Text)) AndAlso context.DocumentType = CLng(DocumentType_Sheet) AndAlso
            context.DocumentVersion = _shortcutDocumentVersion AndAlso
            String.Equals(context.ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    Private Sub AcceptInvoiceDraftToolSnapshot(tool As SilaInvoiceDraftTools)
        ' A snapshot from a tool opened for another invoice, type or connection is ignored
        ' entirely.
        If tool.Invoice <> CLng(OBJ.ToDec(FatoraID.Text)) OrElse tool.Sheet <> CLng(DocumentType_Sheet) OrElse tool.Source <> OBJ.SQLconn.ConnectionString Then Return
        ' The original header is remembered before the snapshot replaces the form's document
        ' state.
        If tool.HasChanges Then RememberInvoiceOriginalHeader(tool.CommittedHeader, CaptureFatoraJournalContext())
        UpdateInvoiceDocumentSnapshot(tool.Snapshot, tool.Source, tool.Invoice, tool.Sheet)
        ' The committed read stamp is copied only into the order and sales read trackers that
        ' point at this same invoice, type and connection.
        If Not String.IsNullOrWhiteSpace(tool.CommittedReadStamp) Then
            If _invoiceOrderInvoice = tool.Invoice AndAlso _invoiceOrderSheet = tool.Sheet AndAlso _invoiceOrderConnection = tool.Source Then _invoiceOrderStamp = tool.CommittedReadStamp
            If _salesReadInvoice = tool.Invoice AndAlso _salesReadSheet = tool.Sheet AndAlso _salesReadSource = tool.Source Then _salesReadStamp = tool.CommittedReadStamp
        End If
    End Sub

    Private Function InvoiceHasRefreshableCommissionRows() As Boolean
        ' Checks first that the commission columns and item-commission table exist, and returns 0
        ' when they don't. The inner query, with its quotes doubled for sp_executesql, looks for
        ' visible lines where the item's commission is a numeric percentage but the stored invoice
        ' value carries no percent sign.
        Dim probeSql = "IF COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL " &
            "AND COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NOT NULL " &
            "AND OBJECT_ID(N'dbo.TblItemNisba',N'U') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(" &
            "SELECT 1 FROM dbo.TblFatoraNisba r " &
            "JOIN dbo.TblFatoraHaraka h ON h.IDNumber=r.FatoraHarakaID AND h.FatoraID=r.FatoraID AND h.DocumentType=r.DocumentType " &
            "JOIN dbo.TblItemNisba n ON n.IDNumber=r.ItemNisbaID AND n.ItemID=h.ItemID AND n.TreeID=r.TreeID " &
            "WHERE r.FatoraID=@invoice AND r.DocumentType=@sheet AND ISNULL(h.HideRow,0)=0 " &
            "AND CHARINDEX(''%'',n.ItemNisbaQema)>0 AND CHARINDEX(''%'',r.NisbaQema)=0 " &
            "AND TRY_CONVERT(decimal(28,9),REPLACE(n.ItemNisbaQema,''%'',''''))" &
            " IS NOT NULL) THEN 1 ELSE 0 END AS HasRows', N'@invoice bigint,@sheet bigint',@invoice=" & CLng(OBJ.ToDec(FatoraID.Text)) &
            ",@sheet=" & CLng(DocumentType_Sheet) & " ELSE SELECT 0 AS HasRows"
        Return OBJ.ToDec(OBJ.GetValue(probeSql, "HasRows")) = 1
    End Function

    Private Function RefreshInvoiceCommissionsBeforePosting() As Boolean
        ' Only form type 1 refreshes commissions; every other form posts without this step.
        If FormType_Number <> 1 Then Return True
        ' For a saved, waiting document that is not marked done or deleted and has no pending
        ' entry, the refresh is skipped when the probe finds nothing. A failing probe is
        ' swallowed, and the code goes on to do the full refresh.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) = 1 AndAlso Not DonDocumentLable.Visible AndAlso
                Not DeletedDocumentLable.Visible AndAlso Not HasPendingItemEntry() Then
            Try
                If Not InvoiceHasRefreshableCommissionRows() Then Return True
            Catch
            End Try
        End If
        Dim draft = OpenInvoiceDraftTool()
        If draft Is Nothing Then Return False
        Try
            ' Commissions are recomputed from the form's current total and net. Any exception
            ' shows the failure and returns False, so posting does not go ahead.
            draft.RefreshAutomaticCommissions(OBJ.ToDec(CurrFatoraTotal.Text), OBJ.ToDec(CurrFatoraAlsafy.Text))
            AcceptInvoiceDraftToolSnapshot(draft)
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز النسب من صافي المستند؛ لم يتم الترحيل.", ex, "Invoice.NetCommissions", Me, "", "")
            Return False
        End Try
    End Function

    Private Function SaveInvoiceDraftWithoutPosting() As Boolean
        If Me.IsDisposed OrElse Me.Disposing OrElse HasPendingItemEntry() Then Return False
        ' Unsaved, non-waiting, done or deleted documents are not saved here; the result then just
        ' reports whether the form has unsaved edits.
        If OBJ.ToDec(FatoraID.Text) <= 0 Then Return Not is_Dirty
        If OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible Then Return Not is_Dirty
        ' The order matters: pending shortcut entries, line order, totals and the production
        ' quantity check must all succeed before the header is written. Any one that fails stops
        ' the save.
        If Not CompletePendingShortcutEntries() OrElse Not SavePendingInvoiceLineOrder() Then Return False
        If Not EnsurePendingFatoraTotalsBeforeSave() OrElse
                Not ConfirmedProductionQuantityReady() Then Return False
        ' Integrated expense documents skip the draft tool and commit through the atomic path
        ' instead.
        If IsIntegratedExpenseDocument Then Return CommitInvoiceDocumentAtomic(1, False, Nothing, Nothing)
        Dim draft = OpenInvoiceDraftTool()
        If draft Is Nothing Then Return False
        Try
            Dim header = OBJ.CaptureInvoiceHeaderValues(Me, draft.CommittedHeader)
            draft.SaveHeader(header)
            If _pendingLineStoreMoveAllSql IsNot Nothing Then
                Dim moveAllSql = _pendingLineStoreMoveAllSql
                ' The queued store-move SQL is cleared before it runs, so a failed batch does not
                ' leave it queued for a later save.
                _pendingLineStoreMoveAllSql = Nothing
                draft.ExecuteBatch(New String() {moveAllSql})
            End If
            AcceptInvoiceDraftToolSnapshot(draft)
            ' The dirty flag is cleared only after the header, any batch and the snapshot have all
            ' been applied.
            is_Dirty = False
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ المسودة؛ بقي المستند مفتوحاً دون ترحيل.", ex, "Invoice.SaveDraft", Me, "", "")
            Return False
        End Try
    End Function

End Class
