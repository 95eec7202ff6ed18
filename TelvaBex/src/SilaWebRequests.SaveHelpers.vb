Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaWebRequests
    Partial Friend NotInheritable Class WebUser
        ' The request being executed for this user; set by ExecuteClassified.
        Public RequestID As Guid

        Public Function CanContext(permissionKey As String, context As VelratoPermissionContext) As Boolean
            Return SilaPermissionEvaluator.EvaluateFor(Subject, permissionKey, context, False).ExecuteAllowed
        End Function

        ' Permission callback of the WhatsApp policy: only this user, with the permission.
        Public Function WhatsAppTemplateAllowed(userId As Long?, permission As String) As Boolean
            Return userId.HasValue AndAlso userId.Value = UserNo AndAlso Can(permission)
        End Function
    End Class

    ' Each journal line carries the document's own dimensions, one copy per line.
    Private Shared Function DimensionsForDocument(dims As DocDims) As DocDims
        Return New DocDims With {.BranchID = dims.BranchID, .ProjectID = dims.ProjectID,
            .ProjectItemID = dims.ProjectItemID, .BudgetAck = dims.BudgetAck}
    End Function

    ' The unit's shelf price in the document currency. UnitSar is already per unit; another
    ' currency is converted through the item rate like the class prices.
    Private Shared Function ShelfPriceOf(cat As DataRow, currencyId As Integer, rate As Decimal) As Decimal?
        If IsDBNull(cat("UnitSar")) Then Return Nothing
        Dim shelf = CDec(cat("UnitSar"))
        If Not IsDBNull(cat("ItemCurrID")) AndAlso CLng(cat("ItemCurrID")) = currencyId Then Return shelf
        Return RoundAway(shelf * ScreenItemRate(CDec(cat("ItemCurrRate"))) / rate, 6)
    End Function

    ' Added barcodes go on the item's default unit, as at creation; an empty default barcode is
    ' then filled.
    Private Shared Sub SaveItemBarcodes(c As SqlConnection, tx As SqlTransaction, itemId As Long, barcodes As List(Of String))
        If barcodes.Count = 0 Then Return
        Dim unitId = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@i AND UnitDefult=1 ORDER BY UnitID", "@i", itemId)
        If unitId Is Nothing Then Throw New SilaWebRejection("WEB_ITEM_DEFAULT_UNIT_MISSING", "add_barcodes")
        For Each barcode In barcodes
            VelratoStoreRepository.Exec(c, tx, "INSERT INTO dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode) VALUES(@i,@u,@b)", "@i", itemId, "@u", unitId, "@b", barcode)
        Next
        FillDefaultBarcode(c, tx, itemId)
    End Sub

    ' Renames the default unit when a name is given, then adds the extra units with their barcodes.
    Private Shared Sub SaveItemUnits(c As SqlConnection, tx As SqlTransaction, itemId As Long, defaultName As String, units As List(Of VelratoItemUnitRequest))
        If defaultName <> "" Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblUnity SET UnitName=@n WHERE ItemID=@i AND UnitDefult=1", "@n", defaultName, "@i", itemId)
        For Each unit In units
            Dim unitId = VelratoStoreRepository.Scalar(c, tx, "INSERT INTO dbo.TblUnity(ItemID,UnitName,UnitKmia,UnitSar,UnitDefult) VALUES(@i,@n,@k,@s,0); SELECT CONVERT(bigint,SCOPE_IDENTITY())",
                "@i", itemId, "@n", unit.UnitName, "@k", unit.UnitKmia, "@s", Math.Round(Math.Max(0D, unit.UnitSar), 3))
            If unit.Barcode <> "" Then VelratoStoreRepository.Exec(c, tx, "INSERT INTO dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode) VALUES(@i,@u,@b)", "@i", itemId, "@u", unitId, "@b", unit.Barcode)
        Next
    End Sub

    ' The default unit follows the item card: its name and its price (ItemSar, price1) are
    ' rewritten inside the item save when either changed.
    Private Shared Sub ApplyItemUnitDefaults(c As SqlConnection, tx As SqlTransaction, itemId As Long, unitName As String, changed As Boolean)
        If Not changed Then Return
        VelratoStoreRepository.Exec(c, tx, "UPDATE u SET UnitName=@n,UnitSar=ISNULL(i.ItemSar,0) FROM dbo.TblUnity u JOIN dbo.TblItem i ON i.ItemID=u.ItemID WHERE u.ItemID=@i AND u.UnitDefult=1", "@n", unitName, "@i", itemId)
    End Sub

    ' A book is sealed for the web user when neither the user's group nor one of the user's role
    ' groups holds it (the group rule of Sheet()).
    Private Shared Function OrderSheetSealedForUser(c As SqlConnection, tx As SqlTransaction, user As WebUser, sheetId As Long) As Boolean
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblGroupAndSheet g WHERE g.SheetID=@s AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=@u)",
                       "@s", sheetId, "@u", user.UserNo) = 0
    End Function

    ''' <summary>
    ''' The journal of a reservation receipt, as the desktop reservation form posts it: the cash box
    ''' debited with the amount, the allowed-discount account debited with a discount, the union and
    ''' municipality shares credited (always, even at zero), the driver's dues credited when driver
    ''' cost is on (to the credit account for a worker driver, else the sheet's driver account), and the
    ''' credit account credited with a discount. Each line is a "Field=value, ..." text for the fast
    ''' save; its QaidID is filled in at insert time.
    ''' </summary>
    Private Shared Function ReservationJournalLines(request As VelratoReceiptFastSaveRequest, esalText As String, documentNo As String,
        sheetId As Long, cashBoxId As Long, costCenterId As Decimal, dimensionTags As String, amount As Decimal, note As String,
        currencyId As Long, discount As Decimal, discountTreeId As Long, sheetName As String,
        naqabaTreeId As Long, naqabaAmount As Decimal, baladyTreeId As Long, baladyAmount As Decimal,
        driverCost As Boolean, driverIsWorker As Boolean, accountId As Long, driverTreeId As Long, driverAmount As Decimal) As List(Of String)
        If request Is Nothing Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        Dim discountNote As String = "خصم من [ " & sheetName & " ] رقم: " & esalText
        Dim line = Function(treeId As Long, debit As Decimal, credit As Decimal, lineNote As String) _
            "QaidID=0, DocumentType=" & sheetId & ", DocumentID=" & esalText & ", TreeID=" & treeId & ", TreeCostID=" & costCenterId & If(dimensionTags, "") &
            ", Currma=" & debit & ", Currda=" & credit & ", ma=" & debit & ", da=" & credit &
            ", DocumentWait=0, Note=" & lineNote & ", CurrID=" & currencyId & ", CurrSarf=1, Del=0 "
        Dim lines As New List(Of String) From {line(cashBoxId, amount, 0D, note)}
        If discount <> 0D Then lines.Add(line(discountTreeId, discount, 0D, discountNote))
        lines.Add(line(naqabaTreeId, 0D, naqabaAmount, "عوائد النقابة في إيصال حجز رقم: " & documentNo))
        lines.Add(line(baladyTreeId, 0D, baladyAmount, "عوائد البلدي في إيصال حجز رقم: " & documentNo))
        If driverCost Then lines.Add(line(If(driverIsWorker, accountId, driverTreeId), 0D, driverAmount, "مستحقات السائق في إيصال حجز رقم: " & documentNo))
        If discount <> 0D Then lines.Add(line(accountId, 0D, discount, discountNote))
        Return lines
    End Function
End Class
