' Two handlers on the invoice form: one recalculates line costs, the other picks a source document
' to copy into the current invoice. The cost handler takes one of three routes. Approved stock-in
' documents replay later costs. Most form types overwrite each line's cost with the item's stored
' cost through the invoice draft tool. Work-order form types spread the work order's posted total
' over the lines by their percentage shares and quantities. The copy handler maps the chosen
' document kind to a document type, narrows the books by branch and user group, and lets the user
' pick a book and then a document, loading its details directly or through a tracked async run.
Imports Bunifu
Imports System.IO.Compression
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Management
Imports Renci.SshNet
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Export
Imports System.Drawing.Drawing2D
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups
Imports Telegram.Bot.Requests
Imports DevExpress.Printing.Core.PdfExport.Metafile
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Security.Principal
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.OleDb
Imports DevExpress.XtraPivotGrid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnSetFatoraItemCost_Click(sender As Object, e As EventArgs) Handles BtnSetFatoraItemCost.Click
        ' Approved stock-in documents take a separate path and never reach the draft tool below.
        If IsApprovedStockInDocument() Then
            Await ReplayLaterItemCostsAsync()
            Return
        End If

        ' A Nothing draft means no change can be made, so the handler does nothing at all.
        Dim saleFatoraDraft = OpenInvoiceDraftTool()
        If Not saleFatoraDraft Is Nothing Then
            ' Form types 2, 6, 14 and 16 use the work-order allocation in the Else branch; every
            ' other type copies the item cost.
            If FormType_Number <> 2 And FormType_Number <> 6 And FormType_Number <> 14 And FormType_Number <> 16 Then
                ' A call with e as Nothing skips the confirmation, and any answer other than No
                ' proceeds.
                If IsNothing(e) OrElse XtraMessageBox.Show("هل تريد إعادة ترصيد أسعار تكلفة الأصناف في الفاتورة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.No Then
                    ' Each line of this invoice and document type gets the cost currently stored
                    ' on its item. When saved marble details exist, lines in a marble group whose
                    ' item has ItemType 1 are left out, so their costs stay as they are.
                    Dim updateCostSql As String = "UPDATE TblFatoraHaraka SET ItemCost=(SELECT ItemCost FROM TblItem WHERE ItemID=TblFatoraHaraka.ItemID) " &
                                                 "WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet &
                                                 If(HasSavedMarbleDetails(), " AND (TblFatoraHaraka.MarbleGroupID IS NULL OR NOT EXISTS(SELECT 1 FROM TblItem marbleCostItem WHERE marbleCostItem.ItemID=TblFatoraHaraka.ItemID AND TRY_CONVERT(int,marbleCostItem.ItemType)=1))", String.Empty)

                    ' When the draft tool reports failure, nothing is logged and the grid is not
                    ' refreshed.
                    If ExecuteInvoiceDraftTool(saleFatoraDraft, {updateCostSql}) Then
                        ERR = ""
                        If ERR.Trim <> "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.BtnSetFatoraItemCost_Click", Me, ERR, "")
                        End If

                        Dim HistoryStr As String = "إعادة ترصيد أسعار تكلفة الأصناف في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " "
                        SetUserHistory(0, 0, ItemCostReplayCaption, HistoryStr)
                        FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                    End If
                End If
                ' Returns whether or not the user confirmed, so these form types never fall into
                ' the allocation logic.
                Return
            Else
                ' Without a linked work order this branch does nothing.
                If OBJ.ToDec(GarmetraAmalID.Text, Nothing) <> 0 Then
                    ' The work order's total cost is the net of ma minus da over its journal
                    ' entries, excluding entries marked waiting or deleted.
                    Dim garmetraAmalSql As String = "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE  GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & " AND a.DocumentWait<>1 AND a.Del<>1"
                    Dim TreeMelsavel = OBJ.ToDec(OBJ.GetValue(garmetraAmalSql, "TreeMelsavel"), Nothing)

                    ' A zero net, including the case of no matching entries, stops here because
                    ' there is nothing to distribute.
                    If TreeMelsavel = 0 Then
                        XtraMessageBox.Show("الرجاء التأكد تكلفة أمر العـمـل أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If

                    Dim SumKmiaX = 0.0, ChkKmia = True, NsbtBa3d = 0.0
                    ' The first pass checks every line and sums the weighted quantities. The ratio
                    ' left after the last line is the total cost per weighted unit.
                    For i As Integer = 0 To GridView1.RowCount - 1
                        Dim montajItemNisba = GridView1.GetRowCellDisplayText(i, colMontajItemNisba)

                        ' Shares are read from the displayed text and must contain a percent sign,
                        ' such as 50%. A single line without one aborts the whole allocation.
                        If montajItemNisba = Nothing OrElse montajItemNisba = "" OrElse Not montajItemNisba.ToString.Contains("%") Then
                            ChkKmia = False
                            Exit For
                        End If

                        ' The weight is the share times the quantity; for example, 50% of 10 gives
                        ' 5.
                        Dim CostKmiaX = OBJ.ToDec(montajItemNisba.Split("%")(0), Nothing) / 100 * OBJ.ToDec(GridView1.GetRowCellValue(i, colFatoraKmia), Nothing)
                        ' A zero weight also rejects the run. This ensures every quantity is
                        ' non-zero, so the division by Ekmia in the second pass cannot divide by
                        ' zero.
                        If CostKmiaX = 0 Then
                            ChkKmia = False
                            Exit For
                        End If

                        SumKmiaX += CostKmiaX
                        ' This is recomputed on every row, but only the value after the last row
                        ' is used.
                        NsbtBa3d = TreeMelsavel / SumKmiaX
                    Next

                    If ChkKmia Then
                        ' Users whose ChangeSarPay flag is 0 are blocked; when no user row is
                        ' loaded, the check is skipped.
                        If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then
                            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If

                        ' Failures to show or close the wait form are ignored so they cannot stop
                        ' the allocation.
                        Try
                            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                        Catch
                        End Try

                        ' The focused line's ID is kept so the reloaded grid can return to it.
                        Dim IDX = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing)
                        For i As Integer = 0 To GridView1.RowCount - 1
                            Dim IDNumber = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colIDNumber), Nothing)
                            Dim ItemID = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemID), Nothing)
                            Dim Ekmia = OBJ.ToDec(GridView1.GetRowCellValue(i, colFatoraKmia), Nothing)

                            Dim montajItemNisba = GridView1.GetRowCellDisplayText(i, colMontajItemNisba)

                            ' Take a total of 1000 with lines of 50% of 10 and 25% of 20. The
                            ' weights are 5 and 5, so the ratio is 1000/10 = 100. Each line's cost
                            ' is then 500, and this sums back to 1000.
                            Dim CostKmiaX = OBJ.ToDec(montajItemNisba.Split("%")(0), Nothing) / 100 * OBJ.ToDec(GridView1.GetRowCellValue(i, colFatoraKmia), Nothing) * NsbtBa3d

                            ' The unit price is line cost over quantity: 500/10 = 50 and 500/20 =
                            ' 25 in the example above.
                            Dim sar = OBJ.ToDec(OBJ.ToDec(CostKmiaX, Nothing) / Ekmia, Nothing)
                            SetSar(IDNumber, sar, 0, True, True, False, False, Nothing)
                        Next

                        ' After all prices are written, four steps run in order: clear the item
                        ' panel, reload the grid, save the invoice header, and reapply the item
                        ' shares.
                        ClearItemDetails(False)
                        FillGrid("", IDX, False, FatoraGridRefreshMode.Full)

                        EditTblFatora(1, True)

                        Call ApplyItemNisbaToFatora(0, "")

                        Try
                            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                        Catch
                        End Try

                    Else
                        ' Reached when any line lacked a percent share or had a zero weight.
                        XtraMessageBox.Show("الرجاء التأكد نسـب المنتجات أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
        End If
    End Sub

    Private Async Sub FatoraPayShraName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraPayShraName.ButtonClick
        ' The editor's delete button gets the same handling as pressing Delete, and nothing else
        ' runs.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraPayShraName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim PayShraName As String = FatoraPayShraName.Text.Trim
        Dim DocumentType_SheetX As Integer = 0

        Dim PayShraType As Integer = 0
        ' Selected kind index 0 to 3 maps to document type 1 to 4; any other index leaves 0.
        If FatoraPayShraType.SelectedIndex = 0 Then
            PayShraType = "1"
        ElseIf FatoraPayShraType.SelectedIndex = 1 Then
            PayShraType = "2"
        ElseIf FatoraPayShraType.SelectedIndex = 2 Then
            PayShraType = "3"
        ElseIf FatoraPayShraType.SelectedIndex = 3 Then
            PayShraType = "4"
        End If

        Dim sdtSheet As DataTable = New DataTable

        If FormType_Number <> 0 Then
            ' Books are limited to the branch scope. For a user number other than 0, they are
            ' further limited to books assigned to that user's group.
            Dim GroupStrX = VelratoBranchScope.BookCondition("BranchID")

            If OBJ.ToDec(User, Nothing) <> 0 Then
                GroupStrX = GroupStrX & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            End If
            sdtSheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & PayShraType & GroupStrX)

            ' No usable book of this type exists, so nothing can be searched.
            If IsNothing(sdtSheet) OrElse sdtSheet.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            Else
                Dim datacount = sdtSheet.Rows.Count

                ' With several books the user chooses one in FrmSearch. Closing without a choice
                ' leaves ReturnedNo as Nothing and exits.
                If datacount > 1 Then
                    Dim FrmSearch As New FrmSearch
                    FrmSearch.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & PayShraType & GroupStrX & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                    FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"

                    FrmSearch.Height = 400
                    FrmSearch.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    Using FrmSearch
                        FrmSearch.ShowDialog()
                        If FrmSearch.ReturnedNo = Nothing Then
                            Exit Sub
                        Else
                            DocumentType_SheetX = OBJ.ToDec(FrmSearch.ReturnedNo, Nothing)

                            Dim SheetNameX = FrmSearch.ReturnedName
                            Dim TblNoNameX = FrmSearch.ReturnedCol5
                        End If
                    End Using

                    ' The chosen book is read again by ID so the later check sees a real,
                    ' non-deleted row.
                    sdtSheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_SheetX)
                    If IsNothing(sdtSheet) OrElse sdtSheet.Rows.Count = 0 Then
                        XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                ElseIf datacount = 1 Then
                    ' A single matching book is used directly without asking.
                    DocumentType_SheetX = OBJ.ToDec(sdtSheet.Rows(0).Item("SheetID"), Nothing)

                    Dim SheetNameX As String = sdtSheet.Rows(0).Item("SheetName")
                    Dim TblNoNameX As String = sdtSheet.Rows(0).Item("TblNoName")
                End If
            End If
        Else
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The current invoice must itself belong to a book, with DocumentType_Sheet and
        ' TblFatoraNo set, not only the source document.
        If (IsNothing(sdtSheet) OrElse sdtSheet.Rows.Count = 0) Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Records the source book on the form before the document search opens.
        Me.FatoraDocumentType.Text = DocumentType_SheetX

        FrmSearchFatoraPayShra.DocumentType_Sheet = DocumentType_SheetX
        FrmSearchFatoraPayShra.SearchFatoraPayShra = True
        FrmSearchFatoraPayShra.ShowDialog()
        ' A FatoraID of 0 means the search was closed without choosing a document.
        If FrmSearchFatoraPayShra.FatoraID = 0 Then
            Return
        End If

        ' When the switch is off, details load synchronously and the method ends.
        If Not VelratoStartupPerformanceSwitches.PermitCopyBatch Then
            GetFatoraDetails(FrmSearchFatoraPayShra.FatoraID, DocumentType_SheetX, PayShraName)
            Return
        End If

        ' The ID is copied to a local before the lambda, so the async call uses the value chosen
        ' now rather than reading the search form's property later.
        Dim selectedFatoraID = FrmSearchFatoraPayShra.FatoraID
        Await RunTrackedUserItemEntryAsync(Function() GetFatoraDetailsAsync(selectedFatoraID, DocumentType_SheetX, PayShraName))
    End Sub

End Class
