' Handles choosing a unit for the item on the current invoice line and pricing that line. It loads
' the item's units into a search dialog and waits for the user to pick one. It then fills the unit
' fields and sets CurrSar in the invoice currency. The price source depends on FormType_Number
' and, for some form types, on FatoraSarType. Each await gives the user a chance to edit the form,
' so item, currency, rate, tree, price type and form type are compared against their earlier
' values, and the update is dropped on any change. _unitSelectionActive blocks re-entry until the
' outer Finally clears it.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function SelectItemUnitAsync(ByVal useAsyncReader As Boolean) As Task
        ' A second call made while a dialog or query from this method is still pending returns
        ' here without doing anything.
        If _unitSelectionActive Then Exit Function
        Dim itemCode As Object = OBJ.ToDec(ItemID.Text)
        If itemCode = 0 Then Exit Function
        _unitSelectionActive = True

        Try
            Dim F As New FrmSearch

            ' The default unit (UnitDefult=1) is listed first, then the rest by UnitID. Col6 is
            ' the unit price multiplied by the item currency's CurrSarf, so it is the converted
            ' price shown in the dialog.
            Dim strSql As Object = "" _
            & "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 " _
            & "FROM TblUnity a  JOIN TblItem b On a.ItemID=b.ItemID LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID " _
            & "WHERE a.ItemID=" & OBJ.ToDec(ItemID.Text) & " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC"
            F.PreserveSourceOrder = True

            F.DT = Await GetItemEntryDataTableAsync(useAsyncReader, strSql, Nothing)

            ' During the await the form may have started closing, or the user may have typed
            ' another item. Either way the loaded units no longer apply, so the dialog is disposed
            ' without being shown.
            If IsDisposed OrElse Disposing OrElse itemCode <> OBJ.ToDec(ItemID.Text) Then
                F.Dispose()
                Exit Function
            End If
            F.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"

            F.GridView1.Columns.ColumnByName("colCol5").Visible = True
            F.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
            F.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

            F.GridView1.Columns.ColumnByName("colCol6").Visible = True
            F.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
            F.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Try
                F.ShowDialog()
                ' ReturnedNo 0 means no unit was picked. Exiting here still runs the inner
                ' Finally, so the dialog is disposed.
                If F.ReturnedNo = 0 Then Exit Function

                ' These values are taken before the next query so the checks after each await can
                ' tell whether the user changed anything meanwhile.
                Dim CurrIDBeforeSelect As Object = OBJ.ToDec(CurrID.Text)
                Dim CurrSarfBeforeSelect As Object = OBJ.ToDec(CurrSarf.Text)
                Dim TreeIDBeforeSelect As Object = OBJ.ToDec(TreeID.Text)
                Dim FatoraSarTypeBeforeSelect As Integer = FatoraSarType.SelectedIndex
                Dim FormTypeBeforeSelect As Object = FormType_Number

                UnitID.Text = F.ReturnedNo
                UnitName.Text = F.ReturnedName
                UnitKmia.Text = F.ReturnedCol5
                ' The entered quantity is reset to 1, and Kmia takes the chosen unit's conversion
                ' factor.
                FatoraKmia.Text = "1.000"
                Kmia.Text = UnitKmia.Text

                Dim CodeQyery As String = ""

                ' Prices are selected both converted (multiplied by the item currency's CurrSarf)
                ' and raw (the Curr* columns). Raw prices are used when the item's currency is the
                ' invoice currency; converted prices are divided by the invoice CurrSarf
                ' otherwise. Example: ItemSarJ 10 at a rate of 3.75 gives 37.5, and with an
                ' invoice CurrSarf of 1 and UnitKmia 12 that becomes 450.
                CodeQyery &= " (c.UnitSar * d.CurrSarf) AS UnitSar ,(a.ItemSar * d.CurrSarf) AS ItemSar ,(a.ItemSarJ * d.CurrSarf) AS ItemSarJ ,(a.ItemSarJJ * d.CurrSarf) AS ItemSarJJ, (c.UnitSar) AS CurrUnitSar ,(a.ItemSar) AS CurrItemSar ,(a.ItemSarJ) AS CurrItemSarJ ,(a.ItemSarJJ) AS CurrItemSarJJ,"

                strSql = "" _
                & "SELECT " & CodeQyery & " * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID  ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE a.ItemID=N'" & itemCode & "' AND c.UnitID=" & OBJ.ToDec(F.ReturnedNo)
                Dim ItemInfo As DataTable = Await GetItemEntryDataTableAsync(useAsyncReader, strSql, Nothing)
                ' If no row is found for this item and unit pair, the unit fields stay filled but
                ' CurrSar is left unchanged.
                If IsNothing(ItemInfo) OrElse ItemInfo.Rows.Count = 0 Then Exit Function
                If itemCode <> OBJ.ToDec(ItemID.Text) OrElse
                   CurrIDBeforeSelect <> OBJ.ToDec(CurrID.Text) OrElse
                   CurrSarfBeforeSelect <> OBJ.ToDec(CurrSarf.Text) OrElse
                   TreeIDBeforeSelect <> OBJ.ToDec(TreeID.Text) OrElse
                   FatoraSarTypeBeforeSelect <> FatoraSarType.SelectedIndex OrElse
                   FormTypeBeforeSelect <> FormType_Number Then
                    Exit Function
                End If


                Dim ItemInfoRow As DataRow = ItemInfo.Rows(0)
                Dim selectedItemUsesSameCurrency As Boolean = False
                If OBJ.ToDec(ItemInfoRow("ItemCurrID")) = OBJ.ToDec(CurrID.Text) Then
                    selectedItemUsesSameCurrency = True
                End If
                Dim allowItemCostFallback As Boolean = True

                ' For this group of form types, the FatoraSarType index picks the price column.
                ' Every branch except the default multiplies a per-base-unit price by UnitKmia.
                If FormType_Number = 1 Or FormType_Number = 3 Or
                   FormType_Number = 5 Or FormType_Number = 17 Or
                   FormType_Number = 14 Or FormType_Number = 15 Then

                    If FatoraSarType.SelectedIndex = 4 Then
                        Dim itemIdForCost As Object = OBJ.ToDec(ItemInfoRow("ItemID"))
                        Dim treeIdForCost As Object = OBJ.ToDec(TreeID.Text)
                        Dim currencyForCost As Object = OBJ.ToDec(CurrID.Text)
                        Dim connectionString As String = OBJ.SQLconn.ConnectionString
                        ' The connection string and IDs are copied into locals before Task.Run, so
                        ' the background lookup reads no controls.
                        Dim MovIN As Decimal? = Await Task.Run(Function()
                                                                   Return VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(connectionString, CLng(itemIdForCost), CLng(treeIdForCost), CLng(currencyForCost), 0, 0)
                                                               End Function)
                        If itemCode <> OBJ.ToDec(ItemID.Text) OrElse CurrIDBeforeSelect <> OBJ.ToDec(CurrID.Text) OrElse CurrSarfBeforeSelect <> OBJ.ToDec(CurrSarf.Text) OrElse TreeIDBeforeSelect <> OBJ.ToDec(TreeID.Text) OrElse FatoraSarTypeBeforeSelect <> FatoraSarType.SelectedIndex OrElse FormTypeBeforeSelect <> FormType_Number Then
                            Exit Function
                        End If
                        ' Fallback order: last sale price per base unit times UnitKmia, then the
                        ' raw unit price, then the dialog's converted price divided by the invoice
                        ' rate.
                        If MovIN.HasValue Then
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(MovIN.Value) * OBJ.ToDec(UnitKmia.Text), "n6")
                        ElseIf selectedItemUsesSameCurrency Then
                            CurrSar.Text = OBJ.ToDec(ItemInfoRow("CurrUnitSar"))
                        Else
                            ' Example: Col6 37.5 with an invoice CurrSarf of 3.75 gives 10,
                            ' formatted "n3".
                            CurrSar.Text = OBJ.ToDec(F.ReturnedCol6 / OBJ.ToDec(CurrSarf.Text), "n3")
                        End If

                    ElseIf FatoraSarType.SelectedIndex = 3 Then
                        ' Example: ItemCost 30, CurrSarf 3 and UnitKmia 12 give 30 / 3 * 12 = 120.
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

                    ElseIf FatoraSarType.SelectedIndex = 2 Then

                        If selectedItemUsesSameCurrency Then
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("CurrItemSarJJ")) * OBJ.ToDec(UnitKmia.Text), "n6")
                        Else
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("ItemSarJJ")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")
                        End If

                    ElseIf FatoraSarType.SelectedIndex = 1 Then

                        If selectedItemUsesSameCurrency Then
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("CurrItemSarJ")) * OBJ.ToDec(UnitKmia.Text), "n6")
                        Else
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("ItemSarJ")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")
                        End If

                    Else
                        ' UnitSar is already a price for the unit itself, so it is not multiplied
                        ' by UnitKmia.
                        If selectedItemUsesSameCurrency Then
                            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("CurrUnitSar")))
                        Else
                            CurrSar.Text = OBJ.ToDec(F.ReturnedCol6 / OBJ.ToDec(CurrSarf.Text), "n3")
                        End If

                    End If

                ElseIf FormType_Number = 2 Or FormType_Number = 4 Or
                       FormType_Number = 6 Or FormType_Number = 13 Or
                       FormType_Number = 18 Or FormType_Number = 16 Then

                    ' This fetches the newest qualifying purchase line, ordered by DocumentDate
                    ' and then IDNumber. CurrSar is divided by that line's UnitKmia to get a
                    ' per-base-unit price; NULLIF turns a zero UnitKmia into a divisor of 1. Only
                    ' sheet types 2, 6 and 14 count, and only lines with KmiaShra above 0 and no
                    ' KmiaPay. Stopped sheets, waiting documents and deleted documents are
                    ' excluded.
                    Dim LastItemSarShraStr As Object = "" _
                    & "SELECT TOP(1)  " _
                    & "CAST(CurrSar AS FLOAT)/ISNULL(NULLIF(UnitKmia, 0), 1) As LastItemSarShra " _
                    & "FROM TblFatoraHaraka a " _
                    & "JOIN TblFatora b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                    & "JOIN TblSheet s ON a.DocumentType=s.SheetID   " _
                    & "WHERE a.ItemID=" & ItemInfoRow("ItemID") & " AND a.CurrID=" & OBJ.ToDec(CurrID.Text) _
                    & " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " _
                    & "AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 " _
                    & "AND b.DocumentWait<>1 AND b.Del<>1  " _
                    & "ORDER BY b.DocumentDate DESC, a.IDNumber DESC"

                    Dim LastItemSarShra As Object = OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncReader, LastItemSarShraStr, "LastItemSarShra"))
                    If itemCode <> OBJ.ToDec(ItemID.Text) OrElse CurrIDBeforeSelect <> OBJ.ToDec(CurrID.Text) OrElse CurrSarfBeforeSelect <> OBJ.ToDec(CurrSarf.Text) OrElse TreeIDBeforeSelect <> OBJ.ToDec(TreeID.Text) OrElse FatoraSarTypeBeforeSelect <> FatoraSarType.SelectedIndex OrElse FormTypeBeforeSelect <> FormType_Number Then
                        Exit Function
                    End If
                    ' When no earlier purchase yields a price, the item cost converted at the
                    ' invoice rate is used instead.
                    If OBJ.ToDec(LastItemSarShra) = 0 Then
                        LastItemSarShra = OBJ.ToDec(ItemInfoRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text)
                    End If
                    ' Example: an earlier line with CurrSar 120 and UnitKmia 12 gives 10 per base
                    ' unit, so a unit with UnitKmia 6 is priced at 60.
                    CurrSar.Text = OBJ.ToDec(LastItemSarShra * OBJ.ToDec(UnitKmia.Text), "n6")

                Else
                    ' Form type 10 prices from cost. Any other form type leaves CurrSar as it was
                    ' and skips the adjustments below.
                    If FormType_Number = 10 Then
                        CurrSar.Text = OBJ.ToDec(OBJ.ToDec(ItemInfoRow("ItemCost")) / OBJ.ToDec(CurrSarf.Text) * OBJ.ToDec(UnitKmia.Text), "n6")
                    Else
                        allowItemCostFallback = False
                    End If
                End If

                ' Markup and rounding are applied first. Then the zero-price fallback runs, keyed
                ' by the row's UnitID. Both run only when a branch above set a price.
                If allowItemCostFallback Then
                    ApplyLinePriceMarkupAndRounding()
                End If
                If allowItemCostFallback Then
                    ApplyLastInvoiceLinePriceWhenZero(OBJ.ToDec(ItemInfoRow("UnitID")))
                End If
            Finally
                F.Dispose()
            End Try

            ' Focus goes to Altol when Sheet_ShowCysarex is 1, otherwise to FatoraKmia.
            If Sheet_ShowCysarex = 1 Then
                Altol.Select() : Altol.SelectAll()
            Else
                FatoraKmia.Select() : FatoraKmia.SelectAll()
            End If

        Catch ex As OperationCanceledException
            Return
        Catch ex As Exception
            ' The error dialog is skipped when the form is already closing, since it would be
            ' shown over a disposed owner.
            If Not IsDisposed AndAlso Not Disposing Then
                FrmVelratoErrorDetails.ShowFailure("تعذر تحميل وحدات الصنف. تحقق من الاتصال ثم أعد المحاولة.", ex, "FrmFatora.SelectItemUnitAsync", Me, "", "")
            End If
        Finally
            ' Every early Exit Function inside the Try also passes through here, so the re-entry
            ' flag is always reset.
            _unitSelectionActive = False
            If Not IsDisposed AndAlso Not Disposing Then
                ApplyManufacturingBatchUiState(False)
            End If
        End Try
    End Function

End Class
