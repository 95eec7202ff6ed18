' Keeps web-side status flags on TblItem and TblBarcode in step with invoice documents, and adds
' priced lines to a waiting auto-purchase document. For car flags, ApplyWebCarStateForDocument
' reads the document header and hands its values to ApplyWebCarState, which sets or clears the
' CarSale, CarHajez and CarStore columns for each line item. ClearRemovedWebCarLines compares an
' earlier set of item ids with the current lines and resets items that were dropped. The barcode
' methods follow the same read-header, apply, clear-removed pattern for BarcodeSale, gated by
' WebDimensionsEnabled. Every statement runs on the caller's connection and transaction, so a
' later failure rolls all of these writes back together.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    Private Class SilaInvoiceSheetInfo

        Public Property SheetId As Integer
        Public Property SheetName As String
        Public Property MainFormType As Integer
        Public Property TblNoName As String
        Public Property DefaultStoreId As Integer
        Public Property DefaultCurrId As Integer
        Public Property DefaultSarType As Integer
        Public Property DefaultTreeCostId As Integer
        Public Property SkipSetItemOrHesabMelsavel As Boolean

    End Class

    Partial Private Class SilaInvoiceAccountInfo

        Public Property TreeId As Integer
        Public Property TreeNum As String
        Public Property TreeName As String

    End Class

    ''' <summary>
    ''' Returns without touching the database when the list is null or empty or the SystemEdit_Car
    ''' setting is not 1. Otherwise it runs three separate UPDATEs per item, zeroing the sale, Hajez
    ''' and store flags and nulling their names and dates.
    ''' </summary>
    Private Shared Sub ClearWebCarStates(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                         items As ICollection(Of Long))
        If items Is Nothing OrElse items.Count = 0 OrElse
           WebProgSetting(c, tx, actor, "SystemEdit_Car") <> 1 Then Return
        For Each item In items
            CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
            CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
            CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarStore=0, CarStoreName=NULL, CarStoreDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
        Next
    End Sub

    Friend Shared Sub ApplyWebCarState(c As SqlConnection, tx As SqlTransaction,
                                       sheetId As Integer, documentId As Integer,
                                       kind As Integer, fatoraType As Integer,
                                       documentWait As Integer, partyName As String,
                                       partyMobile As String, documentDate As Date,
                                       mode As WebCarStateMode, actor As Integer)
        ' The setting is checked before any line query, so nothing is read when the feature is
        ' off. ClearWebCarStates checks the same setting again on the delete path.
        If WebProgSetting(c, tx, actor, "SystemEdit_Car") <> 1 Then Return
        If mode = WebCarStateMode.Deleted Then
            ' On delete, only kinds listed in CarStatusKinds are handled, and every flag on every
            ' line item is reset whatever the document type or wait state was.
            If Array.IndexOf(CarStatusKinds, kind) < 0 Then Return
            ClearWebCarStates(c, tx, actor, WebCarLineItems(c, tx, sheetId, documentId))
            Return
        End If
        Dim items = WebCarLineItems(c, tx, sheetId, documentId)
        If items.Count = 0 Then Return
        ' partyName and partyMobile must not be Nothing because Trim is called on them.
        ' ApplyWebCarStateForDocument coalesces both to empty strings in SQL. Replace acts on
        ' every occurrence, not only a leading one: " X " with "+21891" gives "X | 091".
        Dim name = $"{partyName.Trim()} | {partyMobile.Trim().Replace("+218", "0")}"
        ' Only the calendar date is stored, so "2:30 PM" on a day becomes midnight of that day.
        Dim d = documentDate.Date
        For Each item In items
            ' On a non-waiting document, kind 1 with FatoraType other than 2 marks the item sold
            ' and clears Hajez. Kind 1 with FatoraType 2 does the reverse. Kind 3 clears both.
            ' Kinds 13 and 18 set only the store flag. Any other kind writes nothing.
            If documentWait = 0 Then
                If kind = 1 AndAlso fatoraType <> 2 Then
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarSale=1, CarSaleName=@n, CarSaleDate=@d WHERE ItemID=@i", item, name, d)
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
                ElseIf kind = 1 Then
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarHajez=1, CarHajezName=@n, CarHajezDate=@d WHERE ItemID=@i", item, name, d)
                ElseIf kind = 3 Then
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=@i", item, Nothing, Nothing)
                ElseIf kind = 13 OrElse kind = 18 Then
                    CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarStore=1, CarStoreName=@n, CarStoreDate=@d WHERE ItemID=@i", item, name, d)
                End If
            ElseIf kind = 1 Then
                CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=@i AND (ISNULL(CarSale,0)<>0 OR CarSaleName IS NOT NULL OR CarSaleDate IS NOT NULL)", item, Nothing, Nothing)
                CarItemWrite(c, tx, "UPDATE dbo.TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=@i AND (ISNULL(CarHajez,0)<>0 OR CarHajezName IS NOT NULL OR CarHajezDate IS NOT NULL)", item, Nothing, Nothing)
            End If
        Next
    End Sub

    Friend Shared Sub ApplyWebCarStateForDocument(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                                  sheetId As Integer, documentId As Integer,
                                                  Optional mode As WebCarStateMode = WebCarStateMode.Saved)
        ' FormType comes from the sheet's DocumentType, not the invoice's. The LEFT JOIN to
        ' TblTree means a document with no party still yields empty name and mobile instead of
        ' dropping the row.
        Dim t = ExecuteDataTable(c, tx, "SELECT ISNULL(f.DocumentWait,0) DocumentWait,ISNULL(f.FatoraType,0) FatoraType,f.DocumentDate,ISNULL(s.DocumentType,0) FormType,ISNULL(t.TreeName,N'') TreeName,ISNULL(t.MobileNo,N'') MobileNo FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID WHERE f.FatoraID=@d AND f.DocumentType=@s", New SqlParameter("@d", documentId), New SqlParameter("@s", sheetId))
        ' No single matching header, or a null DocumentDate, means nothing is applied.
        ' Convert.ToDateTime would fail on DBNull.
        If t.Rows.Count <> 1 OrElse IsDBNull(t.Rows(0)("DocumentDate")) Then Return
        ApplyWebCarState(c, tx, sheetId, documentId, ReadInt(t.Rows(0), "FormType"), ReadInt(t.Rows(0), "FatoraType"),
                         ReadInt(t.Rows(0), "DocumentWait"), ReadString(t.Rows(0), "TreeName"),
                         ReadString(t.Rows(0), "MobileNo"), Convert.ToDateTime(t.Rows(0)("DocumentDate"), CultureInfo.InvariantCulture), mode, actor)
    End Sub

    ''' <summary>
    ''' before holds item ids captured earlier for this document. Example: before {5,7,9} and
    ''' current lines {7,9} give removed {5}, so only item 5 is reset. Items still on the document
    ''' are left for ApplyWebCarState.
    ''' </summary>
    Private Shared Sub ClearRemovedWebCarLines(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                               sheetId As Integer, documentId As Integer, kind As Integer,
                                               before As HashSet(Of Long))
        If before Is Nothing OrElse before.Count = 0 OrElse Array.IndexOf(CarStatusKinds, kind) < 0 Then Return
        Dim now = WebCarLineItems(c, tx, sheetId, documentId)
        Dim removed As New List(Of Long)
        For Each item In before
            If Not now.Contains(item) Then removed.Add(item)
        Next
        ClearWebCarStates(c, tx, actor, removed)
    End Sub

    ''' <summary>
    ''' COL_LENGTH guards against a missing CarIDNo column. The UPDATE runs through sp_executesql so
    ''' it is compiled only when the column exists. Quotes inside the dynamic text are doubled. The
    ''' item's CarIDNo is copied onto the line only when it is non-blank after trimming.
    ''' </summary>
    Private Shared Sub StampWebCarLineChassis(c As SqlConnection, tx As SqlTransaction, idNumber As Long)
        ExecuteNonQuery(c, tx, "IF COL_LENGTH(N'dbo.TblFatoraHaraka',N'CarIDNo') IS NOT NULL EXEC sys.sp_executesql N'UPDATE h SET h.CarIDNo=i.CarIDNo FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.IDNumber=@id AND LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(200),i.CarIDNo),N'''')))<>N''''',N'@id bigint',@id=@id", New SqlParameter("@id", idNumber))
    End Sub

    ''' <summary>
    ''' Inserts the line first, because the stamp needs the IDNumber that InsertInvoiceLine returns.
    ''' </summary>
    Private Shared Function InsertWebCarLine(c As SqlConnection, tx As SqlTransaction,
                                             draft As VelratoInvoiceEntryDraft, result As VelratoInvoiceEntrySaveResult,
                                             line As VelratoInvoiceEntryLineDraft, nowValue As DateTime) As Long
        Dim idNumber = InsertInvoiceLine(c, tx, draft, result, line, nowValue)
        StampWebCarLineChassis(c, tx, idNumber)
        Return idNumber
    End Function

    Private Shared Function WebDimensionsEnabled(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                                 sheetId As Integer) As Boolean
        ' A program setting of 1 enables the feature for all sheets. Otherwise the sheet's own
        ' ShowAlbaad decides, and a missing column, missing sheet row or null value all read as 0,
        ' giving False.
        If WebProgSetting(c, tx, actor, "ShowAlbaad") = 1 Then Return True
        Dim t = ExecuteDataTable(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'ShowAlbaad') IS NULL THEN 0 ELSE ISNULL((SELECT ShowAlbaad FROM dbo.TblSheet WHERE SheetID=@s),0) END S", New SqlParameter("@s", sheetId))
        Return t.Rows.Count = 1 AndAlso ReadInt(t.Rows(0), "S") <> 0
    End Function

    Private Shared Function WebBarcodeLineIds(c As SqlConnection, tx As SqlTransaction,
                                              sheetId As Integer, documentId As Integer) As HashSet(Of Long)
        Dim r As New HashSet(Of Long)
        ' DISTINCT and the non-zero filter mean lines without a barcode are skipped and a barcode
        ' on several lines is written once.
        Dim t = ExecuteDataTable(c, tx, "SELECT DISTINCT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@f AND h.DocumentType=@s AND ISNULL(h.CysarexBarcodeID,0)<>0",
                                 New SqlParameter("@f", documentId), New SqlParameter("@s", sheetId))
        For Each x As DataRow In t.Rows
            r.Add(Convert.ToInt64(ToDecimal(x("CysarexBarcodeID"))))
        Next
        Return r
    End Function

    Private Shared Sub BarcodeWrite(c As SqlConnection, tx As SqlTransaction, sql As String, barcodeId As Long)
        ExecuteNonQuery(c, tx, sql, New SqlParameter("@b", barcodeId))
    End Sub

    Friend Shared Sub ApplyWebBarcodeStateForDocument(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                                      sheetId As Integer, documentId As Integer,
                                                      Optional mode As WebBarcodeStateMode = WebBarcodeStateMode.Saved)
        ' Only kinds 1 and 3 are handled, and only when dimensions are enabled for the sheet.
        If Not WebDimensionsEnabled(c, tx, actor, sheetId) Then Return
        Dim t = ExecuteDataTable(c, tx, "SELECT ISNULL(f.DocumentWait,0) DocumentWait,ISNULL(f.FatoraType,0) FatoraType,ISNULL(s.DocumentType,0) FormType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s", New SqlParameter("@d", documentId), New SqlParameter("@s", sheetId))
        If t.Rows.Count <> 1 Then Return
        Dim kind = ReadInt(t.Rows(0), "FormType")
        If kind <> 1 AndAlso kind <> 3 Then Return
        If mode = WebBarcodeStateMode.Deleted Then
            ' Deleting a kind-3 document leaves barcode flags as they are. Only kind 1 releases
            ' its barcodes.
            If kind <> 1 Then Return
            For Each barcodeId In WebBarcodeLineIds(c, tx, sheetId, documentId)
                BarcodeWrite(c, tx, "UPDATE dbo.TblBarcode SET BarcodeSale=0 WHERE BarcodeID=@b", barcodeId)
            Next
            Return
        End If
        Dim barcodes = WebBarcodeLineIds(c, tx, sheetId, documentId)
        If barcodes.Count = 0 Then Return
        ' A barcode is marked sold only for a non-waiting kind-1 document with FatoraType other
        ' than 2. Example: kind 1 saved as waiting writes 0, and kind 3 always writes 0.
        Dim sold = kind = 1 AndAlso ReadInt(t.Rows(0), "FatoraType") <> 2
        For Each barcodeId In barcodes
            BarcodeWrite(c, tx,
                         If(ReadInt(t.Rows(0), "DocumentWait") = 0 AndAlso sold, "UPDATE dbo.TblBarcode SET BarcodeSale=1 WHERE BarcodeID=@b",
                            "UPDATE dbo.TblBarcode SET BarcodeSale=0 WHERE BarcodeID=@b"),
                         barcodeId)
        Next
    End Sub

    Private Shared Sub ClearRemovedWebBarcodeLines(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                                   sheetId As Integer, documentId As Integer, kind As Integer,
                                                   before As HashSet(Of Long))
        ' The cheap checks come first, and OrElse short-circuits, so WebDimensionsEnabled queries
        ' the database only when a kind-1 snapshot exists.
        If before Is Nothing OrElse before.Count = 0 OrElse kind <> 1 OrElse Not WebDimensionsEnabled(c, tx, actor, sheetId) Then Return
        Dim now = WebBarcodeLineIds(c, tx, sheetId, documentId)
        For Each barcodeId In before
            If Not now.Contains(barcodeId) Then BarcodeWrite(c, tx, "UPDATE dbo.TblBarcode SET BarcodeSale=0 WHERE BarcodeID=@b", barcodeId)
        Next
    End Sub

    Friend Shared Function UpsertWebAutoPurchaseLine(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                                     bookId As Integer, storeId As Integer,
                                                     costCenterId As Integer, currId As Integer,
                                                     currSarf As Decimal, itemId As Integer,
                                                     unitId As Integer, unitKmia As Decimal,
                                                     itemCost As Decimal, note As String,
                                                     dims As IDictionary(Of String, Object),
                                                     ByRef created As Boolean,
                                                     Optional classification As SilaDocumentClassificationLevel? = Nothing) As Integer
        ' Reset first so the caller sees False if any later step throws.
        created = False
        ' UPDLOCK,HOLDLOCK keep the sheet row locked for the transaction. The sheet must exist
        ' once, have DocumentType 13 and not be deleted.
        Dim cfgx = ExecuteDataTable(c, tx, "SELECT * FROM TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND DocumentType=13 AND ISNULL(Del,0)=0", New SqlParameter("@s", bookId))
        If cfgx.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_SHEET_NOT_ALLOWED")
        Dim tblName = ReadString(cfgx.Rows(0), "TblNoName")
        ' The table name is later used as an identifier rather than a parameter, so only names of
        ' the form Tbl plus letters, digits or underscores pass.
        If Not Regex.IsMatch(tblName, "^Tbl[A-Za-z0-9_]+$") Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
        ' The application lock is per book and owned by the transaction, so it is released at
        ' commit or rollback. A negative return, including a timeout after 20000 ms, raises error
        ' 51420, serialising the find-or-create step below for the same book.
        ExecuteNonQuery(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;", New SqlParameter("@res", $"Sila:WebDocNo:{bookId.ToString(CultureInfo.InvariantCulture)}"))
        ' The newest waiting, non-deleted document for this book and store is reused. The
        ' classification parameter is always sent but appears in the SQL only when a value is
        ' given.
        Dim t = ExecuteDataTable(c, tx, "SELECT TOP(1) FatoraID FROM TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=@s AND StoreID=@st AND ISNULL(DocumentWait,0)<>0 AND ISNULL(Del,0)<>1" & If(classification.HasValue, " AND ISNULL(DocumentClassification,0)=@classification", "") & " ORDER BY FatoraID DESC", New SqlParameter("@s", bookId), New SqlParameter("@st", storeId), New SqlParameter("@classification", If(classification.HasValue, CInt(CByte(classification.Value)), 0)))
        Dim id As Integer
        Dim today = DateTime.Now
        If t.Rows.Count = 1 Then
            id = Convert.ToInt32(t.Rows(0)(0), CultureInfo.InvariantCulture)
        Else
            ' The number table must have an identity column named FatoraID. Its generated value
            ' becomes the new document's FatoraID.
            If ExecuteDataTable(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FatoraID'", New SqlParameter("@t", $"dbo.{tblName}")).Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_NUMBER_TABLE_INVALID")
            id = CInt(InsertRow(c, tx, tblName, New Dictionary(Of String, Object) From {{"SaveUser", actor}}, "FatoraID"))
            Dim docNo = GetNextDocumentNo(c, tx, bookId, id)
            ' A blank number from GetNextDocumentNo falls back to the id, e.g. id 812 gives "812".
            If String.IsNullOrWhiteSpace(docNo) Then docNo = id.ToString(CultureInfo.InvariantCulture)
            ' DocumentWait 1 is what lets the lookup above find and reuse this document on the
            ' next call.
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"FatoraID", id}, {"DocumentType", bookId}, {"DocumentNo", docNo}, {"TreeCostID", costCenterId}, {"DocumentDate", today.Date},
                {"DocumentWait", 1}, {"StoreID", storeId}, {"SaveUser", actor}, {"SaveDate", today.Date}, {"SaveTime", today.ToString("HH:mm:ss")},
                {"CurrID", currId}, {"CurrSarf", currSarf}, {"Del", 0}, {"TreeID", 0}, {"QaidID", 0}, {"FatoraType", 0}, {"FatoraSarType", 0},
                {"FromTreeCostID", 0}, {"ToTreeCostID", 0}, {"FromStoreID", 0}, {"ToStoreID", 0}, {"FatoraTotal", 0}, {"FatoraAlkhasm", 0},
                {"FatoraAlsafy", 0}, {"CurrFatoraTotal", 0}, {"CurrFatoraAlkhasm", 0}, {"CurrFatoraAlsafy", 0}, {"FatoraBusy", 0},
                {"ShiftID", 0}, {"ShippingComID", 0}, {"GarmetraAmalID", 0}, {"TreeID_Mandob", 0}, {"MandobSarNisba", ""}
            }
            ' The case-insensitive comparer lets a dims key such as "storeid" replace the default
            ' "StoreID" instead of adding a second column.
            If dims IsNot Nothing Then
                For Each item In dims
                    values(item.Key) = item.Value
                Next
            End If
            ' Set after dims, so the classification argument wins over any dims entry of the same
            ' name.
            If classification.HasValue Then values("DocumentClassification") = CByte(classification.Value)
            InsertRow(c, tx, "TblFatora", values, "")
            created = True
        End If
        ' COL_LENGTH returns NULL for a missing column, so the StopFatoraHaraka filter is added
        ' only where the column exists.
        Dim stopCheck = ExecuteDataTable(c, tx, "SELECT COL_LENGTH(N'dbo.TblSheet',N'StopFatoraHaraka')")
        Dim stopFilter = If(stopCheck.Rows.Count = 1 AndAlso Not IsDBNull(stopCheck.Rows(0)(0)), " AND ISNULL(s.StopFatoraHaraka,0)<>1", "")
        ' The cost is the newest unit purchase price in the same currency, CurrSar divided by
        ' UnitKmia and rounded to 3 places, taken from sheets of type 2, 6 or 14 with positive
        ' KmiaShra and no KmiaPay. NULLIF treats a zero UnitKmia as 1. Example: CurrSar 12 and
        ' UnitKmia 5 give 2.400.
        Dim cp = ExecuteDataTable(c, tx, "SELECT TOP(1) ROUND(a.CurrSar/ISNULL(NULLIF(a.UnitKmia,0),1),3) FROM TblFatoraHaraka a JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=@i AND a.CurrID=@cur AND s.DocumentType IN(2,6,14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0" & stopFilter & " AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 ORDER BY b.DocumentDate DESC, a.IDNumber DESC", New SqlParameter("@i", itemId), New SqlParameter("@cur", currId))
        ' No earlier purchase, or a null result, gives a cost of 0.
        Dim unitCost = If(cp.Rows.Count = 1 AndAlso Not IsDBNull(cp.Rows(0)(0)), Convert.ToDecimal(cp.Rows(0)(0), CultureInfo.InvariantCulture), 0D)
        ' Removing the item's existing lines first leaves exactly one line per item on the
        ' document, so repeated calls replace rather than add.
        ExecuteNonQuery(c, tx, "DELETE FROM TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s AND ItemID=@i", New SqlParameter("@d", id), New SqlParameter("@s", bookId), New SqlParameter("@i", itemId))
        ' Quantity is fixed at 1. Sar is the cost in base terms: unitCost 2.4 with CurrSarf 5
        ' gives 12. RecNote records the local time as yyMMddHHmmss.
        Dim line As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", id}, {"DocumentType", bookId}, {"TreeCostID", costCenterId}, {"ItemID", itemId}, {"UnitID", unitId},
            {"UnitKmia", unitKmia}, {"FatoraKmia", 1D}, {"Kmia", 1D}, {"KmiaShra", 1D}, {"KmiaPay", 0D}, {"CurrSar", unitCost},
            {"Sar", unitCost * currSarf}, {"Sum", unitCost}, {"ItemCost", itemCost}, {"Note", note}, {"RecNote", today.ToString("yyMMddHHmmss")},
            {"CurrID", currId}, {"CurrSarf", currSarf}, {"StoreID", storeId}, {"HideRow", 0}
        }
        ' The same dims that overrode header columns also override line columns, including
        ' defaults such as UnitID or StoreID.
        If dims IsNot Nothing Then
            For Each item In dims
                line(item.Key) = item.Value
            Next
        End If
        InsertRow(c, tx, "TblFatoraHaraka", line, "")
        ' Returns the document id whether it was reused or new. created is True only when a new
        ' header was inserted.
        Return id
    End Function

    Friend Shared Function DesktopCostsBeforeCapture(c As SqlConnection, tx As SqlTransaction,
                                                     itemIds As IEnumerable(Of Long),
                                                     capturedUtc As DateTime) As Dictionary(Of Long, Decimal)
        Dim result As New Dictionary(Of Long, Decimal)
        ' Any non-zero CostAsSarShra setting turns preserveCost on. It is passed through with the
        ' capture time to SilaItemCostService.CalculateMany.
        Dim preserveCost = LoadProgramSettingInt(c, tx, "CostAsSarShra", 0) <> 0
        For Each pair In SilaItemCostService.CalculateMany(c, tx, itemIds, preserveCost, capturedUtc)
            ' Items whose calculation failed or that have no cost source are left out, so callers
            ' must treat a missing key as having no captured cost rather than as zero.
            If pair.Value.Success AndAlso pair.Value.HasCostSource Then
                result(pair.Key) = pair.Value.Cost
            End If
        Next
        Return result
    End Function

End Class
