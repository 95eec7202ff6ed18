' Loads the item's barcode, expiry-date, per-store balance and serial-number grids, and runs the
' item-cost repair, for the item whose ID is in ItemID.Text. Each Fill method builds SQL around
' that ID, runs it through VelratoReadOnlyDataLoader.ExecuteDataTableAsync with a 30-second
' timeout and binds the resulting table to its own grid. The optional Query text is concatenated
' straight into the SQL, at a different place in each method, so callers must pass a fragment that
' fits that spot. Any exception is caught and shown through FrmVelratoErrorDetails, with the
' method name as the source tag.
Partial Public Class FrmItem
  Inherits DevExpress.XtraEditors.XtraForm

#Region "Barcode Folder"

  Private Async Function FillBarcode(Optional ByVal Query As String = "") As Task
    Try
      Dim ItemIDD As Object = OBJ.ToDec(ItemID.Text, Nothing)

      ' An ID of zero leaves the grid holding whatever it last showed.
      If ItemIDD = 0 Then Return

      Dim SqlText As String
      Dim AlbaadText As String = ""
      Dim AlbaadText2 As String = ""
      ' When the ShowAlbaad setting is 1, the query adds a sale-status label column mapped from
      ' BarcodeSale (0, 1, anything else) and keeps only barcodes whose Alhozma is empty or null.
      If ProgDr("ShowAlbaad") = 1 Then
        AlbaadText = "CASE WHEN BarcodeSale = 0 THEN N'غير مباع' WHEN BarcodeSale = 1 THEN N'مباع' ELSE N'غير معروف' END AS BarcodeSaleStatus, "
      End If
      If OBJ.ToDec(ProgDr("ShowAlbaad"), Nothing) = 1 Then
        AlbaadText2 = " AND (Alhozma IS NULL OR Alhozma='') "
      End If
      ' Query is appended after the ItemID and Alhozma conditions, so it must begin with AND or
      ' with a trailing clause such as ORDER BY.
      SqlText = "SELECT *, " & AlbaadText & " (SELECT UnitName FROM TblUnity WHERE UnitID=BarcodeUnitID) AS BarcodeUnitName  FROM TblBarcode WHERE ItemID=" & ItemIDD & AlbaadText2 & " " & Query
      Dim TblData = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(SqlText, 30, Nothing)
      GridControl3.DataSource = TblData

      ' After each load the entry fields are reset so the next barcode starts on the item's
      ' default unit with blank dimensions.
      BarcodeUnitID.Text = OBJ.ToDec(OBJ.GetValue("SELECT UnitID FROM TblUnity WHERE ItemID=" & ItemIDD & " AND UnitDefult=1", "UnitID"), Nothing)
      BarcodeUnitName.Text = DefultUnitName.Text

      BarcodeID.Text = ""
      ItemBarcode.Text = ""

      Altol.Text = ""
      Alard.Text = ""
      Alertefa.Text = ""
      Aladad.Text = ""

      ' Focus goes to the first dimension box when that group is shown, otherwise to the barcode
      ' box.
      If GroupControlCysarex.Visible = True Then
        Altol.Select()
      Else
        ItemBarcode.Select()
      End If

    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillBarcode", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
    End Try
  End Function

  Private Async Function FillSlahiaDate(Optional ByVal Query As String = "") As Task
    Try
      Dim ItemIDD As Object = OBJ.ToDec(ItemID.Text, Nothing)

      If ItemIDD = 0 Then Exit Function

      Dim SqlText As String
      ' Query sits before GROUP BY, so it can only add WHERE conditions. Quantities are summed per
      ' store and expiry date.
      SqlText = "SELECT SlahiaDate, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS SlahiaStoreName,  SUM(SlahiaMelsavel) AS SlahiaMelsavel FROM TblSlahiaDate a WHERE ItemID=" & ItemIDD & " " & Query & " GROUP BY StoreID, SlahiaDate ORDER BY SlahiaDate"
      Dim TblData = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(SqlText, 30, Nothing)
      GridControl4.DataSource = TblData
      GridView4.ClearGrouping()
      ' Rows are grouped by store name, and the filter hides dates whose summed quantity nets to
      ' zero.
      GridView4.Columns("SlahiaStoreName").GroupIndex = 0
      GridView4.ActiveFilterString = "[" & colSlahiaMelsavel.FieldName & "] <>  0"

    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillSlahiaDate", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
    End Try
  End Function

#End Region


  Private Async Function FillStore(Optional ByVal Query As String = "") As Task
    Try
      ' This method has no early exit on ID zero. It still lists every store and only hides the
      ' balance column (see the end of the method).
      Dim ItemIDD As Object = OBJ.ToDec(ItemID.Text, Nothing)

      Dim storeBalanceProjection = FrmItemMasterUiLogic.BuildStoreBalanceProjection(CLng(ItemIDD))
      Dim SqlText As String = "
SELECT a.StoreID,
       a.StoreName,
       " & storeBalanceProjection & ",
       (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.StoreTreeID) AS StoreTreeName,
       ISNULL(h.StoreMelsavelHajez, 0) AS StoreMelsavelHajez,
       ISNULL(t.StoreMelsavelTempShra, 0) AS StoreMelsavelTempShra
FROM TblStore a
LEFT JOIN (
    SELECT fh.StoreID, SUM(fh.Kmia) AS StoreMelsavelHajez
    FROM TblFatoraHaraka fh
    JOIN TblFatora f ON fh.FatoraID=f.FatoraID AND fh.DocumentType=f.DocumentType
    JOIN TblSheet s ON fh.DocumentType=s.SheetID
    WHERE fh.ItemID=" & ItemIDD & " AND s.DocumentType=1 AND f.FatoraType=2 AND f.DocumentWait<>1 AND f.Del<>1
    GROUP BY fh.StoreID
) h ON h.StoreID=a.StoreID
LEFT JOIN (
    SELECT fh.StoreID, SUM(fh.Kmia) AS StoreMelsavelTempShra
    FROM TblFatoraHaraka fh
    JOIN TblFatora f ON fh.FatoraID=f.FatoraID AND fh.DocumentType=f.DocumentType
    JOIN TblSheet s ON fh.DocumentType=s.SheetID
    WHERE fh.ItemID=" & ItemIDD & " AND s.DocumentType=13 AND f.FatoraType=3 AND f.DocumentWait<>1 AND f.Del<>1
    GROUP BY fh.StoreID
) t ON t.StoreID=a.StoreID "
      ' Query follows the last LEFT JOIN, so it must start with WHERE or ORDER BY.
      SqlText = SqlText & Query
      Dim TblData = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(SqlText, 30, Nothing)


      If TblData Is Nothing Then
        GridControl5.DataSource = Nothing
        Exit Function
      End If
      Dim i As Integer
      ' The upper bound is evaluated once, so rows added inside the loop are not revisited. For
      ' example, a store with a reserved total of 5 and an in-transit total of 0 gains one extra
      ' row: StoreID 0, the reserved label plus the store name, and 5.
      For i = 0 To TblData.Rows.Count - 1
        Dim SalesMelsavel As Object = OBJ.ToDec(TblData.Rows(i)("StoreMelsavelHajez"), "0.000")
        If SalesMelsavel <> 0 Then
          ' The values are positional against the SELECT list, so reordering that list changes
          ' which column receives the quantity.
          TblData.Rows.Add(0, "بضاعة محجوزة - " & TblData.Rows(i)("StoreName"), SalesMelsavel, DBNull.Value, 0, 0)
        End If
        Dim PurchaseMelsavel As Object = OBJ.ToDec(TblData.Rows(i)("StoreMelsavelTempShra"), "0.000")
        If PurchaseMelsavel <> 0 Then
          TblData.Rows.Add(0, "بضاعة في الطريق - " & TblData.Rows(i)("StoreName"), PurchaseMelsavel, DBNull.Value, 0, 0)
        End If

      Next

      ' These helper columns are dropped only after the loop has read them, so the grid never
      ' shows them.
      If TblData.Columns.Contains("StoreMelsavelHajez") Then
        TblData.Columns.Remove("StoreMelsavelHajez")
      End If
      If TblData.Columns.Contains("StoreMelsavelTempShra") Then
        TblData.Columns.Remove("StoreMelsavelTempShra")
      End If

      GridControl5.DataSource = TblData

      ' The balance column is visible only for a saved item.
      GridView5.Columns.ColumnByName(colStoreMelsavel.Name).Visible = (ItemIDD <> 0)
    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillStore", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
    End Try
  End Function

  Private Async Function FillSerialNumber(Optional ByVal Query As String = "") As Task
    Try
      ' Serial numbers load only for a saved item that has the serial-number switch on.
      If OBJ.ToDec(ItemID.Text, Nothing) = 0 OrElse Not ItemHasSerialNumber.IsOn Then
        Exit Function
      End If
      Dim ItemIDD As Object = OBJ.ToDec(ItemID.Text, Nothing)

      Dim SqlText As String
      ' Each serial's balance is the purchased quantity minus the paid quantity over invoice lines
      ' for this item. Several sheet types, sheets flagged StopFatoraHaraka, and waiting or
      ' deleted documents are excluded. ROW_NUMBER supplies the grid's row index.
      SqlText = "SELECT ROW_NUMBER() OVER (order by SerialNumber) AS GridIndex, SerialNumber, " &
                "(SELECT (SUM(sn.SerialKmiaShra)-SUM(sn.SerialKmiaPay)) AS ItemMelsavel " &
                "FROM TblSerialNumber sn " &
                "JOIN TblFatoraHaraka y ON (sn.FatoraID=y.FatoraID AND sn.DocumentType=y.DocumentType) " &
                "JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType) " &
                "JOIN TblSheet s ON y.DocumentType=s.SheetID " &
                "WHERE SerialNumber=a.SerialNumber AND y.ItemID=" & ItemIDD & " AND s.DocumentType<>5 " &
                "AND s.DocumentType<>17 " &
                "AND s.DocumentType<>13 " &
                "AND s.DocumentType<>18 " &
                "AND s.StopFatoraHaraka<>1 " &
                "AND z.DocumentWait<>1 AND z.Del<>1 ) AS SerialNumberMelsavel " &
                "FROM TblSerialNumber a WHERE a.SerialItemID=" & ItemIDD &
                " GROUP BY a.SerialNumber" & Query

      Dim TblData = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(SqlText, 30, Nothing)

      GridControl6.DataSource = TblData

    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillSerialNumber", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
    End Try
  End Function

  Private Async Sub BtnRefreshItemCost_Click(sender As Object, e As EventArgs) Handles BtnRefreshItemCost.Click
    ' The button stays disabled while the await runs, so repeated clicks cannot start a second
    ' repair.
    If Not BtnRefreshItemCost.Enabled Then Exit Sub
    BtnRefreshItemCost.Enabled = False
    Try
      If Await RunItemCostRepairAsync(Me) Then
        ' After a successful repair the form is reset as if New had been pressed.
        BtnNew_Click(Nothing, Nothing)
      End If
    Finally
      ' The form may be closed during the await, so the button is re-enabled only if it still
      ' exists.
      If Not IsDisposed Then BtnRefreshItemCost.Enabled = True
    End Try
  End Sub
End Class
