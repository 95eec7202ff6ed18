' Three actions of the invoice form that start from the item grid. The item command checks the
' user's rights and opens the focused row's item card. The barcode command opens the barcode form
' for one label or for several selected lines. AddToFatoraTempShra asks for a book of document
' type 13 and finds or creates a waiting invoice header in it for the current store. It then
' replaces that item's line with one priced from the item's last purchase. Failures are reported
' through FrmVelratoErrorDetails.ShowFailure.
Imports DevExpress.Data
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Filtering
Imports DevExpress.Utils.Html
Imports DevExpress.Utils.Svg
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.Utils.Win
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.ToolbarForm
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The rights check runs only when UserDr is set; a user row whose BarItem value is 0 is
    ''' refused, and with no user row the item card opens without a check.
    ''' </summary>
    Private Sub BarItem_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItem.ItemClick
        Try
            If Not IsNothing(UserDr) Then
                If UserDr("BarItem") = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            ' The item number comes from the focused row's display text, so any row whose text
            ' converts to 0 ends the handler without opening a form.
            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            If ItemID = 0 Then
                Exit Sub
            End If
            Dim XF As New FrmItem
            XF.SelectedItemID = ItemID
            XF.MinimizeBox = False
            XF.ShowDialog()
            XF.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.BarItem_ItemClick", Me)
        End Try
    End Sub

    ''' <summary>
    ''' The label text is built from the focused row, while the form's mode depends on how many rows
    ''' are selected.
    ''' </summary>
    Private Sub BarBarcodeCreator_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBarcodeCreator.ItemClick
        Try
            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            If ItemID = 0 Then
                Exit Sub
            End If
            Dim TempItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName).ToString.Trim
            Dim TempItemBarcode As String = GridView1.GetFocusedRowCellDisplayText(colDefultItemBarcode).ToString.Trim
            Dim TempText2 As String = ""
            Dim TempSlahiaDate As String = GridView1.GetFocusedRowCellDisplayText(colSlahiaDate).ToString.Trim()


            ' The second label line always starts with the sale price, taken through
            ' VelratoNumberDisplayHooks.LegacyCellText rather than the raw display text. An expiry
            ' line is appended only when the expiry column is visible and the focused row has an
            ' expiry value.
            TempText2 = "سعر البيع: " & VelratoNumberDisplayHooks.LegacyCellText(GridView1, GridView1.FocusedRowHandle, colItemSarPay).ToString.Trim
            If GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible Then
                If TempSlahiaDate <> "" Then
                    TempText2 &= vbCrLf & "تاريخ الصلاحية: " & GridView1.GetFocusedRowCellDisplayText(colSlahiaDate).ToString.Trim()
                End If
            End If


            Dim XFRM = New FrmBarcodeCreator()
            XFRM.MinimizeBox = False
            XFRM.MaximizeBox = False

            ' With exactly one selected row, the single-label panels are shown, but the barcode,
            ' title and texts are passed only when the item has a default barcode. With no
            ' selected rows, neither branch runs and the form opens with its own default layout.
            If GridView1.SelectedRowsCount = 1 Then
                XFRM.GridControl1.Visible = True
                XFRM.GroupControl1.Visible = True
                XFRM.GridControl2.Visible = False
                If TempItemBarcode <> "" Then
                    XFRM.TempBarcode = TempItemBarcode

                    Dim TempTitel As String = ""
                    ' The title is the first row's Titel from the branch info; when there is no
                    ' table or no row, the title stays empty.
                    Dim BrInfoTable As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                    If Not IsNothing(BrInfoTable) Then
                        If BrInfoTable.Rows.Count > 0 Then
                            TempTitel = BrInfoTable.Rows(0).Item("Titel").ToString
                        End If
                    End If
                    XFRM.TempTitel = TempTitel
                    XFRM.TempText1 = TempItemName
                    XFRM.TempText2 = TempText2
                End If
            ElseIf GridView1.SelectedRowsCount > 1 Then
                XFRM.GridControl1.Visible = False
                XFRM.GroupControl1.Visible = False
                XFRM.GridControl2.Visible = True
                XFRM.ISMultiCode = True

                XFRM.TempFatoraID = OBJ.ToDec(FatoraID.Text)
                XFRM.TempDocumentType_Sheet = DocumentType_Sheet
                XFRM.Sheet_ShowCysarex = Sheet_ShowCysarex

                For Each row2 As Integer In GridView1.GetSelectedRows
                    ' Negative row handles are DevExpress group rows, which have no invoice line,
                    ' so they are skipped.
                    If row2 >= 0 Then
                        Dim TempIDNumber As Long = OBJ.ToDec(GridView1.GetRowCellValue(row2, colIDNumber))
                        XFRM.IDNumberList.Add(TempIDNumber)
                    End If
                Next
            End If

            XFRM.ShowDialog(Me)
            XFRM.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.BarBarcodeCreator_ItemClick", Me)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one item into a waiting temporary-purchase invoice. ShowMsg only suppresses the
    ''' success message; the save-error message is still shown.
    ''' </summary>
    Public Sub AddToFatoraTempShra(ByVal TempItemID As Long, ByVal TempItemName As String, ByVal TempUnitID As Long, ByVal TempUnitKmia As Decimal, ByVal TempFatoraKmia As Decimal, ByVal TempKmia As Decimal, ByVal TempItemCost As Decimal, Optional ByVal ShowMsg As Boolean = True)
        Try
            Dim MsgText = ""

            '$>=================================================================<$'
            Dim _DocumentType As Integer = 13                   ' فاتورة شراء مؤقتة
            '$>=================================================================<$'

            Dim SheetNo As Integer = 0
            Dim ReturenedSheetNo As String = ""
            Dim ReturenedSheetName As String = ""

            Dim SheetTable As New DataTable
            ' A form with FormType_Number 0 has no book context, so the method stops before any
            ' data is read.
            If FormType_Number <> 0 Then
                ' Books are limited to the branch scope and, when User is non-zero, to the books
                ' granted to that user's group. The cache key includes this condition, so each
                ' scope is cached separately.
                Dim _SheetCondition As String = VelratoBranchScope.BookCondition("BranchID")
                If (OBJ.ToDec(User) <> 0) Then
                    _SheetCondition &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                End If
                SheetTable = VelratoReadOnlyDataLoader.GetCachedDataTable(
                    "TblSheet.DocumentType|" & _DocumentType & "|" & _SheetCondition,
                    "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & _DocumentType & _SheetCondition,
                    InvoiceMinimumRowHeight)
                ' With no book the method stops, with several books the user picks one, and with
                ' exactly one book it is used without asking.
                If IsNothing(SheetTable) OrElse SheetTable.Rows.Count = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf SheetTable.Rows.Count > 1 Then
                    Using FRM As New FrmSearch
                        ' The picker returns SheetID as the number, SheetName as the name and
                        ' TblNoName as Col5. TblNoName is the table name used later to insert the
                        ' header and read its new ID.
                        FRM.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & _DocumentType & _SheetCondition & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                        FRM.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                        FRM.Height = 400
                        FRM.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        FRM.ShowDialog()
                        ' A returned number of 0 means no book was picked, so nothing is written.
                        If FRM.ReturnedNo = 0 Then Exit Sub
                        SheetNo = OBJ.ToDec(FRM.ReturnedNo)
                        ReturenedSheetName = FRM.ReturnedName
                        ReturenedSheetNo = FRM.ReturnedCol5
                    End Using
                    ' Only the chosen book is reloaded, so the first row of SheetTable is that
                    ' book.
                    SheetTable = VelratoReadOnlyDataLoader.GetCachedDataTable(
                        "TblSheet.SheetID|" & SheetNo,
                        "SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & SheetNo,
                        InvoiceMinimumRowHeight)
                    If IsNothing(SheetTable) OrElse SheetTable.Rows.Count = 0 Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Else
                    SheetNo = OBJ.ToDec(SheetTable.Rows(0).Item("SheetID"))
                    ReturenedSheetName = SheetTable.Rows(0).Item("SheetName")
                    ReturenedSheetNo = SheetTable.Rows(0).Item("TblNoName")
                End If
            Else
                DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' This second guard also stops the method when the form itself lacks a book type or an
            ' invoice table name.
            If IsNothing(SheetTable) OrElse SheetTable.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim SheetDR As DataRow = SheetTable.Rows(0)


            Dim TempTreeCostID = OBJ.ToDec(TreeCostID.Text)
            ' The dimension fragment is used twice: it is appended to the header field string and
            ' passed to the line's dimension fields.
            Dim TempDimensionTagCondition As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

            Dim TempStoreID As Long = OBJ.ToDec(StoreID.Text)
            Dim TempCurrID As Long = OBJ.ToDec(CurrID.Text)
            Dim TempCurrSarf As Decimal = OBJ.ToDec(CurrSarf.Text)

            Dim TempExpireDate As String = ""
            Dim TempKmiaShra As Decimal = 0
            Dim TempKmiaPay As Decimal = 0
            Dim TempItemSar As Decimal = 0
            Dim TempSum As Decimal = 0

            Dim TempNote As String = ""
            Dim TempRecNote As String = Format(Now, "yyMMddHHmmss")

            ' The newest waiting, undeleted invoice in the chosen book for the current store is
            ' reused. Repeated calls therefore keep filling the same waiting invoice until it is
            ' no longer waiting.
            Dim _SqlCommand = "SELECT FatoraID FROM TblFatora a WHERE DocumentType=" & SheetNo & " AND a.StoreID=" & OBJ.ToDec(StoreID.Text) & " AND a.DocumentWait<>0 AND a.Del<>1 ORDER BY FatoraID DESC"
            Dim NewFatoraID = OBJ.ToDec(OBJ.GetValue(_SqlCommand, "FatoraID"))

            ' When no waiting invoice exists, a header is created.
            If OBJ.ToDec(NewFatoraID) = 0 Then
                ' The next document number follows the document number of the book's highest
                ' FatoraID and goes through VelratoDocumentNumbering.NextOrClassic. Because
                ' NewFatoraID is 0 here, the ID filter excludes nothing real.
                Dim TempDocumentNo = OBJ.GetValue("SELECT TOP(1) DocumentNo FROM TblFatora a WHERE FatoraID<>" & OBJ.ToDec(NewFatoraID) & "  AND DocumentType=" & SheetNo & " ORDER BY FatoraID DESC", "DocumentNo")
                DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(OBJ.ToDec(SheetNo), GetNextSerial(TempDocumentNo), Nothing)
                ' The insert into the book's own table carries only SaveUser. The new ID is then
                ' read back as this user's highest FatoraID in that table, so the insert must come
                ' first.
                ERR = OBJ.AddFieldRow(ReturenedSheetNo, New Dictionary(Of String, Object) From {
                    {"SaveUser", User}
                })
                If ERR.Trim() <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.AddToFatoraTempShra", Me, ERR)
                Else
                    NewFatoraID = OBJ.ToDec(OBJ.GetMaxID(ReturenedSheetNo, "FatoraID", "WHERE SaveUser=" & User))
                    ' If numbering gave no document number, the new FatoraID is used as the
                    ' number.
                    If DocumentNo.Text.Trim() = "" Then
                        DocumentNo.Text = NewFatoraID
                    End If
                End If

                ' The header is sent as one comma-separated assignment string with dates as
                ' yyyy-MM-dd and time as HH:mm:ss. DocumentWait=1 is what lets the waiting-invoice
                ' lookup above find this header on the next call.
                Dim FatoraFields = "FatoraID=" & NewFatoraID & ", DocumentType=" & SheetNo & ", DocumentNo=" & DocumentNo.Text &
                        ", TreeCostID=" & TempTreeCostID & TempDimensionTagCondition &
                        ", DocumentDate=" & Format(Now, "yyyy-MM-dd") &
                        ", DocumentWait=1, StoreID=" & TempStoreID &
                        ", SaveUser=" & User & ", SaveDate=" & Format(Now, "yyyy-MM-dd") & ", SaveTime=" & Format(Now, "HH:mm:ss") &
                        ", CurrID=" & OBJ.ToDec(TempCurrID) &
                        ", CurrSarf=" & OBJ.ToDec(TempCurrSarf) &
                        ", Del=0 "
                ERR = OBJ.AddNewRowWithInvoiceDefaults("TblFatora", FatoraFields)
                If ERR.Trim() <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.AddToFatoraTempShra", Me, ERR)
                    Exit Sub
                End If
            End If
            ' The whole base quantity is recorded as purchased and none as issued.
            TempKmiaShra = TempKmia
            TempKmiaPay = 0

            ' The unit price comes from the newest purchase line for the same item and currency in
            ' books of type 2, 6 or 14, from invoices that are neither waiting nor deleted. The
            ' line must have a purchase quantity and no issued quantity. Its price is divided by
            ' the unit factor, with 0 treated as 1, and formatted n3; for example, CurrSar 30 with
            ' UnitKmia 12 gives 2.500.
            Dim TempLastItemSarShraSql As String = "SELECT TOP(1)  FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia, 0), 1), 'n3') As LastItemSarShra FROM TblFatoraHaraka a JOIN TblFatora b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID   WHERE a.ItemID=" & TempItemID & " AND a.CurrID=" & TempCurrID & " AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND (s.DocumentType=2 OR s.DocumentType=6 OR s.DocumentType=14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND b.DocumentWait<>1 AND b.Del<>1  ORDER BY b.DocumentDate DESC, a.IDNumber DESC"
            TempItemSar = OBJ.ToDec(OBJ.GetValue(TempLastItemSarShraSql, "LastItemSarShra"))
            ' The line total is the unit price times the invoice quantity; for example, 2.5 × 4 =
            ' 10.
            TempSum = TempItemSar * TempFatoraKmia

            ' The line note keeps the form's own note and adds the source form title and the
            ' invoice number it came from.
            TempNote = FatoraNote.Text.Trim & vbCrLf & "من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "

            TempRecNote = Format(Now, "yyMMddHHmmss")

            ' A zero item or unit only adds text to MsgText; it does not stop the save.
            If OBJ.ToDec(TempItemID) = 0 Or OBJ.ToDec(TempUnitID) = 0 Then
                MsgText &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(TempItemID) & " - " & TempItemName & " ] " & vbCrLf
            End If

            Dim TempExpireDateCondition = ""
            If IsDate(TempExpireDate.Trim()) Then
                TempExpireDateCondition = ", SlahiaDate=" & Format(CDate(TempExpireDate), "yyyy-MM-dd")
            End If

            ' Any existing lines for this item in the waiting invoice are deleted first. A
            ' repeated call therefore replaces the item's quantity instead of adding to it.
            Dim _DeleteSql As String = "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(NewFatoraID) & " AND DocumentType=" & SheetNo & " AND ItemID=" & OBJ.ToDec(TempItemID) & ""
            ' ERR keeps the delete result, and the insert's result is appended to it below, so a
            ' failed delete also leads to the save-error message.
            ERR = OBJ.SqlCommand(_DeleteSql, False)

            ' Sar is the currency price times the exchange rate; for example, 2.5 × 3.75 = 9.375.
            ' The SilaDataAccess helpers merge the dimension fragment and the expiry condition
            ' into the field set.
            Dim HarakaFields = SilaDataAccess.WithGeneratedExpiryField(SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                {"FatoraID", OBJ.ToDec(NewFatoraID)},
                {"DocumentType", SheetNo},
                {"TreeCostID", OBJ.ToDec(TempTreeCostID)},
                {"ItemID", OBJ.ToDec(TempItemID)},
                {"UnitID", OBJ.ToDec(TempUnitID)},
                {"UnitKmia", OBJ.ToDec(TempUnitKmia)},
                {"FatoraKmia", OBJ.ToDec(TempFatoraKmia)},
                {"Kmia", OBJ.ToDec(TempKmia)},
                {"KmiaShra", OBJ.ToDec(TempKmiaShra)},
                {"KmiaPay", OBJ.ToDec(TempKmiaPay)},
                {"CurrSar", OBJ.ToDec(TempItemSar)},
                {"Sar", OBJ.ToDec(TempItemSar * TempCurrSarf)},
                {"Sum", OBJ.ToDec(TempSum)},
                {"ItemCost", OBJ.ToDec(TempItemCost)},
                {"Note", TempNote},
                {"RecNote", TempRecNote},
                {"CurrID", OBJ.ToDec(TempCurrID)},
                {"CurrSarf", OBJ.ToDec(TempCurrSarf)},
                {"StoreID", OBJ.ToDec(TempStoreID)},
                {"HideRow", 0}
            }, New String() {TempDimensionTagCondition}), TempExpireDateCondition)
            ERR &= OBJ.AddFieldRow("TblFatoraHaraka", HarakaFields)
            If ERR.Trim() <> "" Then
                MsgText &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(TempItemID) & " - " & TempItemName & " ] " & vbCrLf
                DevExpress.XtraEditors.XtraMessageBox.Show("خـطأ في حفظ بيانات الصـنف في [ " & ReturenedSheetName & " ] ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf ShowMsg Then
                DevExpress.XtraEditors.XtraMessageBox.Show("تم حفظ بيانات الصـنف في [ " & ReturenedSheetName & " ]  بنجاح ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Any exception raised while choosing the book or writing the header or line ends up
            ' in the error-details dialog.
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.AddToFatoraTempShra", Me)
        End Try
    End Sub

End Class
