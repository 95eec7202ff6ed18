' Changes the quantity of one invoice line: it checks that the entry may be edited, checks stock
' and asks the user about shortages, then writes the new quantity and derived columns to
' TblFatoraHaraka. When FormType_Number is 10, the following IDNumber is treated as a paired line
' and changed alongside it. The write takes one of two paths. A two-trip writer path is used when
' no quantity command snapshot is given and TwoTripItemEntryEligible allows it. Otherwise one
' dependent SQL batch runs, followed by history logging, gift-line sync, a grid refresh, invoice
' header recalculation and percentage application.
Imports ZaldaTor
Imports Newtonsoft.Json
Imports System.Threading.Tasks
Imports System.Globalization
Imports TwainDotNet
Imports TwainDotNet.Win32
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports DevExpress.Spreadsheet
Imports System.Xml.Serialization


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' The guards below return silently, with nothing written. A saved invoice (FatoraID above 0)
    ''' is editable here only while DocumentWait is 1. The call to FormAccess on the serial-number
    ''' screen has its result discarded.
    ''' </summary>
    Private Async Function SetKmiaCoreAsync(useAsyncWriter As Boolean, TempItemId As Long, TempIDNumber As Long, AddingFatoraKmia As Decimal, OriTempKmia As Decimal, Optional FastEditMode As Boolean = False, Optional ColFieldName As String = "", Optional OldKmiaAladad As Decimal = 0D, Optional prefetchedItemRow As System.Data.DataRow = Nothing, Optional quantityCommand As InvoiceQuantityCommandSnapshot = Nothing) As Task
        If Not InvoiceEntryWriteOutcomeReady() OrElse Not IsCurrentQuantityCommand(quantityCommand) Then Return
        If Await BlockMarbleGeometryMutationAsync(TempIDNumber, useAsyncWriter) Then Return
        If Not ManufacturingDraftEditable() OrElse Not ConfirmedProductionQuantityReady() OrElse DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) Then Return
        FormAccess("الأرقام التسلسلية", False)
        ' On hotel sheets, when the user has room-management access, the quantity must equal the
        ' HajezDay value or the edit is dropped.
        If Sheet_Fatora_Hotel = 1 AndAlso FormAccess("إدارة الغرف", False) AndAlso OriTempKmia <> OBJ.ToDec(HajezDay.Text, Nothing) Then Return
        ' The stock check uses the absolute target quantity in base units. With a command whose
        ' NewQuantity is 3 and UnitFactor is 12, it checks 36; without a command it uses
        ' OriTempKmia.
        Dim destinationQuantity = If(quantityCommand Is Nothing, OriTempKmia, quantityCommand.NewQuantity * quantityCommand.UnitFactor)
        Dim destinationStoreId As Long = 0
        ' Form types 10 and 14 skip the store lookup. A line that is not found in the grid keeps
        ' 0, and 0 is passed as "no specific store".
        If FormType_Number <> 10 AndAlso FormType_Number <> 14 AndAlso TempIDNumber > 0 Then
            Dim destinationRow = GridView1.LocateByValue("IDNumber", TempIDNumber)
            If destinationRow >= 0 Then destinationStoreId = OBJ.ToDec(GridView1.GetRowCellValue(destinationRow, "StoreID"), Nothing)
        End If
        If Not Await CheackItemMelsavelInStoreAsync(useAsyncWriter, TempItemId, destinationQuantity, prefetchedItemRow, If(destinationStoreId > 0, destinationStoreId, CType(0, Long))) Then
            ' A UserSkipItemMelsavel value of 0 means a hard refusal. Any other value lets the user
            ' choose to oversell.
            If Not IsNothing(UserDr) AndAlso UserDr.Item("UserSkipItemMelsavel") = 0 Then
                ShowEntryRejectDialog("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ' When the edit came from a grid column, that column is restored to OldKmiaAladad
                ' in the database. For form type 10 the next IDNumber is restored too, and both
                ' error texts are joined into ERR.
                If ColFieldName <> "" Then
                    ERR = Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(OldKmiaAladad, Nothing) & " WHERE IDNumber=" & TempIDNumber)
                    If FormType_Number = 10 Then
                        Dim TaaryafErr = ERR
                        ERR = Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(OldKmiaAladad, Nothing) & " WHERE IDNumber=" & TempIDNumber + 1)
                        ERR = TaaryafErr & ERR
                        TaaryafErr = Nothing
                    End If
                End If
                ClearItemDetails(FastEditMode)
                Return
            Else
                If ShowEntryRejectDialog("تـحذير نـفـاذ الكميـة, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                    If ColFieldName <> "" Then
                        ERR = Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(OldKmiaAladad, Nothing) & " WHERE IDNumber=" & TempIDNumber)
                        If FormType_Number = 10 Then
                            Dim TaaryafErr = ERR
                            ERR = Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(OldKmiaAladad, Nothing) & " WHERE IDNumber=" & TempIDNumber + 1)
                            ERR = TaaryafErr & ERR
                            TaaryafErr = Nothing
                        End If
                    End If
                    ClearItemDetails(FastEditMode)
                    Return
                End If
            End If
        End If
        ' Invariant culture keeps the SQL literal as 1.5 and not 1,5 under cultures that use a
        ' decimal comma.
        Dim AddingFatoraKmia1 As String = AddingFatoraKmia.ToString(CultureInfo.InvariantCulture)
        Dim UnitMaxKmiaStr As String = ""
        If OBJ.ToDec(Sheet_ShowMaxUnityKmia, Nothing) = 1 Then
            Dim cacheUnitKmia As Decimal = 1D
            ' MaxUnitKmia is the new FatoraKmia times UnitKmia divided by the cached factor. A
            ' cache miss or a zero factor becomes 1, so the division never divides by zero.
            ' Example: old 4, add 2, UnitKmia 6, factor 12 gives 6*6/12 = 3.
            If Await LoadMaxUnitCacheAsync(useAsyncWriter, TempItemId) Then cacheUnitKmia = MaxUnitCacheUnitKmia
            If cacheUnitKmia = 0 Then cacheUnitKmia = 1
            UnitMaxKmiaStr = " , MaxUnitKmia=(FatoraKmia+" & AddingFatoraKmia1 & ")*UnitKmia/" & cacheUnitKmia.ToString(CultureInfo.InvariantCulture) & ""
        End If
        ' The command is checked again after the awaits above, so a newer edit on the same line
        ' wins.
        If Not IsCurrentQuantityCommand(quantityCommand) Then Return
        EnsureInvoiceEntryCompanyCurrent()
        ' In SQL Server every SET expression reads the row's pre-update values, so each derived
        ' column repeats FatoraKmia plus the added amount. Example: old 5, add 2, UnitKmia 10,
        ' CurrSar 3 gives FatoraKmia 7, Kmia 70 and Sum 21.
        Dim kmiaSql As String = "UPDATE TblFatoraHaraka SET FatoraKmia=FatoraKmia+" & AddingFatoraKmia1 & ", Kmia=(FatoraKmia+" & AddingFatoraKmia1 & ")*UnitKmia, Sum=(FatoraKmia+" & AddingFatoraKmia1 & ")*CurrSar " & UnitMaxKmiaStr & " WHERE IDNumber=" & TempIDNumber
        ' With a command snapshot the update also matches invoice, sheet, item, unit and the old
        ' quantity. If any of these changed, no row or more than one row matches, and THROW aborts
        ' the batch instead of applying the delta to a changed line.
        If quantityCommand IsNot Nothing Then kmiaSql &= " AND FatoraID=" & quantityCommand.InvoiceID & " AND DocumentType=" & quantityCommand.SheetID & " AND ItemID=" & quantityCommand.ItemID & " AND UnitID=" & quantityCommand.UnitID & " AND FatoraKmia=" & quantityCommand.OldQuantity.ToString(CultureInfo.InvariantCulture) & "; IF @@ROWCOUNT<>1 THROW 51000,N'تغير سطر الفاتورة. أعد فتح المستند قبل تكرار التعديل.',1;"
        Dim itemCommands As New List(Of String)
        itemCommands.Add(kmiaSql)
        itemCommands.Add("UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE IDNumber=" & TempIDNumber)
        Dim pairedKmiaSql As String
        If FormType_Number = 10 Then
            Dim pairedIdNumber As Long = TempIDNumber + 1
            ' The paired line gets the same delta but none of the snapshot conditions.
            pairedKmiaSql = "UPDATE TblFatoraHaraka SET FatoraKmia=FatoraKmia+" & AddingFatoraKmia1 & ", Kmia=(FatoraKmia+" & AddingFatoraKmia1 & ")*UnitKmia, Sum=(FatoraKmia+" & AddingFatoraKmia1 & ")*CurrSar " & UnitMaxKmiaStr & " WHERE IDNumber=" & pairedIdNumber
            itemCommands.Add(pairedKmiaSql)
            itemCommands.Add("UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE IDNumber=" & TempIDNumber + 1)
        End If
        Dim PairedItemId As Long = TempIDNumber + 1
        ' These fills cover both the edited IDNumber and the next one, but only rows of the same
        ' item. NULL plus a number stays NULL in SQL, and these statements turn such leftovers
        ' into 0.
        Dim pairedFilter As String = " AND (IDNumber=" & TempIDNumber & " OR IDNumber=" & PairedItemId & ")"
        Dim FillNullFatora As String = "UPDATE TblFatoraHaraka SET FatoraKmia=0 WHERE ItemID=" & TempItemId & " AND FatoraKmia IS NULL" & pairedFilter
        Dim FillNullKmia As String = "UPDATE TblFatoraHaraka SET Kmia=0 WHERE ItemID=" & TempItemId & " AND Kmia IS NULL" & pairedFilter
        Dim FillNullSum As String = "UPDATE TblFatoraHaraka SET Sum=0 WHERE ItemID=" & TempItemId & " AND Sum IS NULL" & pairedFilter
        itemCommands.Add(FillNullFatora)
        itemCommands.Add(FillNullKmia)
        itemCommands.Add(FillNullSum)
        Dim FillNullMaxUnitKmia As String
        If OBJ.ToDec(Sheet_ShowMaxUnityKmia, Nothing) = 1 Then
            FillNullMaxUnitKmia = "UPDATE TblFatoraHaraka SET MaxUnitKmia=0 WHERE ItemID=" & TempItemId & " AND MaxUnitKmia IS NULL" & pairedFilter
            itemCommands.Add(FillNullMaxUnitKmia)
        End If
        ' The amount statements follow the item statements, so they see the updated quantities.
        Dim amountCommands = BuildKmiaShraPayStatements(TempIDNumber, FormType_Number)
        If quantityCommand Is Nothing AndAlso TwoTripItemEntryEligible(useAsyncWriter) Then
            Dim itemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
            Dim OldKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia), "0.000")
            Dim newKmia = OBJ.ToDec(OldKmia + AddingFatoraKmia, "0.000")
            Dim id = CType(OBJ.ToDec(FatoraID.Text, Nothing), Long)
            ' The history entry is captured now but only handed to the two-trip writer; it is not
            ' written here.
            Dim historyEntry = CaptureUserHistoryEntry(DocumentType_Sheet, id, "تعديل كمية الصنف", "تعديل كمية الصنف: [ " & TempItemId & " - " & itemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & id & " ]  من: [ " & OldKmia & " ] إلى: [ " & newKmia & " ]  عند الساعة: " & Now & " ")
            Dim tripError = Await TryBeginTwoTripQuantityAsync(TempIDNumber, itemCommands.Concat(amountCommands).ToList(), historyEntry, False)
            ' Nothing means the two-trip path did not start, and control falls through to the
            ' single-batch path. An empty string means it started. Any other text is a failure
            ' that is shown to the user.
            If tripError IsNot Nothing Then
                If tripError <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("لم تُعدَّل كمية الصنف: " & tripError, New InvalidOperationException(tripError), "FrmFatora.SetKmiaCoreAsync", Me, tripError, "")
                    Return
                End If
                _fastGridSaveWrote = True
                ' Finally runs FinishTwoTripItemEntryNow on every exit, including the early Return
                ' and exceptions.
                Try
                    ClearItemDetails(FastEditMode)
                    If Not ApplyTwoTripSingleRowDisplay(_twoTripEntry, TempIDNumber) Then
                        Await FinishTwoTripItemEntryAsync()
                        Return
                    End If
                    Await EditTblFatoraCoreAsync(useAsyncWriter, 1, True)
                    ' Gift lines are synced only for form types 1 and 5 with AllowGift set. The
                    ' readiness check is awaited only when those hold. A sync that touched rows
                    ' forces a full grid reload when the trip finishes.
                    Dim allowGiftTwoTrip = OBJ.ToDec(ProgDr("AllowGift"), Nothing) = 1 AndAlso (FormType_Number = 1 Or FormType_Number = 5)
                    If If(allowGiftTwoTrip, Await GiftLinkColumnReadyAsync(useAsyncWriter), False) Then
                        ERR = Await SyncGiftLinesAsync(useAsyncWriter, TempIDNumber, TempItemId, newKmia, New List(Of VelratoUserHistoryBatchEntry))
                        If _giftSyncTouchedRows Then _twoTripNeedsGridReload = True
                    End If
                    If _twoTripEntry IsNot Nothing OrElse _twoTripNeedsGridReload Then Await FinishTwoTripItemEntryAsync()
                Finally
                    FinishTwoTripItemEntryNow()
                End Try
                If OBJ.ToDec(ProgDr.Item("AutoFatoraTempShra"), Nothing) = 1 Then SetItemMelsavel(TempItemId, 0L, True)
                Return
            End If
        End If
        ' The reopen flag is raised before writing and cleared only on success, so a failure or
        ' exception leaves the form marked as needing reopen.
        _invoiceEntryRequiresReopen = True
        ERR = Await RunItemEntrySqlDependentBatchAsync(useAsyncWriter, itemCommands, amountCommands)
        If ERR.Trim <> "" Then
            ShowWriterRefusal("FrmFatora.SetKmiaCoreAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
            Return
        End If
        _invoiceEntryRequiresReopen = False
        _fastGridSaveWrote = True
        EnsureInvoiceEntryCompanyCurrent()
        If Not Await RefreshManufacturingRawCostSnapshotsAsync(useAsyncWriter) Then Return
        ' The history text takes its values from the command snapshot when there is one, since the
        ' focused grid row may no longer be the edited line.
        Dim itemName2 = If(quantityCommand Is Nothing, GridView1.GetFocusedRowCellDisplayText(colItemName), quantityCommand.ItemName)
        Dim OldKmia2 = If(quantityCommand Is Nothing, OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia), "0.000"), quantityCommand.OldQuantity)
        Dim newKmia2 = OBJ.ToDec(OldKmia2 + AddingFatoraKmia, "0.000")
        Dim id2 = If(quantityCommand Is Nothing, CType(OBJ.ToDec(FatoraID.Text, Nothing), Long), quantityCommand.InvoiceID)
        Dim sheetId2 = If(quantityCommand Is Nothing, DocumentType_Sheet, quantityCommand.SheetID)
        Dim title2 = If(quantityCommand Is Nothing, LblTitel.Text, quantityCommand.DocumentTitle)
        SetUserHistory(sheetId2, id2, "تعديل كمية الصنف", "تعديل كمية الصنف: [ " & TempItemId & " - " & itemName2 & " ]  في [ " & title2 & " ] رقم: [ " & id2 & " ]  من: [ " & OldKmia2 & " ] إلى: [ " & newKmia2 & " ]  عند الساعة: " & Now & " ")
        ' The gift sync receives the computed new quantity, for example 7 when 2 is added to 5.
        If If(OBJ.ToDec(ProgDr("AllowGift"), Nothing) = 1 AndAlso (FormType_Number = 1 Or FormType_Number = 5), Await GiftLinkColumnReadyAsync(useAsyncWriter), False) Then
            ERR = Await SyncGiftLinesAsync(useAsyncWriter, TempIDNumber, TempItemId, newKmia2, New List(Of VelratoUserHistoryBatchEntry))
            ' The gift sync has already reported its own failure, so the edit only stops here.
            If Not String.IsNullOrWhiteSpace(ERR) Then Return
        End If
        ClearItemDetails(FastEditMode)
        ' When gift lines changed, the whole grid is reloaded. Otherwise only the edited line is.
        FillGrid("", TempIDNumber, FastEditMode, If(_giftSyncTouchedRows, FatoraGridRefreshMode.Full, FatoraGridRefreshMode.SingleRow))
        ' Only the async-writer path waits for the grid presentation. If that presentation reports
        ' failure, header recalculation and percentage application are skipped.
        If If(useAsyncWriter, Not Await _gridPresentationTask, False) Then Return
        ' The invoice header is recalculated before ApplyItemNisbaToFatoraAsync runs, so the
        ' percentages apply to refreshed totals.
        Await EditTblFatoraCoreAsync(useAsyncWriter, 1, True)
        Await ApplyItemNisbaToFatoraAsync(useAsyncWriter, 0L, "")
        If OBJ.ToDec(ProgDr.Item("AutoFatoraTempShra"), Nothing) = 1 Then SetItemMelsavel(TempItemId, 0L, True)
    End Function

End Class
