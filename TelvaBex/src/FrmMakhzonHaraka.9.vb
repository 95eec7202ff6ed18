' Builds and runs the item-movement report for this form, reading its filter controls into SQL
' text and parameters, loading the rows without blocking the UI, and binding them to the report
' grid. Two filter strings are built side by side for every control: qFatora for the main query's
' aliases a, b, c and s, and qFatora_LastMnfa with the same conditions for aliases y and z, while
' all SqlParameters go into one shared list. _reportQueryRunning stops a second run from starting
' while one is in progress. _searchVersion and IsDisposed are checked after each await so that a
' run which is out of date, or whose form has closed, drops its result. When one item is selected,
' an opening-balance row and a running balance are added before binding.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraEditors

Partial Public Class FrmMakhzonHaraka
    Inherits XtraForm

#Region "SEARCH REPOUT"

    Private Async Function SearchReportAsync() As Task(Of Boolean)

        ' This is the reentrancy guard. A second call that arrives while a query is running
        ' returns False at once and does not touch the grid or the flag.
        If _reportQueryRunning Then
            Return False
        End If

        ' The flag is set before the command refresh so the manufacturing-demand command sees the
        ' running state. The Finally block clears it and refreshes again on every exit path,
        ' including early returns.
        _reportQueryRunning = True
        RefreshManufacturingDemandCommand()

        ' This lock is only assigned at the SuspendInputs call further down. An early return
        ' before that point, such as the order-update warning, leaves it Nothing, so Finally has
        ' nothing to dispose.
        Dim businessReportLock As IDisposable = Nothing
        Try

            ' This nullable sheet-category value drives the DocumentType filter below. The extra
            ' linked-Kmia columns are also added only when its value is 17 or 18.
            Dim DocType = ReadSelectedDocumentType()

            ' qFatora uses a for the movement row, b for TblFatora, c for TblItem and s for
            ' TblSheet, matching the FROM clause built later. qFatora_LastMnfa repeats each
            ' condition against y and z. Every fragment starts with " AND" so the fragments can be
            ' joined in any order after a WHERE that is already open.
            Dim qFatora As String = ""
            Dim qFatora_LastMnfa As String = ""
            Dim p As New List(Of SqlParameter)()
            qFatora += SilaItemMasterQueryHelper.StandardItemIdFilter(TelvaBexModule.OBJ.SQLconn.ConnectionString, "a.ItemID")
            qFatora_LastMnfa += SilaItemMasterQueryHelper.StandardItemIdFilter(TelvaBexModule.OBJ.SQLconn.ConnectionString, "y.ItemID")
            qFatora += SilaInventoryReportQueryPolicy.MovementAccessFilter("b", "a")
            qFatora_LastMnfa += SilaInventoryReportQueryPolicy.MovementAccessFilter("z", "y")

            ' The document-date range is kept out of qFatora on purpose. The opening-balance query
            ' reuses qFatora with its own "before FromDate" condition, so that balance must not be
            ' limited to the selected date window.
            Dim qFatchm As String = ""
            Dim qFatchm_LastMnfa As String = ""

            ' A control value that converts to zero means "no filter". A non-zero value is written
            ' into the SQL as a plain number, not as a parameter.
            If TelvaBexModule.OBJ.ToDec(TreeCostID.Text) <> 0 Then
                qFatora &= " AND a.TreeCostID=" & TelvaBexModule.OBJ.ToDec(TreeCostID.Text)
                qFatora_LastMnfa &= " AND y.TreeCostID=" & TelvaBexModule.OBJ.ToDec(TreeCostID.Text)
            End If

            qFatora += SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID.Text)
            qFatora += VelratoBranchScope.ReportFilter("b.BranchID", BranchID.Text)
            qFatora_LastMnfa += SilaDimensionTags.ProjectCondition("z.ProjectID", ProjectID.Text)
            qFatora_LastMnfa += VelratoBranchScope.ReportFilter("z.BranchID", BranchID.Text)

            If TelvaBexModule.OBJ.ToDec(ItemID.Text) <> 0 Then
                qFatora &= " AND a.ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID.Text)
                qFatora_LastMnfa &= " AND y.ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID.Text)
            End If

            If TelvaBexModule.OBJ.ToDec(TreeID.Text) <> 0 Then
                qFatora &= " AND b.TreeID=" & TelvaBexModule.OBJ.ToDec(TreeID.Text)
                qFatora_LastMnfa &= " AND z.TreeID=" & TelvaBexModule.OBJ.ToDec(TreeID.Text)
            End If

            ' Matching goes through the category closure view, so items in any descendant of the
            ' selected category also qualify. One @SilaCategoryID parameter serves both filter
            ' strings.
            If _selectedItemCategoryID.HasValue Then
                qFatora += " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope WHERE category_scope.AncestorCategoryID=@SilaCategoryID AND category_scope.DescendantCategoryID=c.ItemCategoryID)"
                qFatora_LastMnfa += " AND y.ItemID IN (SELECT scoped_item.ItemID FROM TblItem scoped_item INNER JOIN dbo.ViewItemCategoryClosure category_scope ON category_scope.DescendantCategoryID=scoped_item.ItemCategoryID WHERE category_scope.AncestorCategoryID=@SilaCategoryID)"
                p.Add(New SqlParameter("@SilaCategoryID", SqlDbType.BigInt) With {
                    .Value = _selectedItemCategoryID.Value
                })
            End If

            ' The controller may be Nothing, and in that case the group and classification filters
            ' are skipped entirely.
            If _itemFilterController IsNot Nothing AndAlso _itemFilterController.SelectedGroupID.HasValue Then
                qFatora += " AND c.ItemFilterGroupID=@SilaFilterGroupID"
                qFatora_LastMnfa += " AND EXISTS(SELECT 1 FROM dbo.TblItem scoped_item WHERE scoped_item.ItemID=y.ItemID AND scoped_item.ItemFilterGroupID=@SilaFilterGroupID)"
                p.Add(New SqlParameter("@SilaFilterGroupID", SqlDbType.BigInt) With {
                    .Value = _itemFilterController.SelectedGroupID.Value
                })
            End If

            If _itemFilterController IsNot Nothing AndAlso _itemFilterController.SelectedClassificationID.HasValue Then
                qFatora += " AND c.ItemFilterClassificationID=@SilaFilterClassificationID"
                qFatora_LastMnfa += " AND EXISTS(SELECT 1 FROM dbo.TblItem scoped_item WHERE scoped_item.ItemID=y.ItemID AND scoped_item.ItemFilterClassificationID=@SilaFilterClassificationID)"
                p.Add(New SqlParameter("@SilaFilterClassificationID", SqlDbType.BigInt) With {
                    .Value = _itemFilterController.SelectedClassificationID.Value
                })
            End If


            ' These helpers may add their own parameters to p under the names passed in. The names
            ' differ between the two calls so the two sets cannot clash in the shared list.
            qFatora += BuildItemOnPayFilterClause("c", p, "@SilaMovementItemOnPay")
            qFatora_LastMnfa += BuildItemOnPayExistsClause("y.ItemID", p, "@SilaMovementItemOnPayExists")

            ' DateRange returns an AND clause for whichever of the from/to values are set and adds
            ' the matching parameters under the given prefix. The prefixes are distinct so both
            ' calls can share p.
            qFatchm += SilaInventoryReportQueryPolicy.DateRange("b.DocumentDate", FromDate.EditValue, ToDate.EditValue, p, "@MovementDate")
            qFatchm_LastMnfa += SilaInventoryReportQueryPolicy.DateRange("z.DocumentDate", FromDate.EditValue, ToDate.EditValue, p, "@MovementRelatedDate")

            ' The paid-date range is placed in qFatora itself, unlike the document-date range. It
            ' therefore also limits the opening-balance query further down.
            qFatora += SilaInventoryReportQueryPolicy.DateRange("b.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, p, "@MovementPaidDate")
            qFatora_LastMnfa += SilaInventoryReportQueryPolicy.DateRange("z.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, p, "@MovementRelatedPaidDate")

            If TelvaBexModule.OBJ.ToDec(StoreID.Text) <> 0 Then
                qFatora &= " AND a.StoreID=" & TelvaBexModule.OBJ.ToDec(StoreID.Text)
                qFatora_LastMnfa &= " AND y.StoreID=" & TelvaBexModule.OBJ.ToDec(StoreID.Text)
            End If

            ' The filter is applied only when the text parses as a date. It is then written as a
            ' yyyy-MM-dd literal so the comparison does not depend on the client culture.
            If IsDate(SlahiaDate.Text.Trim) Then
                qFatora += " AND a.SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "' "
                qFatora_LastMnfa += " AND y.SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "' "
            End If

            ' The three modes exclude each other. Waiting-only keeps waiting documents that are
            ' not FatoraType 2. The second mode keeps FatoraType 2 whether waiting or not. The
            ' default keeps only documents that are not waiting, of any FatoraType.
            If ChWaitHarakaOnly.IsOn = True Then
                qFatora += " AND b.DocumentWait=1  AND (b.FatoraType IS NULL OR b.FatoraType<>2)"
                qFatora_LastMnfa += " AND z.DocumentWait=1  AND (z.FatoraType IS NULL OR z.FatoraType<>2)"
            ElseIf ChHajezHarakaOnly.IsOn = True Then
                qFatora += " AND b.FatoraType=2"
                qFatora_LastMnfa += " AND z.FatoraType=2"
            Else
                qFatora += " AND b.DocumentWait<>1"
                qFatora_LastMnfa += " AND z.DocumentWait<>1"
            End If

            ' Index 0 of the combo means "all", so the stored type is the index minus one. For
            ' example, index 3 filters b.FatoraType=2.
            If FatoraType.SelectedIndex > 0 Then
                qFatora &= " AND b.FatoraType=" & TelvaBexModule.OBJ.ToDec(FatoraType.SelectedIndex - 1)
                qFatora_LastMnfa &= " AND z.FatoraType=" & TelvaBexModule.OBJ.ToDec(FatoraType.SelectedIndex - 1)
            End If

            ' a.DocumentType holds a SheetID (it joins to s.SheetID). With no sheet chosen, rows
            ' are filtered by the sheet's own DocumentType category. With a sheet chosen, they are
            ' filtered by that exact SheetID. With neither, sheet categories 5, 17, 13 and 18 are
            ' left out.
            If TelvaBexModule.OBJ.ToDec(SheetID.Text) = 0 Then
                If DocType.HasValue Then
                    qFatora += " AND s.DocumentType=" & DocType.Value
                    qFatora_LastMnfa += " AND z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=" & DocType.Value & ")"
                Else
                    qFatora += "  AND  s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 "
                    qFatora_LastMnfa += " AND z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType NOT IN (5,17,13,18))"
                End If
            Else
                qFatora &= " AND a.DocumentType=" & TelvaBexModule.OBJ.ToDec(SheetID.Text)
                qFatora_LastMnfa &= " AND y.DocumentType=" & TelvaBexModule.OBJ.ToDec(SheetID.Text)
            End If

            If TelvaBexModule.OBJ.ToDec(TreeID_Mandob.Text) <> 0 Then
                qFatora &= " AND b.TreeID_Mandob=" & TelvaBexModule.OBJ.ToDec(TreeID_Mandob.Text)
                qFatora_LastMnfa &= " AND z.TreeID_Mandob=" & TelvaBexModule.OBJ.ToDec(TreeID_Mandob.Text)
            End If

            If TelvaBexModule.OBJ.ToDec(ShippingComID.Text) <> 0 Then
                qFatora &= " AND b.ShippingComID=" & TelvaBexModule.OBJ.ToDec(ShippingComID.Text)
                qFatora_LastMnfa &= " AND z.ShippingComID=" & TelvaBexModule.OBJ.ToDec(ShippingComID.Text)
            End If

            If TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                qFatora &= " AND b.GarmetraAmalID=" & TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text)
                qFatora_LastMnfa &= " AND z.GarmetraAmalID=" & TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text)
            End If

            ' The order filter applies only when both the sheet and fatora IDs are positive. At
            ' least one link schema must be available; otherwise the user is warned and the method
            ' returns False before any query runs.
            If SelectedOrderSheetID > 0 AndAlso SelectedOrderFatoraID > 0 Then
                If Not _orderLinksReady AndAlso Not _orderLegacyReady Then
                    XtraMessageBox.Show("هذا التقرير يحتاج آخر تحديث لقاعدة البيانات؛ لم يتم فتح حركة الأمر.", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                Dim orderConditions As New List(Of String)()
                If _orderLinksReady Then
                    ' This condition matches movement documents linked to the chosen order through
                    ' TblDocumentLink rows that are not deleted.
                    orderConditions.Add("EXISTS(SELECT 1 FROM dbo.TblDocumentLink sila_order_link WHERE sila_order_link.TargetDocType=b.DocumentType AND sila_order_link.TargetFatoraID=b.FatoraID AND sila_order_link.SourceDocType=@SilaOrderSheet AND sila_order_link.SourceFatoraID=@SilaOrderFatora AND sila_order_link.Del=0)")
                End If
                If _orderLegacyReady Then
                    ' This condition matches documents whose own FatoraGarmetra columns point at
                    ' the order, provided they are neither deleted nor waiting.
                    orderConditions.Add("EXISTS(SELECT 1 FROM dbo.TblFatora sila_order_leg WHERE sila_order_leg.DocumentType=b.DocumentType AND sila_order_leg.FatoraID=b.FatoraID AND sila_order_leg.FatoraGarmetraDocumentType=@SilaOrderSheet AND sila_order_leg.FatoraGarmetraPayShraID=@SilaOrderFatora AND ISNULL(sila_order_leg.Del,0)<>1 AND ISNULL(sila_order_leg.DocumentWait,0)<>1)")
                End If
                ' The available conditions are joined with OR, so a document linked by either path
                ' is included. The guard above ensures the list is never empty here. This filter
                ' goes into qFatora only.
                qFatora += " AND (" & String.Join(" OR ", orderConditions.ToArray()) & ")"
                p.Add(New SqlParameter("@SilaOrderSheet", SqlDbType.BigInt) With {
                    .Value = SelectedOrderSheetID
                })
                p.Add(New SqlParameter("@SilaOrderFatora", SqlDbType.BigInt) With {
                    .Value = SelectedOrderFatoraID
                })
            End If

            ' Here the document-date range is folded straight into the y/z filter string, whereas
            ' for qFatora it stays separate until the WHERE clause is assembled.
            qFatora_LastMnfa += qFatchm_LastMnfa

            Dim SolteNixSelect As String = ""
            ' A program setting of 1 adds computed columns. TotalMasaha is ItemMasaha*Kmia.
            ' MetrSar divides Sar by ItemMasaha, treating zero as 1, so Sar 50 with ItemMasaha 0
            ' gives 50.000. Each weight total scales ItemKham*Wazn by the total area divided by
            ' 1,000,000, with the third weight also multiplied by 1.35. TotalItemKhamWazn sums the
            ' three.
            If TelvaBexModule.ProgDr("SystemEdit_PelteZa") = 1 Then
                Dim SolteNixQry As String = " ,FORMAT(ItemMasaha*Kmia, '0.000') AS TotalMasaha, FORMAT(Sar/ISNULL(NULLIF(ItemMasaha, 0), 1), 'n3') AS MetrSar, FORMAT( ItemKham1Wazn*(ItemMasaha*Kmia)/1000000 , '0.000') AS TotalItemKham1Wazn, FORMAT( ItemKham2Wazn*(ItemMasaha*Kmia)/1000000 , '0.000') AS TotalItemKham2Wazn, FORMAT( 1.35*ItemKham3Wazn*(ItemMasaha*Kmia)/1000000 , '0.000') AS TotalItemKham3Wazn, FORMAT((ItemKham1Wazn*(ItemMasaha*Kmia)/1000000) + (ItemKham2Wazn*(ItemMasaha*Kmia)/1000000) + (1.35*ItemKham3Wazn*(ItemMasaha*Kmia)/1000000), '0.000') AS TotalItemKhamWazn  "
                SolteNixSelect += SolteNixQry
                ' These linked-quantity columns are added only when the selected type is 17 or 18.
                ' Each one sums non-deleted, non-waiting documents that point back to the row's
                ' document by FatoraGarmetraPayShraID and FatoraGarmetraDocumentType.
                If DocType.HasValue AndAlso (DocType.Value = 17 Or DocType.Value = 18) Then
                    ' Each column compares linked sums by sheet category. KmiaInStore is the
                    ' category-16 sum minus the category-15 sum. KmiaMotabaqya is a.Kmia minus the
                    ' 16 and 3 sums; for example, 100 − 30 − 10 gives 60. KmiaIsPay is 1 minus 3,
                    ' and KmiaNotIsPay is 15 minus 1 minus 3. KmiaEstelam and KmiaEstelamTaht
                    ' split category 16 by EstelamType 0 and 1. KmiaEstelamQema is the category-16
                    ' sum multiplied by a.sar.
                    SolteNixSelect += " 

  ,(SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
      From TblFatoraHaraka y
      JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
      WHERE y.ItemID=a.ItemID AND z.Del<>1
        AND  z.FatoraGarmetraPayShraID=b.FatoraID
        AND  z.FatoraGarmetraDocumentType=b.DocumentType
        AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15) )
        AND z.DocumentWait<>1 ) AS KmiaSarf,

 FORMAT((SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16) )
             AND z.DocumentWait<>1 ) -
        (SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15) )
             AND z.DocumentWait<>1 ), '0.000') AS KmiaInStore,

 FORMAT(ISNULL(a.Kmia, 0) -
        (SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16) )
             AND z.DocumentWait<>1 ) -
        (SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) )
             AND z.DocumentWait<>1 ), '0.000') AS KmiaMotabaqya,

 FORMAT((SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1) )
             AND z.DocumentWait<>1 ) -
        (SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) )
             AND z.DocumentWait<>1 ), '0.000') AS KmiaIsPay,

 FORMAT((SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15) )
             AND z.DocumentWait<>1 ) -
        (SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1) )
             AND z.DocumentWait<>1 ) -
        (SELECT ISNULL(SUM(Kmia), 0)
           From TblFatoraHaraka y
           JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
           WHERE y.ItemID=a.ItemID AND z.Del<>1
             AND  z.FatoraGarmetraPayShraID=b.FatoraID
             AND  z.FatoraGarmetraDocumentType=b.DocumentType
             AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) )
             AND z.DocumentWait<>1 ), '0.000') AS KmiaNotIsPay,

 (SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
    From TblFatoraHaraka y
    JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
    WHERE y.ItemID=a.ItemID AND z.Del<>1
      AND  z.FatoraGarmetraPayShraID=b.FatoraID
      AND  z.FatoraGarmetraDocumentType=b.DocumentType
      AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16 AND EstelamType=0) )
      AND z.DocumentWait<>1 ) AS KmiaEstelam,

 (SELECT FORMAT(ISNULL(SUM(Kmia), 0), '0.000')
    From TblFatoraHaraka y
    JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
    WHERE y.ItemID=a.ItemID AND z.Del<>1
      AND  z.FatoraGarmetraPayShraID=b.FatoraID
      AND  z.FatoraGarmetraDocumentType=b.DocumentType
      AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16 AND EstelamType=1) )
      AND z.DocumentWait<>1 ) AS KmiaEstelamTaht,

 (SELECT FORMAT(ISNULL(SUM(Kmia)*a.sar, 0), '0.000')
    From TblFatoraHaraka y
    JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType )
    WHERE y.ItemID=a.ItemID AND z.Del<>1
      AND  z.FatoraGarmetraPayShraID=b.FatoraID
      AND  z.FatoraGarmetraDocumentType=b.DocumentType
      AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16) )
      AND z.DocumentWait<>1 ) AS KmiaEstelamQema
"
                End If

            End If

            ' With the big-unit option on, the divisor is the item's largest UnitKmia, ties broken
            ' by UnitID. A non-positive or missing unit gives 1. Otherwise the divisor is the
            ' literal 1 and the name comes from the item's default unit.
            Dim UnitNameSelect As String = ""
            Dim UnitKmiaSelect As String = "1"
            If ChReportWithBigUnity.Checked = True Then
                UnitKmiaSelect = "ISNULL((SELECT TOP(1) CASE WHEN UnitKmia>0 THEN UnitKmia ELSE 1 END FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC, UnitID),1)"
                UnitNameSelect = UnitKmiaSelect & " AS ReportUnitDivisor, (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC, UnitID) AS UnitName, "
            Else
                UnitNameSelect = "(SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1 ORDER BY UnitID) AS UnitName, "
            End If

            ' The version is captured before the first query await. Each later check compares it
            ' with _searchVersion and returns False without binding if the field has moved on.
            _searchVersion += 1
            Dim searchVersion As Integer = _searchVersion
            EnsureReportPresentation()
            ' The filter title is snapshotted now, before any query runs. It is committed only
            ' after the grid is bound, so a failed or out-of-date run leaves the previously
            ' applied title in place.
            Dim appliedFilterTitle As String = _reportFilterPresentation.Snapshot()
            ' The filter inputs stay suspended until Finally disposes this handle, so they cannot
            ' be edited while the queries run.
            businessReportLock = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)
            ' effectiveSource is a SQL row source aliased as a in every query below. The
            ' projection relies on it exposing __SilaEffective, __SilaEffectiveValue and the
            ' nominal/effective date columns.
            Dim effectiveSource As String = SilaInventoryEffectiveMovementProjection.ReadSource(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            Dim movementStatusSelect As String = ""

            Try
                ' This cached schema probe checks whether WasteOfIDNumber exists. If the probe
                ' fails or returns anything but 1, the status suffix is left out and the report
                ' still runs.
                Dim movementStatusTable As DataTable = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
                    "Static.TblFatoraHaraka.WasteOfIDNumber",
                    "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'WasteOfIDNumber') IS NULL THEN 0 ELSE 1 END AS Ready", 30, CancellationToken.None)
                If movementStatusTable IsNot Nothing AndAlso movementStatusTable.Rows.Count = 1 AndAlso TelvaBexModule.OBJ.ToDec(movementStatusTable.Rows(0)("Ready")) = 1D Then
                    ' The fragment is placed right after s.SheetName and before " AS
                    ' DocumentTypeName". Rows with a WasteOfIDNumber therefore get the suffix
                    ' added to the sheet name within that single column.
                    movementStatusSelect = " + CASE WHEN a.WasteOfIDNumber IS NOT NULL THEN N' - هدر' ELSE N'' END"
                End If
            Catch
                movementStatusSelect = ""
            End Try

            ' The selection flag is read once so that the query columns, ApplyMovementStatus and
            ' the manufacturing note all agree, even if the selection changes during the awaits.
            Dim selectionIsActive As Boolean = VelratoManufacturingDemandGridSupport.SelectionActive
            Dim manufacturingCoverageSelect As String = ""
            Dim manufacturingCoverageJoin As String = ""
            If selectionIsActive Then
                Try
                    ' The coverage columns and join are added only when TblManufacturingDemandLink
                    ' exists. Any probe error quietly falls back to a report without coverage
                    ' data.
                    Dim tableExists As DataTable = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
                    "Static.TblManufacturingDemandLink.Exists",
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NULL THEN 0 ELSE 1 END AS Ready", 30, CancellationToken.None)
                    If tableExists IsNot Nothing AndAlso tableExists.Rows.Count = 1 AndAlso TelvaBexModule.OBJ.ToDec(tableExists.Rows(0)("Ready")) = 1D Then
                        manufacturingCoverageSelect = VelratoManufacturingDemandGridSupport.MovementCoverageColumnsSql
                        manufacturingCoverageJoin = VelratoManufacturingDemandGridSupport.MovementCoverageJoinSql("a")
                    End If
                Catch
                    manufacturingCoverageSelect = ""
                    manufacturingCoverageJoin = ""
                End Try
            End If

            ' TblTree and TblStore are LEFT joins, so rows with no matching tree or store are kept
            ' and their name columns come back NULL. The other joins are inner, so movement rows
            ' without a matching document, item, unit or sheet are dropped.
            Dim qFatoraSelect As String = " FROM " & effectiveSource & " a " &
            "JOIN TblFatora b On (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
            "JOIN TblItem c On a.ItemId= c.ItemID  " &
            "JOIN TblUnity d On a.UnitID=d.UnitID " &
            "JOIN TblSheet s ON a.DocumentType=s.SheetID " &
            "LEFT JOIN TblTree __SilaRptTree ON __SilaRptTree.TreeID=b.TreeID " &
            "LEFT JOIN TblStore __SilaRptStore ON __SilaRptStore.StoreID=a.StoreID "

            ' qFatchm comes before qFatora. Both begin with " AND", so either may be empty without
            ' breaking the WHERE clause.
            Dim qFatoraWhere As String = " WHERE s.StopFatoraHaraka<>1 AND b.Del<>1 " & qFatchm & qFatora

            ' This string leaves out the coverage join and is reused as is for the hidden-amount
            ' totals, so those totals follow the same filters as the grid rows.
            Dim fullqFatora As String = qFatoraSelect & qFatoraWhere

            ' Melsavel=0.000 is a placeholder for the running balance filled in later. The coverage
            ' join must sit between the FROM joins and the WHERE clause.
            Dim TableAltkfa As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
        "SELECT " &
        UnitNameSelect &
        " ISNULL(a.ItemName, c.ItemName) AS ItemName,  c.ItemCode AS ItemCode,  ISNULL(c.DefultItemBarcode, N'') AS ItemCardBarcode,  ISNULL(c.ItemAlwasf, N'') AS ItemCardAlwasf,  ISNULL(c.ItemSecondName, N'') AS ItemCardSecondName,  ISNULL(c.ItemPartNumber, N'') AS ItemCardPartNumber,  ISNULL(c.ItemModel, N'') AS ItemCardModel,  ISNULL(c.ItemMadeYear, N'') AS ItemCardMadeYear,  ISNULL(c.ItemStoreName, N'') AS ItemCardStoreNote,  ISNULL(c.ItemAlraqmAltejary, N'') AS ItemCardTradeNo, " &
        SilaItemMasterQueryHelper.CategoryNameExpression("c") & " AS ItemCategory, " &
        SilaItemMasterQueryHelper.FilterGroupNameExpression("c") & " AS ItemFilterGroup, " &
        SilaItemMasterQueryHelper.GroupNameExpression("c") & " AS ItemGroup, " &
        SilaItemMasterQueryHelper.FilterClassificationNameExpression("c") & " AS ItemFilterClassification, " &
        SilaItemMasterQueryHelper.ClassificationNameExpression("c") & " AS ItemAltasnef, " &
        "CAST((((a.Sar)/ISNULL(NULLIF(a.UnitKmia, 0), 1))*" & UnitKmiaSelect & ") AS decimal(28,6)) AS Sar, " &
        "CAST(ROUND(a.Sum*a.CurrSarf,4) AS decimal(28,6)) AS Sum, " &
        " CAST(CASE WHEN a.__SilaEffective=1 THEN a.__SilaEffectiveValue ELSE a.ItemCost*ISNULL(a.Kmia,0) END AS decimal(28,6)) AS ItemCostSum, CASE WHEN a.__SilaEffective=1 THEN a.__SilaNominalDate ELSE NULL END AS CorrectionNominalDate, CASE WHEN a.__SilaEffective=1 THEN a.__SilaEffectiveDate ELSE NULL END AS CorrectionEffectiveDate, a.*, b.*, d.*, s.*, " &
        SilaItemMasterQueryHelper.ItemCardProjectionWithoutImage(TelvaBexModule.OBJ.SQLconn.ConnectionString, "c") & ", (__SilaRptTree.TreeNum + '-' + __SilaRptTree.TreeName) AS TreeName, __SilaRptStore.StoreName AS StoreName, s.DocumentType AS FormType_Number, s.SheetName" & movementStatusSelect & " AS DocumentTypeName, Melsavel=0.000, " &
        "DATEADD(SECOND, DATEDIFF(SECOND, 0, b.SaveTime), CAST(b.DocumentDate AS DATETIME)) AS DocumentDateTime  " &
        manufacturingCoverageSelect &
        SolteNixSelect & qFatoraSelect & manufacturingCoverageJoin & qFatoraWhere &
        " ORDER BY " & VelratoInventoryValuationOrder.BuildSql(TelvaBexModule.OBJ.SQLconn.ConnectionString, "b", "a"), p, 60)

            ' This is the first staleness check after the main query. An out-of-date or closed
            ' form returns False here, and Finally still restores the inputs and the running flag.
            If searchVersion <> _searchVersion OrElse IsDisposed Then
                Return False
            End If

            ' Coverage status is applied only when the selection was active at the start, matching
            ' the coverage columns that may have been selected.
            If selectionIsActive Then
                VelratoManufacturingDemandGridSupport.ApplyMovementStatus(TableAltkfa)
            End If

            ' Hidden amounts are read only in a restricted session with a single item selected.
            ' The same flag also chooses the business loader for the opening balance below.
            Dim canReadHiddenAmounts = SilaDocumentClassification.IsRestrictedSession() AndAlso TelvaBexModule.OBJ.ToDec(ItemID.Text) <> 0

            If canReadHiddenAmounts Then
                ' These totals use fullqFatora, so they cover exactly the rows in the main query,
                ' including both date ranges.
                Dim sumTable As DataTable = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(
            "SELECT ISNULL(SUM(a.KmiaShra),0) AS KmiaShra, ISNULL(SUM(a.KmiaPay),0) AS KmiaPay" & fullqFatora, p, 60)

                If searchVersion <> _searchVersion OrElse IsDisposed Then
                    Return False
                End If

                ' The totals are appended as extra rows in the table, labelled through the
                ' DocumentTypeName column. This happens before the opening row and the running
                ' balance are computed.
                If sumTable.Rows.Count > 0 Then
                    SilaClassifiedStatementRows.AppendHiddenAmounts(TableAltkfa, sumTable.Rows(0), {"KmiaShra", "KmiaPay"}, "DocumentTypeName")
                End If
            End If

            ' The running balance is only meaningful for one item, so this branch runs only when
            ' ItemID is set. With several items the rows are just unit-converted.
            If TelvaBexModule.OBJ.ToDec(ItemID.Text) <> 0 Then
                ' HasHaraka checks for any row of the item that is not deleted, ignoring every
                ' other filter. UnitKmia is the item's largest unit, and comes back NULL when the
                ' item has no units.
                Dim qselectUnity As String = "SELECT CASE WHEN EXISTS(SELECT TOP(1) a.FatoraID FROM " & effectiveSource & " a JOIN TblFatora b On (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)  WHERE Del<>1 AND ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID.Text) & ") THEN 1 ELSE 0 END AS HasHaraka,(SELECT TOP(1) ISNULL(UnitKmia, 1) FROM TblUnity WHERE ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID.Text) & " ORDER BY UnitKmia DESC) AS UnitKmia"
                Dim Tableqry As DataTable = Await TelvaBexModule.OBJ.GetDataTableAsync(qselectUnity)

                If searchVersion <> _searchVersion OrElse IsDisposed Then
                    Return False
                End If

                ' itemRow stays Nothing when the helper query returns no rows. The code below
                ' treats that as "no movement" and as a unit divisor of 1.
                Dim itemRow As DataRow = Nothing
                If Tableqry IsNot Nothing AndAlso Tableqry.Rows.Count > 0 Then
                    itemRow = Tableqry.Rows(0)
                End If
                Dim qselectMelsavel As String
                Dim selectedItemHasMovement = itemRow IsNot Nothing AndAlso TelvaBexModule.OBJ.ToDec(itemRow("HasHaraka")) = 1D
                Dim hasFromDate As Boolean = (FromDate.EditValue IsNot Nothing AndAlso IsDate(FromDate.EditValue))
                Dim wcondition As String = ""

                ' The condition is strictly before FromDate at date precision. Movements on
                ' FromDate itself therefore fall in the grid, not in the opening balance.
                If hasFromDate Then
                    wcondition = " AND b.DocumentDate<'" & Format(CDate(FromDate.EditValue), "yyyy-MM-dd") & "' "
                End If

                ' The opening balance is SUM(KmiaShra) minus SUM(KmiaPay) for the item before
                ' FromDate, filtered by qFatora but not by qFatchm. For example, 100 received and
                ' 30 paid out before FromDate give 70.
                qselectMelsavel = "SELECT CAST(ISNULL(SUM(a.KmiaShra),0)-ISNULL(SUM(a.KmiaPay),0) AS decimal(28,6)) AS ItemMelsavel FROM " & effectiveSource & " a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                "JOIN TblItem c ON a.ItemID=c.ItemID " &
                "JOIN TblSheet s ON a.DocumentType=s.SheetID " &
                "WHERE a.ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID.Text) & wcondition & qFatora &
                " AND s.StopFatoraHaraka<>1 AND b.Del<>1 "

                Dim Tablerased As DataTable
                Dim openingBalanceKmia As Decimal = 0
                ' Without a FromDate the opening balance stays 0, and no opening row is inserted
                ' further down.
                If hasFromDate Then
                    Tablerased = Await If(canReadHiddenAmounts,
                    VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(qselectMelsavel, p, 60),
                    VelratoReadOnlyDataLoader.ExecuteDataTableAsync(qselectMelsavel, p, 60))

                    If searchVersion <> _searchVersion OrElse IsDisposed Then
                        Return False
                    End If

                    If Tablerased.Rows.Count > 0 Then
                        openingBalanceKmia = TelvaBexModule.OBJ.ToDec(Tablerased.Rows(0)("ItemMelsavel"))
                    End If
                End If

                ' The running-balance divisor uses the same largest-unit rule as the SQL. A
                ' missing or non-positive value keeps 1, so a base-unit report is never scaled.
                Dim unitKmia As Decimal = 1
                If ChReportWithBigUnity.Checked Then
                    Dim rowUnitKmia = If(itemRow Is Nothing, 0D, TelvaBexModule.OBJ.ToDec(itemRow("UnitKmia")))
                    If rowUnitKmia > 0 Then
                        unitKmia = rowUnitKmia
                    End If
                End If

                If hasFromDate Then
                    ' An opening row is added when the item has any movement at all, or when the
                    ' computed balance is not zero. An item with no history and a zero balance
                    ' gets no such row.
                    If selectedItemHasMovement = True OrElse openingBalanceKmia <> 0 Then
                        VelratoInventoryMovementReportHelper.InsertOpeningBalanceRow(TableAltkfa, openingBalanceKmia)
                    End If
                End If

                ' The Melsavel=0.000 placeholders are filled here by walking the rows in the order
                ' set by the query's ORDER BY. This includes any opening row and appended total
                ' rows.
                VelratoInventoryMovementReportHelper.RecalculateRunningBalanceForUnit(TableAltkfa, unitKmia)

            Else
                ' In the multi-item path there is no running balance. With big units on, the row
                ' quantities are converted to the divisor column the query selected as
                ' ReportUnitDivisor.
                If ChReportWithBigUnity.Checked Then
                    SilaInventoryReportQueryPolicy.ConvertMovementRowsToReportUnits(TableAltkfa)
                End If
            End If

            ' Binding happens only after every staleness check has passed, so the grid never shows
            ' rows from an out-of-date run.
            BindReportGrid(TableAltkfa)

            ' The note comes from the bound table and is shown only when the coverage path was
            ' active.
            If selectionIsActive Then
                ShowManufacturingNote(VelratoManufacturingDemandGridSupport.LastManufacturedLine(TableAltkfa))
            End If

            ' The applied title is committed only here, after a successful bind, keeping the title
            ' in step with the rows on screen.
            _appliedReportFilterTitle = appliedFilterTitle
            _reportFilterPresentation.CommitApplied(appliedFilterTitle)
            ' Focus moves to Print so the user can print straight after a successful search.
            BtnPrint.Select()

            ' The history entry records the form's caption and the current time.
            TelvaBexModule.SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Text & " ]   عند الساعة: " & Now() & " ")

            Return True


        Catch Ex As Exception
            ' Any failure in building or running the queries is shown to the user and returns
            ' False. Finally still runs the cleanup.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الصنــف.", Ex, "FrmMakhzonHaraka.SearchReportAsync", Me, "خطـأ في جلب حـركـة الصنــف" & vbCrLf & Ex.Message, MessageBoxIcon.Hand, "")
            Return False
        Finally

            ' The lock is disposed before the running flag is cleared, so the inputs are editable
            ' again by the time a new search can start.
            If businessReportLock IsNot Nothing Then
                businessReportLock.Dispose()
            End If
            ' This runs on every exit path, so a failure or an early return never leaves later
            ' searches blocked.
            _reportQueryRunning = False
            RefreshManufacturingDemandCommand()

        End Try
    End Function


#End Region

End Class
