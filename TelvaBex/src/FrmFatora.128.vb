' Handles item search and line deletion on the invoice form. The search checks the editors and
' then requires a product for form type 14, a store, and for some form types an account. Only then
' does it open the shared item search dialog and enter the chosen item, either asynchronously or
' through the synchronous enter handler. FormLoadOk blocks a second search while the dialog is
' open, and the call that set it clears it on every exit. Deletion checks the document's lock
' state and permissions, then hands the selected grid rows to a tracked async delete.
Imports System.Threading.Tasks
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraTab
Imports Microsoft.VisualBasic.CompilerServices
Imports CalbeRo
Imports ZaldaTor.Security
Imports Telegram
Imports Telegram.Bot
Imports Telegram.Bot.Requests
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups
Imports Telegram.Bot.Types.Enums
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.DataAccess.Native.Web
Imports TelvaBex.My.Resources

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' useAsyncEntry picks how the selected item is entered: EnterUserSelectedItemAsync when True,
    ''' BtnEnter_Click when False.
    ''' </summary>
    Private Async Function BtnSearchItemCoreAsync(useAsyncEntry As Boolean) As System.Threading.Tasks.Task
        If ItemName.Enabled = False Then Return
        If ItemName.Properties.ReadOnly Then Return
        If BtnSearchItem.Enabled = False Then Return
        ' Records whether this call set FormLoadOk, so the Finally block clears only a flag this
        ' call owns.
        Dim EnabeFormLoadOk As Boolean = False
        Try
            ' FormLoadOk already True means another search is running, so the method leaves
            ' without changing the flag.
            If FormLoadOk = True Then GoTo EndFun
            ' The If operator evaluates only one branch: with the batch UI active, batch products
            ' are required; otherwise EntajItemID must be nonzero.
            If FormType_Number = 14 AndAlso
           If(IsManufacturingBatchUiActive, Not HasManufacturingBatchProducts, OBJ.ToDec(EntajItemID.Text) = 0) Then
                XtraMessageBox.Show("الرجـاء إختـيار اسم المنتج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ClearItemDetails(False)
                BtnEntajSearchItem_Click(Nothing, Nothing)
                GoTo EndFun
            End If

            If OBJ.ToDec(StoreID.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                StoreName_ButtonClick(Nothing, Nothing)
                ' If the store picker closes without a store, the search is abandoned.
                If OBJ.ToDec(StoreID.Text) = 0 Then GoTo EndFun
            End If
            ' Because this uses And rather than AndAlso, every operand is evaluated, including the
            ' ProgDr and TreeID lookups, even when an earlier type check already fails.
            If FormType_Number <> 5 _
               And FormType_Number <> 17 _
               And FormType_Number <> 6 _
               And FormType_Number <> 10 _
               And FormType_Number <> 13 _
               And FormType_Number <> 18 _
               And FormType_Number <> 14 _
               And OBJ.ToDec(ProgDr("SystemType")) <> 5 _
               And OBJ.ToDec(TreeID.Text) = 0 Then
                ' OrElse stops at IsNothing(UserDr), so the UserDr field reads run only when a
                ' user row exists.
                If Sheet_FatoraNaqdyAjel = 2 OrElse
                   IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowFatoraNaqdy")) = 0 OrElse
                   UserDr("KhazenaID") = 0 Then
                    TreeName_ButtonClick(Nothing, Nothing)
                    If OBJ.ToDec(TreeID.Text) = 0 Then
                        ShowAccountRequiredReason()
                        GoTo EndFun
                    End If
                End If
            End If
            ' Copied into locals so the picker lambda captures fixed values; the connection string
            ' is empty when SQLconn is Nothing.
            Dim FatoraSheetType As Object = DocumentType_Sheet
            Dim ConnectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
            ' The returned guard is called after the dialog closes; if it reports no selection,
            ' the method exits.
            Dim HasItemSelection As Func(Of Boolean) = VelratoItemPickerEditorSupport.CaptureSelectionGuard(ItemName,
                            Function()
                                Return ShowItemPicker(
                                        SearchType.Normal,
                                        Nothing,
                                        CInt(FatoraSheetType),
                                        ConnectionString,
                                        True,
                                        False)
                            End Function,
                            ItemID, ItemBarcode, UnitID, StoreID, TreeID)

            ' Set only after every precondition has passed, so failed validation never blocks
            ' later searches.
            FormLoadOk = True
            EnabeFormLoadOk = True

            TempFrmSearchItem.DocumentType_Sheet = DocumentType_Sheet
            TempFrmSearchItem.AllowFatoraItemGroupSheet = Sheet_AllowFatoraItemGroupSheet <> 0
            ' Each form type keeps its own remembered dialog state; for example, type 3 gives
            ' "FrmFatora|3".
            TempFrmSearchItem.RememberStateKey = "FrmFatora|" & CStr(FormType_Number)
            TempFrmSearchItem.StoreID.Text = StoreID.Text
            TempFrmSearchItem.StoreName.Text = StoreName.Text

            TempFrmSearchItem.FormBorderStyle = FormBorderStyle.Sizable
            TempFrmSearchItem.MinimizeBox = False
            ' True only while the modal dialog is open; the Finally block resets it even if
            ' ShowDialog throws.
            _itemEntryDispatchActive = True
            Try
                ' Reset so that an ID left over from an earlier search is not taken as a new
                ' selection.
                TempFrmSearchItem.ItemID = 0
                PlaceItemSearchAtInvoice(TempFrmSearchItem)
                TempFrmSearchItem.ShowDialog(Me)
            Finally
                _itemEntryDispatchActive = False
                ' Skips the batch UI update if the form was disposed while the dialog was open.
                If Not IsDisposed AndAlso Not Disposing Then
                    ApplyManufacturingBatchUiState(False)
                End If
            End Try

            If Not HasItemSelection() Then GoTo EndFun
            ' An ID of zero means nothing was chosen, so the flag is released and the method
            ' exits.
            If TempFrmSearchItem.ItemID = 0 Then FormLoadOk = False : GoTo EndFun

            If TempFrmSearchItem.ItemID <> 0 Then
                ' The ID is copied before ClearItemDetails runs and before entry begins.
                Dim SelectedItemId As Long = TempFrmSearchItem.ItemID
                ClearItemDetails(False)
                If useAsyncEntry Then
                    Await EnterUserSelectedItemAsync(SelectedItemId)
                Else
                    BtnEnter_Click(Nothing, Nothing, SelectedItemId, 0, 0)
                End If
            End If

            ' When Sheet_ChFatoraLiveEnter is 1, the item fields are cleared again after the item
            ' has been entered.
            If Sheet_ChFatoraLiveEnter = 1 Then
                ClearItemDetails(False)
            End If
            FormLoadOk = False
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown; the Finally block still releases
            ' FormLoadOk.
            XtraMessageBox.Show(ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If EnabeFormLoadOk Then FormLoadOk = False
        End Try
EndFun:
    End Function

    Private Async Sub BtnDeleteItem_Click(sender As Object, e As EventArgs) Handles BtnDeleteItem.Click
        Await DeleteItemsFromUserAsync()
    End Sub

    Private Async Function DeleteItemsFromUserAsync(Optional askPlainConfirmation As Boolean = True) As Task

        ' A document that is not waiting, is marked deleted, or shows DonDocumentLable is treated
        ' as locked.
        If OBJ.ToDec(DocumentWait.Text) <> 1 OrElse
           OBJ.ToDec(Del.Text) <> 0 OrElse
           DonDocumentLable.Visible Then
            NotifyLockedEditAttempt()
            Return
        End If

        If SilaPermissionEvaluator.CanExecuteLegacyField("ChRemoveFatoraItem", True) AndAlso InvoiceLineOrderReadyForMutation() AndAlso Not DonDocumentLable.Visible AndAlso Not (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then
            If OBJ.ToDec(DocumentWait.Text) = 0 AndAlso Not IsNothing(UserDr) AndAlso
                UserDr("ChRemoveFatoraItem") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!",
                                     "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Function
            ' Row handles are taken before the await, so selection changes during the delete do
            ' not alter which rows are removed.
            Dim RowHandles() As Integer = GridView1.GetSelectedRows()
            Await RunTrackedUserItemEntryAsync(Function() DeleteSelectedInvoiceItemsAsync(True, RowHandles, askPlainConfirmation))
        End If
    End Function

End Class
