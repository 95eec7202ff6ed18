' Fills the invoice form from the chosen account, lists the current item's stock per store, and
' sets quantity, cost and stock updates for invoice lines. ApplyFatoraTreeInfo reads the account
' id from TreeID and copies fields from the row returned by GetFatoraTreeInfoRow into the form
' controls. FillStore runs one SQL query that combines each store's stock with reserved,
' in-transit and uninvoiced figures, then turns the nonzero figures into extra grid rows.
' SetKmiaShraPay, SetItemCost and SetItemMelsavelLegacyLoop read every form value they need on the
' calling thread and then hand only those copies to Task.Run. SetKmia and CheackItemMelsavel block
' on their async cores with GetAwaiter().GetResult(), and the two IsCurrentGrid functions return
' True only while the form is alive and its fields still equal the values passed in.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The four flags choose which groups of fields are refreshed, and shipping defaults are off
    ''' unless the caller asks for them. The method returns without changing anything when the
    ''' account id converts to 0 or no row is found for it.
    ''' </summary>
    Private Sub ApplyFatoraTreeInfo(Optional updateTreeName As Boolean = True, Optional updateTreeMelsavel As Boolean = True, Optional applyCustomerGroupSettings As Boolean = True, Optional applyShippingDefaults As Boolean = False)
        Dim updateTreeInfo As Long = OBJ.ToDec(TreeID.Text, Nothing)
        If updateTreeInfo = 0 Then
            Exit Sub
        End If

        ' A missing row ends the method here, so a stale name, mobile number and balance stay on
        ' screen.
        Dim updateTreeInfoDT As DataRow = GetFatoraTreeInfoRow(updateTreeInfo)
        If updateTreeInfoDT Is Nothing Then
            Exit Sub
        End If

        If updateTreeName Then
            ' The display name comes from VelratoPartyLinkService, which is given the connection
            ' string, the account id and the row's TreeDisplayName.
            TreeName.Text = VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString, updateTreeInfo, updateTreeInfoDT("TreeDisplayName").ToString)
        End If
        ' The mobile number is not tied to a flag, so every call that passes the two checks
        ' overwrites it.
        MobileNo.Text = updateTreeInfoDT("MobileNo").ToString
        If updateTreeMelsavel Then
            If OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
                TreeMelsavel.Text = InvoiceBranchBalanceText()
            Else
                TreeMelsavel.Text = InvoiceBranchBalanceText()
            End If
        End If

        ' Group pricing applies only when the account has a CustomerGroupID and at least one of
        ' the price-type or added-percentage controls is enabled. `Or` evaluates both Enabled
        ' properties, which has no side effects here.
        If applyCustomerGroupSettings AndAlso (FatoraSarType.Enabled Or AddSarNisba.Enabled) AndAlso Not IsDBNull(updateTreeInfoDT("CustomerGroupID")) Then
            ' The stored FatoraSarType number is used directly as the combo index, so it must fall
            ' within the combo's item range.
            FatoraSarType.SelectedIndex = OBJ.ToDec(updateTreeInfoDT("FatoraSarType"), Nothing)
            Dim InvAddSarNisba As String = updateTreeInfoDT("FatoraAddSarNisba").ToString
            ' Only values that contain a percent sign are applied. For example, "5%" puts 5 in Tag
            ' and keeps "5%" as the text. A value without "%" leaves AddSarNisba as it was.
            If InvAddSarNisba.Contains("%") Then
                AddSarNisba.Tag = OBJ.ToDec(InvAddSarNisba.Split("%"c)(0), Nothing)
                AddSarNisba.Text = InvAddSarNisba
            End If

            ' A due-day count of 0 clears the due date. A count of 30 sets EditValue to
            ' DocumentDate plus 30 days, which needs DocumentDate to hold a value that CDate can
            ' convert.
            Dim CustomerEstehqaqDay = OBJ.ToDec(updateTreeInfoDT("CustomerEstehqaqDay"), Nothing)
            If CustomerEstehqaqDay = 0 Then
                EstehqaqDate.Text = ""
                EstehqaqDate.EditValue = Nothing
            Else
                EstehqaqDate.Text = CustomerEstehqaqDay
                EstehqaqDate.EditValue = CDate(DocumentDate.EditValue).AddDays(CustomerEstehqaqDay)
            End If
            CustomerMaxMelsavel.Text = OBJ.ToDec(updateTreeInfoDT("CustomerMaxMelsavel"), Nothing)
        End If

        ' The account address is copied only when the caller opts in and ShippingComID converts to
        ' a nonzero id.
        If applyShippingDefaults AndAlso OBJ.ToDec(ShippingComID.Text, Nothing) <> 0 Then
            ShippingAdress.Text = updateTreeInfoDT("TreeAddress").ToString
        End If
    End Sub

    ''' <summary>
    ''' Shows per-store stock for the item in ItemID. When the item converts to 0, the grid is
    ''' cleared and no query runs.
    ''' </summary>
    Public Sub FillStore(Optional ByVal Query As String = "")
        Dim SelectedItemID = OBJ.ToDec(ItemID.Text, Nothing)
        If SelectedItemID = 0 Then
            GridControl5.DataSource = Nothing
        Else
            Dim DT As DataTable
            ' The zero default keeps a StoreMelsavelGarmetraPayShra column in every result, so the loop
            ' and the column removal below work whether or not the order join is added.
            Dim StoreGarmetraPayShraSQL As String = "CAST(0 AS decimal(18,3)) AS StoreMelsavelGarmetraPayShra"
            Dim StoreGarmetraPayShraJoin As String = ""

            ' `And` evaluates both conversions. The uninvoiced-quantity join is built only when
            ' both the linked document type and the linked id are nonzero.
            If OBJ.ToDec(FatoraGarmetraDocumentType.Text, Nothing) <> 0 And OBJ.ToDec(FatoraGarmetraPayShraID.Text, Nothing) <> 0 Then
                Dim GarmetraReceiveDoctype As String = ""
                Dim GarmetraPayDoctype As String = ""
                Dim GarmetraDoctypeReturn As String = ""

                If FatoraGarmetraPayShraType.SelectedIndex = 0 Then
                    GarmetraReceiveDoctype = "15"
                    GarmetraPayDoctype = "1"
                    GarmetraDoctypeReturn = "3"
                ElseIf FatoraGarmetraPayShraType.SelectedIndex = 1 Then
                    GarmetraReceiveDoctype = "16"
                    GarmetraPayDoctype = "2"
                    GarmetraDoctypeReturn = "4"
                End If

                If GarmetraReceiveDoctype.Trim <> "" Then
                    StoreGarmetraPayShraSQL = "ISNULL(m.KmiaNotIsPay, 0) AS StoreMelsavelGarmetraPayShra"
                    ' For each store, the join subtracts paid and returned quantities from
                    ' received quantities for this item within the linked document. Deleted and
                    ' waiting documents are skipped. For example, 10 received, 6 paid and 1
                    ' returned give 3. The item and linked ids are numbers from ToDec,
                    ' concatenated straight into the SQL.
                    StoreGarmetraPayShraJoin = vbNewLine & "LEFT JOIN (" & vbNewLine & "    SELECT StoreID, SUM(KmiaSarfEstelam) - SUM(KmiaPayShra) - SUM(KmiaMardod) AS KmiaNotIsPay" & vbNewLine & "    FROM (" & vbNewLine & "        SELECT z.StoreID," & vbNewLine & "               CASE WHEN s.DocumentType=" & GarmetraReceiveDoctype & " THEN ISNULL(y.Kmia,0) ELSE 0 END AS KmiaSarfEstelam," & vbNewLine & "               CASE WHEN s.DocumentType=" & GarmetraPayDoctype & " THEN ISNULL(y.Kmia,0) ELSE 0 END AS KmiaPayShra," & vbNewLine & "               CASE WHEN s.DocumentType=" & GarmetraDoctypeReturn & " THEN ISNULL(y.Kmia,0) ELSE 0 END AS KmiaMardod" & vbNewLine & "        FROM TblFatoraHaraka y" & vbNewLine & "        JOIN TblFatora z ON y.FatoraID = z.FatoraID AND y.DocumentType = z.DocumentType" & vbNewLine & "        JOIN TblSheet s ON z.DocumentType = s.SheetID" & vbNewLine & "        WHERE y.ItemID=" & SelectedItemID & vbNewLine & "          AND z.Del <> 1" & vbNewLine & "          AND z.FatoraGarmetraPayShraID = " & OBJ.ToDec(FatoraGarmetraPayShraID.Text, Nothing) & vbNewLine & "          AND z.FatoraGarmetraDocumentType = " & OBJ.ToDec(FatoraGarmetraDocumentType.Text, Nothing) & vbNewLine & "          AND z.DocumentWait <> 1" & vbNewLine & "          AND s.DocumentType IN (" & GarmetraReceiveDoctype & "," & GarmetraPayDoctype & "," & GarmetraDoctypeReturn & ")" & vbNewLine & "    ) AS StoreGarmetraPayShra" & vbNewLine & "    GROUP BY StoreID" & vbNewLine & ") m ON m.StoreID=a.StoreID"
                End If
            End If

            ' Every store is listed because TblStore is the driving table. StoreMelsavel is null for
            ' a store that has no TblStoreItem row for the item. Query is appended verbatim after
            ' the last join, so it must be SQL that can follow there.
            DT = VelratoReadOnlyDataLoader.ExecuteDataTable("" & vbNewLine & "SELECT a.StoreID," & vbNewLine & "       a.StoreName," & vbNewLine & "       si.StoreMelsavel," & vbNewLine & "       ISNULL(h.StoreMelsavelHajez, 0) AS StoreMelsavelHajez," & vbNewLine & "       ISNULL(t.StoreMelsavelTempShra, 0) AS StoreMelsavelTempShra," & vbNewLine & "       " & StoreGarmetraPayShraSQL & vbNewLine & "FROM TblStore a" & vbNewLine & "LEFT JOIN TblStoreItem si ON si.ItemID=" & SelectedItemID & " AND si.StoreID=a.StoreID" & vbNewLine & "LEFT JOIN (" & vbNewLine & "    SELECT fh.StoreID, SUM(fh.Kmia) AS StoreMelsavelHajez" & vbNewLine & "    FROM TblFatoraHaraka fh" & vbNewLine & "    JOIN TblFatora f ON fh.FatoraID=f.FatoraID AND fh.DocumentType=f.DocumentType" & vbNewLine & "    JOIN TblSheet s ON fh.DocumentType=s.SheetID" & vbNewLine & "    WHERE fh.ItemID=" & SelectedItemID & " AND s.DocumentType=1 AND f.FatoraType=2 AND f.DocumentWait<>1 AND f.Del<>1" & vbNewLine & "    GROUP BY fh.StoreID" & vbNewLine & ") h ON h.StoreID=a.StoreID" & vbNewLine & "LEFT JOIN (" & vbNewLine & "    SELECT fh.StoreID, SUM(fh.Kmia) AS StoreMelsavelTempShra" & vbNewLine & "    FROM TblFatoraHaraka fh" & vbNewLine & "    JOIN TblFatora f ON fh.FatoraID=f.FatoraID AND fh.DocumentType=f.DocumentType" & vbNewLine & "    JOIN TblSheet s ON fh.DocumentType=s.SheetID" & vbNewLine & "    WHERE fh.ItemID=" & SelectedItemID & " AND s.DocumentType=13 AND f.FatoraType=3 AND f.DocumentWait<>1 AND f.Del<>1" & vbNewLine & "    GROUP BY fh.StoreID" & vbNewLine & ") t ON t.StoreID=a.StoreID" & vbNewLine & "" & StoreGarmetraPayShraJoin & vbNewLine & "" & Query, InvoiceMinimumRowHeight)

            ' When the loader returns Nothing, the grid is cleared and the method returns before
            ' the assignment at the end.
            If Not IsNothing(DT) Then
                ' The upper bound is evaluated once when the loop starts, so summary rows added
                ' inside the loop are never revisited and cannot spawn further rows.
                For Cnt = 0 To DT.Rows.Count - 1
                    Dim StoreMelsavelHajez = OBJ.ToDec(DT.Rows(Cnt)("StoreMelsavelHajez"), "0.000")
                    If StoreMelsavelHajez <> 0 Then
                        ' The six values follow the column order of the query: StoreID, StoreName,
                        ' StoreMelsavel and the three helper figures. The quantity goes into
                        ' StoreMelsavel with StoreID 0, so each summary appears as its own line under
                        ' the store rows.
                        DT.Rows.Add(0, "بضاعة محجوزة - " & DT.Rows(Cnt)("StoreName"), StoreMelsavelHajez, 0, 0, 0)
                    End If
                    ' The in-transit figure comes from document type 13 with FatoraType 3. The
                    ' reserved figure above comes from document type 1 with FatoraType 2.
                    Dim StoreMelsavelTempShra = OBJ.ToDec(DT.Rows(Cnt)("StoreMelsavelTempShra"), "0.000")
                    If StoreMelsavelTempShra <> 0 Then
                        DT.Rows.Add(0, "بضاعة في الطريق - " & DT.Rows(Cnt)("StoreName"), StoreMelsavelTempShra, 0, 0, 0)
                    End If
                    ' This column is the zero default unless the linked-document join was added,
                    ' in which case it is the received minus paid minus returned balance.
                    Dim StoreMelsavelGarmetraPayShra = OBJ.ToDec(DT.Rows(Cnt)("StoreMelsavelGarmetraPayShra"), "0.000")
                    If StoreMelsavelGarmetraPayShra <> 0 Then
                        DT.Rows.Add(0, "كمية غير مفوترة - " & DT.Rows(Cnt)("StoreName"), StoreMelsavelGarmetraPayShra, 0, 0, 0)
                    End If
                Next
                ' The three helper columns are dropped only after the loop has read them. The grid
                ' then shows only StoreID, StoreName and StoreMelsavel, with the summary rows'
                ' quantities in StoreMelsavel.
                If DT.Columns.Contains("StoreMelsavelHajez") Then DT.Columns.Remove("StoreMelsavelHajez")
                If DT.Columns.Contains("StoreMelsavelTempShra") Then DT.Columns.Remove("StoreMelsavelTempShra")
                If DT.Columns.Contains("StoreMelsavelGarmetraPayShra") Then DT.Columns.Remove("StoreMelsavelGarmetraPayShra")
            Else
                GridControl5.DataSource = Nothing
                Exit Sub
            End If
            GridControl5.DataSource = DT
        End If
    End Sub

    ''' <summary>
    ''' Runs the shared quantity core with its first argument False and its last two arguments
    ''' Nothing, and waits on the calling thread until it finishes.
    ''' </summary>
    Public Sub SetKmia(ByVal TempItemId As Long, ByVal TempIDNumber As Long, ByVal AddingFatoraKmia As Decimal, ByVal OriTempKmia As Decimal, Optional ByVal FastEditMode As Boolean = False, Optional ByVal ColFieldName As String = "", Optional ByVal OldKmiaAladad As Decimal = 0)
        SetKmiaCoreAsync(False, TempItemId, TempIDNumber, AddingFatoraKmia, OriTempKmia, FastEditMode, ColFieldName, OldKmiaAladad, Nothing, Nothing).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' Each argument is compared with the live control or field of the same meaning, including
    ''' currency, exchange rate, account and price type. A change to any one of them, or a disposed
    ''' form, gives False.
    ''' </summary>
    Private Function IsCurrentGridUnitOperation(operationFatoraID As Decimal, operationDocumentType As Integer, operationFormType As Integer, operationCurrID As Decimal, operationCurrSarf As Decimal, operationTreeID As Decimal, operationPriceType As Integer) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso _
               operationFatoraID = OBJ.ToDec(FatoraID.Text, Nothing) AndAlso _
               operationDocumentType = DocumentType_Sheet AndAlso _
               operationFormType = FormType_Number AndAlso _
               operationCurrID = OBJ.ToDec(CurrID.Text, Nothing) AndAlso _
               operationCurrSarf = OBJ.ToDec(CurrSarf.Text, Nothing) AndAlso _
               operationTreeID = OBJ.ToDec(TreeID.Text, Nothing) AndAlso _
               operationPriceType = FatoraSarType.SelectedIndex
    End Function

    ''' <summary>
    ''' Compares the captured invoice and document type, and compares the item with the focused grid
    ''' row's ItemID cell.
    ''' </summary>
    Private Function IsCurrentGridPriceOperation(operationFatoraID As Decimal, operationDocumentType As Integer, operationItemID As Long) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso _
               operationFatoraID = OBJ.ToDec(FatoraID.Text, Nothing) AndAlso _
               operationDocumentType = DocumentType_Sheet AndAlso _
               operationItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
    End Function

    ''' <summary>
    ''' Form values are read here, before Task.Run, so the background work never touches controls.
    ''' The call returns at once and the returned string is discarded. Batch mode is chosen when
    ''' DonDocumentLable is visible, or when the invoice is saved (FatoraID &gt; 0) and DocumentWait
    ''' is not 1.
    ''' </summary>
    Public Sub SetKmiaShraPay(ByVal TempIDNumber As Long)
        Dim operationFormType As Integer = FormType_Number
        Dim operationConnectionString = OBJ.SQLconn.ConnectionString
        Dim operationEstelamVisible = DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1)
        Task.Run(Sub()
                     SetKmiaShraPayCore(TempIDNumber, operationFormType, operationConnectionString, operationEstelamVisible)
                 End Sub)
    End Sub

    ''' <summary>
    ''' Returns "" when the form type needs no update. Otherwise a new SilaDataAccess is used on the
    ''' given connection string, and its connection is disposed by the Using block. In batch mode
    ''' all statements go through one SqlCommandBatch call. Otherwise each statement runs separately
    ''' and the results are joined with newlines.
    ''' </summary>
    Friend Function SetKmiaShraPayCore(ByVal TempIDNumber As Long, ByVal operationFormType As Integer, ByVal operationConnectionString As String, ByVal useBatch As Boolean) As String
        Dim statements = BuildKmiaShraPayStatements(TempIDNumber, operationFormType)

        If statements.Count = 0 Then
            Return ""
        End If

        Dim backOBJ As New SilaDataAccess
        Using backOBJ.SQLconn
            backOBJ.SQLconn.ConnectionString = operationConnectionString
            If useBatch Then
                Return backOBJ.SqlCommandBatch(statements)
            End If

            Dim lResult = ""
            For SQLCnt = 0 To statements.Count - 1
                lResult &= If(SQLCnt = 0, "", vbNewLine) & backOBJ.SqlCommand(statements(SQLCnt), False)
            Next
            Return lResult
        End Using
    End Function

    ''' <summary>
    ''' Maps the form type to UPDATE statements that move the line's Kmia into either KmiaPay or
    ''' KmiaShra and zero the other column. A form type in neither list and not 10 yields an empty
    ''' list.
    ''' </summary>
    Private Function BuildKmiaShraPayStatements(ByVal TempIDNumber As Long, ByVal operationFormType As Integer) As List(Of String)
        Dim statements As New List(Of String)
        ' Types 1, 4, 5, 14, 15 and 17 set KmiaPay = Kmia and KmiaShra = 0. Types 2, 3, 6, 13, 16
        ' and 18 do the reverse.
        Dim estelamVisible = operationFormType = 1 OrElse operationFormType = 4 OrElse operationFormType = 5 OrElse operationFormType = 17 OrElse operationFormType = 14 OrElse operationFormType = 15
        Dim updateKmiaShra = operationFormType = 2 OrElse operationFormType = 3 OrElse operationFormType = 6 OrElse operationFormType = 13 OrElse operationFormType = 18 OrElse operationFormType = 16

        If estelamVisible Then
            Dim KmiaShraPaySQL As String = "UPDATE TblFatoraHaraka SET KmiaShra=0, KmiaPay=(SELECT Kmia FROM TblFatoraHaraka WHERE IDNumber=" & TempIDNumber & ") WHERE IDNumber=" & TempIDNumber
            statements.Add(KmiaShraPaySQL)
        ElseIf updateKmiaShra Then
            Dim KmiaShraPaySQL As String = "UPDATE TblFatoraHaraka SET KmiaShra=(SELECT Kmia FROM TblFatoraHaraka WHERE IDNumber=" & TempIDNumber & "), KmiaPay=0 WHERE IDNumber=" & TempIDNumber
            statements.Add(KmiaShraPaySQL)
        ElseIf operationFormType = 10 Then
            Dim KmiaShraPaySQL As String = "UPDATE TblFatoraHaraka SET KmiaShra=0, KmiaPay=(SELECT Kmia FROM TblFatoraHaraka WHERE IDNumber=" & TempIDNumber & ") WHERE IDNumber=" & TempIDNumber
            statements.Add(KmiaShraPaySQL)

            ' Form type 10 updates two lines. Line IDNumber gets its Kmia as KmiaPay, and line
            ' IDNumber + 1 gets its Kmia as KmiaShra. This relies on the pair having consecutive
            ' IDNumbers.
            Dim SecIDNumber As Long = TempIDNumber + 1
            Dim KmiaShraPaySQL2 As String = "UPDATE TblFatoraHaraka SET KmiaShra=(SELECT Kmia FROM TblFatoraHaraka WHERE IDNumber=" & SecIDNumber & "), KmiaPay=0 WHERE IDNumber=" & SecIDNumber
            statements.Add(KmiaShraPaySQL2)
        End If

        Return statements
    End Function

    ''' <summary>
    ''' Integrated expense documents are routed first and skip the form-type checks. Types 1 and 3,
    ''' and types 2, 4, 6, 10, 14, 15 and 16, go to the same legacy refresh queue. Types 5, 13, 17
    ''' and 18, and any other type, cause no refresh.
    ''' </summary>
    Public Sub SetItemMelsavel(Optional ByVal SelectedItemID As Long = 0, Optional ByVal SelectedStoreID As Long = 0, Optional ByVal CalcDocumentWait As Boolean = False)
        If IsIntegratedExpenseDocument Then
            QueueIntegratedInvoiceInventoryRefresh(SelectedItemID, SelectedStoreID, CalcDocumentWait)
            Exit Sub
        End If

        If FormType_Number = 1 OrElse FormType_Number = 3 Then 'مشتريات و مرتجع مشتريات
            QueueLegacyInvoiceInventoryRefresh(SelectedItemID, SelectedStoreID, CalcDocumentWait)
        ElseIf FormType_Number = 2 OrElse _
            FormType_Number = 4 OrElse _
            FormType_Number = 6 OrElse _
            FormType_Number = 10 OrElse _
            FormType_Number = 14 OrElse _
            FormType_Number = 15 OrElse _
            FormType_Number = 16 Then 'مرتجع مبيعات و مبيعات و طلبية عميل و طلبية توريد و تحويل من فرع لاخر و تدوير
            QueueLegacyInvoiceInventoryRefresh(SelectedItemID, SelectedStoreID, CalcDocumentWait)
        ElseIf FormType_Number = 5 OrElse _
            FormType_Number = 13 OrElse _
            FormType_Number = 17 OrElse _
            FormType_Number = 18 Then 'تالف و مفقود و تصنيع
        End If
    End Sub

    ''' <summary>
    ''' Copies the connection string and form values into locals, then runs the stock core on the
    ''' thread pool and blocks that pool thread until the core completes.
    ''' </summary>
    <Obsolete("S-C320: replaced by the one stock engine (RefreshLegacyInventory); kept only for emergency source rollback.")>
    Private Sub SetItemMelsavelLegacyLoop(ByVal SelectedItemID As Long, ByVal SelectedStoreID As Long, ByVal CalcDocumentWait As Boolean)
        Dim backOBJ As New SilaDataAccess
        backOBJ.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
        Dim operationSheetSkipSetItemOrHesabMelsavel = Sheet_SkipSetItemOrHesabMelsavel
        Dim operationFatoraID = backOBJ.ToDec(FatoraID.Text, Nothing)
        Dim operationDocumentType = backOBJ.ToDec(DocumentType_Sheet, Nothing)
        Dim operationStoreID = backOBJ.ToDec(StoreID.Text, Nothing)
        Dim operationToStoreID = backOBJ.ToDec(ToStoreID.Text, Nothing)
        Dim operationFormType = FormType_Number
        Dim operationEntajItemID = backOBJ.ToDec(EntajItemID.Text, Nothing)
        Task.Run(Sub()
                     SetItemMelsavelCoreAsync(SelectedItemID, SelectedStoreID, CalcDocumentWait, operationSheetSkipSetItemOrHesabMelsavel, operationFatoraID, operationDocumentType, operationStoreID, operationToStoreID, operationFormType, operationEntajItemID).GetAwaiter().GetResult()
                 End Sub)
    End Sub

    ''' <summary>
    ''' All form and settings values are captured before Task.Run. Cost-as-purchase-price is allowed
    ''' only when ProgDr exists and its CostAsSarShra converts to nonzero. The connection string
    ''' passed on is the one just copied from OBJ into backOBJ.
    ''' </summary>
    Public Sub SetItemCost(Optional ByVal SelectedFatoraID As Long = 0, Optional ByVal SelectedItemID As Long = 0)
        Dim backOBJ As New SilaDataAccess
        backOBJ.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
        Dim operationUserID = backOBJ.ToDec(User, Nothing)
        Dim operationEstelamVisible = DonDocumentLable.Visible
        Dim operationFormType = FormType_Number
        Dim operationFatoraID = backOBJ.ToDec(FatoraID.Text, Nothing)
        Dim operationEntajItemID = backOBJ.ToDec(EntajItemID.Text, Nothing)
        Dim operationDocumentType = backOBJ.ToDec(DocumentType_Sheet, Nothing)
        Dim operationCostAsSarShraAllowed As Boolean = Not IsNothing(ProgDr) AndAlso backOBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0
        Dim operationConnectionString = If(backOBJ.SQLconn Is Nothing, "", backOBJ.SQLconn.ConnectionString)
        Task.Run(Sub()
                     SetItemCostCoreAsync(SelectedFatoraID, SelectedItemID, operationUserID, operationEstelamVisible, operationFormType, operationFatoraID, operationEntajItemID, operationDocumentType, operationCostAsSarShraAllowed, operationConnectionString).GetAwaiter().GetResult()
                 End Sub)
    End Sub

    ''' <summary>
    ''' Synchronous check that waits on the async core with the async reader turned off and no
    ''' prefetched item row.
    ''' </summary>
    Public Function CheackItemMelsavel(ByVal TempItemID As Long, ByVal TempKmia As Decimal) As Boolean
        Return CheackItemMelsavelAsync(False, TempItemID, TempKmia, Nothing).GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Passes store id 0 to the store-level check, so this overload never names a particular store.
    ''' </summary>
    Private Function CheackItemMelsavelAsync(ByVal useAsyncReader As Boolean, ByVal TempItemID As Long, ByVal TempKmia As Decimal, Optional ByVal prefetchedItemRow As DataRow = Nothing) As System.Threading.Tasks.Task(Of Boolean)
        Return CheackItemMelsavelInStoreAsync(useAsyncReader, TempItemID, TempKmia, prefetchedItemRow, 0)
    End Function

End Class
