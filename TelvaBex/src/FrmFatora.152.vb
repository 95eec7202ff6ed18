' Rebuilds cached stock balances after a document's lines change. SetItemMelsavelLegacyLoop reads
' the document's lines from TblFatoraHaraka. For each distinct item, item-and-store pair, and
' item, store and expiry-date triple, it builds SQL that recomputes the balance as total KmiaShra
' minus total KmiaPay over all qualifying movement lines. The closure's public fields are its
' inputs: they must be set before the call, and the method only reads them. Statements are
' collected into one string, with hash sets stopping any key from being rebuilt twice, then handed
' to FatoraForm.ShowWriterRefusal before FatoraForm.SetItemCost runs.
Imports TelvaBex.VelratoGlobal
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.FormShadow.ShadowFormLookAndFeels
Imports DevExpress.Utils.Frames
Imports System.Data.SqlClient
Imports DevExpress.Utils.Colors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Utils.Diagram.Layouts
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraSpreadsheet.Model
Imports Telegram.Bot
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraEditors.ImageSlider
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Data.ExpressionEditor
Partial Public Class FrmFatora
    Inherits XtraForm

    Partial Friend NotInheritable Class SetItemMelsavelClosure
        ''' <summary>
        ''' A value of 1 makes SetItemMelsavelLegacyLoop return at once, with no balance rebuild and
        ''' no SetItemCost call.
        ''' </summary>
        Public SkipSetItemMelsavel As Integer
        ''' <summary>
        ''' Together with DocumentSheetID this picks the document's lines, marks the document in the
        ''' wait filter, and is passed on with CLng, so it must hold a whole number.
        ''' </summary>
        Public DocumentFatoraID As Object
        Public DocumentSheetID As Object
        ''' <summary>
        ''' Zero means every line of the document is processed; nonzero switches to the single-item
        ''' path.
        ''' </summary>
        Public SelectedItemID As Long
        Public DataAccess As SilaDataAccess
        ''' <summary>
        ''' Chooses which of the two wait filters goes into every balance query built by the loop.
        ''' </summary>
        Public CalcDocumentWait As Boolean
        ''' <summary>
        ''' Store used for each line unless SelectedStoreID is nonzero; it is only rebuilt when
        ''' above 0.
        ''' </summary>
        Public DocumentStoreID As Object
        ''' <summary>
        ''' Second store rebuilt for every line's item and expiry date when above 0, and the only
        ''' store in which EntajItemID is rebuilt.
        ''' </summary>
        Public DocumentToStoreID As Object
        Public SelectedStoreID As Long
        ''' <summary>
        ''' Only the value 14 enables the EntajItemID rebuilds.
        ''' </summary>
        Public FormTypeNumber As Object
        Public EntajItemID As Object
        ''' <summary>
        ''' Form that receives the built batch, computes costs afterwards, and owns any failure
        ''' dialog.
        ''' </summary>
        Public FatoraForm As FrmFatora

        ''' <summary>
        ''' The reads (the line query, the ItemHasSlahia check) run as they are reached. Every write
        ''' is only appended to sql and handed over once, after the loop.
        ''' </summary>
        Friend Sub SetItemMelsavelLegacyLoop()
            Try
                If SkipSetItemMelsavel = 1 Then Exit Sub

                Dim OnelineQuery As String = "SELECT ItemID, SlahiaDate FROM TblFatoraHaraka WHERE FatoraID=" & DocumentFatoraID & " AND DocumentType=" & DocumentSheetID
                ' When SelectedItemID is nonzero only the first line by IDNumber is read, its ItemID is
                ' replaced by SelectedItemID further down, and the loop leaves after that single pass.
                If SelectedItemID <> 0 Then OnelineQuery = "SELECT TOP(1) ItemID, SlahiaDate FROM TblFatoraHaraka WHERE FatoraID=" & DocumentFatoraID & " AND DocumentType=" & DocumentSheetID & " ORDER BY IDNumber ASC"

                ' The ItemID and SlahiaDate columns are read by name below, so both queries must
                ' keep them.
                Dim dtFatoraHaraka As DataTable = DataAccess.GetDataTable(OnelineQuery)
                If IsNothing(dtFatoraHaraka) OrElse dtFatoraHaraka.Rows.Count = 0 Then Exit Sub

                ' Lines of documents with DocumentWait = 1 never count. When CalcDocumentWait is True, this
                ' document (DocumentFatoraID, DocumentSheetID) counts even if it is itself waiting.
                Dim WaitSql As String = ""
                If CalcDocumentWait = False Then
                    WaitSql = " (b.DocumentWait<>1) "
                ElseIf CalcDocumentWait = True Then
                    WaitSql = " (b.DocumentWait<>1 OR (b.FatoraID=" & DocumentFatoraID & " AND b.DocumentType=" & DocumentSheetID & ")) "
                End If

                Dim sql As String = ""
                ' Keys are plain strings. HdItemUpdated holds the item ID, HdStoreDeleted holds
                ' "item|store", and HdStoreUpdated holds "item|store|date". Three lines of item 7
                ' in store 2 with one expiry date therefore queue one item rebuild, one store
                ' rebuild and one expiry rebuild.
                Dim HdItemUpdated As New HashSet(Of String)
                Dim HdStoreDeleted As New HashSet(Of String)
                Dim HdStoreUpdated As New HashSet(Of String)

                For i = 0 To dtFatoraHaraka.Rows.Count - 1
                    Dim ItemID As Object = DataAccess.ToDec(dtFatoraHaraka.Rows(i)("ItemID"), Nothing)
                    Dim StoreID As Object = DocumentStoreID
                    Dim StoreID2 As Object = DocumentToStoreID
                    Dim SlahiaDate As String = ""
                    ' A null or non-date value leaves SlahiaDate empty, which skips the whole
                    ' expiry block below. The fixed yyyy-MM-dd form keeps keys and SQL literals
                    ' identical for equal dates.
                    If IsDate(dtFatoraHaraka.Rows(i)("SlahiaDate")) Then SlahiaDate = Format(CDate(dtFatoraHaraka.Rows(i)("SlahiaDate")), "yyyy-MM-dd")
                    ' A nonzero SelectedStoreID replaces the store of every line.
                    If SelectedStoreID <> 0 Then StoreID = SelectedStoreID
                    If SelectedItemID <> 0 Then ItemID = SelectedItemID

                    ' HashSet.Add returns False for a key already present, so each item is
                    ' recomputed once per call, however many lines name it.
                    If HdItemUpdated.Add(ItemID.ToString) = True Then
                        ' Example: qualifying lines of item 7 with KmiaShra 10 and 5 and KmiaPay 3
                        ' give ItemMelsavel 12. Lines of excluded sheet types, stopped sheets,
                        ' waiting documents (per WaitSql) or deleted documents add nothing.
                        Dim ItemMelsavelSql As String = "UPDATE TblItem SET ItemMelsavel=(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS ItemMelsavel " _
                        & "FROM TblFatoraHaraka a " _
                        & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                        & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                        & "WHERE a.ItemID=" & ItemID & " AND ItemType<>1 " _
                        & "AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " _
                        & "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 " _
                        & "AND " & WaitSql & " AND b.Del<>1 )  WHERE ItemID=" & ItemID
                        ' SUM over no qualifying rows yields NULL, so the first statement can
                        ' leave ItemMelsavel NULL. This follow-up turns that into 0.
                        Dim ItemMelsavelNullSql As String = "UPDATE TblItem SET ItemMelsavel=0 WHERE ItemID=" & ItemID & " AND ItemMelsavel IS NULL "
                        sql &= DataAccess.SqlCommandBatch(New String() {ItemMelsavelSql, ItemMelsavelNullSql})
                    End If

                    ' When FormTypeNumber is 14 and EntajItemID is nonzero, item EntajItemID is rebuilt as well. This is only
                    ' on the first line because neither value changes from line to line.
                    If FormTypeNumber = 14 AndAlso EntajItemID <> 0 AndAlso i = 0 Then
                        ' Shares HdItemUpdated with the line items, so when EntajItemID is also a
                        ' line's item it is recomputed only once.
                        If HdItemUpdated.Add(EntajItemID.ToString) = True Then
                            Dim ItemMelsavelSql As String = "UPDATE TblItem SET ItemMelsavel=(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS ItemMelsavel " _
                            & "FROM TblFatoraHaraka a " _
                            & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                            & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                            & "WHERE a.ItemID=" & EntajItemID & " AND ItemType<>1 " _
                            & "AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " _
                            & "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 " _
                            & "AND " & WaitSql & " AND b.Del<>1 )  WHERE ItemID=" & EntajItemID
                            Dim ItemMelsavelNullSql As String = "UPDATE TblItem SET ItemMelsavel=0 WHERE ItemID=" & EntajItemID & " AND ItemMelsavel IS NULL "
                            sql &= DataAccess.SqlCommandBatch(New String() {ItemMelsavelSql, ItemMelsavelNullSql})
                        End If
                    End If

                    If SlahiaDate <> "" Then
                        ' The store here may already be SelectedStoreID, so the key, the delete
                        ' and the insert all use the substituted store.
                        Dim CheckItemStoreSLahia = ItemID & "|" & StoreID & "|" & SlahiaDate
                        If StoreID > 0 AndAlso HdStoreUpdated.Add(CheckItemStoreSLahia) = True Then
                            Dim StoreDec As Object = DataAccess.ToDec(StoreID, Nothing)
                            ' Deleting and then inserting replaces the row, so a missing (item,
                            ' store, date) row is created rather than left absent, as an UPDATE
                            ' would leave it.
                            Dim DeleteSql As String = "DELETE FROM TblSlahiaDate  WHERE ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "' AND StoreID=" & StoreDec & " "
                            ' The subquery is restricted to this item, this exact expiry date and
                            ' this store. Otherwise it uses the same exclusions as the item total.
                            Dim InsertSql As String = "INSERT INTO TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel) VALUES (" & ItemID & ", '" & SlahiaDate & "', " & StoreDec & ", " _
                            & "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS SlahiaMelsavel " _
                            & "FROM TblFatoraHaraka a " _
                            & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                            & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                            & "WHERE a.ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "' " _
                            & "AND a.StoreID=" & StoreDec & "  AND s.DocumentType<>5 " _
                            & "AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 " _
                            & "AND s.StopFatoraHaraka<>1 AND " & WaitSql & " AND b.Del<>1 ) )"
                            ' Covers the case where the inserted subquery found no lines and
                            ' stored NULL.
                            Dim ZeroSql As String = "UPDATE TblSlahiaDate SET SlahiaMelsavel=0 WHERE ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "'  AND SlahiaMelsavel IS NULL "
                            sql = sql & vbCrLf & DataAccess.SqlCommandBatch(New String() {DeleteSql, InsertSql, ZeroSql})
                        End If
                        ' Store DocumentToStoreID is rebuilt for the same item and date in addition to the
                        ' line's store, with its own key, so it is not skipped when it equals
                        ' StoreID.
                        If StoreID2 > 0 Then
                            Dim CheckItemStoreSLahia2 = ItemID & "|" & StoreID2 & "|" & SlahiaDate
                            ' The key has the same form as the one above, so when
                            ' DocumentToStoreID equals the line's store this Add returns False and
                            ' no second rebuild is queued.
                            If HdStoreUpdated.Add(CheckItemStoreSLahia2) = True Then
                                Dim DeleteSql As String = "DELETE FROM TblSlahiaDate  WHERE ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "' AND StoreID=" & StoreID2 & " "
                                Dim InsertSql As String = "INSERT INTO TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel) VALUES (" & ItemID & ", '" & SlahiaDate & "', " & StoreID2 & ", " _
                                & "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS SlahiaMelsavel " _
                                & "FROM TblFatoraHaraka a " _
                                & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                                & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                                & "WHERE a.ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "' " _
                                & "AND a.StoreID=" & StoreID2 & "  AND s.DocumentType<>5 " _
                                & "AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 " _
                                & "AND s.StopFatoraHaraka<>1 AND " & WaitSql & " AND b.Del<>1 ) )"
                                Dim ZeroSql As String = "UPDATE TblSlahiaDate SET SlahiaMelsavel=0 WHERE ItemID=" & ItemID & " AND SlahiaDate='" & SlahiaDate & "'  AND SlahiaMelsavel IS NULL "
                                sql = sql & vbCrLf & DataAccess.SqlCommandBatch(New String() {DeleteSql, InsertSql, ZeroSql})
                            End If
                        End If
                    End If

                    ' Store balances are keyed without the date, so one store rebuild covers all
                    ' expiry dates of the item in that store.
                    Dim CheckStoreItemExsist = ItemID & "|" & StoreID
                    If StoreID > 0 AndAlso HdStoreDeleted.Add(CheckStoreItemExsist) = True Then
                        Dim StoreDec As Object = DataAccess.ToDec(StoreID, Nothing)
                        ' The same delete-then-insert pattern as the expiry rows, here on
                        ' TblStoreItem. Example: lines of item 7 in store 2 with KmiaShra 10 and
                        ' KmiaPay 4 give StoreMelsavel 6.
                        Dim DeleteSql As String = "DELETE FROM TblStoreItem  WHERE ItemID=" & ItemID & " AND StoreID=" & StoreDec & " "
                        Dim InsertSql As String = "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel) VALUES (" & StoreDec & ", " & ItemID & ", " _
                        & "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS StoreMelsavel " _
                        & "FROM TblFatoraHaraka a " _
                        & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                        & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                        & "WHERE a.ItemID=" & ItemID & " AND a.StoreID=" & StoreDec & "  AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " _
                        & "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND " & WaitSql & " AND b.Del<>1 ) )"
                        ' Resets a NULL from an insert whose subquery found no qualifying lines.
                        Dim ZeroSql As String = "UPDATE TblStoreItem SET StoreMelsavel=0 WHERE ItemID=" & ItemID & " AND StoreID=" & StoreDec & "  AND StoreMelsavel IS NULL "
                        sql = sql & vbCrLf & DataAccess.SqlCommandBatch(New String() {DeleteSql, InsertSql, ZeroSql})
                    End If

                    If StoreID2 > 0 Then
                        Dim CheckStoreItemExsist2 = ItemID & "|" & StoreID2
                        ' HdStoreDeleted is shared with the block above. An item moving within one
                        ' store (both stores equal) is rebuilt there only once.
                        If HdStoreDeleted.Add(CheckStoreItemExsist2) = True Then
                            Dim DeleteSql As String = "DELETE FROM TblStoreItem  WHERE ItemID=" & ItemID & " AND StoreID=" & StoreID2 & " "
                            Dim InsertSql As String = "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel) VALUES (" & StoreID2 & ", " & ItemID & ", " _
                            & "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS StoreMelsavel " _
                            & "FROM TblFatoraHaraka a " _
                            & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                            & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                            & "WHERE a.ItemID=" & ItemID & " AND a.StoreID=" & StoreID2 & "  AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " _
                            & "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND " & WaitSql & " AND b.Del<>1 ) )"
                            Dim ZeroSql As String = "UPDATE TblStoreItem SET StoreMelsavel=0 WHERE ItemID=" & ItemID & " AND StoreID=" & StoreID2 & "  AND StoreMelsavel IS NULL "
                            sql = sql & vbCrLf & DataAccess.SqlCommandBatch(New String() {DeleteSql, InsertSql, ZeroSql})
                        End If
                    End If

                    ' Item EntajItemID is rebuilt only in store DocumentToStoreID, and only when that store is above 0.
                    If FormTypeNumber = 14 AndAlso EntajItemID <> 0 AndAlso StoreID2 > 0 AndAlso i = 0 Then
                        Dim CheckStoreItemExsist3 = EntajItemID & "|" & StoreID2
                        ' Shares HdStoreDeleted, so if a line of EntajItemID already queued this
                        ' store it is not rebuilt again.
                        If HdStoreDeleted.Add(CheckStoreItemExsist3) = True Then
                            Dim DeleteSql As String = "DELETE FROM TblStoreItem  WHERE ItemID=" & EntajItemID & " AND StoreID=" & StoreID2 & " "
                            Dim InsertSql As String = "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel) VALUES (" & StoreID2 & ", " & EntajItemID & ", " _
                            & "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS StoreMelsavel " _
                            & "FROM TblFatoraHaraka a " _
                            & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                            & "JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                            & "WHERE a.ItemID=" & EntajItemID & " AND a.StoreID=" & StoreID2 & "  AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " _
                            & "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND " & WaitSql & " AND b.Del<>1 ) )"
                            Dim ZeroSql As String = "UPDATE TblStoreItem SET StoreMelsavel=0 WHERE ItemID=" & EntajItemID & " AND StoreID=" & StoreID2 & "  AND StoreMelsavel IS NULL "
                            sql = sql & vbCrLf & DataAccess.SqlCommandBatch(New String() {DeleteSql, InsertSql, ZeroSql})
                        End If
                    End If

                    ' This runs at the end of the first pass, after that line's store and expiry
                    ' statements were added. The loop always leaves here. RefreshSlahiaMelsavel is
                    ' called only for items flagged ItemHasSlahia = 1 and not deleted.
                    If SelectedItemID <> 0 Then
                        ' The query returns a row only for an item flagged ItemHasSlahia = 1 and
                        ' not deleted. CheckRecordExsist turns that into the flag tested next.
                        Dim s As String = "SELECT TOP(1) ItemHasSlahia FROM TblItem WHERE ItemID=" & ItemID & " AND ItemHasSlahia=1 AND Del<>1 "
                        Dim ItemHasSlahia As Boolean = DataAccess.CheckRecordExsist(s)
                        If ItemHasSlahia = False Then Exit For 'بالنسبة لتدقيق المستندات . عند تدقيق مستند ما وكان يوجد مستند اخر فوقه متاخر التدقيق فيجب ان تحسب الوحدات الصلاحة للوحدة فقط  بناء على الحركات الخاصة بالوحدة
                        ' This call runs before the statements gathered so far are handed over
                        ' below, so it works on the stored data as it stands at this moment.
                        FrmItem.RefreshSlahiaMelsavel(CInt(ItemID), True, CLng(DocumentFatoraID), CLng(DocumentSheetID))
                        Exit For
                    End If
                Next

                ' An all-blank string means nothing was queued, for example when every key was
                ' skipped, and then no handover is made.
                If sql.Trim <> "" Then
                    FatoraForm.ShowWriterRefusal("FrmFatora.SetItemMelsavelLegacyLoop", sql, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
                End If

                ' This comes after the batch so costs follow the rebuilt balances. It is skipped
                ' when SkipSetItemMelsavel is 1, when there are no lines, or when an exception occurs.
                FatoraForm.SetItemCost(CLng(DocumentFatoraID), SelectedItemID)
            Catch ex As Exception
                ' Any exception from the queries, the conversions or the called methods ends up
                ' here, so the caller never sees it. SetItemCost is then not called.
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.SetItemMelsavelLegacyLoop", FatoraForm, "", "")
            End Try
        End Sub

    End Class
End Class
