' Handles part of the invoice form's grid and editor behaviour: comparing edited cell values,
' creating barcode bundles from selected lines, normalising numeric text editors when they lose
' focus, and loading serial numbers for the focused line. FastGrid_SameValue uses FastGrid_Text so
' that null and DBNull cells compare as empty text. The bundle action checks the selected
' GridView1 rows, computes one bundle number, and then, for each unit of each line, inserts a
' TblBarcode row and updates that line in TblFatoraHaraka. After the inserts it reloads the grid
' with FillGrid. FillSerialNumber reads the focused GridView1 row, so that row must be focused
' before it is called.
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports System.Drawing.Printing

Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True when the edit should be treated as no change. A missing column counts as
    ''' unchanged. For numeric columns, both sides lose any "%" and pass through CalcQema before the
    ''' decimal comparison, so "10%" and "10" compare equal. Any exception makes the edit count as a
    ''' change.
    ''' </summary>
    Private Function FastGrid_SameValue(ByVal Col As GridColumn, ByVal OldValue As Object, ByVal NewValue As Object, ByVal OldDisplayText As String, ByVal NewDisplayText As String) As Boolean
        If Col Is Nothing Then Return True
        If FastGrid_IsNumericColumn(Col) Then
            Try
                Dim Old1 = FastGrid_Text(OldValue).Replace("%", "").Trim
                Dim New1 = FastGrid_Text(NewValue).Replace("%", "").Trim
                ' Two empty values match, but empty against non-empty, such as "" against "0",
                ' counts as a change.
                If Old1 = "" AndAlso New1 = "" Then Return True
                If Old1 = "" OrElse New1 = "" Then Return False
                Dim old2 = CalcQema(Old1)
                Dim new2 = CalcQema(New1)
                If IsNothing(old2) OrElse IsNothing(new2) Then Return False
                Return OBJ.ToDec(old2, Nothing) = OBJ.ToDec(new2, Nothing)
            Catch
                Return False
            End Try
        Else
            Dim Old1 = FastGrid_Text(OldValue).Trim
            Dim New1 = FastGrid_Text(NewValue).Trim
            If Old1 = New1 Then Return True
            ' For text columns, either equal trimmed raw values or equal trimmed display texts
            ' make the cell count as unchanged.
            If OldDisplayText.Trim = NewDisplayText.Trim Then Return True
            Return False
        End If
    End Function
    ''' <summary>
    ''' Null and DBNull both become "", so an empty cell matches an empty string.
    ''' </summary>
    Private Function FastGrid_Text(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        If IsDBNull(Value) Then Return ""
        Return Value.ToString
    End Function
    Private Sub BarCreateHozma_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCreateHozma.ItemClick
        Try
            ' The action does nothing at all when the ShowAlbaad program setting is 0.
            If ProgDr("ShowAlbaad") = 0 Then Exit Sub
            If XtraMessageBox.Show("هـل تريد تأكيد إنشاء حزمة أكواد للأصناف المحددة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

            Dim selectedRows() As Integer = GridView1.GetSelectedRows()
            If selectedRows.Length = 0 Then Exit Sub

            ' Negative handles are skipped. If any selected real row is a marble line, the action
            ' is refused as a whole, because those bundles are edited from the marble details
            ' instead.
            If selectedRows.Any(Function(handle)
                                    Return handle >= 0 AndAlso
                                           IsMarbleLine(OBJ.ToDec(GridView1.GetRowCellValue(handle, "IDNumber"), Nothing))
                                End Function) Then
                XtraMessageBox.Show(Me, "بيانات طرود الرخام مرتبطة بالمقاسات؛ عدّلها من «تفاصيل الرخام»، أو حدد البنود العادية فقط لإنشاء حزمة.", "طرود الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Item, name and unit come from the first selected row only. The loop below requires
            ' every row to share this item, but the rows are not checked for a matching unit.
            Dim ItemID = OBJ.ToDec(GridView1.GetRowCellValue(selectedRows(0), colItemID), Nothing)
            Dim ItemName = GridView1.GetRowCellValue(selectedRows(0), colItemName)
            Dim UnitID = OBJ.ToDec(GridView1.GetRowCellValue(selectedRows(0), colUnitID), Nothing)

            If IsNothing(ItemID) OrElse OBJ.ToDec(ItemID, Nothing) = 0 Then Exit Sub

            If ItemID = 0 Then
                XtraMessageBox.Show("يجب اختيار الصنف اولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If UnitID = 0 Then
                XtraMessageBox.Show("يجب اختيار الوحدة اولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            Dim hasSameItemID As Boolean = True

            ' التحقق من أن جميع الصفوف المحددة تحتوي على نفس الصنف
            For Each selectedRowHandle In selectedRows

                Dim currentItemID = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colItemID), Nothing)

                If Not Object.Equals(ItemID, currentItemID) Then

                    hasSameItemID = False
                    Exit For

                End If

            Next

            If Not hasSameItemID Then

                XtraMessageBox.Show("لا يمكنك إنشاء حزمة, الصفوف المحددة تحتوي على أكثر من  صنف مختلف", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Exit Sub

            End If

            ' A row whose bundle cell is not empty blocks the whole action, so lines are never
            ' moved from one bundle to another.
            Dim IsEmptyAbaad As Boolean = True

            For Each selectedRowHandle In selectedRows


                If GridView1.GetRowCellValue(selectedRowHandle, colAlhozma).ToString.Trim <> "" Then

                    IsEmptyAbaad = False
                    Exit For

                End If

            Next
            If Not IsEmptyAbaad Then

                XtraMessageBox.Show("لا يمكنك إنشاء حزمة, أحد أو كل الصفوف المحددة مخصصة لحزمة أخرى بالفعل", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Exit Sub

            End If

            ' The bundle number is ItemID-(distinct bundles already in TblBarcode for the item +
            ' 1). For example, item 45 with two existing bundles gets "45-3".
            Dim Alhozma = ""
            If Alhozma.Trim = "" Then
                Dim Query As String = "SELECT COUNT(DISTINCT Alhozma)  AS AlhozmaCount FROM TblBarcode WHERE ItemID=" & ItemID
                Alhozma = ItemID & "-" & OBJ.ToDec(OBJ.GetValue(Query, "AlhozmaCount") + 1, Nothing)
            End If
            If Alhozma.Trim = "" Then XtraMessageBox.Show("خطأ في إنشاء رقم الحزمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub

            selectedRows = GridView1.GetSelectedRows()

            Dim Altol, Alard, Alertefa, Aladad As Object
            Dim FatoraHarkaIDNumber As Object
            Dim ItemBarcode As String
            For Each selectedRowHandle In selectedRows

                If selectedRowHandle < 0 Then Continue For
                FatoraHarkaIDNumber = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colIDNumber), Nothing)
                Altol = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colAltol), Nothing)
                Alard = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colAlard), Nothing)
                Alertefa = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colAlertefa), Nothing)
                Aladad = OBJ.ToDec(GridView1.GetRowCellValue(selectedRowHandle, colAladad), Nothing)
                ' A line with a zero count still produces one barcode.
                If Aladad = 0 Then Aladad = 1
                ItemBarcode = ""

                ' One barcode is created per counted unit, so a line with a count of 3 adds three
                ' TblBarcode rows.
                For C As Integer = 1 To Aladad

                    ' A line whose three dimensions are all zero gets no barcode, no update and no
                    ' history entry.
                    If Not (Altol = 0 And Alard = 0 And Alertefa = 0) Then

                        ' The barcode is ItemID, a dash, the three centimetre values joined, then
                        ' a dash and a running suffix, with dots removed afterwards. For example,
                        ' if ToCentimeter gives 120, 60 and 2.5, and 7 bundled barcodes exist, the
                        ' result is 45-120602.5-8 and then 45-120602508.
                        ItemBarcode = ItemID & "-" & FrmItem.ToCentimeter(Altol) & FrmItem.ToCentimeter(Alard) & FrmItem.ToCentimeter(Alertefa)

                        ' The count is queried again on each pass, so every insert raises the next
                        ' suffix. It only counts this item's barcodes that have a bundle.
                        Dim ItemBarcodeQuery As String = "SELECT COUNT(ItemBarcode)  AS ItemBarcodeCount FROM TblBarcode WHERE (Alhozma<>'' AND Alhozma IS NOT NULL) AND ItemID=" & ItemID
                        Dim ItemBarcodeCount = OBJ.ToDec(OBJ.GetValue(ItemBarcodeQuery, "ItemBarcodeCount"), Nothing)

                        ItemBarcode &= "-" & ItemBarcodeCount + 1
                        ItemBarcode = ItemBarcode.Replace(".", "")

                        Dim Fields As Dictionary(Of String, Object) = New Dictionary(Of String, Object) From {
                                                        {"ItemID", ItemID},
                                                        {"BarcodeUnitID", UnitID},
                                                        {"ItemBarcode", ItemBarcode},
                                                        {"Altol", Altol},
                                                        {"Alertefa", Alertefa},
                                                        {"Alard", Alard},
                                                        {"Alhozma", Alhozma},
                                                        {"BarcodeSale", 0}
                                                            }
                        ' A failed insert stops the whole action. Rows already inserted and lines
                        ' already updated stay as they are.
                        ERR = OBJ.AddFieldRow("TblBarcode", Fields)
                        If ERR <> "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), NameOf(FrmFatora) & "." & NameOf(BarCreateHozma_ItemClick), Me, ERR, "")
                            Exit Sub
                        End If

                        ' The line is linked to the barcode just made. When a line has several
                        ' units, each pass overwrites the previous link, so the line ends with its
                        ' last barcode.
                        Dim SQLText As String = "UPDATE TblFatoraHaraka" &
                            " SET CysarexBarcodeID=" & UnitID &
                            ", CysarexBarcode='" & ItemBarcode & "'" &
                            ", Alhozma='" & Alhozma & "'" &
                            " WHERE IDNumber=" & FatoraHarkaIDNumber
                        ' While the manufacturing batch UI is active, the update goes through its
                        ' SQL path, and the handler blocks until that path returns.
                        If IsManufacturingBatchUiActive Then
                            ERR = RunManufacturingBatchRawSqlAsync(False, SQLText).GetAwaiter().GetResult()
                        Else
                            ERR = OBJ.SqlCommand(SQLText, False)
                        End If
                        ' A failed update only shows the error. The loop continues with the next
                        ' unit.
                        If ERR.Trim <> "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), NameOf(FrmFatora) & "." & NameOf(BarCreateHozma_ItemClick), Me, ERR, "")
                        End If

                        Dim LText = " الطول: " & Altol &
                        " - العرض: " & Alard &
                        " - الإرتفاع: " & Alertefa &
                        " – الحزمة: " & Alhozma & ""
                        ' One user-history entry is written for every barcode created.
                        Dim NDate As String = "إضافة الباركود: [ " & ItemBarcode & LText & " ]  إلى الصنف: [ " & ItemID & " - " & ItemName & " ]  عند الساعة: " & Now & " "
                        SetUserHistory(0, 0, "إضافة باركود", NDate)

                    End If

                Next

            Next

            XtraMessageBox.Show("تم إنشاء الحزمة [ " & Alhozma & " ] بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' A full refresh shows the new barcode and bundle values on the lines.
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)



        Catch ex As Exception

            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, NameOf(FrmFatora) & "." & NameOf(BarCreateHozma_ItemClick), Me, "", "")

        End Try
    End Sub

    Private Sub EntajFatoraKmia_Leave(sender As System.Object, e As System.EventArgs) Handles EntajFatoraKmia.Leave
        TrackProductionQuantityText()
    End Sub

    ''' <summary>
    ''' SkipEvent suppresses this normalisation while other code is setting the editors' values.
    ''' </summary>
    Private Sub FatoraKmia_Leave(sender As Object, e As EventArgs) Handles Aladad.Leave, FatoraKmia.Leave, MaxUnitKmia.Leave, Alertefa.Leave, Alard.Leave, Altol.Leave

        If SkipEvent = True Then Exit Sub

        Dim txt As TextEdit = TryCast(sender, TextEdit)

        If Not IsNothing(txt) Then

            ' An empty quantity becomes 1.000, and an empty maximum-unit quantity copies the
            ' quantity text.
            If txt.Name = FatoraKmia.Name AndAlso txt.Text.Trim = "" Then txt.Text = "1.000"
            If txt.Name = MaxUnitKmia.Name AndAlso txt.Text.Trim = "" Then txt.Text = FatoraKmia.Text

            ' Dimension and count fields are left empty instead of showing zero. The count is set
            ' back to 1.000 when a length is entered but the count would be empty.
            If txt.Name = Altol.Name Or txt.Name = Alard.Name Or txt.Name = Alertefa.Name Or txt.Name = Aladad.Name Then

                Dim Amount = OBJ.ToDec(CalcQema(txt.Text.Trim), "0.000")
                If Amount <> 0 Then txt.Text = Amount Else txt.Text = ""

                If txt.Name = Aladad.Name AndAlso Altol.Text.Trim <> "" AndAlso txt.Text.Trim = "" Then txt.Text = "1.000"

            Else

                ' The quantity fields always keep a "0.000"-formatted value, so zero stays
                ' visible.
                txt.Text = OBJ.ToDec(CalcQema(txt.Text.Trim), "0.000")

            End If

        End If

    End Sub

    Private Sub CurrSar_Leave(sender As Object, e As EventArgs) Handles CurrFatoraAlkhasm.Leave, ItemSar.Leave, ItemSarJ.Leave, ItemSarJJ.Leave, CurrSar.Leave


        Dim txt As TextEdit = TryCast(sender, TextEdit)
        If IsNothing(txt) Then Exit Sub

        ' CurrSar keeps six decimals only on form types 2 and 14. Every other case and editor uses
        ' three.
        Dim Six As Object = txt Is CurrSar AndAlso (FormType_Number = 2 OrElse FormType_Number = 14)
        txt.Text = OBJ.ToDec(CalcQema(txt.Text.Trim), If(Six, "n6", "n3"))

    End Sub
    Public Sub FillSerialNumber(Optional Query As String = "")

        ' GridIndex numbers the loaded serials from 1 in SerialID order. Query is appended
        ' directly after the WHERE condition, so it must begin with its own operator, such as "
        ' AND ...".
        Dim SQLText As String = "SELECT ROW_NUMBER() OVER (order by SerialID) AS GridIndex, SerialID, ItemIDNumber, SerialItemID, DocumentType, FatoraID, SerialNumber" &
                      " FROM TblSerialNumber a" &
                      " WHERE ItemIDNumber=" & OBJ.ToDec(ItemIDNumber.Text, Nothing) & Query
        Dim DT = OBJ.GetDataTable(SQLText)
        Dim FatoraCount = 0, AddToRows As Boolean
        If Not IsNothing(DT) Then

            Dim ItemKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia), Nothing)
            FatoraCount = DT.Rows.Count
            ' Pads the table with placeholder rows up to the focused line's quantity. For a
            ' quantity of 5 with 2 stored serials, rows 3, 4 and 5 are added with zero IDs and an
            ' empty serial. Nothing is added when the quantity is not above the stored count.
            For C As Integer = 0 To CInt(ItemKmia - FatoraCount) - 1
                DT.Rows.Add(C + FatoraCount + 1, 0, 0, 0, 0, 0, "")
            Next
        End If

        GridControl6.DataSource = DT

        SerialID.Text = ""
        SerialNumber.Text = ""

        Dim ItemHasSerialNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemHasSerialNumber), Nothing)

        ' Focus goes to the last stored serial. With none stored, the handle is -1.
        GridView6.FocusedRowHandle = FatoraCount - 1

        AddToRows = FormType_Number = 1 OrElse FormType_Number = 2 OrElse
                    FormType_Number = 3 OrElse FormType_Number = 4 OrElse
                    FormType_Number = 6 OrElse FormType_Number = 10 OrElse
                    FormType_Number = 15 OrElse FormType_Number = 16

        ' The serial field gets focus only for serial-tracked items on the listed form types.
        ' Every other case sends the cursor to the barcode field.
        If ItemHasSerialNumber = 1 Then

            If AddToRows Then

                SerialNumber.Select() : SerialNumber.SelectAll()
                Exit Sub

            End If

        End If

        ItemBarcode.Select() : ItemBarcode.SelectAll()

    End Sub

End Class
