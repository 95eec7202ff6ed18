' Inserts the component rows of an assembled item (TarkebaDT) as movement lines of the current
' invoice. SaveFatoraWithTarkeba first runs two guard checks, then resolves a book (sheet) of the
' given document type, either automatically or through a search dialog. It makes sure an invoice
' header exists, clearing its old movement lines or saving a new header. Each component then gets
' a quantity, a price in the invoice currency and one inserted TblFatoraHaraka row. The method
' ends by logging user history, updating the busy state and reloading the grid.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' إدراج سجلات تركيبة صنف في حركة الفاتورة بعد إختيار الدفتر.
    ''' </summary>
    Public Sub SaveFatoraWithTarkeba(ByVal MainFormType As Int64, ByVal TarkebaDT As DataTable, Optional ByVal TempMontajItemID As Int64 = 0, Optional ByVal TempEntajKmia As Decimal = 1)

        ' Either guard returning True ends the method before anything is read or written.
        If BlockManufacturingBatchLegacyReplacement(MainFormType) Then Exit Sub
        If BlockMarbleLegacyCopyOrReplacement(TarkebaDT) Then Exit Sub

        Dim TempSheetlast As Integer = 0
        Dim SheetDt As New DataTable
        Dim TempSheetName As String
        Dim TempTblNoName As String

        If FormType_Number <> 0 Then
            Dim SheetCondition As String = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User) <> 0 Then
                SheetCondition = SheetCondition & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            End If
            SheetDt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & MainFormType & SheetCondition)
            If IsNothing(SheetDt) OrElse SheetDt.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim SheetsCount As Integer = SheetDt.Rows.Count
            ' With several candidate books the user picks one in FrmSearch, and a ReturnedNo of 0
            ' (dialog closed without a choice) aborts. With exactly one book it is taken without
            ' asking.
            If SheetsCount > 1 Then
                Using frm As New FrmSearch
                    frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & MainFormType & SheetCondition & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                    frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    frm.Height = 400
                    frm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    frm.ShowDialog()
                    If frm.ReturnedNo = 0 Then Exit Sub
                    TempSheetlast = OBJ.ToDec(frm.ReturnedNo)
                    TempSheetName = frm.ReturnedName
                    TempTblNoName = frm.ReturnedCol5
                End Using
                ' Reloads the chosen book by SheetID so that SheetDt holds only the selected
                ' sheet, not the whole candidate list.
                SheetDt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & TempSheetlast)
                If IsNothing(SheetDt) OrElse SheetDt.Rows.Count = 0 Then
                    XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            ElseIf SheetsCount = 1 Then
                TempSheetlast = OBJ.ToDec(SheetDt.Rows(0)("SheetID"))
                TempSheetName = SheetDt.Rows(0)("SheetName")
                TempTblNoName = SheetDt.Rows(0)("TblNoName")
            End If
        Else
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Final gate: besides the sheet lookup, the form's own FormType_Number, DocumentType_Sheet
        ' and TblFatoraNo must already be set, or nothing is inserted.
        If IsNothing(SheetDt) OrElse SheetDt.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim SheetRow As DataRow = SheetDt.Rows(0)

        Dim ThereRows As String = ""
        Dim TempTreeCostID As Object = OBJ.ToDec(TreeCostID.Text)
        Dim TempQaidClause As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)
        Dim TempFatoraHarakyID As Int64 = 0
        Dim TempStoreID As Int64 = OBJ.ToDec(StoreID.Text)
        Dim TempCurrID As Int64 = OBJ.ToDec(CurrID.Text)
        Dim TempCurrSarf As Decimal = OBJ.ToDec(CurrSarf.Text)
        Dim TempItemID As Int64 = 0
        Dim TempItemName As String = ""
        Dim TempSlahiaDate As String = ""
        Dim TempUnitID As Int64 = 0
        Dim TempUnitKmia As Decimal = 0
        Dim TempFatoraKmia As Decimal = 0
        Dim TempAlhozma As String = ""
        Dim TempBarcodeID As Int64 = 0
        Dim TempBarcode As String = ""
        Dim TempAltol As Decimal = 0
        Dim TempAlard As Decimal = 0
        Dim TempAlertefa As Decimal = 0
        Dim TempAladad As Decimal = 0
        Dim TempKmia As Decimal = 0
        Dim TempKmiaShra As Decimal = 0
        Dim TempKmiaPay As Decimal = 0
        Dim TempCurrSar As Decimal = 0
        Dim TempSum As Decimal = 0
        Dim TempNote As String = ""
        Dim TempEntajLine As Integer = 0
        Dim TempHideRow As Integer = 0
        Dim TempCurrItemCost As Decimal = 0
        Dim TempDate = Format(Now, "yyMMddHHmmss")

        ' For FormType_Number 14 the ID stays 0, so a new invoice header is always created. Other
        ' types reuse the invoice currently shown in FatoraID.
        If FormType_Number <> 14 Then
            TempFatoraHarakyID = OBJ.ToDec(FatoraID.Text)
        End If

        ' With no invoice yet, the item panel is cleared and the header saved through
        ' BtnSaveItem_Click, and the new ID is read back from FatoraID. Otherwise the existing
        ' movement lines for this invoice and chosen sheet are deleted first, so the insert
        ' replaces them instead of appending duplicates.
        If OBJ.ToDec(TempFatoraHarakyID) = 0 Then
            ClearItemDetails(False)
            BtnSaveItem_Click(Nothing, Nothing, True)
            TempFatoraHarakyID = OBJ.ToDec(FatoraID.Text)
        Else
            OBJ.SqlCommand("DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(TempFatoraHarakyID) & " AND DocumentType=" & TempSheetlast & "", False)
        End If

        Dim SkipCysarexSoldItems As Boolean = False
        If Sheet_ShowCysarex = 1 Then
            Dim TarkebaMiscCount As Decimal = Convert.ToDecimal(TarkebaDT.Compute("SUM(BarcodeSale)", ""))
            If TarkebaMiscCount >= 1 Then
                If XtraMessageBox.Show(" هل تريد تخطى الأكواد المباعة في هذه الحزمـة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then SkipCysarexSoldItems = True
            End If
        End If

        ' ── تخزين مؤقت للرصيد الحالي للمخزن المحدّد لأصناف هذه التركيبة (استعلام واحد) ──
        Dim TarkebaMelsavelCache As New Dictionary(Of Int64, Decimal)
        Dim TarkebaItemIDsList As New HashSet(Of Int64)
        For TarkebaRowIndex As Integer = 0 To TarkebaDT.Rows.Count - 1
            TarkebaItemIDsList.Add(OBJ.ToDec(TarkebaDT.Rows(TarkebaRowIndex)("ItemID")))
        Next
        If TarkebaItemIDsList.Count > 0 Then
            Dim TarkebaMelsavelDT = OBJ.GetDataTable("SELECT ItemID, StoreMelsavel FROM TblStoreItem WHERE StoreID=" & TempStoreID & " AND ItemID IN (" & String.Join(",", TarkebaItemIDsList) & ")")
            If Not IsNothing(TarkebaMelsavelDT) Then
                For Each TarkebaMelsavelRow As DataRow In TarkebaMelsavelDT.Rows
                    Dim MelsavelItemKey As Int64 = OBJ.ToDec(TarkebaMelsavelRow("ItemID"))
                    If Not TarkebaMelsavelCache.ContainsKey(MelsavelItemKey) Then
                        TarkebaMelsavelCache(MelsavelItemKey) = OBJ.ToDec(TarkebaMelsavelRow("StoreMelsavel"))
                    End If
                Next
            End If
        End If


        ' Each component row is processed independently. A failure is collected in ThereRows
        ' instead of stopping the loop, so the remaining rows are still inserted.
        For TarkebaItemIndex As Integer = 0 To TarkebaDT.Rows.Count - 1

            TempItemID = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("ItemID"))
            ' Commas in text values become spaces because FatoraHarakySql is a comma-separated
            ' Field=value list, and a comma inside a value would be read as a separator.
            TempItemName = TarkebaDT.Rows(TarkebaItemIndex)("ItemName").ToString.Trim.Replace(",", " ")

            If TarkebaMelsavelCache.ContainsKey(TempItemID) Then
                Dim FatoraMelsavel As Decimal = TarkebaMelsavelCache(TempItemID)
            End If

            TempUnitID = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("UnitID"))

            TempUnitKmia = OBJ.ToDec(OBJ.GetValue("SELECT UnitKmia FROM TblUnity WHERE ItemID=" & TempItemID & " AND UnitID=" & TempUnitID, "UnitKmia"))

            ' Outside type 14, quantities come from the recipe in TblTarkeba rather than from
            ' TarkebaDT. Each ratio is divided by the unit factor of the assembled item's recipe
            ' unit and multiplied by the production quantity. Example: kmia 2, MontajKmiaUnity 4
            ' and TempEntajKmia 10 give 2 / 4 * 10 = 5. Type 14 takes ItemKmia and Kmia from the
            ' row as they are.
            If FormType_Number <> 14 Then
                Dim SQL_GetKmiaUnity As String = "SELECT UnitKmia FROM TblUnity WHERE ItemID=" & TempMontajItemID & " AND UnitID=(SELECT TOP(1) MontajUnitID FROM TblTarkeba WHERE MontajID=" & TempMontajItemID & ") "
                Dim MontajKmiaUnity = OBJ.ToDec(OBJ.GetValue(SQL_GetKmiaUnity, "UnitKmia"))
                Dim SQL_GetKmiaNisba As String = "SELECT ISNULL(kmia, 0) AS KmiaNisba FROM TblTarkeba WHERE MontajID=" & TempMontajItemID & " AND ItemID=" & TempItemID
                Dim KmiaNisba = OBJ.ToDec(OBJ.GetValue(SQL_GetKmiaNisba, "KmiaNisba"))
                Dim SQL_ItemKmiaNisba As String = "SELECT ISNULL(ItemKmia, 0) AS ItemKmiaNisba FROM TblTarkeba  WHERE MontajID=" & TempMontajItemID & " AND ItemID=" & TempItemID
                Dim ItemKmiaNisba = OBJ.ToDec(OBJ.GetValue(SQL_ItemKmiaNisba, "ItemKmiaNisba"))
                Dim TempResultKmiaStr = KmiaNisba / MontajKmiaUnity * TempEntajKmia
                Dim TempResultItemKmiaStr = ItemKmiaNisba / MontajKmiaUnity * TempEntajKmia
                TempFatoraKmia = OBJ.ToDec(TempResultItemKmiaStr)
                TempKmia = OBJ.ToDec(TempResultKmiaStr)
            Else
                TempFatoraKmia = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("ItemKmia"))
                TempKmia = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("Kmia"))
            End If

            ' On sheets with Sheet_ShowCysarex = 1, the quantity is replaced by the product of
            ' length, width, height and count, with any zero dimension treated as 1. Example:
            ' Altol 2, Alard 0, Alertefa 3 and Aladad 1 give 2 * 1 * 3 * 1 = 6, used for both
            ' FatoraKmia and Kmia.
            If Sheet_ShowCysarex = 1 Then
                If SkipCysarexSoldItems AndAlso OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("BarcodeSale")) = 1 Then Continue For
                TempAlhozma = TarkebaDT.Rows(TarkebaItemIndex)("Alhozma").ToString.Trim.Replace(",", " ")
                TempBarcodeID = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("BarcodeID"))
                TempBarcode = TarkebaDT.Rows(TarkebaItemIndex)("ItemBarcode").ToString.Trim.Replace(",", " ")
                TempAltol = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("Altol"))
                TempAlard = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("Alard"))
                TempAlertefa = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("Alertefa"))
                TempAladad = OBJ.ToDec(1)
                Dim TVal1 As Decimal = TempAltol
                Dim TVal2 As Decimal = TempAlard
                Dim TVal3 As Decimal = TempAlertefa
                Dim TVal4 As Decimal = TempAladad
                If TVal1 = 0 Then TVal1 = 1
                If TVal2 = 0 Then TVal2 = 1
                If TVal3 = 0 Then TVal3 = 1
                If TVal4 = 0 Then TVal4 = 1
                Dim TotalQountety As Decimal = TVal1 * TVal2 * TVal3 * TVal4
                TempFatoraKmia = OBJ.ToDec(TotalQountety, "0.000")
                TempKmia = TempFatoraKmia
            End If

            ' No purchase share is recorded here: the whole Kmia is booked as KmiaPay.
            TempKmiaShra = 0
            TempKmiaPay = TempKmia

            Dim SqlSarItem As String = ""
            ' The SQL price columns are multiplied by the item currency's CurrSarf, which puts
            ' them in base-currency terms. The branches below divide by the invoice CurrSarf
            ' (treating 0 as 1) to express them in the invoice currency.
            SqlSarItem &= "" & " (c.UnitSar * d.CurrSarf) AS UnitSar ,"
            SqlSarItem &= "" & "(a.ItemSar * d.CurrSarf) AS ItemSar ,"
            SqlSarItem &= "" & "(a.ItemSarJ * d.CurrSarf) AS ItemSarJ ,"
            SqlSarItem &= "" & "(a.ItemSarJJ * d.CurrSarf) AS ItemSarJJ, "
            Dim SqlItem As String = "SELECT " & SqlSarItem & " * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE a.ItemID=N'" & TempItemID & "'"
            Dim ItemDt As DataTable = OBJ.GetDataTable(SqlItem)

            ' Items not found in TblItem, or having no default unit (UnitDefult=1), are skipped
            ' without a message.
            If Not IsNothing(ItemDt) AndAlso ItemDt.Rows.Count <> 0 Then
                Dim ItemDr As DataRow = ItemDt.Rows(0)
                ' The price source follows FatoraSarType. Index 4 uses the last sale price for
                ' this TreeID and currency, falling back to UnitSar, times this row's unit factor.
                ' Indexes 3, 2 and 1 use ItemCost, ItemSarJJ and ItemSarJ times the default unit's
                ' UnitKmia. Any other index uses UnitSar alone. Example for index 1: ItemSarJ 10
                ' with item CurrSarf 3 gives 30, divided by invoice CurrSarf 1.5 gives 20, then
                ' times UnitKmia.
                If FatoraSarType.SelectedIndex = 4 Then
                    Dim ItemLastSalePrice = VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(OBJ.SQLconn.ConnectionString, OBJ.ToDec(ItemDr("ItemID")), OBJ.ToDec(TreeID.Text), OBJ.ToDec(CurrID.Text), 0, 0)
                    If ItemLastSalePrice.HasValue Then
                        TempCurrSar = OBJ.ToDec(OBJ.ToDec(ItemLastSalePrice.Value) * OBJ.ToDec(TempUnitKmia), "n3")
                    Else
                        TempCurrSar = OBJ.ToDec(OBJ.ToDec(ItemDr("UnitSar")) / IIf(OBJ.ToDec(TempCurrSarf) = 0, 1, OBJ.ToDec(TempCurrSarf)) * OBJ.ToDec(TempUnitKmia), "n3")
                    End If
                ElseIf FatoraSarType.SelectedIndex = 3 Then
                    TempCurrSar = OBJ.ToDec(OBJ.ToDec(ItemDr("ItemCost")) / IIf(OBJ.ToDec(CurrSarf.Text) = 0, 1, OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemDr("UnitKmia")), "n6")
                ElseIf FatoraSarType.SelectedIndex = 2 Then
                    TempCurrSar = OBJ.ToDec(OBJ.ToDec(ItemDr("ItemSarJJ")) / IIf(OBJ.ToDec(CurrSarf.Text) = 0, 1, OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemDr("UnitKmia")), "n6")
                ElseIf FatoraSarType.SelectedIndex = 1 Then
                    TempCurrSar = OBJ.ToDec(OBJ.ToDec(ItemDr("ItemSarJ")) / IIf(OBJ.ToDec(CurrSarf.Text) = 0, 1, OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemDr("UnitKmia")), "n6")
                Else
                    TempCurrSar = OBJ.ToDec(ItemDr("UnitSar") / IIf(OBJ.ToDec(CurrSarf.Text) = 0, 1, OBJ.ToDec(CurrSarf.Text)), "n3")
                End If

                TempSum = TempCurrSar * TempFatoraKmia
                TempCurrItemCost = OBJ.ToDec(TarkebaDT.Rows(TarkebaItemIndex)("ItemCost"))

                TempDate = Format(Now, "yyMMddHHmmss")
                TempEntajLine = 0
                TempHideRow = 0
                ' A row with a zero ItemID or UnitID is not inserted and is listed in the error
                ' message instead.
                If OBJ.ToDec(TempItemID) = 0 Or OBJ.ToDec(TempUnitID) = 0 Then
                    ThereRows &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(TempItemID) & " - " & TempItemName & " ] " & vbCrLf
                Else
                    Dim SlahiaDateWillUpdated As String = ""
                    If IsDate(TempSlahiaDate.Trim) Then
                        SlahiaDateWillUpdated = ", SlahiaDate=" & Format(CDate(TempSlahiaDate), "yyyy-MM-dd")
                    End If
                    Dim FatoraHarakySql As String = "FatoraID=" & OBJ.ToDec(TempFatoraHarakyID) & ", DocumentType=" & TempSheetlast & ", TreeCostID=" & OBJ.ToDec(TempTreeCostID) & TempQaidClause & ", ItemID=" & OBJ.ToDec(TempItemID) & ", ItemName=" & TempItemName & ", UnitID=" & OBJ.ToDec(TempUnitID) & ", UnitKmia=" & OBJ.ToDec(TempUnitKmia) & ", FatoraKmia=" & OBJ.ToDec(TempFatoraKmia) & ", Alhozma=" & TempAlhozma & ",  CysarexBarcodeID=" & TempBarcodeID & ", CysarexBarcode=" & TempBarcode & ", Altol=" & TempAltol & ", Alard=" & TempAlard & ", Alertefa=" & TempAlertefa & ", Aladad=" & TempAladad & ", Kmia=" & OBJ.ToDec(TempKmia) & ", KmiaShra=" & OBJ.ToDec(TempKmiaShra) & ", KmiaPay=" & OBJ.ToDec(TempKmiaPay) & ", CurrSar=" & OBJ.ToDec(TempCurrSar) & ", Sar=" & OBJ.ToDec(TempCurrSar * TempCurrSarf) & ", Sum=" & OBJ.ToDec(TempSum) & "," & " ItemCost=" & OBJ.ToDec(TempCurrItemCost) & ", Note=" & TempNote & ", RecNote=" & TempDate & SlahiaDateWillUpdated & ", CurrID=" & OBJ.ToDec(TempCurrID) & ", CurrSarf=" & OBJ.ToDec(TempCurrSarf) & ", StoreID=" & OBJ.ToDec(TempStoreID) & ", IsEntajRow=" & TempEntajLine & ", HideRow=" & TempHideRow & " "
                    ' A non-empty ERR marks a failed insert. Only successful inserts go on to
                    ' SetItemMelsavel for that item.
                    ERR = OBJ.AddNewRowWithInvoiceDefaults("TblFatoraHaraka", FatoraHarakySql)
                    If ERR.Trim <> "" Then
                        ThereRows &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(TempItemID) & " - " & TempItemName & " ] " & vbCrLf
                    Else
                        SetItemMelsavel(OBJ.ToDec(TempItemID), 0, False)
                    End If
                End If
            End If
        Next

        ' رسالة في حال وجود مشكلة
        If ThereRows.Trim <> "" Then
            XtraMessageBox.Show("لم يتم حفظ بعض السجلات" & vbCrLf & ThereRows.Trim, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Dim Notes As String = "إدراج تركيبة منتج"
        ' TempItemID and TempItemName still hold the last loop row, so the history text names the
        ' final component processed.
        Dim RecNotes = "إدراج تركيبة المنتج [ " & TempItemID & " - " & TempItemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
        SetUserHistory(DocumentType_Sheet, TempFatoraHarakyID, Notes, RecNotes)
        ' SetFatoraBusy is called on the invoice ID still shown in FatoraID, before FatoraID is
        ' set to the ID the rows were written under. FillGrid then reloads the saved lines.
        SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
        FatoraID.Text = TempFatoraHarakyID
        FillGrid("", -1, False, FatoraGridRefreshMode.Full) ' عرض السجلات المحفوظة
    End Sub


End Class
