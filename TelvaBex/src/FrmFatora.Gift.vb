' Re-creates the free gift lines that a parent item line brings into the current document, driven
' by the TblItemGift definitions of the parent item. When the parent has a positive IDNumber and
' the link column is ready, earlier gift rows tagged with that parent are deleted first. Then one
' zero-priced TblFatoraHaraka row is inserted per definition that passes the stock policy and has
' a positive quantity. Rows are then moved under the parent and a user-history entry is queued.
' Callers read _giftSyncTouchedRows and _giftPlacementMoved after the call, and the returned ERR
' is empty on success.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' Syncs every gift row bound to one parent item line (GiftOfIDNumber = parentIDNumber).
    ' A parent item can refer to many gift rows, so sync must cover them all, not just one.
    Private Async Function SyncGiftLinesAsync(ByVal useAsyncHeader As Boolean,
                                              ByVal parentIDNumber As Long,
                                              ByVal parentItemID As Long,
                                              ByVal parentKmia As Decimal,
                                              ByVal itemEntryUserHistory As List(Of VelratoUserHistoryBatchEntry)) As Task(Of String)
        ' Both flags are reset on entry so that after the call they describe only this sync, even
        ' when it returns early.
        _giftSyncTouchedRows = False
        _giftPlacementMoved = False
        ' If the gift feature is off or the form type is not 1 or 5, the current ERR is returned
        ' unchanged and nothing is read or written.
        If Not (OBJ.ToDec(ProgDr("AllowGift")) = 1 AndAlso
                (FormType_Number = 1 Or FormType_Number = 5)) Then
            Return ERR
        End If

        ' The store ID is placed into the SQL as a literal, so the stock columns below are read
        ' for the store selected on the form.
        Dim currentStoreID = OBJ.ToDec(StoreID.Text)
        ' Each returned row is one gift definition. The sub-selects add name, cost and default
        ' unit, and the Sila* columns that are passed with the row to CheackItemMelsavelAsync for
        ' the stock check.
        Dim GiftDT As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader, "SELECT a.*, " &
                                         "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemIDGift) AS ItemNameGift, " &
                                         "(SELECT TOP(1) ItemCost FROM TblItem WHERE ItemID=a.ItemIDGift) AS ItemCostGift, " &
                                         "(SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=a.ItemIDGift AND UnitDefult=1) AS UnitIDGift, " &
                                         "a.ItemIDGift AS SilaEntryItemID, " &
                                         currentStoreID & " AS SilaEntryStoreID, " &
                                         "(SELECT TOP(1) ItemType FROM TblItem WHERE ItemID=a.ItemIDGift) AS SilaEntryItemType, " &
                                         "(SELECT TOP(1) ItemMelsavelLow FROM TblItem WHERE ItemID=a.ItemIDGift) AS SilaEntryItemMelsavelLow, " &
                                         "(SELECT TOP(1) ItemCost FROM TblItem WHERE ItemID=a.ItemIDGift) AS SilaEntryItemCost, " &
                                         "(SELECT TOP(1) StoreMelsavel FROM TblStoreItem WHERE ItemID=a.ItemIDGift AND StoreID=" & currentStoreID & ") AS SilaEntryStoreMelsavel, " &
                                         "(SELECT COUNT(*) FROM TblUnity WHERE ItemID=a.ItemIDGift AND UnitDefult=1) AS SilaEntryDefaultUnitCount, " &
                                         "(SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=a.ItemIDGift AND UnitDefult=1) AS SilaEntryDefaultUnitID, " &
                                         "(SELECT TOP(1) UnitKmia FROM TblUnity WHERE ItemID=a.ItemIDGift AND UnitDefult=1) AS SilaEntryDefaultUnitKmia " &
                                         "FROM TblItemGift a WHERE a.ItemID=" & parentItemID)
        ' If the parent item has no gift definitions, the call returns without deleting or
        ' inserting anything.
        If IsNothing(GiftDT) OrElse GiftDT.Rows.Count <= 0 Then Return ERR

        Dim AddedAny = False
        Dim giftInsertErr As String = ""
        Dim smartImportInsertRequested = False
        Dim hasLaterGridRows = False
        ' Linking by GiftOfIDNumber is only attempted for a parent that has a positive IDNumber.
        ' Otherwise no earlier rows are deleted and new rows carry no link.
        If parentIDNumber > 0 Then
            smartImportInsertRequested = Await GiftLinkColumnReadyAsync(useAsyncHeader)
        End If
        hasLaterGridRows = smartImportInsertRequested AndAlso GiftParentHasLaterGridRows(parentIDNumber)

        If smartImportInsertRequested Then
            ' Deleting the parent's earlier gift rows before inserting keeps a repeated save from
            ' duplicating them. The delete runs even when no new rows end up being added.
            ERR = Await RunItemEntrySqlBatchAsync(useAsyncHeader, New String() {
                "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) &
                " AND DocumentType=" & DocumentType_Sheet &
                " AND GiftOfIDNumber=" & parentIDNumber})
            If ERR.Trim <> "" Then
                ' When SmartImportNoteWarning returns True the failure is kept as an import note
                ' and no dialog is shown. In both cases the call returns before any insert.
                If Not SmartImportNoteWarning("لم يتم حفظ الصنف المرتبط: " & ERR.Trim()) Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SyncGiftLinesAsync", Me, ERR)
                End If
                Return ERR
            End If
            ' This is set as soon as the delete succeeds, because existing rows may already be
            ' gone even if no gift is re-added.
            _giftSyncTouchedRows = True
        End If

        Dim CurrSlahiaDate As String = ""
        ' The fragment is built only when the text parses as a date. It is passed on to
        ' WithGeneratedExpiryField, and an empty string leaves the expiry out.
        If IsDate(SlahiaDate.Text.Trim) Then CurrSlahiaDate = ", SlahiaDate=" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd")

        For i = 0 To GiftDT.Rows.Count - 1
            Dim ItemIDGift = OBJ.ToDec(GiftDT.Rows(i)("ItemIDGift"))
            Dim ItemNameGift = GiftDT.Rows(i)("ItemNameGift")
            Dim ItemCostGift = OBJ.ToDec(GiftDT.Rows(i)("ItemCostGift"))
            Dim UnitIDGift = OBJ.ToDec(GiftDT.Rows(i)("UnitIDGift"))
            Dim ItemKmia = OBJ.ToDec(GiftDT.Rows(i)("ItemKmiaToGift"))
            ' The gift quantity is computed by GiftQuantity from the parent line's quantity and
            ' this definition's ItemKmiaToGift and ItemKmiaGift columns.
            Dim KmiaGift = GiftQuantity(parentKmia, ItemKmia, OBJ.ToDec(GiftDT.Rows(i)("ItemKmiaGift")))

            ' This starts as True, so a gift that passes the stock check is inserted without any
            ' prompt.
            Dim CheackMelsavel = True
            ' Stock policy: a user whose UserSkipItemMelsavel is 0 is always stopped. During smart
            ' import, the batch's ContinueOnLowStock option decides. Otherwise the user chooses
            ' Yes or No. When UserDr is Nothing, the import or prompt branches apply.
            If Not Await CheackItemMelsavelAsync(useAsyncHeader, ItemIDGift, KmiaGift, GiftDT.Rows(i)) Then
                If Not IsNothing(UserDr) AndAlso UserDr("UserSkipItemMelsavel") = 0 Then
                    ' During smart import no message box is shown, so the import is not
                    ' interrupted; the row is still skipped.
                    If Not SmartImportActive Then
                        XtraMessageBox.Show("لا يـوجد رصـيد كـافي للـصنف المرتبط في المخـزن", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    CheackMelsavel = False
                ElseIf SmartImportActive Then
                    CheackMelsavel = _smartImportBatch.Options.ContinueOnLowStock
                Else

                    If XtraMessageBox.Show("تـحذير نـفـاذ الكميـة للـصنف المرتبط, هـل تريد الإستمرار ؟",
                                           "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                        CheackMelsavel = False
                    End If
                End If
            End If

            ' A zero or negative gift quantity skips the row, so no line is written for it.
            If CheackMelsavel AndAlso KmiaGift > 0 Then
                ' Every price and sum field is zero because the gift is free. UnitKmia is 1, so
                ' FatoraKmia, Kmia and KmiaPay all hold the gift quantity in the default unit.
                Dim values = SilaDataAccess.WithGeneratedExpiryField(
                    SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                        {"FatoraID", OBJ.ToDec(FatoraID.Text)},
                        {"DocumentType", DocumentType_Sheet},
                        {"TreeCostID", OBJ.ToDec(OBJ.ToDec(TreeCostID.Text))},
                        {"ItemID", OBJ.ToDec(ItemIDGift)},
                        {"ItemName", ItemNameGift},
                        {"UnitID", OBJ.ToDec(UnitIDGift)},
                        {"UnitKmia", OBJ.ToDec(1)},
                        {"FatoraKmia", OBJ.ToDec(KmiaGift)},
                        {"MaxUnitKmia", OBJ.ToDec(KmiaGift)},
                        {"Kmia", OBJ.ToDec(KmiaGift)},
                        {"KmiaShra", 0},
                        {"KmiaPay", OBJ.ToDec(KmiaGift)},
                        {"CurrSar", OBJ.ToDec(0)},
                        {"Sar", OBJ.ToDec(0) * OBJ.ToDec(CurrSarf.Text)},
                        {"Sum", OBJ.ToDec(0)},
                        {"ItemCost", ItemCostGift},
                        {"CurrID", OBJ.ToDec(CurrID.Text)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                        {"StoreID", OBJ.ToDec(StoreID.Text)},
                        {"HideRow", 0}
                    }, SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)),
                    CurrSlahiaDate)
                ' The link is added only when linking is available. That tag lets the delete above
                ' find these rows on the next sync.
                If smartImportInsertRequested Then
                    values = values.Concat(New KeyValuePair(Of String, Object)() {
                        New KeyValuePair(Of String, Object)("GiftOfIDNumber", parentIDNumber)
                    })
                End If
                ERR = Await AddItemEntryFieldRowAsync(useAsyncHeader, "TblFatoraHaraka", values)
                If giftInsertErr.Trim = "" AndAlso ERR.Trim <> "" Then giftInsertErr = ERR
                ' This is set once an insert is tried. Any insert failure returns below before
                ' AddedAny is used, so placement and history only follow error-free inserts.
                AddedAny = True
            End If
        Next
        If giftInsertErr.Trim <> "" Then ERR = giftInsertErr

        If ERR.Trim <> "" Then
            If SmartImportNoteWarning("لم يتم حفظ الصنف المرتبط: " & ERR.Trim()) Then
                Return ERR
            End If
            ' The dialog is shown only when the error was not taken as a smart import note, and
            ' the error is still returned to the caller.
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveItemCoreAsync", Me, ERR)
            Return ERR
        End If

        ' Rows are reordered only when gift rows were added and the parent has later grid rows.
        ' Otherwise the new rows are left where the inserts put them.
        If AddedAny AndAlso hasLaterGridRows Then
            Dim placementError = Await RunItemEntrySqlBatchAsync(useAsyncHeader, New String() {
                VelratoDocumentLineOrder.PlaceChildrenAfterParentSql(
                    OBJ.ToDec(FatoraID.Text),
                    DocumentType_Sheet,
                    parentIDNumber,
                    "b.GiftOfIDNumber=@parent")})
            ' _giftPlacementMoved is set only when the reorder succeeds. A failure is recorded for
            ' diagnostics and does not change the returned ERR.
            If placementError.Trim = "" Then
                _giftPlacementMoved = True
            Else
                ' Placement is cosmetic: the child rows themselves saved fine.
                VelratoFailureDiagnostics.Capture(New InvalidOperationException(placementError), "FrmFatora.GiftLinePlacement")
            End If
        End If


        ' History is queued into the caller's list rather than written here, and only when at
        ' least one gift row was inserted.
        If AddedAny Then QueueItemEntryUserHistory(itemEntryUserHistory, useAsyncHeader, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "إضافة الصنف المرتبط", "إضافة الصنف المرتبط  إلى [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة:  " & Now & "  ")

        ' At this point ERR is empty whenever every insert succeeded.
        Return ERR
    End Function

End Class
