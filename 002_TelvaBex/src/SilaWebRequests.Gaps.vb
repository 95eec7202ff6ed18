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
End Class
