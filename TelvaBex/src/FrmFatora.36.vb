' SaveFatoraHaraka inserts the rows of a prepared item table as invoice lines, and SetFatoraBusy
' marks an invoice busy or free. The save first resolves a book (sheet) for the document type and
' makes sure an invoice header exists by saving it through BtnSaveItem_Click. It then loads the
' unit factors and default-unit flags for all items with one query each, and inserts one
' TblFatoraHaraka row per usable item. Failures are collected into one message. After the rows, it
' refreshes balances, writes history, clears the busy flag and reloads the grid. SetFatoraBusy
' either updates TblFatora.FatoraBusy directly or, while the company link token can be canceled,
' works only through the open-lease helpers.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports DevExpress.Data.Browsing
Imports DevExpress.PivotGrid.OLAP.Adomd
Imports DevExpress.Utils.Serializing
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraLayout.Customization
Imports System.Reflection.Emit
Imports TelvaBex.AccountsSettings

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' دالة الحفظ اليدوي من الجدول المؤقت إلى جدول الفواتير (بما يماثل زر الحفظ)
    ''' </summary>
    Public Sub SaveFatoraHaraka(ByVal MainFormType As Long, ByVal TarkebaDT As DataTable, Optional ByVal DocumentType_Sheet As Long = 0)

        ' If either guard returns True, the save ends before any book lookup or database write.
        If BlockManufacturingBatchLegacyReplacement(MainFormType) Then Exit Sub
        If BlockMarbleLegacyCopyOrReplacement(TarkebaDT) Then Exit Sub

        Dim BookID As Integer = 0
        Dim BookDT As New DataTable

        ' A nonzero sheet argument names the book directly. Otherwise the book is chosen from the
        ' sheets of MainFormType that the branch scope allows.
        If DocumentType_Sheet <> 0 Then
            BookDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet & VelratoBranchScope.BookCondition("BranchID"))

            ' Unlike the other failure paths, a missing book here also closes the form.
            If IsNothing(BookDT) OrElse BookDT.Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
                Exit Sub
            End If

            BookID = CInt(OBJ.ToDec(BookDT.Rows(0)("SheetID")))
            Dim BookNo As String = CStr(BookDT.Rows(0)("SheetName"))
            Dim BookTblNo As String = CStr(BookDT.Rows(0)("TblNoName"))

        Else

            If FormType_Number <> 0 Then

                Dim BookFilter = VelratoBranchScope.BookCondition("BranchID")
                ' When a user is set, the choice is limited to sheets linked to that user's group
                ' in TblGroupAndSheet. A user value of zero skips this filter.
                If OBJ.ToDec(User) <> 0 Then BookFilter &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                BookDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & MainFormType & BookFilter)

                If IsNothing(BookDT) OrElse BookDT.Rows.Count = 0 Then
                    XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub

                Else

                    ' Two or more books open a picker, and exactly one is taken without asking.
                    ' The zero case has already returned above.
                    Select Case BookDT.Rows.Count

                        Case Is > 1

                            Dim xFrm As New FrmSearch
                            xFrm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & MainFormType & BookFilter & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")

                            xFrm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                            xFrm.Height = 400

                            xFrm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                            Try
                                ' A returned number of zero means nothing was picked, so the save
                                ' ends. The Finally block disposes the picker on every path,
                                ' including this exit.
                                xFrm.ShowDialog() : If xFrm.ReturnedNo = 0 Then Exit Sub
                                BookID = CInt(OBJ.ToDec(xFrm.ReturnedNo))
                                Dim BookNo As String = xFrm.ReturnedName
                                Dim BookTblNo As String = xFrm.ReturnedCol5
                            Finally
                                xFrm.Dispose()
                            End Try

                            ' The picked id is read again without the branch filter and is
                            ' rejected unless its DocumentType equals MainFormType.
                            BookDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & BookID)

                            If IsNothing(BookDT) OrElse BookDT.Rows.Count = 0 OrElse OBJ.ToDec(BookDT.Rows(0)("DocumentType")) <> MainFormType Then
                                XtraMessageBox.Show("يجـب إخـتـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                        Case 1

                            BookID = CInt(OBJ.ToDec(BookDT.Rows(0)("SheetID")))
                            Dim BookNo As String = CStr(BookDT.Rows(0)("SheetName"))
                            Dim BookTblNo As String = CStr(BookDT.Rows(0)("TblNoName"))

                    End Select
                End If

            Else

                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            End If
        End If

        ' This check reads the form's own DocumentType_Sheet field, FormType_Number and
        ' TblFatoraNo, not the parameter. A book found above still stops the save here if the form
        ' has no sheet or table number set.
        If (IsNothing(BookDT) OrElse BookDT.Rows.Count = 0) Or FormType_Number = 0 Or Me.DocumentType_Sheet = 0 Or TblFatoraNo = "" Then

            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Esm Fatora:
        Dim FatoraName = BookDT.Rows(0)

        Dim ErrStr As String = ""

        ' These header values are read once from the form editors and copied into every inserted
        ' row.
        Dim TreeCostIDFielad As Object = OBJ.ToDec(TreeCostID.Text)
        Dim QaidFragment As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

        Dim rowID As Long = 0
        Dim StoreIDFielad As Long = OBJ.ToDec(StoreID.Text)
        Dim CurrIDFielad As Long = OBJ.ToDec(CurrID.Text)
        Dim CurrSarfFielad As Decimal = OBJ.ToDec(CurrSarf.Text)

        Dim ItemIDFielad As Long = 0
        Dim ItemNameFielad As String = ""
        Dim SlahiaDateFielad As String = ""

        Dim UnitIDFielad As Long = 0
        Dim UnitKmiaFielad As Decimal = 0
        Dim FatoraKmiaFielad As Decimal = 0
        Dim KmiaFielad As Decimal = 0
        Dim KmiaShraFielad As Decimal = 0
        Dim KmiaPayFielad As Decimal = 0
        Dim Sar_AddFeladInFatoraCurr As Decimal = 0
        Dim SumFielad As Decimal = 0

        Dim NoteFielad As String = ""
        Dim IsEntajRowFielad As Integer = 0
        Dim HideRowFielad As Integer = 0

        Dim ItemCostFielad As Decimal = 0
        Dim RecNoteFielad As String = Format(Now, "yyMMddHHmmss")

        ' rowID starts at 0, so the header is saved through BtnSaveItem_Click and its id is read
        ' back from FatoraID afterwards.
        If OBJ.ToDec(rowID) = 0 Then
            Call ClearItemDetails(False)
            BtnSaveItem_Click(Nothing, Nothing, False)
            rowID = OBJ.ToDec(FatoraID.Text)
        Else
            OBJ.SqlCommand("DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(rowID) & " AND DocumentType=" & BookID & "", False)
        End If

        ' 📌 تحميل البيانات لرصيد المخزون لكل الأصناف دفعة واحدة (يُستخدم لاحقًا داخل الحلقة)
        Dim StoreMelsavelMap As New Dictionary(Of Long, Decimal)()
        ' Distinct item ids feed the IN lists, so each lookup runs once for the whole table rather
        ' than once per row. For example, items 5, 5 and 9 give "5,9".
        Dim RowsItemsIDSet As New HashSet(Of Long)()
        For i As Integer = 0 To TarkebaDT.Rows.Count - 1
            RowsItemsIDSet.Add(OBJ.ToDec(TarkebaDT.Rows(i)("ItemID")))
        Next
        ' An empty item table skips these queries, which avoids building an empty IN list.
        If RowsItemsIDSet.Count > 0 Then
            Dim StoreStockDT = OBJ.GetDataTable("SELECT ItemID, StoreMelsavel FROM TblStoreItem WHERE StoreID=" & StoreIDFielad & " AND ItemID IN (" & String.Join(",", RowsItemsIDSet) & ")")
            If Not IsNothing(StoreStockDT) Then
                For Each srow As DataRow In StoreStockDT.Rows
                    Dim storeItemID As Long = OBJ.ToDec(srow("ItemID"))
                    ' If the store returns duplicate rows for an item, the first one is kept.
                    If Not StoreMelsavelMap.ContainsKey(storeItemID) Then StoreMelsavelMap(storeItemID) = OBJ.ToDec(srow("StoreMelsavel"))
                Next
            End If
        End If

        ' =========================
        ' [PATCH] تجهيز كتالوج الوحدات بدون اسم (بالـ ID فقط)
        ' =========================
        Dim UnitsByKey As New Dictionary(Of String, Decimal)() ' "ItemID|UnitID" -> UnitKmia
        ' Only items that have a unit flagged UnitDefult=1 are inserted. Rows for any other item
        ' are reported as errors in the loop.
        Dim ItemsWithDefault As New HashSet(Of Long)()

        If RowsItemsIDSet.Count > 0 Then
            ' وحدات الأصناف المستخدمة داخل هذا المستند (خفيف)
            Dim _rowsItemsIDStr As String = String.Join(",", RowsItemsIDSet)
            Dim UnitsDT = OBJ.GetDataTable("SELECT ItemID,UnitID,UnitKmia FROM TblUnity WHERE ItemID IN (" & _rowsItemsIDStr & ")")
            If Not IsNothing(UnitsDT) Then
                For Each ur As DataRow In UnitsDT.Rows
                    ' The key is "ItemID|UnitID" built from whole numbers, so item 12 with unit 3
                    ' gives "12|3". The loop looks rows up with the same format.
                    UnitsByKey($"{CLng(OBJ.ToDec(ur("ItemID")))}|{CLng(OBJ.ToDec(ur("UnitID")))}") = OBJ.ToDec(ur("UnitKmia"))
                Next
            End If

            ' الوحدة الافتراضية المسجلة لكل صنف (UnitDefult=1)
            Dim DefaultUnitsDT = OBJ.GetDataTable("SELECT a.ItemID FROM TblItem a JOIN TblUnity c ON (a.ItemID=c.ItemID AND c.UnitDefult=1) WHERE a.ItemID IN (" & _rowsItemsIDStr & ")")
            If Not IsNothing(DefaultUnitsDT) Then
                For Each urr As DataRow In DefaultUnitsDT.Rows
                    ItemsWithDefault.Add(OBJ.ToDec(urr("ItemID")))
                Next
            End If
        End If

        Dim AnyGoodRows As Boolean = False

        For i As Integer = 0 To TarkebaDT.Rows.Count - 1
            ItemIDFielad = OBJ.ToDec(TarkebaDT.Rows(i)("ItemID"))
            ' Commas in the name are replaced with spaces because the insert string separates
            ' fields with commas. For example, "Bolt, M8" is stored as "Bolt  M8".
            ItemNameFielad = TarkebaDT.Rows(i)("ItemName").ToString.Trim.Replace(",", " ")
            Dim StoreMelsavelFielad As Decimal = If(StoreMelsavelMap.ContainsKey(ItemIDFielad), StoreMelsavelMap(ItemIDFielad), 0D)
            UnitIDFielad = OBJ.ToDec(TarkebaDT.Rows(i)("UnitID"))
            Dim UnitKmiaFielad_Temp As Decimal = 0D
            ' 📌 نحصل قيمة Kmia من التخزينة فقط (بدون SQL داخل اللوب)
            UnitsByKey.TryGetValue($"{ItemIDFielad}|{UnitIDFielad}", UnitKmiaFielad_Temp)
            UnitKmiaFielad = UnitKmiaFielad_Temp
            FatoraKmiaFielad = OBJ.ToDec(TarkebaDT.Rows(i)("FatoraKmia"))
            KmiaFielad = OBJ.ToDec(TarkebaDT.Rows(i)("Kmia"))

            ' Type 15 records the quantity as KmiaPay and type 16 as KmiaShra. For any other type,
            ' both keep the values left by the previous row, starting from 0.
            If MainFormType = 15 Then
                KmiaShraFielad = 0
                KmiaPayFielad = KmiaFielad

            ElseIf MainFormType = 16 Then
                KmiaShraFielad = KmiaFielad
                KmiaPayFielad = 0
            End If

            Dim HasDefaultUnit As Boolean = ItemsWithDefault.Contains(ItemIDFielad)

            'Sar_AddFeladInFatoraCurr: الكمية كما هي لأن وضع العمل يعتمد على الوحدة الصغرى فقط
            If HasDefaultUnit Then
                Sar_AddFeladInFatoraCurr = OBJ.ToDec(TarkebaDT.Rows(i)("Sar"))
                ' The line total is in the invoice currency. For example, Sar 2.5 with FatoraKmia
                ' 4 gives Sum 10.
                SumFielad = (Sar_AddFeladInFatoraCurr * FatoraKmiaFielad)
                ItemCostFielad = OBJ.ToDec(TarkebaDT.Rows(i)("ItemCost"))
                RecNoteFielad = Format(Now, "yyMMddHHmmss")
                IsEntajRowFielad = 0
                HideRowFielad = 0

                ' A row with a zero item or unit is reported and skipped, and the remaining rows
                ' still run.
                If OBJ.ToDec(ItemIDFielad) = 0 Or OBJ.ToDec(UnitIDFielad) = 0 Then
                    ErrStr &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemIDFielad) & " - " & ItemNameFielad & " ] " & vbNewLine
                    Continue For
                End If

                Dim SlahiaDate As String = ""
                If IsDate(SlahiaDateFielad.Trim) Then
                    SlahiaDate = ", SlahiaDate=" & Format(CDate(SlahiaDateFielad), "yyyy-MM-dd")
                End If

                ' CurrSar holds the price in the invoice currency, and Sar holds it converted by
                ' the exchange rate. For example, CurrSar 10 with CurrSarf 3.75 gives Sar 37.5.
                Dim FatoraGoodRowsString As String = "FatoraID=" & OBJ.ToDec(rowID) & ", DocumentType=" & BookID & ", TreeCostID=" & OBJ.ToDec(TreeCostIDFielad) & QaidFragment & ", ItemID=" & OBJ.ToDec(ItemIDFielad) & ", ItemName=" & ItemNameFielad & ", UnitID=" & OBJ.ToDec(UnitIDFielad) & ", UnitKmia=" & OBJ.ToDec(UnitKmiaFielad) & ", FatoraKmia=" & OBJ.ToDec(FatoraKmiaFielad) & ", Kmia=" & OBJ.ToDec(KmiaFielad) & ", KmiaShra=" & OBJ.ToDec(KmiaShraFielad) & ", KmiaPay=" & OBJ.ToDec(KmiaPayFielad) & ", CurrSar=" & OBJ.ToDec(Sar_AddFeladInFatoraCurr) & ", Sar=" & OBJ.ToDec(Sar_AddFeladInFatoraCurr * CurrSarfFielad) & ", Sum=" & OBJ.ToDec(SumFielad) & ", ItemCost=" & OBJ.ToDec(ItemCostFielad) & ", Note=" & NoteFielad & ", RecNote=" & RecNoteFielad & SlahiaDate & ", CurrID=" & OBJ.ToDec(CurrIDFielad) & ", CurrSarf=" & OBJ.ToDec(CurrSarfFielad) & ", StoreID=" & OBJ.ToDec(StoreIDFielad) & ", IsEntajRow=" & IsEntajRowFielad & ", HideRow=" & HideRowFielad & " "
                ' A non-empty return string means the insert failed. That row is added to the
                ' error list and the loop continues.
                ERR = OBJ.AddNewRowWithInvoiceDefaults("TblFatoraHaraka", FatoraGoodRowsString)
                If ERR.Trim <> "" Then
                    ErrStr &= "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemIDFielad) & " - " & ItemNameFielad & " ] " & vbNewLine
                Else
                    AnyGoodRows = True
                End If

            Else
                ErrStr &= "لا توجد وحدة افتراضية للصـنف: [ " & OBJ.ToDec(ItemIDFielad) & " - " & ItemNameFielad & " ] " & vbNewLine
            End If
        Next

        ' Balances are recalculated only when at least one line was inserted.
        If AnyGoodRows Then
            SetItemMelsavel(0, 0, False)
        End If

        ' All failed rows are shown together in a single message after the loop.
        If ErrStr.Trim <> "" Then
            XtraMessageBox.Show("لم يتم حفظ بعض السجلات" & vbNewLine & ErrStr.Trim, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        'History.Text:
        Dim buttonNameStr As String = "إدراج أصناف فاتورة"
        Dim ObjectString = "إدراج أصناف  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
        ' History is recorded against the form's sheet and the new header id.
        Call SetUserHistory(Me.DocumentType_Sheet, rowID, buttonNameStr, ObjectString)

        ' The busy flag is cleared for the id still in FatoraID before that box is set to rowID.
        ' Both hold the same value here, because rowID was read from the box.
        Call SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0)
        FatoraID.Text = rowID

        Call FillGrid("", -1, False, FatoraGridRefreshMode.Full)
    End Sub

    Public Sub SetFatoraBusy(ByVal SelectedFatoraID As Long, ByVal FatoraBusyType As Integer, Optional ByVal RemoveBysyFatora As Boolean = False)
        ' During an outage close, or once the company link is lost, neither the flag nor the lease
        ' is touched.
        If _closingForOutage OrElse SilaCompanyLinkState.IsLost Then
            Return
        End If

        ' While the link token can be canceled and no forced removal is asked for, no UPDATE runs.
        ' Type 0 releases the lease, and any other type acquires branch editing for a shown,
        ' nonzero invoice.
        If Not RemoveBysyFatora AndAlso SilaCompanyLinkState.TokenFor(OBJ.SQLconn).CanBeCanceled Then
            If FatoraBusyType = 0 Then
                ReleaseOpenLease(SelectedFatoraID)
            ElseIf Not DonDocumentLable.Visible AndAlso SelectedFatoraID <> 0 Then
                AcquireBranchEditable(SelectedFatoraID)
            End If
            Exit Sub
        End If

        ' إذا تم استدعاء الدالة لتعديل حالة الفاتورة المعنية بالتعديل للسماح بالتعديل (افتراضياً ليست ببيسي)
        If Not RemoveBysyFatora Then

            ' إذا لم يتم خروج المستخدم من الفاتورة
            If DonDocumentLable.Visible = False AndAlso SelectedFatoraID <> 0 Then
                ' The flag is written only while an invoice is on screen, and it is scoped by the
                ' form's DocumentType_Sheet.
                ERR = OBJ.SqlCommand("UPDATE TblFatora SET FatoraBusy=" & FatoraBusyType & " WHERE FatoraID=" & SelectedFatoraID & " AND DocumentType=" & DocumentType_Sheet & "", False)
                If ERR.Trim <> "" Then ShowWriterRefusal("FrmFatora.SetFatoraBusy", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
                ' A successful set to busy also stamps the open lease and starts its renew timer.
                If ERR.Trim = "" AndAlso FatoraBusyType = 1 Then
                    TouchOpenLease(True)
                End If
            End If

            ' Type 0 releases the lease even when the UPDATE above was skipped because no invoice
            ' was shown.
            If FatoraBusyType = 0 Then
                ReleaseOpenLease(SelectedFatoraID)
            End If

        ElseIf RemoveBysyFatora Then
            ' A forced removal clears the flag whether or not an invoice is on screen.
            ERR = OBJ.SqlCommand("UPDATE TblFatora SET FatoraBusy=0 WHERE FatoraID=" & SelectedFatoraID & " AND DocumentType=" & DocumentType_Sheet & "", False)

            If ERR.Trim <> "" Then ShowWriterRefusal("FrmFatora.SetFatoraBusy", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
            ' The lease is released even if the UPDATE failed.
            ReleaseOpenLease(SelectedFatoraID)

        End If

    End Sub

End Class
