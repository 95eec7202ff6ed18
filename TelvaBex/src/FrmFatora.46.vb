' Turns a double-click on an invoice line cell, or a direct call that names a column and may carry
' a ready value, into an edit of that one line. GridView1_DoubleClick first rejects locked
' documents and works out the target column. It sends marble lines to MarbleDimensionsClick unless
' the field edits in place, then branches on the column name. In prompt mode many branches ask for
' a value, hand it to a Dispatch method and return. In fast mode they apply FastEditValue directly
' through SetSar, SetKmia or SQL run by RunInvoiceMovementCellSql, refresh the row with FillGrid
' and log the change with SetUserHistory. The form field ERR gathers SQL error text, and on
' FormType_Number 10 most writes to TblFatoraHaraka are repeated on the row whose IDNumber is one
' higher.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json.Linq
Imports MessagingToolkit.QRCode.Codec
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraBars

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Serves two callers. The grid's DoubleClick event passes e with the mouse position, and
    ''' direct calls pass e as Nothing and name the column in SelectedColName. With FastEditMode
    ''' set, the branches take FastEditValue instead of showing a prompt and apply it in place. The
    ''' handler ends without a change when the document is locked, when no row cell is targeted, or
    ''' when the focused row has no IDNumber.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As System.EventArgs, _
                                      Optional ByVal SelectedColName As String = "", _
                                      Optional ByVal FastEditMode As Boolean = False, _
                                      Optional ByVal FastEditValue As Object = Nothing) _
                                      Handles GridView1.DoubleClick
        ' Manufacturing invoices (FormType_Number 14) carry an extra lock. Once
        ' ManufacturingDraftEditable reports that the draft can no longer be edited, the attempt
        ' goes to NotifyLockedEditAttempt and nothing else runs.
        If Me.FormType_Number = 14 AndAlso Not ManufacturingDraftEditable() Then
            NotifyLockedEditAttempt()
            Exit Sub
        End If
        ' An edit is refused when DonDocumentLable is shown, or when the invoice already has a
        ' number (FatoraID above zero) and DocumentWait is not 1. For example, FatoraID 25 with
        ' DocumentWait 0 is blocked. The same invoice with DocumentWait 1 passes, and so does an
        ' invoice with FatoraID 0 while DonDocumentLable is hidden.
        If Me.DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then
            NotifyLockedEditAttempt()
            Exit Sub
        End If
        ' Only the mouse path is debounced. Direct calls pass e as Nothing and skip both steps.
        If Not IsNothing(e) Then
            ' A mouse double-click that comes less than 700 ms after
            ' _fastGridEditorDoubleClickTick is ignored. With the tick at 10000 and TickCount at
            ' 10450 the gap is 450, so the handler returns. A tick of 0 turns the guard off, and
            ' Math.Abs keeps the gap positive whichever value is larger.
            If _fastGridEditorDoubleClickTick <> 0 AndAlso Math.Abs(Environment.TickCount - _fastGridEditorDoubleClickTick) < 700 Then Exit Sub
            ' FastGrid_DiscardOpenEditor runs before the column is resolved, so an open in-cell
            ' editor is dealt with before any prompt this handler shows.
            FastGrid_DiscardOpenEditor()
        End If

        ' The four END_ values describe the target column the same way for both callers. The
        ' control Name picks the branch, FieldName feeds SQL and the marble checks, Caption feeds
        ' prompts and history text, and the column object is used to read the cell.
        Dim END_ColName = ""
        Dim END_FieldName = ""
        Dim END_DisplayCaption = ""
        Dim END_Column As GridColumn = Nothing

        If Not IsNothing(e) Then
            ' Both casts must succeed, and the hit must fall inside a data row on a real column. A
            ' double-click on a header or outside the rows ends the handler.
            Dim ea As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
            Dim myView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            If ea Is Nothing OrElse myView Is Nothing Then Exit Sub
            Dim Info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = myView.CalcHitInfo(ea.Location)
            If Not Info.InRow OrElse Info.Column Is Nothing Then Exit Sub
            END_ColName = Info.Column.Name
            END_FieldName = Info.Column.FieldName
            END_DisplayCaption = Info.Column.Caption
            END_Column = Info.Column
        Else
            ' Direct calls supply the control Name of the column. A blank name, or a name
            ' GridView1 does not hold, ends the call without an edit.
            END_ColName = SelectedColName
            If END_ColName.Trim = "" Then Exit Sub
            END_Column = GridView1.Columns.ColumnByName(END_ColName)
            If END_Column Is Nothing Then Exit Sub
            END_FieldName = END_Column.FieldName
            END_DisplayCaption = END_Column.Caption
        End If

        ' A column named N/A is never edited.
        If Not END_ColName = "" Then
            If Not END_ColName = "N/A" Then
                ' Marble lines are routed first. The raw sale price field, and fields that
                ' MarbleGridCellEditsInPlace accepts, go on to the column branches below. Any
                ' other column on a marble line opens MarbleDimensionsClick instead, and the
                ' handler ends.
                Dim LineIDNumber As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue("IDNumber"))
                If IsMarbleLine(LineIDNumber) Then
                    If IsMarbleRawSalePriceField(LineIDNumber, END_FieldName) OrElse MarbleGridCellEditsInPlace(LineIDNumber, END_FieldName) Then
                        ' Proceed with normal row/cell editing below.
                    Else
                        MarbleDimensionsClick(Nothing, Nothing)
                        Exit Sub
                    End If
                End If
                ' IDNumber is kept as display text. It is joined straight into the UPDATE
                ' statements below and converted with OBJ.ToDec for the Dispatch calls. An empty
                ' value means no line is focused, and nothing is edited.
                Dim IDNumber = GridView1.GetFocusedRowCellDisplayText(colIDNumber)

                If Not IDNumber = "" Then
                    ' In fast mode ERR is reset here, so branches that append with &= report only
                    ' failures from this edit.
                    If FastEditMode Then ERR = ""

                    'مخزن--------------------------------------------------------------------
                    If END_ColName = colStoreName.Name Then
                        ' Store branch. FormType_Number 10 never lets a line's store change.
                        If FormType_Number = 10 Then Exit Sub
                        ' On a manufacturing invoice without the batch UI, raw-material lines take
                        ' the header store. The user is told so and no search opens.
                        If Me.FormType_Number = 14 AndAlso Not IsManufacturingBatchUiActive Then
                            XtraMessageBox.Show("مخزن الخامات يتبع مخزن فاتورة التصنيع في رأس الفاتورة.", _
                                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ' The double negative reads as follows: the form type is one of 1, 2, 3,
                        ' 4, 6, 14, 15 or 16, the line is not an IsEntajRow line, and
                        ' DonDocumentLable is hidden. Any other type, or an IsEntajRow line, ends
                        ' the branch without a message.
                        If Not (FormType_Number <> 1 AndAlso FormType_Number <> 2 AndAlso FormType_Number <> 3 _
                    AndAlso FormType_Number <> 4 AndAlso FormType_Number <> 6 AndAlso FormType_Number <> 15 _
                    AndAlso FormType_Number <> 16 AndAlso FormType_Number <> 14) AndAlso _
                    (Not OBJ.ToDec(GridView1.GetFocusedRowCellValue("IsEntajRow")) = 1 AndAlso Not DonDocumentLable.Visible) Then
                            ' Same rule as the general lock: a numbered invoice must be in
                            ' DocumentWait 1 before its store can change.
                            If Not (OBJ.ToDec(FatoraID.Text) > 0 AndAlso Not OBJ.ToDec(DocumentWait.Text) = 1) Then
                                ' A sheet with a fixed store (Sheet_FatoraStoreID not zero) blocks
                                ' per-line store changes before the permission check is reached.
                                If Sheet_FatoraStoreID <> 0 Then
                                    XtraMessageBox.Show("المخزن ثابت في هذا الدفتر ولا يمكن تغييره للصنف.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Return
                                End If
                                ' Users whose ChangeStore right is 0 are stopped. When UserDr is
                                ' Nothing the check is skipped and the change proceeds.
                                If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeStore")) = 0 Then
                                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If

                                ' For a numbered invoice the change waits until the form is
                                ' settled: no item entry is pending,
                                ' EnsurePendingFatoraTotalsBeforeSave returns True, and
                                ' PendingSaveQaidTask is absent or completed. Because of
                                ' short-circuiting, EnsurePendingFatoraTotalsBeforeSave runs only
                                ' when FatoraID is above zero and no entry is pending. A new
                                ' invoice with FatoraID 0 goes straight to the store search. If
                                ' any condition fails, the branch ends with no message.
                                If Not (OBJ.ToDec(FatoraID.Text) > 0 AndAlso (HasPendingItemEntry() OrElse Not EnsurePendingFatoraTotalsBeforeSave() OrElse (PendingSaveQaidTask IsNot Nothing AndAlso Not PendingSaveQaidTask.IsCompleted))) Then
                                    ' The line's current store and item details are read before
                                    ' the dialog opens because they become the old values passed
                                    ' to DispatchGridLineStoreUpdate. Convert.ToString turns a
                                    ' DBNull store name into empty text before Trim.
                                    Dim StoreID As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue("StoreID"))
                                    Dim StoreName As String = Convert.ToString(GridView1.GetFocusedRowCellValue("StoreName")).Trim
                                    Dim theNewStoreID As Long = 0
                                    Dim theNewStoreName As String = ""
                                    Dim CodeItem As Long = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                                    Dim NameItem As String = GridView1.GetFocusedRowCellDisplayText(colItemName)

                                    Dim FSForm = New FrmSearch()
                                    ' DocumentStoreCondition limits the store list. It is appended
                                    ' after WHERE 1=1, so it must be empty or start with AND for
                                    ' the query to stay valid.
                                    FSForm.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & DocumentStoreCondition() & " "
                                    FSForm.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
                                    Try
                                        FSForm.ShowDialog()
                                        ' ReturnedNo 0 means no store was picked. The Finally
                                        ' block still disposes the dialog on that early exit.
                                        If FSForm.ReturnedNo = 0 Then Exit Sub
                                        theNewStoreID = OBJ.ToDec(FSForm.ReturnedNo)
                                        theNewStoreName = FSForm.ReturnedName
                                    Finally
                                        FSForm.Dispose()
                                    End Try

                                    ' Picking the line's current store again changes nothing. Only
                                    ' a different StoreID is dispatched, together with the old and
                                    ' new IDs and names.
                                    If theNewStoreID <> StoreID Then
                                        DispatchGridLineStoreUpdate(OBJ.ToDec(IDNumber), theNewStoreID, StoreID, CodeItem, NameItem, StoreName, theNewStoreName)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                        'سعر التكلفة-------------------------------------------------------------------------------------
                    ElseIf END_ColName = colCurrSar.Name Then
                        ' Cost price branch. It is closed on FormType_Number 10, and a user whose
                        ' ChangeSarPay is 0 is refused. A Nothing UserDr skips the permission
                        ' check.
                        If FormType_Number = 10 Then Exit Sub
                        If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then
                            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        Dim Current_Sar = GridView1.GetFocusedRowCellValue(colCurrSar)
                        Dim NewSar
                        If FastEditMode Then
                            NewSar = FastEditValue
                        Else
                            ' On manufacturing invoices the prompt asks for a raw-material unit
                            ' cost; other types ask for the first price. The current cell value is
                            ' the default.
                            Dim sarPromptTitle = If(Me.FormType_Number = 14, "تكلفة وحدة الخامة", "تغيير السعر الأول")
                            NewSar = ShowManufacturingNumericInput("الـرجـاء إدخـال السعر...", sarPromptTitle, Current_Sar)
                        End If

                        ' Nothing means the prompt was cancelled, and blank text also ends the
                        ' edit. Any other entry is passed through CalcQema before it is used as a
                        ' price.
                        If Not IsNothing(NewSar) Then
                            If NewSar.ToString.Trim = "" Then Exit Sub
                            NewSar = CalcQema(NewSar)

                            ' The line's UnitKmia travels with the price, so SetSar or
                            ' DispatchGridLinePriceUpdate receive the unit factor of the focused
                            ' line.
                            Dim Unit_Kmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colUnitKmia))

                            ' Fast mode applies the price at once through SetSar. Prompt mode
                            ' passes the same value to DispatchGridLinePriceUpdate with True as
                            ' the last argument.
                            If FastEditMode = True Then
                                SetSar(IDNumber, NewSar, Unit_Kmia, False, True, FastEditMode, False, Nothing)
                            Else
                                DispatchGridLinePriceUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(NewSar), Unit_Kmia, True)
                            End If

                        End If


                        'مجموع-------------------------------------------------------------------------
                    ElseIf END_ColName = colSum.Name Then
                        ' Sum branch. It follows the same form-type and ChangeSarPay rules as the
                        ' cost price, but the user types a line total instead of a unit price.
                        If FormType_Number = 10 Then Exit Sub
                        If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then
                            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        Dim Current_Sum = GridView1.GetFocusedRowCellValue(colSum)
                        Dim NewSum
                        If FastEditMode Then
                            NewSum = FastEditValue
                        Else
                            NewSum = ShowManufacturingNumericInput("الـرجـاء إدخـال المجمـوع...", "المجموع", Current_Sum)
                        End If

                        If Not IsNothing(NewSum) Then
                            If NewSum.ToString.Trim = "" Then Exit Sub
                            NewSum = CalcQema(NewSum)
                            ' The total becomes a unit price by dividing it by the line quantity:
                            ' a new sum of 150 on a quantity of 4 gives 37.5. SetSar or
                            ' DispatchGridLinePriceUpdate receive that unit price, not the total.
                            Dim SumKmiaToNewSum = OBJ.ToDec(OBJ.ToDec(NewSum) / OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia)))
                            ' Unlike the cost branch, fast mode passes 0 as the unit factor, and
                            ' prompt mode passes 1 with False as the last argument.
                            If FastEditMode = True Then
                                SetSar(IDNumber, SumKmiaToNewSum, 0, False, True, FastEditMode, False, Nothing)
                            Else
                                DispatchGridLinePriceUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(SumKmiaToNewSum), 1, False)
                            End If
                        End If


                        'كمية------------------------------------------------------------------------
                    ElseIf END_ColName = colFatoraKmia.Name Then
                        ' Quantity branch. An item code of 0 means the line has no item, so
                        ' nothing is edited.
                        Dim CodeItem = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                        If Not CodeItem = 0 Then

                            Dim SalesOnItem = GridView1.GetFocusedRowCellValue(colFatoraKmia)

                            Dim NewSalesOnItem
                            If FastEditMode Then
                                NewSalesOnItem = FastEditValue
                            Else
                                NewSalesOnItem = ShowManufacturingNumericInput("الـرجـاء إدخـال الكميـة...", "تغيير الكميـة", SalesOnItem)
                            End If

                            If Not IsNothing(NewSalesOnItem) Then
                                If NewSalesOnItem.ToString.Trim = "" Then Exit Sub
                                ' After CalcQema, the new quantity is compared with the line's
                                ' current quantity to get the change that SetKmia expects.
                                NewSalesOnItem = CalcQema(NewSalesOnItem)
                                Dim SalesOnItem_format = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))

                                ' Only a positive new quantity is applied. OperA is the difference
                                ' from the current quantity: going from 3 to 5 gives 2, and from 5
                                ' to 2 gives −3. SetKmia gets both the difference and the new
                                ' total. Prompt mode sends them to DispatchGridQuantityUpdate and
                                ' returns.
                                If NewSalesOnItem > 0 Then
                                    Dim OperA As Object = NewSalesOnItem - SalesOnItem_format
                                    If FastEditMode Then
                                        SetKmia(CodeItem, IDNumber, OperA, NewSalesOnItem, True, "", 0)
                                    Else
                                        DispatchGridQuantityUpdate(CodeItem, IDNumber, OperA, OBJ.ToDec(NewSalesOnItem))
                                        Exit Sub
                                    End If
                                End If

                                ' This step is reached in fast mode after SetKmia, and also when
                                ' the entered quantity is zero or negative. On sheets that show
                                ' dimensions (Sheet_ShowCysarex 1), a non-marble line has its four
                                ' dimension fields zeroed. The line then no longer carries
                                ' dimensions whose product differs from the typed quantity.
                                If Sheet_ShowCysarex = 1 AndAlso Not IsMarbleLine(OBJ.ToDec(IDNumber)) Then
                                    ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & IDNumber)
                                    ' IDNumber is text, but + binds tighter than &, so IDNumber +
                                    ' 1 is a numeric sum. For IDNumber 57, the paired
                                    ' FormType_Number 10 row is 58.
                                    If FormType_Number = 10 Then ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & IDNumber + 1)
                                    ' Failures are shown through FrmVelratoErrorDetails, with ERR
                                    ' as both the exception message and the detail text. The
                                    ' handler itself does not undo earlier writes.
                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If
                                End If
                            End If

                        End If


                        'الأبعاد--------------------------------------------------------------------------
                    ElseIf END_ColName = colAltol.Name Or END_ColName = colAlard.Name Or _
                    END_ColName = colAlertefa.Name Or END_ColName = colAladad.Name Then

                        ' Dimension branch for the length, width, height and count columns. It is
                        ' active only when Sheet_ShowCysarex is not 0.
                        If Not Sheet_ShowCysarex = 0 Then
                            Dim CodeItem = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                            Dim NameItem = GridView1.GetFocusedRowCellDisplayText(colItemName)

                            If Not CodeItem = 0 Then

                                ' The current value is read as display text. It seeds the prompt
                                ' and serves as the old value in the history entry and in the
                                ' calls below.
                                Dim Current_Abaad = GridView1.GetFocusedRowCellDisplayText(END_Column)
                                Dim NewSalesOnItem
                                If FastEditMode Then
                                    NewSalesOnItem = FastEditValue
                                Else
                                    ' The prompt title and text are built from the column Caption,
                                    ' so one prompt serves all four dimension columns.
                                    NewSalesOnItem = XtraInputBox.Show("الـرجـاء إدخـال " & END_DisplayCaption & "...", _
                                                                   "تغيير " & END_DisplayCaption & "", Current_Abaad)
                                End If

                                If Not IsNothing(NewSalesOnItem) Then
                                    If NewSalesOnItem.ToString.Trim = "" Then Exit Sub
                                    NewSalesOnItem = CalcQema(NewSalesOnItem)

                                    ' On a marble line, only the base dimension fields are
                                    ' handled, and they go to DispatchMarbleBaseDimension. Any
                                    ' other dimension field on a marble line ends here without a
                                    ' write.
                                    If IsMarbleLine(OBJ.ToDec(IDNumber)) Then
                                        If IsMarbleBaseDimensionField(END_FieldName) Then
                                            DispatchMarbleBaseDimension(OBJ.ToDec(IDNumber), END_FieldName, OBJ.ToDec(NewSalesOnItem), CodeItem, NameItem, END_DisplayCaption, Current_Abaad)
                                            Exit Sub
                                        End If
                                    Else
                                        ' Fast mode on a normal line writes the typed value
                                        ' straight into the column named by END_FieldName, which
                                        ' comes from the grid column's FieldName. On
                                        ' FormType_Number 10 the value is mirrored to the paired
                                        ' row.
                                        If FastEditMode = True Then
                                            ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET " & END_FieldName & "=" & OBJ.ToDec(NewSalesOnItem) & " WHERE IDNumber=" & IDNumber)
                                            If FormType_Number = 10 Then
                                                ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET " & END_FieldName & "=" & OBJ.ToDec(NewSalesOnItem) & " WHERE IDNumber=" & IDNumber + 1)
                                            End If
                                            If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")

                                            ' The four stored dimensions are read back after the
                                            ' write. If no row comes back, the query is tried once
                                            ' more; if that also fails, the grid's display text is
                                            ' used. Each value goes through OBJ.ToDec with the
                                            ' 0.000 format.
                                            Dim SearchResult_Dt As DataTable = OBJ.GetDataTable("SELECT Altol, Alard, Alertefa, Aladad FROM TblFatoraHaraka " & _
                                             " WHERE IDNumber=" & IDNumber)
                                            Dim AlitbaratMadruba_Altol = OBJ.ToDec(0, "0.000")
                                            Dim AlitbaratMadruba_Alard = OBJ.ToDec(0, "0.000")
                                            Dim AlitbaratMadruba_Alertefa = OBJ.ToDec(0, "0.000")
                                            Dim AlitbaratMadruba_Aladad = OBJ.ToDec(0, "0.000")
                                            If Not IsNothing(SearchResult_Dt) AndAlso SearchResult_Dt.Rows.Count > 0 Then
                                                AlitbaratMadruba_Altol = OBJ.ToDec(SearchResult_Dt.Rows(0)("Altol"), "0.000")
                                                AlitbaratMadruba_Alard = OBJ.ToDec(SearchResult_Dt.Rows(0)("Alard"), "0.000")
                                                AlitbaratMadruba_Alertefa = OBJ.ToDec(SearchResult_Dt.Rows(0)("Alertefa"), "0.000")
                                                AlitbaratMadruba_Aladad = OBJ.ToDec(SearchResult_Dt.Rows(0)("Aladad"), "0.000")
                                            Else
                                                SearchResult_Dt = OBJ.GetDataTable("SELECT Altol, Alard, Alertefa, Aladad FROM TblFatoraHaraka " & _
                                             " WHERE IDNumber=" & IDNumber)
                                                If Not IsNothing(SearchResult_Dt) AndAlso SearchResult_Dt.Rows.Count > 0 Then
                                                    AlitbaratMadruba_Altol = OBJ.ToDec(SearchResult_Dt.Rows(0)("Altol"), "0.000")
                                                    AlitbaratMadruba_Alard = OBJ.ToDec(SearchResult_Dt.Rows(0)("Alard"), "0.000")
                                                    AlitbaratMadruba_Alertefa = OBJ.ToDec(SearchResult_Dt.Rows(0)("Alertefa"), "0.000")
                                                    AlitbaratMadruba_Aladad = OBJ.ToDec(SearchResult_Dt.Rows(0)("Aladad"), "0.000")
                                                Else
                                                    AlitbaratMadruba_Altol = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAltol), "0.000")
                                                    AlitbaratMadruba_Alard = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAlard), "0.000")
                                                    AlitbaratMadruba_Alertefa = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAlertefa), "0.000")
                                                    AlitbaratMadruba_Aladad = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAladad), "0.000")
                                                End If
                                            End If
                                            ' Unset dimensions count as 1, so the product reflects
                                            ' only what was entered. Length 2.5, width 1.2, height
                                            ' 0 and count 3 give 2.5 × 1.2 × 1 × 3 = 9. With all
                                            ' four at zero the product is 1.
                                            If AlitbaratMadruba_Altol = 0 And AlitbaratMadruba_Alard = 0 And AlitbaratMadruba_Alertefa = 0 And AlitbaratMadruba_Aladad = 0 Then AlitbaratMadruba_Aladad = 1
                                            If AlitbaratMadruba_Altol = 0 Then AlitbaratMadruba_Altol = 1
                                            If AlitbaratMadruba_Alard = 0 Then AlitbaratMadruba_Alard = 1
                                            If AlitbaratMadruba_Alertefa = 0 Then AlitbaratMadruba_Alertefa = 1
                                            If AlitbaratMadruba_Aladad = 0 Then AlitbaratMadruba_Aladad = 1
                                            ' The product becomes the line quantity. NewKmia is
                                            ' its difference from the current quantity: with a
                                            ' quantity of 4 and a product of 9, SetKmia gets 5. It
                                            ' also receives the typed dimension, the field name
                                            ' and the old value.
                                            Dim AlitbaratMadruba As Object = AlitbaratMadruba_Altol * AlitbaratMadruba_Alard * AlitbaratMadruba_Alertefa * AlitbaratMadruba_Aladad
                                            Dim Kmia As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))
                                            ' SetKmia is skipped only when negative dimensions
                                            ' push the product to zero or below.
                                            If AlitbaratMadruba > 0 Then
                                                Dim NewKmia As Object = AlitbaratMadruba - Kmia
                                                SetKmia(CodeItem, IDNumber, NewKmia, NewSalesOnItem, FastEditMode, _
                                                        END_FieldName, Current_Abaad)
                                            End If
                                            ' The history text records the item, the invoice title
                                            ' and number, the old and new dimension and the time,
                                            ' under the dimension-change heading.
                                            Dim adbl As String = "تعديل " & END_DisplayCaption & " للصنف:  [ " & CodeItem & " - " & NameItem & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  من: [ " & Current_Abaad & " ] إلى: [ " & NewSalesOnItem & " ]  عند الساعة: " & Now() & " "
                                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل أبعاد الصنف", adbl)
                                        Else
                                            ' Prompt mode passes the old and new dimension values
                                            ' as numbers to DispatchGridDimensionUpdate and
                                            ' returns.
                                            DispatchGridDimensionUpdate(CodeItem, OBJ.ToDec(IDNumber), _
                                                                        END_FieldName, END_DisplayCaption, OBJ.ToDec(Current_Abaad), OBJ.ToDec(NewSalesOnItem), NameItem)
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        End If

                        'الحد الاقصى للكمية بوحدة الكمية-----------------------------------------------
                    ElseIf END_ColName = colMaxUnitKmia.Name Then
                        ' Maximum-unit quantity branch, available only when Sheet_ShowMaxUnityKmia
                        ' is 1. The user types the quantity in the unit whose factor
                        ' LoadMaxUnitCache provides.
                        If OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1 Then
                            Dim CodeItem = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                            If CodeItem <> 0 Then

                                Dim MaxKmiaInUnite = GridView1.GetFocusedRowCellValue(colMaxUnitKmia)


                                Dim NewMaxKmiaInUnite
                                If FastEditMode Then
                                    NewMaxKmiaInUnite = FastEditValue
                                Else
                                    NewMaxKmiaInUnite = XtraInputBox.Show("الـرجـاء إدخـال الكميـة...", "تغيير الكميـة", MaxKmiaInUnite)
                                End If

                                If Not IsNothing(NewMaxKmiaInUnite) Then
                                    If NewMaxKmiaInUnite.ToString.Trim = "" Then Exit Sub
                                    NewMaxKmiaInUnite = CalcQema(NewMaxKmiaInUnite)
                                    Dim SalesOnItem_format = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))
                                    If FastEditMode Then
                                        ' LoadMaxUnitCache must succeed for the item before
                                        ' MaxUnitCacheUnitKmia is used. If it fails, nothing is
                                        ' written.
                                        If Not LoadMaxUnitCache(CodeItem) Then Exit Sub
                                        ' The entry is converted to the line's unit: it is
                                        ' multiplied by MaxUnitCacheUnitKmia and divided by the
                                        ' line's UnitKmia. That divisor is floored at 0.000001, so
                                        ' a zero factor cannot divide by zero. Typing 2 with a
                                        ' cached factor of 12 gives 24 on a line whose UnitKmia is
                                        ' 1, or 4 when it is 6.
                                        NewMaxKmiaInUnite = NewMaxKmiaInUnite * MaxUnitCacheUnitKmia / Math.Max(OBJ.ToDec(GridView1.GetFocusedRowCellValue("UnitKmia")), 0.000001D)
                                        If NewMaxKmiaInUnite > 0 Then
                                            ' As in the quantity branch, only a positive converted
                                            ' quantity reaches SetKmia, together with its
                                            ' difference from the current quantity.
                                            Dim OperA As Object = NewMaxKmiaInUnite - SalesOnItem_format
                                            SetKmia(CodeItem, IDNumber, OperA, NewMaxKmiaInUnite, True, "", 0)
                                        End If
                                    Else
                                        ' Prompt mode passes the unconverted entry and the current
                                        ' quantity to DispatchGridMaxUnitQuantityUpdate and
                                        ' returns.
                                        DispatchGridMaxUnitQuantityUpdate(CodeItem, IDNumber, OBJ.ToDec(NewMaxKmiaInUnite), SalesOnItem_format)
                                        Exit Sub
                                    End If

                                    ' This is the same dimension reset as in the quantity branch,
                                    ' but without the marble-line exclusion.
                                    If Sheet_ShowCysarex = 1 Then
                                        ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & IDNumber)
                                        If FormType_Number = 10 Then ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0 WHERE IDNumber=" & IDNumber + 1)
                                        If ERR.Trim <> "" Then
                                            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'الوحدة------------------------------------------------------------
                    ElseIf END_ColName = colUnitName.Name Then
                        ' Unit changes have no fast-edit form. DispatchGridUnitUpdate handles the
                        ' whole change for the line.
                        If FastEditMode Then Exit Sub
                        DispatchGridUnitUpdate(OBJ.ToDec(IDNumber))
                        Exit Sub


                        'تاريخ الصلاحية
                    ElseIf END_ColName = colSlahiaDate.Name Then
                        ' Expiry date branch. Fast edits are accepted only on FormType_Number 2
                        ' and 6.
                        If FastEditMode AndAlso FormType_Number <> 2 AndAlso FormType_Number <> 6 Then Exit Sub
                        Dim SlahiaDate = GridView1.GetFocusedRowCellDisplayText(colSlahiaDate)
                        Dim CodeItem = GridView1.GetFocusedRowCellDisplayText(colItemID)

                        If Not CodeItem = 0 Then
                            ' Form types other than 2 and 6 pass the line and its current display
                            ' date to DispatchGridExpiryDateUpdate and return.
                            If FormType_Number <> 2 And FormType_Number <> 6 Then
                                DispatchGridExpiryDateUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(CodeItem), SlahiaDate)
                                Exit Sub
                            End If

                            Dim NewSlahiaDate
                            If FastEditMode Then
                                NewSlahiaDate = FastEditValue
                            Else
                                ' The prompt uses a DateEdit with the Vista calendar and the
                                ' SysDateFormat mask. It defaults to today rather than to the
                                ' line's existing date.
                                Dim Frm As New XtraInputBoxArgs
                                Frm.Caption = "الرجاء إدخال تاريخ الصلاحية"
                                Frm.Prompt = "تاريخ الصلاحية"
                                Frm.DefaultButtonIndex = 0

                                Dim DateEdit1 As New DateEdit
                                DateEdit1.Properties.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.Vista
                                DateEdit1.Properties.Mask.EditMask = SysDateFormat
                                Frm.Editor = DateEdit1
                                Frm.DefaultResponse = Date.Now.Date

                                NewSlahiaDate = XtraInputBox.Show(Frm)
                                If IsNothing(NewSlahiaDate) Then Exit Sub
                            End If

                            ' A prompt cancelled, closed or left without a date has already left
                            ' the stored date unchanged above. In fast mode, a Nothing or blank
                            ' value clears it to NULL.
                            If IsNothing(NewSlahiaDate) OrElse NewSlahiaDate.ToString.Trim = "" Then
                                ' An empty value stores NULL on the line, and also on the paired
                                ' row for FormType_Number 10.
                                ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET SlahiaDate=NULL WHERE IDNumber=" & IDNumber)
                                If FormType_Number = 10 Then ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET SlahiaDate=NULL WHERE IDNumber=" & IDNumber + 1)
                                If ERR.Trim <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    Exit Sub
                                End If
                            ElseIf IsDate(NewSlahiaDate) Then
                                ' A valid date is written as a quoted yyyy-MM-dd literal, so the
                                ' SQL text does not depend on the local date format.
                                ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET SlahiaDate='" & Format(CDate(NewSlahiaDate), "yyyy-MM-dd") & "' WHERE IDNumber=" & IDNumber)
                                If FormType_Number = 10 Then ERR &= RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET SlahiaDate='" & Format(CDate(NewSlahiaDate), "yyyy-MM-dd") & "' WHERE IDNumber=" & IDNumber + 1)
                                If ERR.Trim <> "" Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    Exit Sub
                                End If
                            Else
                                ' Text that IsDate rejects stops the edit with a warning and no
                                ' write.
                                XtraMessageBox.Show("تاريخ الصلاحية غير صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                            ' Only this row is refreshed. The new date is then read back from the
                            ' grid, so the history entry shows it as displayed.
                            FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)

                            Dim SlahiaDateNew = GridView1.GetFocusedRowCellDisplayText(colSlahiaDate)
                            Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
                            Dim AddedR As Object = "تعديل تاريخ صلاحية الصنف: [ " & CodeItem & " - " & ItemName & " ] " & _
                                " في [ " & LblTitel.Text & " ] " & _
                                "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                " من: [ " & SlahiaDate & " ] " & _
                                "إلى: [ " & SlahiaDateNew & " ] " & _
                                " عند الساعة: " & Now() & " "
                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل صلاحية الصنف", AddedR)
                        End If


                        'اسم الصنف------------------------------------------------------------------------------
                    ElseIf END_ColName = colItemName.Name Then

                        ' On restaurant sheets (Sheet_Fatora_Resturant 1), the name column edits
                        ' the line's extras through FrmAledafat instead of renaming the item. This
                        ' path has no fast-edit form.
                        If Sheet_Fatora_Resturant = 1 Then
                            If FastEditMode Then Exit Sub
                            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                            Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
                            If Not ItemID = 0 Then

                                ' FrmAledafat receives the line's IDNumber, its current extras
                                ' text and its first price. After the form closes, an empty
                                ' TempTxtEdafat forces TempTxtEdafatSar to 0.
                                Dim FrmFatoraAledafat As New FrmAledafat
                                FrmFatoraAledafat.TempFatoraIDNumber = IDNumber
                                FrmFatoraAledafat.TempTxtEdafat = GridView1.GetFocusedRowCellDisplayText(colItemAledafat)
                                FrmFatoraAledafat.TempItemSar = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSar))
                                FrmFatoraAledafat.ShowDialog(Me)
                                If FrmFatoraAledafat.TempTxtEdafat = "" Then
                                    FrmFatoraAledafat.TempTxtEdafatSar = 0
                                End If
                                ' Item details are cleared, the row is refreshed, and
                                ' EditTblFatora(1, False) runs after the refresh. The extras text
                                ' is copied into the history string before the form is disposed.
                                ClearItemDetails(FastEditMode)

                                FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)
                                EditTblFatora(1, False)

                                Dim Added As String = "تعديل إضافات الصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                    " في [ " & LblTitel.Text & " ] " & _
                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                    " إلى: [ " & FrmFatoraAledafat.TempTxtEdafat & " ] " & _
                                    " عند الساعة: " & Now() & " "
                                FrmFatoraAledafat.Dispose()
                                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل إضافات الصنف", Added)

                            End If
                        Else
                            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                            Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                            If Not ItemID = 0 Then
                                ' Renaming is allowed only while the line has no extras text; on a
                                ' line with extras the double-click does nothing.
                                If GridView1.GetFocusedRowCellDisplayText(colItemAledafat).ToString.Trim = "" Then


                                    Dim NewName As String = ""
                                    If FastEditMode Then
                                        ' A blank fast value is ignored; it does not clear the
                                        ' name.
                                        If IsNothing(FastEditValue) OrElse FastEditValue.ToString.Trim = "" Then Exit Sub
                                        NewName = FastEditValue.ToString
                                    Else
                                        Dim FrmTrim As New FrmMultiLineInputBox
                                        FrmTrim.Text = "تغيير اسـم الصنـف"
                                        FrmTrim.LblText.Text = "الـرجـاء إدخـال اسـم الصنـف في الفـاتورة..."
                                        FrmTrim.TempReturnedText = ItemName
                                        Try
                                            FrmTrim.ShowDialog()
                                            ' FrmMultiLineInputBox returns the literal text Cancel
                                            ' when dismissed. That result and a blank one both end
                                            ' the edit, and Finally disposes the box either way.
                                            If FrmTrim.TempReturnedText = "Cancel" Then Exit Sub
                                            If IsNothing(FrmTrim.TempReturnedText) OrElse FrmTrim.TempReturnedText.ToString.Trim = "" Then Exit Sub
                                            NewName = FrmTrim.TempReturnedText.ToString
                                        Finally
                                            FrmTrim.Dispose()
                                        End Try
                                    End If

                                    ' The new name is quoted through InvoiceCellSqlText and
                                    ' written by RunItemRenameSql, which also receives the numeric
                                    ' IDNumber and the name. The paired FormType_Number 10 row is
                                    ' updated through RunInvoiceMovementCellSql.
                                    ERR = RunItemRenameSql("UPDATE TblFatoraHaraka SET  ItemName=" & InvoiceCellSqlText(NewName) & " WHERE IDNumber=" & IDNumber, OBJ.ToDec(IDNumber), NewName)
                                    If FormType_Number = 10 Then
                                        ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET  ItemName=" & InvoiceCellSqlText(NewName) & " WHERE IDNumber=" & IDNumber + 1)
                                    End If
                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If
                                    ' The refresh order matches the extras path: clear item
                                    ' details, refresh this row, run EditTblFatora(1, False), then
                                    ' log the old and new name.
                                    ClearItemDetails(FastEditMode)
                                    FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)
                                    EditTblFatora(1, False)

                                    Dim added As Object = "تعديل اسم الصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                            " في [ " & LblTitel.Text & " ] " & _
                                            "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                            " إلى: [ " & NewName & " ] " & _
                                            " عند الساعة: " & Now() & " "
                                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل اسم الصنف", added)
                                End If
                            End If
                        End If

                        'سعر البيع الاول----------------------------------------------------------------------
                    ElseIf END_ColName = colItemSarPay.Name Then

                        ' First sale price branch. ItemID is display text and is joined into the
                        ' TblItem and TblUnity statements. The prompt's default comes from
                        ' colItemSar.
                        Dim ItemID = GridView1.GetFocusedRowCellDisplayText(colItemID)
                        Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                        If Not ItemID = 0 Then
                            Dim ItemSarPay = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSar))
                            Dim NewSarPay As Object
                            If FastEditMode Then
                                NewSarPay = FastEditValue
                            Else
                                NewSarPay = XtraInputBox.Show("الـرجـاء إدخـال سعر البيع الأول...", "سعر البيع الأول", ItemSarPay)
                            End If

                            If Not IsNothing(NewSarPay) Then
                                If NewSarPay.ToString.Trim = "" Then Exit Sub
                                NewSarPay = CalcQema(NewSarPay)


                                Dim SumSarPay_past = NewSarPay

                                If FastEditMode = True Then
                                    Dim OldSar As Object = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItemID, "ItemSar"))
                                    ' Fast mode changes the item's ItemSar in TblItem, then copies
                                    ' it to the item's default unit (UnitDefult 1) in TblUnity so
                                    ' both hold the same price. Trim removes the vbNewLine
                                    ' separators, so ERR counts as a failure only when a call
                                    ' returned text.
                                    ERR = RunInvoiceMovementCellSql("UPDATE TblItem SET ItemSar=" & NewSarPay & " WHERE ItemID=" & ItemID)
                                    Dim OtherUnitSarUpd = "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1 AND ItemID=" & ItemID
                                    ERR &= vbNewLine & RunInvoiceMovementCellSql(OtherUnitSarUpd)
                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If
                                Else
                                    ' Prompt mode passes the old and new price to
                                    ' DispatchGridFirstSalePriceUpdate and returns.
                                    DispatchGridFirstSalePriceUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(ItemID), ItemName, ItemSarPay, OBJ.ToDec(SumSarPay_past))
                                    Exit Sub
                                End If


                                If FastEditMode = False Then
                                    Dim SarPay As Double = 0
                                    Dim AO_T_Dt = OBJ.GetDataTable("SELECT ItemID, UnitName, UnitID, UnitKmia, UnitSar FROM TblUnity WHERE UnitDefult<>1 AND " & _
                                                                   "ItemID=" & ItemID & "")
                                    If Not IsNothing(AO_T_Dt) AndAlso AO_T_Dt.Rows.Count > 0 AndAlso Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 1 AndAlso _
                                        DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تحديث أسـعـار الوحدات الإضافية للصنف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then

                                        For P As Integer = 0 To AO_T_Dt.Rows.Count - 1
                                            If IsDBNull(AO_T_Dt.Rows(P)("UnitSar")) Then
                                                AO_T_Dt.Rows(P)("UnitSar") = 0.0
                                            End If

                                            Dim Muhama17Name As Object = AO_T_Dt.Rows(P)("UnitName")
                                            Dim Muhama17Sar As Object = OBJ.ToDec(AO_T_Dt.Rows(P)("UnitSar"))
                                            Dim Muhama17Kmia As Object = OBJ.ToDec(AO_T_Dt.Rows(P)("UnitKmia"))

                                            Dim NewPrice = XtraInputBox.Show("الـرجـاء إدخـال سعر " & "[ " & Muhama17Name & " ] ...", "تغيير سعر " & "[ " & Muhama17Name & " ] ", Muhama17Sar)
                                            If Not IsNothing(NewPrice) Then
                                                If NewPrice.ToString.Trim = "" Then Continue For

                                                SarPay = CalcQema(NewPrice)

                                                Dim UnitUpdPrice = "UPDATE TblUnity SET " & _
                                                    "UnitSar=" & SarPay & " WHERE ItemID=" & AO_T_Dt.Rows(P)("ItemID") & " AND " & _
                                                    "UnitID=" & OBJ.ToDec(AO_T_Dt.Rows(P)("UnitID")) & ""

                                                ERR &= vbNewLine & RunInvoiceMovementCellSql(UnitUpdPrice)


                                                Dim ItmFirstPrice = "UPDATE TblUnity SET " & _
                                                    "UnitSar=" & NewSarPay & " WHERE ItemID=" & AO_T_Dt.Rows(P)("ItemID") & _
                                                    " AND UnitDefult=1"
                                                ERR &= vbNewLine & RunInvoiceMovementCellSql(ItmFirstPrice)

                                            End If

                                        Next
                                        If ERR.Trim <> "" Then
                                            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                        End If

                                    End If
                                End If

                                ' The history text keeps the old and new first price, and the row
                                ' is refreshed afterwards so the grid shows the new value.
                                Dim AddedR As Object = "تعديل سعر البيع الأول للصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                    " في [ " & LblTitel.Text & " ] " & _
                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                    " من: [ " & ItemSarPay & " ] إلى: [ " & SumSarPay_past & " ] " & _
                                    " عند الساعة: " & Now() & " "
                                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل سعر بيع صنف", AddedR)
                                FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)

                            End If
                        End If

                        'سعر البيع الثاني---------------------------
                    ElseIf END_ColName = colItemSarPayJ.Name Then

                        Dim ItemID = GridView1.GetFocusedRowCellDisplayText(colItemID)
                        Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                        If Not ItemID = 0 Then
                            ' Second sale price branch, read from colItemSarPayJ. Fast mode writes
                            ' the new value to TblItem.ItemSarJ, an item-level price rather than a
                            ' field of this line.
                            Dim ItemSarPay = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSarPayJ))
                            Dim NewSarPay As Object
                            If FastEditMode Then
                                NewSarPay = FastEditValue
                            Else
                                NewSarPay = XtraInputBox.Show("الـرجـاء إدخـال سعر البيع الثاني...", "سعر البيع الثاني", ItemSarPay)
                            End If

                            If Not IsNothing(NewSarPay) Then
                                If NewSarPay.ToString.Trim = "" Then Exit Sub
                                NewSarPay = CalcQema(NewSarPay)


                                Dim SumSarPay_past = NewSarPay

                                If FastEditMode = True Then
                                    ERR = RunInvoiceMovementCellSql("UPDATE TblItem SET ItemSarJ=" & NewSarPay & " WHERE ItemID=" & ItemID)
                                    Dim OtherUnitSarUpd = "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1 AND ItemID=" & ItemID
                                    ERR &= vbNewLine & RunInvoiceMovementCellSql(OtherUnitSarUpd)

                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If
                                Else
                                    ' Prompt mode sends the old and new values to
                                    ' DispatchGridSecondSalePriceUpdate and returns. The history
                                    ' entry and row refresh below run only in fast mode.
                                    DispatchGridSecondSalePriceUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(ItemID), ItemName, ItemSarPay, OBJ.ToDec(SumSarPay_past))
                                    Exit Sub
                                End If

                                Dim AddedR As Object = "تعديل سعر البيع الثاني للصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                    " في [ " & LblTitel.Text & " ] " & _
                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                    " من: [ " & ItemSarPay & " ] إلى: [ " & SumSarPay_past & " ] " & _
                                    " عند الساعة: " & Now() & " "
                                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل سعر بيع صنف", AddedR)
                                FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)
                            End If
                        End If


                        'سعر البيع الثالث---------------------------
                    ElseIf END_ColName = colItemSarPayJJ.Name Then

                        Dim ItemID = GridView1.GetFocusedRowCellDisplayText(colItemID)
                        Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                        If Not ItemID = 0 Then
                            ' Third sale price branch, read from colItemSarPayJJ. Fast mode writes
                            ' only TblItem.ItemSarJJ and makes no TblUnity update.
                            Dim ItemSarPay = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSarPayJJ))
                            Dim NewSarPay As Object
                            If FastEditMode Then
                                NewSarPay = FastEditValue
                            Else
                                NewSarPay = XtraInputBox.Show("الـرجـاء إدخـال سعر البيع الثالث...", "سعر البيع الثالث", ItemSarPay)
                            End If

                            If Not IsNothing(NewSarPay) Then
                                If NewSarPay.ToString.Trim = "" Then Exit Sub
                                NewSarPay = CalcQema(NewSarPay)


                                Dim SumSarPay_past = NewSarPay

                                If FastEditMode = True Then
                                    ERR = RunInvoiceMovementCellSql("UPDATE TblItem SET ItemSarJJ=" & NewSarPay & " WHERE ItemID=" & ItemID)
                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If
                                Else
                                    ' Prompt mode hands the change to
                                    ' DispatchGridThirdSalePriceUpdate and returns before the
                                    ' history entry.
                                    DispatchGridThirdSalePriceUpdate(OBJ.ToDec(IDNumber), OBJ.ToDec(ItemID), ItemName, ItemSarPay, OBJ.ToDec(SumSarPay_past))
                                    Exit Sub
                                End If

                                Dim AddedR As Object = "تعديل سعر البيع الثالث للصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                    " في [ " & LblTitel.Text & " ] " & _
                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                    " من: [ " & ItemSarPay & " ] إلى: [ " & SumSarPay_past & " ] " & _
                                    " عند الساعة: " & Now() & " "
                                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل سعر بيع صنف", AddedR)
                                FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)
                            End If
                        End If

                        'نسبة المنتج---------------------------
                    ElseIf END_ColName = colMontajItemNisba.Name Then
                        ' A product share can only be set when the invoice has a work order
                        ' (GarmetraAmalID).
                        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub

                        ' This is the work-order cost: the sum of ma − da over TblQaid rows for
                        ' this GarmetraAmalID that are neither waiting nor deleted. While that sum is
                        ' zero, the product share cannot be edited.
                        Dim TreeMelsavel As Object = _
                            "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE " & _
                            " GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND a.DocumentWait<>1 AND a.Del<>1"
                        If OBJ.ToDec(OBJ.GetValue(TreeMelsavel, "TreeMelsavel")) = 0 Then
                            XtraMessageBox.Show("الرجاء التأكد تكلفة أمر العـمـل أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        Dim ItemID = GridView1.GetFocusedRowCellDisplayText(colItemID)
                        Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
                        If Not ItemID = 0 Then
                            Dim MontajItemNisba = GridView1.GetFocusedRowCellDisplayText(colMontajItemNisba)
                            Dim FieldText = ""
                            Dim NewValue As Object = Nothing
                            If FastEditMode Then
                                NewValue = FastEditValue
                            Else
                                NewValue = XtraInputBox.Show("الـرجـاء إدخـال نسـبـة المنتج .", "نسـبـة المنتج", MontajItemNisba)
                            End If
                            ' A cancelled prompt, or a Nothing fast value, becomes empty text,
                            ' which ends the edit without a write.
                            If IsNothing(NewValue) Then NewValue = ""

                            ' A percent sign is stripped before CalcQema, so 25 and 25% are read
                            ' the same way.
                            Dim Stitter = NewValue.ToString.Replace("%", "").Trim

                            If Stitter <> "" Then
                                Dim MathM = CalcQema(Stitter)
                                If Not IsNothing(MathM) Then
                                    Dim price1 As Decimal = OBJ.ToDec(MathM)
                                    ' Values under 1 are taken as fractions and scaled by 100:
                                    ' 0.25 becomes 25, while 40 stays 40. The stored text has one
                                    ' decimal and a percent sign, as in 25.0 %.
                                    If price1 < 1 Then
                                        price1 *= 100
                                    End If
                                    FieldText = OBJ.ToDec(price1, "0.0") & " %"
                                    ' MontajItemNisba is stored as quoted text. On FormType_Number
                                    ' 10 the paired row gets the same text.
                                    ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET MontajItemNisba='" & FieldText & "' " & _
                                        " WHERE IDNumber=" & IDNumber)
                                    If FormType_Number = 10 Then
                                        ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET MontajItemNisba='" & FieldText & "' " & _
                                            " WHERE IDNumber=" & IDNumber + 1)
                                    End If
                                    If ERR.Trim <> "" Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                                    End If

                                    Dim AddedR As Object = "تعديل وحدة الصنف: [ " & ItemID & " - " & ItemName & " ] " & _
                                            " في [ " & LblTitel.Text & " ] " & _
                                            "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                            " من: [ " & MontajItemNisba & " ] إلى: [ " & FieldText & " ] " & _
                                            " عند الساعة: " & Now() & " "
                                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل وحدة الصنف", AddedR)
                                    FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)
                                End If
                            End If
                        End If

                        'بيان المنتج
                    ElseIf END_ColName = colItemBayan.Name Then

                        ' Statement branch. The value is free text and may be blank, which clears
                        ' the statement. A Nothing fast value also becomes empty text.
                        Dim ItemID = GridView1.GetFocusedRowCellDisplayText(colItemID)
                        Dim ItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)
                        Dim Val = GridView1.GetFocusedRowCellDisplayText(colItemBayan)
                        If Not ItemID = 0 Then
                            Dim NewSarPay As String = ""
                            If FastEditMode Then
                                If IsNothing(FastEditValue) Then
                                    NewSarPay = ""
                                Else
                                    NewSarPay = FastEditValue.ToString
                                End If
                            Else
                                Dim FrmTrim As New FrmMultiLineInputBox
                                FrmTrim.Text = "تغيير بيان المنتج"
                                FrmTrim.LblText.Text = "الـرجـاء إدخـال بيان المنتج في الفـاتورة..."
                                FrmTrim.TempReturnedText = Val
                                Try
                                    FrmTrim.ShowDialog()
                                    ' Only the literal Cancel result aborts. Any other text, empty
                                    ' included, is written.
                                    If FrmTrim.TempReturnedText = "Cancel" Then Exit Sub
                                    NewSarPay = FrmTrim.TempReturnedText.ToString
                                Finally
                                    FrmTrim.Dispose()
                                End Try
                            End If


                            ' The statement is quoted by InvoiceCellSqlText and written to this
                            ' line, and to the paired row on FormType_Number 10. It is then logged
                            ' with the old and new text before the row is refreshed.
                            ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET ItemBayan=" & InvoiceCellSqlText(NewSarPay) & "  WHERE IDNumber=" & IDNumber)
                            If FormType_Number = 10 Then
                                ERR = RunInvoiceMovementCellSql("UPDATE TblFatoraHaraka SET ItemBayan=" & InvoiceCellSqlText(NewSarPay) & "  WHERE IDNumber=" & IDNumber + 1)
                            End If
                            If ERR.Trim <> "" Then
                                FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView1_DoubleClick", Me, ERR, "")
                            End If

                            Dim AddedR As Object = "تعديل بيان المنتج: [ " & ItemID & " - " & ItemName & " ] " & _
                                    " في [ " & LblTitel.Text & " ] " & _
                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & _
                                    " من: [ " & Val & " ] إلى: [ " & NewSarPay & " ] " & _
                                    " عند الساعة: " & Now() & " "
                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل بيان المنتج", AddedR)
                            FillGrid("", IDNumber, FastEditMode, FatoraGridRefreshMode.SingleRow)

                        End If

                    End If
                End If
            End If
        End If

    End Sub

End Class
