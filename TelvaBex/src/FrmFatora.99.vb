' Changes the unit of the focused invoice grid line. It lists the item's units in a FrmSearch
' dialog, loads the chosen unit's price row, checks stock, and recomputes CurrSar from the form
' type and FatoraSarType. It then writes the line back to TblFatoraHaraka. Document state
' (FatoraID, currency, CurrSarf, TreeID, FatoraSarType) is captured before the first await and
' compared with IsCurrentGridUnitOperation after each later wait, so a result that arrives after
' the document changed is dropped. After the writes, null columns are zeroed, KmiaShra pay
' statements run, cost snapshots refresh, and the grid, header, ratios and user history are
' updated in that order.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Web
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.CrossPlatformAndLegacyAbstractions.Base
Imports DevExpress.DirectX.NativeInterop.Direct2D
Imports DevExpress.PivotGrid.QueryMode
Imports DevExpress.Utils
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.TextEditController
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "SharpAsync Fatora UnitEdit"

    ''' <summary>
    ''' useAsyncIO chooses between awaited and synchronous database access in every helper call.
    ''' TempIDNumber is the IDNumber of the TblFatoraHaraka row being edited; for form type 10 the
    ''' row TempIDNumber+1 is edited with it.
    ''' </summary>
    Private Async Function UpdateGridUnitFromUserAsync(useAsyncIO As Boolean, TempIDNumber As Long) As Task

        ' A True result from the geometry guard ends the method before any dialog or write.
        If Await BlockMarbleGeometryMutationAsync(TempIDNumber, useAsyncIO) Then Return

        ' Both guards must pass, otherwise nothing happens. An ItemID of 0, read from the grid
        ' display text, also skips all work.
        If ManufacturingDraftEditable() AndAlso ConfirmedProductionQuantityReady() Then

            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))

            ' Read before any change so the history note can show the unit name that was replaced.
            Dim OldUnitName = GridView1.GetFocusedRowCellDisplayText(colUnitName)

            If ItemID <> 0 Then

                ' These locals are the snapshot passed to every IsCurrentGridUnitOperation check
                ' below. They must be read before the first await so that later checks compare
                ' against the state the user started from.
                Dim CurrentFatoraID = OBJ.ToDec(FatoraID.Text)

                Dim DocID = DocumentType_Sheet

                Dim FormNum = FormType_Number

                Dim CurrentCurrID = OBJ.ToDec(CurrID.Text)

                Dim CurrentCurrSarf = OBJ.ToDec(CurrSarf.Text)

                Dim PriceJomla = OBJ.ToDec(TreeID.Text)

                Dim SarType = FatoraSarType.SelectedIndex

                Using FRM As New FrmSearch

                ' Col7 divides ItemMelsavel by the unit's UnitKmia and formats it with three
                ' decimals. For example, ItemMelsavel 24 with UnitKmia 12 shows "2.000".
                Dim Col6 = "(SELECT FORMAT(ItemMelsavel/a.UnitKmia, '0.000') FROM TblItem WHERE ItemID=a.ItemID AND UnitID=a.UnitID) AS Col7"

                ' The CASE puts the row with UnitDefult=1 first, then the other units by ascending
                ' UnitID.
                Dim SQL = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, UnitSar AS Col6, " & Col6 & " FROM TblUnity a WHERE ItemID=" & ItemID & " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC"

                FRM.PreserveSourceOrder = True

                FRM.DT = Await GetItemEntryDataTableAsync(useAsyncIO, SQL, Nothing)

                ' Returns before the dialog opens if the document changed while the unit list was
                ' loading.
                If Not IsCurrentGridUnitOperation(CurrentFatoraID, DocID, FormNum, CurrentCurrID, CurrentCurrSarf, PriceJomla, SarType) Then Return

                ' Shows the conversion factor (Col5), unit price (Col6) and per-unit balance
                ' (Col7) columns, and pins them to the right.
                FRM.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"

                FRM.GridView1.Columns.ColumnByName("colCol5").Visible = True

                FRM.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"

                FRM.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

                FRM.GridView1.Columns.ColumnByName("colCol6").Visible = True

                FRM.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"

                FRM.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

                FRM.GridView1.Columns.ColumnByName("colCol7").Visible = True

                FRM.GridView1.Columns.ColumnByName("colCol7").Caption = "الرصيـد"

                FRM.GridView1.Columns.ColumnByName("colCol7").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

                    FRM.ShowDialog()

                    ' A ReturnedNo of 0 is treated as no selection. The method leaves here with
                    ' nothing written.
                    If FRM.ReturnedNo = 0 Then

                        Return

                    Else

                        Dim SQLNewrow = ""

                        ' Each price is read twice: multiplied by the item currency's CurrSarf,
                        ' and raw under a Curr prefix. The pricing branches below pick one pair
                        ' depending on whether the item's currency matches the document's.
                        SQLNewrow = " (c.UnitSar * d.CurrSarf) AS UnitSar ,(a.ItemSar * d.CurrSarf) AS ItemSar ,(a.ItemSarJ * d.CurrSarf) AS ItemSarJ ,(a.ItemSarJJ * d.CurrSarf) AS ItemSarJJ, (c.UnitSar) AS CurrUnitSar ,(a.ItemSar) AS CurrItemSar ,(a.ItemSarJ) AS CurrItemSarJ ,(a.ItemSarJJ) AS CurrItemSarJJ,"

                        Dim DT = Await GetItemEntryDataTableAsync(useAsyncIO, "SELECT " & SQLNewrow & " * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID  ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE a.ItemID=N'" & ItemID & "' AND c.UnitID=" & OBJ.ToDec(FRM.ReturnedNo), Nothing)

                        ' An empty result for the chosen unit ends the method without writing.
                        If Not IsNothing(DT) AndAlso DT.Rows.Count <> 0 Then

                            If Not IsCurrentGridUnitOperation(CurrentFatoraID, DocID, FormNum, CurrentCurrID, CurrentCurrSarf, PriceJomla, SarType) Then Return

                            Dim NewRow = DT.Rows(0)

                            ' Stock is checked for one new unit, which is UnitKmia base units.
                            ' Users with UserSkipItemMelsavel = 0 are stopped. Other users may
                            ' continue after a warning.
                            If Await CheackItemMelsavelAsync(useAsyncIO, ItemID, OBJ.ToDec(NewRow("UnitKmia")), Nothing) = False Then

                                If Not IsNothing(UserDr) AndAlso UserDr.Item("UserSkipItemMelsavel") = 0 Then

                                    XtraMessageBox.Show("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                                    ' Entry fields are reset before every early return that
                                    ' follows a stock refusal or a No answer.
                                    ClearItemDetails(False)

                                    Return

                                Else

                                    If XtraMessageBox.Show("تـحذير نـفـاذ الكميـة, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then

                                        ClearItemDetails(False)

                                        Return

                                    End If

                                End If

                            End If

                            ' Rechecked because the stock query and message boxes may have let the
                            ' document change.
                            If Not IsCurrentGridUnitOperation(CurrentFatoraID, DocID, FormNum, CurrentCurrID, CurrentCurrSarf, PriceJomla, SarType) Then Return
                            UnitID.Text = FRM.ReturnedNo
                            UnitName.Text = FRM.ReturnedName
                            UnitKmia.Text = FRM.ReturnedCol5

                            ' The line is reset to one of the new unit, so Kmia takes that unit's
                            ' UnitKmia as its base amount.
                            FatoraKmia.Text = "1.000"

                            Kmia.Text = NewRow("UnitKmia")

                            ' This decides whether a base-side price is divided by the document's
                            ' CurrSarf or the item's own currency price is used directly.
                            Dim IsThisCurrency = (OBJ.ToDec(NewRow("ItemCurrID")) = OBJ.ToDec(CurrID.Text))

                            Dim KeepSearching = True

                            ' Form types 1, 3, 5, 17, 14 and 15 price by FatoraSarType. Types 2,
                            ' 4, 6, 13, 18 and 16 use the last purchase price, type 10 uses cost,
                            ' and any other type keeps CurrSar unchanged.
                            If FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 15 Then

                                ' Mode 4 looks up the last sale price per base unit. Control
                                ' values are copied into locals first so the Task.Run worker only
                                ' uses plain values.
                                If FatoraSarType.SelectedIndex = 4 Then

                                    Dim LastPriceItemID = OBJ.ToDec(NewRow("ItemID"))

                                    Dim LastPriceTreeID = OBJ.ToDec(TreeID.Text)

                                    Dim LastPriceCurrID = OBJ.ToDec(CurrID.Text)

                                    Dim LastPriceConn = OBJ.SQLconn.ConnectionString

                                    Dim LastPrice As Decimal?

                                    If useAsyncIO Then

                                        LastPrice = Await Task.Run(Function() VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(LastPriceConn, LastPriceItemID, LastPriceTreeID, LastPriceCurrID, 0, 0))

                                    Else

                                        LastPrice = VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(LastPriceConn, LastPriceItemID, LastPriceTreeID, LastPriceCurrID, 0, 0)

                                    End If

                                    If Not IsCurrentGridUnitOperation(CurrentFatoraID, DocID, FormNum, CurrentCurrID, CurrentCurrSarf, PriceJomla, SarType) Then Return
                                    If LastPrice.HasValue Then

                                        ' The last price is per base unit, so it is scaled by
                                        ' UnitKmia. For example, 2.5 with UnitKmia 12 gives 30.
                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(LastPrice.Value) * OBJ.ToDec(UnitKmia.Text), "n6")

                                    Else

                                        ' Without a last sale price, this falls back to the same
                                        ' unit price used by the default branch.
                                        If IsThisCurrency = False Then

                                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("UnitSar")) / OBJ.ToDec(CurrSarf.Text), "n3")

                                        Else

                                            CurrSar.Text = OBJ.ToDec(NewRow("CurrUnitSar"))

                                        End If

                                    End If

                                ElseIf FatoraSarType.SelectedIndex = 3 Then

                                    ' Mode 3 uses cost. For example, ItemCost 30 with CurrSarf 1.5
                                    ' and UnitKmia 4 gives 30/1.5*4 = 80.
                                    CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

                                ElseIf FatoraSarType.SelectedIndex = 2 Then

                                    ' Mode 2 uses the ItemSarJJ price. When the currencies differ,
                                    ' the base-side value is divided by the document's CurrSarf;
                                    ' when they match, CurrItemSarJJ is used as is. Both results
                                    ' are scaled by UnitKmia.
                                    If IsThisCurrency = False Then

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("ItemSarJJ")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

                                    Else

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("CurrItemSarJJ")) * OBJ.ToDec(UnitKmia.Text), "n6")

                                    End If

                                ElseIf FatoraSarType.SelectedIndex = 1 Then

                                    ' Mode 1 follows the same currency rule with ItemSarJ and
                                    ' CurrItemSarJ.
                                    If IsThisCurrency = False Then

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("ItemSarJ")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

                                    Else

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("CurrItemSarJ")) * OBJ.ToDec(UnitKmia.Text), "n6")

                                    End If

                                Else

                                    ' Any other mode, including 0, takes the unit's own UnitSar.
                                    ' UnitKmia is not applied here.
                                    If IsThisCurrency = False Then

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("UnitSar")) / OBJ.ToDec(CurrSarf.Text), "n3")

                                    Else

                                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("CurrUnitSar")))

                                    End If

                                End If

                            ElseIf FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then

                                ' Finds the newest purchase price per base unit for this item in
                                ' the document currency. A UnitKmia of 0 or null is treated as 1.
                                ' Only document types 2, 6 and 14 count, and only lines with
                                ' KmiaShra>0 and no KmiaPay, on sheets not stopped and on
                                ' documents neither waiting nor deleted. Rows are ordered by
                                ' DocumentDate, then IDNumber.
                                Dim Sql1 = "SELECT TOP(1)  FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia, 0), 1), 'n3') As LastItemSarShra" & " FROM TblFatoraHaraka" & " a" & " JOIN TblFatora" & " b" & " ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet" & " s" & " ON a.DocumentType=s.SheetID  " _
                                    & " WHERE a.ItemID=" & NewRow("ItemID") & " AND a.CurrID=" & OBJ.ToDec(CurrID.Text) & " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1" _
                                    & " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1" _
                                    & " AND b.DocumentWait<>1 AND b.Del<>1 ORDER BY b.DocumentDate DESC, a.IDNumber DESC"
                                Dim LastSarSahra = OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncIO, Sql1, "LastItemSarShra"))
                                If Not IsCurrentGridUnitOperation(CurrentFatoraID, DocID, FormNum, CurrentCurrID, CurrentCurrSarf, PriceJomla, SarType) Then Return

                                ' With no earlier purchase, or a price of 0, item cost converted
                                ' by CurrSarf is used instead.
                                If OBJ.ToDec(LastSarSahra) = 0 Then LastSarSahra = OBJ.ToDec(NewRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text)

                                ' For example, a last price of 2 per base unit with UnitKmia 6
                                ' gives 12.
                                CurrSar.Text = OBJ.ToDec(LastSarSahra * OBJ.ToDec(UnitKmia.Text), "n6")

                            ElseIf FormType_Number = 10 Then

                                CurrSar.Text = OBJ.ToDec(OBJ.ToDec(NewRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

                            Else

                                ' Markup and rounding are applied only when one of the branches
                                ' above set a price.
                                KeepSearching = False

                            End If

                            If KeepSearching Then

                                ApplyLinePriceMarkupAndRounding()

                                CurrSar.Text = OBJ.ToDec(CurrSar.Text)

                            End If

                        Else

                            Return

                        End If

                    End If

                End Using

                ' Sar is CurrSar multiplied by the document's CurrSarf. Sum equals CurrSar because
                ' FatoraKmia was reset to 1. For example, CurrSar 30 with CurrSarf 1.5 stores Sar
                ' 45.
                Dim SQLL = "UPDATE TblFatoraHaraka" &
                    " SET " &
                    " UnitID=" & OBJ.ToDec(UnitID.Text) &
                    ", UnitKmia=" & OBJ.ToDec(UnitKmia.Text) &
                    ", FatoraKmia=" & OBJ.ToDec(FatoraKmia.Text) &
                    ", Kmia=" & OBJ.ToDec(Kmia.Text) &
                    ", CurrSar=" & OBJ.ToDec(CurrSar.Text) &
                    ", Sar=" & OBJ.ToDec(CurrSar.Text) * OBJ.ToDec(CurrSarf.Text) &
                    ", Sum=" & OBJ.ToDec(CurrSar.Text)

                ' ERR collects returned error text; an empty or whitespace result is taken as
                ' success by the checks below.
                ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, SQLL & "  WHERE IDNumber=" & TempIDNumber)

                If FormType_Number = 10 Then

                    ' Form type 10 writes the same values to the paired row that follows.
                    ERR = ERR & Await RunItemEntrySqlCommandAsync(useAsyncIO, SQLL & "  WHERE IDNumber=" & (TempIDNumber + 1))

                End If

                ' Limits the null-zeroing updates below to the edited row and the one after it.
                Dim ItemDetectTotal = " AND (IDNumber=" & TempIDNumber & " OR IDNumber=" & TempIDNumber + 1 & ")"

                ' ERRTXT keeps the text gathered so far, so each new result is appended after a
                ' line break instead of replacing it.
                Dim ERRTXT = ERR

                ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblFatoraHaraka" &
                    " SET" &
                    " FatoraKmia=0" &
                    " WHERE ItemID=" & ItemID &
                    " AND FatoraKmia IS NULL" & ItemDetectTotal)

                ERR = ERRTXT & vbNewLine & ERR

                ERRTXT = Nothing

                ERRTXT = ERR

                ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblFatoraHaraka" &
                    " SET" &
                    " Kmia=0" &
                    " WHERE ItemID=" & ItemID &
                    " AND Kmia IS NULL" & ItemDetectTotal)

                ERR = ERRTXT & vbNewLine & ERR

                ERRTXT = Nothing

                ERRTXT = ERR

                ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblFatoraHaraka" &
                     " SET" &
                     " Sum=0" &
                     " WHERE ItemID=" & ItemID &
                     " AND Sum IS NULL" & ItemDetectTotal)

                ERR = ERRTXT & vbNewLine & ERR

                ERRTXT = Nothing

                ' When Sheet_ShowCysarex is 1, the Altol, Alard, Alertefa and Aladad columns are
                ' reset on the edited row(s), and errors are reported inside this block.
                If Sheet_ShowCysarex = 1 Then

                    ERRTXT = ERR

                    ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & TempIDNumber)

                    ERR = ERRTXT & ERR

                    ERRTXT = Nothing

                    If FormType_Number = 10 Then

                        ERRTXT = ERR

                        ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, "UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & TempIDNumber + 1)

                        ERR = ERRTXT & ERR

                        ERRTXT = Nothing

                    End If

                    If Not ERR.Trim = "" Then

                        ShowWriterRefusal("FrmFatora.UpdateGridUnitFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")

                    End If

                End If

                ' Skips the repeat message when the block above already reported the same text.
                ' Any error text also skips the KmiaShra pay batch.
                If Not ERR.Trim = "" Then
                    If Sheet_ShowCysarex <> 1 Then ShowWriterRefusal("FrmFatora.UpdateGridUnitFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")

                Else

                    ' Runs only when every earlier update returned no error text.
                    Dim BonusUnitSql = BuildKmiaShraPayStatements(TempIDNumber, FormType_Number)

                    ERR = Await RunItemEntrySqlBatchAsync(useAsyncIO, BonusUnitSql)

                    If Not ERR.Trim = "" Then

                        ShowWriterRefusal("FrmFatora.UpdateGridUnitFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")

                    End If

                End If

                ' The grid refresh, header recalculation and history entry all depend on the cost
                ' snapshot refresh returning True.
                Dim CostRefreshOK As Boolean = Await RefreshManufacturingRawCostSnapshotsAsync(useAsyncIO)

                If CostRefreshOK Then

                    ClearItemDetails(False)

                    ' The edited row is reloaded before the header and ratio recalculation, which
                    ' run in this order.
                    FillGrid("", TempIDNumber, False, FatoraGridRefreshMode.SingleRow)
                    Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)

                    Await ApplyItemNisbaToFatoraAsync(useAsyncIO, 0, "")

                    ' Read after the reload, so it shows the unit now stored for the line.
                    Dim NewUnitName = GridView1.GetFocusedRowCellDisplayText(colUnitName)

                    Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                    ' Records item, document title and number, the old and new unit names, and the
                    ' current time.
                    Dim HistoryNotes = "تعديل وحدة الصنف: [ " & ItemID & " - " & ItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  من: [ " & OldUnitName & " ] إلى: [ " & NewUnitName & " ]  عند الساعة: " & Now & " "

                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل وحدة الصنف", HistoryNotes)

                End If

            End If

        End If

    End Function

#End Region

End Class
