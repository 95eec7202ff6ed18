' Copies the item lines of an existing order into the invoice open on this form, as one method of
' the partial FrmFatora form. After two blocking checks, it either saves a new invoice header
' through the form's own save handler or deletes the current invoice's lines. It then reads the
' source lines in one query and the store's StoreMelsavel values for their items in a second. Each
' line is written with OBJ.AddFieldRow, with the form type deciding whether its quantity goes to
' KmiaShra or KmiaPay. Failures are gathered into one message, the import is logged to user
' history, and the grid is fully reloaded.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Data
Imports TelvaBex.repManfacturingBatch

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Replaces the lines of this invoice with the lines of the order named by
    ''' FatoraGarmetraPayShraID and FatoraGarmetraDocumentType. A line that fails is listed and skipped,
    ''' and the import goes on with the next line.
    ''' </summary>
    Public Sub SaveFatoraFromGarmetraTawred(Optional ByVal TempEntajKmia As Decimal = 1)
        ' Either guard returning True ends the method before any line is deleted or inserted.
        If BlockManufacturingBatchLegacyReplacement(0) Then
            Return
        End If

        If BlockMarbleLegacyCopyOrReplacement(Nothing) Then
            Return
        End If

        Dim MyFormType = FormType_Number
        Dim FormNo As Integer = 0
        ' FormNo is the DocumentType used both to delete this invoice's old lines and to stamp
        ' each new line, so both steps act on the same document type.
        FormNo = OBJ.ToDec(DocumentType_Sheet, Nothing)
        Dim IsGarmetraET As Integer = 0
        Dim MyTitle As String = LblTitel.Text
        Dim TblFatoraNoNew As String = TblFatoraNo
        Dim ErrRow As String = ""
        Dim MyTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
        ' Qaid is built once from the project, branch and project item boxes and is added to every
        ' inserted line.
        Dim Qaid = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)

        Dim MyFatoraID As Long = 0
        Dim MyStoreID As Long = OBJ.ToDec(StoreID.Text, Nothing)
        Dim MyCurrID As Long = OBJ.ToDec(CurrID.Text, Nothing)
        Dim MyCurrSarf As Decimal = OBJ.ToDec(CurrSarf.Text, Nothing)

        Dim MyItemID As Long = 0
        Dim MyItemName As String = ""

        Dim SlahiaD As String = ""
        Dim TimeForSave As String = ""
        Dim MyUnitID As Long = 0
        Dim MyUnitKmia As Decimal = 0
        Dim MyFatoraKmia As Decimal = 0
        Dim KmiaALL As Decimal = 0
        Dim KmiaShra As Decimal = 0
        Dim KmiaPay As Decimal = 0
        Dim MyCurrSar As Decimal = 0
        Dim SumKmia As Decimal = 0
        Dim Note As String = ""
        Dim RecNote As String = ""
        Dim IsEntajRow As Integer = 0
        Dim HideRow As Integer = 0
        Dim AverageCost As Decimal = 0


        RecNote = Format(Now, "yyMMddHHmmss")
        ' For form type 14, MyFatoraID stays 0, so the branch below always saves a new header
        ' instead of reusing the ID in FatoraID.
        If FormType_Number <> 14 Then
            MyFatoraID = OBJ.ToDec(FatoraID.Text, Nothing)
        End If
        ' With no invoice yet, the header is saved first so that its new ID can be read back from
        ' FatoraID and given to each line. Otherwise the old lines of this invoice and document
        ' type are deleted, so the import replaces them rather than adding to them.
        If OBJ.ToDec(MyFatoraID, Nothing) = 0 Then
            ClearItemDetails(False)
            BtnSaveItem_Click(Nothing, Nothing, False)
            MyFatoraID = OBJ.ToDec(FatoraID.Text, Nothing)
        Else
            OBJ.SqlCommand("DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(MyFatoraID, Nothing) & " AND DocumentType=" & FormNo & "", False)
        End If

        ' Source lines are taken from the order whose ID and document type are in
        ' FatoraGarmetraPayShraID and FatoraGarmetraDocumentType, with the highest IDNumber first,
        ' and they are inserted in that order.
        Dim sqlGarmetraTwred As String = "SELECT  b.* FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType )" &
        " WHERE  a.FatoraID=" & OBJ.ToDec(FatoraGarmetraPayShraID.Text, Nothing) & "  AND  a.DocumentType=" & OBJ.ToDec(FatoraGarmetraDocumentType.Text, Nothing) & " ORDER BY b.IDNumber DESC "

        Dim dtGarmetra = OBJ.GetDataTable(sqlGarmetraTwred)
        Dim averageCostByItem As New Dictionary(Of Long, Decimal)()
        Dim uniqueItemIds As New HashSet(Of Long)()
        Dim j As Integer
        ' The HashSet drops repeats, so an item on several source lines appears once in the IN
        ' list below.
        For j = 0 To dtGarmetra.Rows.Count - 1
            uniqueItemIds.Add(OBJ.ToDec(dtGarmetra.Rows(j)("ItemID"), Nothing))
        Next

        ' The lookup is skipped when there are no source lines, which would otherwise produce an
        ' empty IN () list. One query serves all items in the invoice's store instead of one query
        ' per line.
        If uniqueItemIds.Count > 0 Then
            Dim averageCostTable As DataTable = OBJ.GetDataTable("SELECT ItemID, StoreMelsavel FROM TblStoreItem WHERE StoreID=" & MyStoreID & " AND ItemID IN (" & String.Join(",", uniqueItemIds) & ")")
            If Not IsNothing(averageCostTable) Then
                For Each row As DataRow In averageCostTable.Rows
                    Dim storeItemID As Long = OBJ.ToDec(row("ItemID"), Nothing)
                    ' If the store returns more than one row for an item, the first one read is
                    ' kept.
                    If Not averageCostByItem.ContainsKey(storeItemID) Then
                        averageCostByItem(storeItemID) = OBJ.ToDec(row("StoreMelsavel"), Nothing)
                    End If
                Next
            End If
        End If

        For j = 0 To dtGarmetra.Rows.Count - 1
            Dim ItemIDFromTable As Long = OBJ.ToDec(dtGarmetra.Rows(j)("ItemID"), Nothing)
            Dim itemNameTrimmed As String = dtGarmetra.Rows(j)("ItemName").ToString().Trim().Replace(",", " ")
            Dim StoreMelsavel As Decimal = 0
            If averageCostByItem.ContainsKey(ItemIDFromTable) Then
                StoreMelsavel = averageCostByItem(ItemIDFromTable)
            End If

            MyItemID = ItemIDFromTable
            MyItemName = itemNameTrimmed

            MyUnitID = OBJ.ToDec(dtGarmetra.Rows(j)("UnitID"), Nothing)
            ' UnitKmia is read per line from TblUnity for that line's item and unit.
            MyUnitKmia = OBJ.ToDec(OBJ.GetValue("SELECT UnitKmia FROM TblUnity WHERE ItemID=" & MyItemID & " AND UnitID=" & MyUnitID, "UnitKmia"), Nothing)
            MyFatoraKmia = OBJ.ToDec(dtGarmetra.Rows(j)("FatoraKmia"), Nothing)
            KmiaALL = OBJ.ToDec(dtGarmetra.Rows(j)("Kmia"), Nothing)

            ' Form types 1, 4 and 5 put the whole quantity in KmiaPay, and types 2, 3, 6 and 13
            ' put it in KmiaShra. For any other type neither is reassigned, so both keep the
            ' previous line's values, which start at 0.
            If (MyFormType = 1 Or MyFormType = 4 Or MyFormType = 5) Then
                KmiaShra = 0
                KmiaPay = KmiaALL

            ElseIf (MyFormType = 2 Or MyFormType = 3 Or MyFormType = 6 Or MyFormType = 13) Then
                KmiaShra = KmiaALL
                KmiaPay = 0
            End If

            ' A line whose item has no TblItem row joined to a default unit (UnitDefult=1) is
            ' skipped without being added to ErrRow.
            Dim sql = "SELECT * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) WHERE a.ItemID=N'" & MyItemID & "'"
            Dim dt1 As DataTable = OBJ.GetDataTable(sql)

            If Not IsNothing(dt1) AndAlso dt1.Rows.Count <> 0 Then
                MyCurrSar = OBJ.ToDec(dtGarmetra.Rows(j)("Sar"), Nothing)

                ' Sum is the source price times FatoraKmia, so Sar 12.5 and FatoraKmia 4 give 50.
                ' The Sar field written below is that price times the invoice's CurrSarf (12.5 ×
                ' 3.75 = 46.875), while CurrSar keeps the source price.
                SumKmia = MyCurrSar * MyFatoraKmia
                AverageCost = OBJ.ToDec(dtGarmetra.Rows(j)("ItemCost"), Nothing)
                TimeForSave = Format(Now, "yyMMddHHmmss")

                IsEntajRow = 0
                HideRow = 0
                ' A zero item or unit ID is listed in ErrRow, and nothing is inserted for that
                ' line.
                If OBJ.ToDec(MyItemID, Nothing) = 0 Or OBJ.ToDec(MyUnitID, Nothing) = 0 Then
                    ErrRow = ErrRow & "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(MyItemID, Nothing) & " - " & MyItemName & " ] " & vbCrLf
                    Continue For
                End If
                Dim MyExpiry As String = ""
                ' The SlahiaDate fragment is built only when SlahiaD parses as a date, and SlahiaD
                ' is not assigned anywhere in this method.
                If IsDate(SlahiaD.Trim) Then
                    MyExpiry = ", SlahiaDate=" & Format(CDate(SlahiaD), "yyyy-MM-dd") & ""
                End If

                ' The field map goes through WithNumericDimensionFields with the Qaid fragment and
                ' then through WithGeneratedExpiryField with MyExpiry before being inserted.
                ' ItemCost is copied from the source line's own ItemCost.
                Dim ItemNewRowFatoraHaraka = SilaDataAccess.WithGeneratedExpiryField(SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                    {"FatoraID", OBJ.ToDec(MyFatoraID, Nothing)},
                    {"DocumentType", FormNo},
                    {"TreeCostID", OBJ.ToDec(MyTreeCostID, Nothing)},
                    {"ItemID", OBJ.ToDec(MyItemID, Nothing)},
                    {"ItemName", MyItemName},
                    {"UnitID", OBJ.ToDec(MyUnitID, Nothing)},
                    {"UnitKmia", OBJ.ToDec(MyUnitKmia, Nothing)},
                    {"FatoraKmia", OBJ.ToDec(MyFatoraKmia, Nothing)},
                    {"Kmia", OBJ.ToDec(KmiaALL, Nothing)},
                    {"KmiaShra", OBJ.ToDec(KmiaShra, Nothing)},
                    {"KmiaPay", OBJ.ToDec(KmiaPay, Nothing)},
                    {"CurrSar", OBJ.ToDec(MyCurrSar, Nothing)},
                    {"Sar", OBJ.ToDec(MyCurrSar * MyCurrSarf, Nothing)},
                    {"Sum", OBJ.ToDec(SumKmia, Nothing)},
                    {"ItemCost", OBJ.ToDec(AverageCost, Nothing)},
                    {"Note", Note},
                    {"RecNote", TimeForSave},
                    {"CurrID", OBJ.ToDec(MyCurrID, Nothing)},
                    {"CurrSarf", OBJ.ToDec(MyCurrSarf, Nothing)},
                    {"StoreID", OBJ.ToDec(MyStoreID, Nothing)},
                    {"IsEntajRow", IsEntajRow},
                    {"HideRow", HideRow}
                }, New String() {Qaid}), MyExpiry)

                ' A non-empty ERR means the insert failed. SetItemMelsavel runs only after a line
                ' was inserted successfully.
                ERR = OBJ.AddFieldRow("TblFatoraHaraka", ItemNewRowFatoraHaraka)

                If ERR.Trim() <> "" Then
                    ErrRow = ErrRow & "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(MyItemID, Nothing) & " - " & MyItemName & " ] " & vbCrLf
                    Continue For
                Else
                    ' SetItemMelsavel is called once per inserted line, so an item that appears on
                    ' several lines gets several calls.
                    SetItemMelsavel(OBJ.ToDec(MyItemID, Nothing), 0, False)
                End If
            End If
        Next
        ' All failures are shown together in one message after the loop, and lines that did insert
        ' remain saved.
        If ErrRow.Trim() <> "" Then
            XtraMessageBox.Show("لم يتم حفظ بعض السجلات" & vbCrLf & ErrRow.Trim(), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' When the order type box is empty, a fixed label is used in the history text instead.
        Dim shraType As String = FatoraGarmetraPayShraType.Text
        If (shraType = "") Then
            shraType = "أمر بيع/ شراء"
        End If
        Dim ErrHis = "جلب الأصناف من " & " [ " & shraType & " ] " & "رقم: [ " & FatoraGarmetraPayShraName.Text & " ] " & " عند الساعة: " & Now & " "
        ' The history entry uses MyFatoraID, which is the newly saved ID when a header was created
        ' above.
        SetUserHistory(DocumentType_Sheet, MyFatoraID, "إدراج تركيبة منتج", ErrHis)

        ' SetFatoraBusy receives the ID still shown in FatoraID before that box is set to
        ' MyFatoraID.
        SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False)
        FatoraID.Text = MyFatoraID

        ' A full grid refresh reloads the lines just written.
        FillGrid("", -1, False, FatoraGridRefreshMode.Full)


    End Sub
End Class
