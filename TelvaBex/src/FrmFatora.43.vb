' Handles line-level price and quantity editing on the invoice form. It offers to copy an edited
' price to other lines of the same item and unit, applies markup and rounding to a line price, and
' keeps base quantity, sum, cost, larger-unit quantity and dimension fields in step as their text
' changes. For production lines it picks a unit through a search dialog and resets the production
' quantity fields. Several TextChanged handlers write into each other's fields, so shared flags
' (SkipEvent, SkipEventClearCysarex, MaxUnitSyncLocked, _samePriceSpreadRunning) mark programmatic
' writes and suppress re-entry or side effects. The synchronous wrappers block on their async
' cores with GetAwaiter().GetResult().
Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports TelvaBex.ZaldaTor.Models
Imports TelvaBex.ZaldaTor.Modules

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Finds the edited row by its IDNumber, then gathers every other row with the same ItemID and
    ''' UnitID whose price differs from the new one. It asks the user and pushes the price to each
    ''' gathered line through SetSar, counting the lines that reported a write. The grid, invoice
    ''' totals and nisba are then refreshed once.
    ''' </summary>
    Private Sub OfferApplyPriceToSameItemLines(editedIDNumber As Long, newPrice As Decimal, Optional fastEditMode As Boolean = False)
        ' _samePriceSpreadRunning is True while the spread loop runs, so a call arriving during it
        ' exits instead of starting a nested spread.
        If _samePriceSpreadRunning OrElse IsDisposed OrElse Disposing Then Exit Sub
        If editedIDNumber = 0L OrElse IsManufacturingBatchUiActive Then Exit Sub
        If FormType_Number = 10 OrElse DonDocumentLable.Visible Then Exit Sub
        ' A saved invoice (FatoraID above zero) is only eligible while DocumentWait equals 1.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1 Then Exit Sub

        Try
            Dim editedRowHandle As Integer = -1
            Dim itemID As Long
            Dim unitID As Long

            ' Rows are matched by IDNumber rather than by a handle passed in, so the search works
            ' even if the grid was re-sorted since the edit.
            For RowIndex As Integer = 0 To GridView1.DataRowCount - 1
                If CLng(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colIDNumber))) = editedIDNumber Then
                    editedRowHandle = RowIndex
                    Exit For
                End If
            Next

            If editedRowHandle < 0 Then Exit Sub

            itemID = CLng(OBJ.ToDec(GridView1.GetRowCellValue(editedRowHandle, colItemID)))
            unitID = CLng(OBJ.ToDec(GridView1.GetRowCellValue(editedRowHandle, colUnitID)))

            If itemID = 0L Then Exit Sub

            ' These three lists are parallel: index i in each describes the same matched line.
            Dim matchedIDNumbers As New List(Of Long)()
            Dim matchedUnitKmia As New List(Of Decimal)()
            Dim matchedOldGridPrice As New List(Of Decimal)()

            For RowIndex As Integer = 0 To GridView1.DataRowCount - 1
                If RowIndex = editedRowHandle Then Continue For
                If CLng(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colItemID))) <> itemID Then Continue For
                If CLng(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colUnitID))) <> unitID Then Continue For
                ' Lines already at the new price are skipped, compared after rounding to 6 places;
                ' for example 10.5 against 10.5000001 rounds to a zero difference and is left out.
                If Math.Round(CDec(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colCurrSar))) - newPrice, 6) = 0D Then Continue For

                Dim otherIDNumber As Long = CLng(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colIDNumber)))
                If otherIDNumber = 0L OrElse otherIDNumber = editedIDNumber OrElse IsMarbleServiceLine(otherIDNumber) Then Continue For

                matchedIDNumbers.Add(otherIDNumber)
                matchedUnitKmia.Add(CDec(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colUnitKmia))))
                matchedOldGridPrice.Add(CDec(OBJ.ToDec(GridView1.GetRowCellValue(RowIndex, colCurrSar))))
            Next

            If matchedIDNumbers.Count = 0 Then Exit Sub

            ' The display text is used so the prompt shows the price as the grid formats it.
            Dim newPriceText As String = GridView1.GetRowCellDisplayText(editedRowHandle, colCurrSar)
            ' Button2 (No) is the default, so pressing Enter declines the spread.
            Dim answer = XtraMessageBox.Show(
                "تطبيق السعر " & newPriceText & " على " & CStr(matchedIDNumbers.Count) & " بند آخر للصنف نفسه؟",
                "تعديل السعر",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question,
                MessageBoxDefaultButton.Button2
            )

            If answer <> DialogResult.Yes Then Exit Sub

            Dim updatedCount As Integer = 0
            ' _fastGridSaveWrote is cleared before each SetSar call so a write by that call can be
            ' detected and counted; its previous value is restored in the Finally block.
            Dim previousFastGridSaveWrote As Boolean = _fastGridSaveWrote

            _samePriceSpreadRunning = True
            Try
                For LoopIndex As Integer = 0 To matchedIDNumbers.Count - 1
                    _fastGridSaveWrote = False

                    SetSar(matchedIDNumbers(LoopIndex), newPrice, matchedUnitKmia(LoopIndex), True, True, False, False, matchedOldGridPrice(LoopIndex))

                    If _fastGridSaveWrote Then updatedCount += 1
                Next
            Finally
                _fastGridSaveWrote = previousFastGridSaveWrote
                _samePriceSpreadRunning = False
            End Try

            ' The grid is rebuilt once after all lines are updated, passing the edited line's
            ' IDNumber, followed by the invoice table update and nisba recalculation.
            ClearItemDetails(fastEditMode)
            FillGrid("", CInt(editedIDNumber), fastEditMode, FatoraGridRefreshMode.Full)
            EditTblFatora(1, True)
            ApplyItemNisbaToFatora(0, "")

            ' A hint is shown only when some lines did not report a write, e.g. "3 of 5".
            If updatedCount < matchedIDNumbers.Count Then
                SaveStatus.ShowHint("طُبّق السعر على " & CStr(updatedCount) & " من " & CStr(matchedIDNumbers.Count) & " بند.")
            End If
        Catch ex As Exception
            ' Clears the spread flag on any failure so later price edits can offer a spread again.
            _samePriceSpreadRunning = False
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.OfferApplyPriceToSameItemLines", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the percentage held in AddSarNisba.Tag to the line price, then applies Taqreep when
    ''' AllowTaqreep is 1. Example: Tag 10 and price 50 gives 50 + round(0.10 × 50, 3) = 55.000.
    ''' </summary>
    Private Sub ApplyLinePriceMarkupAndRounding()
        If OBJ.ToDec(AddSarNisba.Tag) <> 0 Then
            CurrSar.Text = OBJ.ToDec(OBJ.ToDec(CurrSar.Text) + Math.Round((OBJ.ToDec(AddSarNisba.Tag) / 100) * OBJ.ToDec(CurrSar.Text), 3), "n3")
        End If

        If OBJ.ToDec(ProgDr("AllowTaqreep")) = 1 Then
            CurrSar.Text = OBJ.ToDec(Taqreep(CDec(OBJ.ToDec(CurrSar.Text))), "n3")
        End If
    End Sub

    Private Sub EntajUnitName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EntajUnitName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EntajUnitName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim FrmSearchDr As New FrmSearch
        Dim Query As Object
        ' Lists the units of the production item with their conversion factor and unit price
        ' multiplied by the item currency's rate, default unit first. With the LEFT JOIN, an item
        ' without a currency row gets a null price column.
        Query = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 FROM TblUnity a " &
                " JOIN TblItem b On a.ItemID=b.ItemID LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID" &
                " WHERE a.ItemID=" & OBJ.ToDec(EntajItemID.Text) & " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC"
        ' PreserveSourceOrder keeps the ORDER BY so the default unit stays on top in the dialog.
        FrmSearchDr.PreserveSourceOrder = True
        FrmSearchDr.Query = Query
        FrmSearchDr.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol5").Visible = True
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol6").Visible = True
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
        FrmSearchDr.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

        Try
            FrmSearchDr.ShowDialog()
            With FrmSearchDr
                ' If the dialog returns no selection, the method exits and the production fields
                ' are left unchanged.
                If .ReturnedNo <> False Then
                    EntajUnitID.Text = .ReturnedNo
                    EntajUnitName.Text = .ReturnedName
                    EntajUnitKmia.Text = .ReturnedCol5
                Else
                    Exit Sub
                End If
            End With
        Finally
            FrmSearchDr.Dispose()
        End Try

        ' A newly picked unit resets the production quantity to 1, sets base quantity to the unit
        ' factor, and zeroes the price before the Leave handler recomputes from these values.
        EntajFatoraKmia.Text = "1.000"
        EntajKmia.Text = EntajUnitKmia.Text
        EntajCurrSar.Text = "0.000"
        EntajFatoraKmia_Leave(Nothing, Nothing)

        EntajFatoraKmia.Select()
        EntajFatoraKmia.SelectAll()
    End Sub

    Private Sub EntajUnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles EntajUnitName.KeyDown
        ' Enter on an empty box, Up or Down opens the unit picker. Back or Delete clears all six
        ' production unit fields unless the editor is in Standard text style, where those keys
        ' edit text normally.
        If (e.KeyCode = Keys.Enter And EntajUnitName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EntajUnitName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EntajUnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            EntajUnitID.Text = ""
            EntajUnitName.Text = ""
            EntajUnitKmia.Text = ""
            EntajFatoraKmia.Text = ""
            EntajKmia.Text = ""
            EntajCurrSar.Text = ""
        End If
    End Sub

    Private Sub EntajUnitName_Click(sender As Object, e As EventArgs) Handles EntajUnitName.Click
        ' ButtonClick marks a delete-button press, and this consumes that mark so the same click
        ' does not also open the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EntajUnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then EntajUnitName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub CurrSar_TextChanged(sender As Object, e As EventArgs) Handles CurrSar.TextChanged
        If Not SkipEvent = True AndAlso OBJ.ToDec(UnitKmia.Text) <> 0 Then
            ' For these form types the per-base-unit cost is price × exchange rate ÷ unit factor.
            ' Example: price 12, rate 1, factor 12 gives 1.000000. A zero factor is excluded by
            ' the check above.
            If FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then
                ItemCost.Text = OBJ.ToDec((OBJ.ToDec(CurrSar.Text) * OBJ.ToDec(CurrSarf.Text)) / OBJ.ToDec(UnitKmia.Text), "n6")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on both price and quantity changes. Base quantity is invoice quantity × unit factor,
    ''' and sum is invoice quantity × price. Example: 3 units of factor 12 at 2.5 gives Kmia 36 and
    ''' Sum 7.500.
    ''' </summary>
    Private Sub CurrSar_FatoraKmia_TextChanged(sender As Object, e As EventArgs) Handles CurrSar.TextChanged,
        FatoraKmia.TextChanged
        If Not SkipEvent = True Then
            Kmia.Text = OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(UnitKmia.Text)
            Sum.Text = OBJ.ToDec(OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(CurrSar.Text), "n3")
        End If
    End Sub

    Private Sub FatoraKmia_TextChanged(sender As Object, e As EventArgs) Handles FatoraKmia.TextChanged
        ' While MaxUnitKmia_TextChanged writes FatoraKmia, this handler skips its own work,
        ' including clearing dimensions and writing back to MaxUnitKmia.
        ' CurrSar_FatoraKmia_TextChanged still updates Kmia and Sum for that write.
        If Not SkipEvent = True AndAlso MaxUnitSyncLocked Then Exit Sub

        If Not SkipEvent = True Then
            Kmia.Text = OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(UnitKmia.Text)
            Sum.Text = OBJ.ToDec(OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(CurrSar.Text), "n3")

            ' Typing a quantity directly clears the dimensions. Altol_TextChanged sets
            ' SkipEventClearCysarex, so its own write keeps them.
            If SkipEventClearCysarex = False Then
                Altol.Text = ""
                Alard.Text = ""
                Alertefa.Text = ""
                Aladad.Text = ""
            End If

            ' Shows the base quantity in the item's larger unit. The lock stops
            ' MaxUnitKmia_TextChanged from converting the value back into FatoraKmia. Example:
            ' Kmia 36 with a cached factor of 12 gives 3.000.
            If OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1 Then
                If OBJ.ToDec(ItemID.Text) <> 0 AndAlso LoadMaxUnitCache(0) Then
                    MaxUnitSyncLocked = True
                    Try
                        MaxUnitKmia.Text = Format(OBJ.ToDec(Kmia.Text) / MaxUnitCacheUnitKmia, "0.000")
                    Finally
                        MaxUnitSyncLocked = False
                    End Try
                End If
            End If

        End If
    End Sub

    Private Sub MaxUnitKmia_TextChanged(sender As Object, e As EventArgs) Handles MaxUnitKmia.TextChanged
        ' The lock is set while FatoraKmia_TextChanged writes MaxUnitKmia, so that write is not
        ' converted back.
        If MaxUnitSyncLocked Then Exit Sub
        If OBJ.ToDec(Sheet_ShowMaxUnityKmia) <> 1 Then Exit Sub
        If OBJ.ToDec(ItemID.Text) = 0 OrElse Not LoadMaxUnitCache(0) Then Exit Sub

        Dim targetMaxKmia = OBJ.ToDec(MaxUnitKmia.Text)

        MaxUnitSyncLocked = True
        Try
            ' If the line already uses the larger unit, the value is copied as is. Otherwise it is
            ' converted with the cached factor ÷ the line's unit factor, with the divisor floored
            ' at 0.000001. Example: factor 12, target 2, unit factor 3 gives 8.000.
            If MaxUnitCacheUnitID = OBJ.ToDec(UnitID.Text) Then
                FatoraKmia.Text = OBJ.ToDec(targetMaxKmia, "0.000")
            Else
                FatoraKmia.Text = OBJ.ToDec((MaxUnitCacheUnitKmia * targetMaxKmia) / Math.Max(OBJ.ToDec(UnitKmia.Text), CDec(0.000001)), "0.000")
            End If
        Finally
            MaxUnitSyncLocked = False
        End Try
    End Sub
    ''' <summary>
    ''' Invoice quantity is the product of the four dimension fields, with each zero or blank field
    ''' counted as 1. Example: length 2 and width 3 with the others blank gives 6.000.
    ''' SkipEventClearCysarex is raised around the write so FatoraKmia_TextChanged keeps the
    ''' dimensions.
    ''' </summary>
    Private Sub Altol_TextChanged(sender As Object, e As EventArgs) Handles Altol.TextChanged, Aladad.TextChanged, Alertefa.TextChanged, Alard.TextChanged
        ' Calls without a TextEdit sender, such as Nothing, do nothing.
        If IsNothing(TryCast(sender, TextEdit)) Then Exit Sub
        SkipEventClearCysarex = True

        Dim Altol_ = OBJ.ToDec(Altol.Text, "0.000")
        Dim Alard_ = OBJ.ToDec(Alard.Text, "0.000")
        Dim Alertefa_ = OBJ.ToDec(Alertefa.Text, "0.000")
        Dim Aladad_ = OBJ.ToDec(Aladad.Text, "0.000")

        If Altol_ = 0 And Alard_ = 0 And Alertefa_ = 0 And Aladad_ = 0 Then Aladad_ = 1
        If Altol_ = 0 Then Altol_ = 1
        If Alard_ = 0 Then Alard_ = 1
        If Alertefa_ = 0 Then Alertefa_ = 1
        If Aladad_ = 0 Then Aladad_ = 1

        Dim qantityTotal = Altol_ * Alard_ * Alertefa_ * Aladad_
        FatoraKmia.Text = OBJ.ToDec(qantityTotal, "0.000")

        SkipEventClearCysarex = False
    End Sub

    Private Sub entajSarFatoraKmia_TextChanged(sender As Object, e As EventArgs) Handles EntajFatoraKmia.TextChanged
        If Not SkipEvent = True Then
            TrackProductionQuantityText()
        End If
    End Sub

    Private Sub GridView1_ColumnPositionChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnPositionChanged
        ' The dimensions group is enabled only while the colAlertefa column is visible in the
        ' grid.
        If Not GridView1.Columns.ColumnByName(colAlertefa.Name).Visible Then
            GroupControl9.Enabled = False
        Else
            GroupControl9.Enabled = True
        End If
    End Sub

    Private Sub EntajItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles EntajItemName.KeyDown
        If EntajItemName.Enabled AndAlso Not EntajItemName.Properties.ReadOnly AndAlso BtnEntajSearchItem.Enabled Then
            If CanUseItemPicker() AndAlso e.KeyCode = Keys.Enter AndAlso EntajItemName.Text.Trim = "" Then
                BtnEntajSearchItem_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until the async item-entry core finishes.
    ''' </summary>
    Public Sub BtnEnter_Click(sender As Object, e As EventArgs, Optional SearchedItemID As Long = 0, Optional MardodSar As Double = 0, Optional MardodUnitID As Long = 0)
        EnterItemCoreAsync(False, SearchedItemID, MardodSar, MardodUnitID, Nothing).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' Runs item entry through RunTrackedUserItemEntryAsync and returns the task instead of
    ''' blocking.
    ''' </summary>
    Friend Function EnterUserSelectedItemAsync(selectedItemID As Long) As Task
        Return RunTrackedUserItemEntryAsync(Function()
                                                Return EnterItemCoreAsync(False, selectedItemID, 0, 0)
                                            End Function)
    End Function

    Private Sub EnsureFatoraItemNisbaSchema()
        EnsureFatoraItemNisbaSchemaAsync(False).GetAwaiter().GetResult()
    End Sub

    Private Function GetCustomerTreeNameForNisbaNote() As String
        Dim TempCustomerTreeName = TreeName.Text.Trim
        ' Keeps only the segment after the first hyphen: "12 - Name" gives "Name", and "A-B-C"
        ' gives "B".
        If TempCustomerTreeName.Contains("-") Then TempCustomerTreeName = TempCustomerTreeName.Split("-")(1).Trim
        Return TempCustomerTreeName
    End Function

    Private Function GetItemNisbaNote(TempNisbaQema As String, TempCustomerTreeName As String, TempItemID As Long, TempItemName As String, IncludeItemName As Boolean) As String
        Dim NisbaNote As String = ""
        Dim ItemNote As String = ""
        If IncludeItemName AndAlso TempItemID <> 0 Then
            ItemNote = " للصنف [ " & TempItemID & " - " & TempItemName.Trim & " ]"
        End If

        Dim FatoraNote = " من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]"
        ' A value containing "%" is treated as a percentage, using the part before the sign with 2
        ' decimals. Any other value is a fixed amount with 3 decimals.
        If TempNisbaQema.Contains("%") Then
            Dim NisbaPercent = OBJ.ToDec(TempNisbaQema.Split("%")(0), "0.00")
            NisbaNote = "نسبة [ " & NisbaPercent & " % ]" & ItemNote & FatoraNote
        Else
            Dim NisbaQema = OBJ.ToDec(TempNisbaQema, "0.000")
            NisbaNote = "قيمة [ " & NisbaQema & " ]" & ItemNote & FatoraNote
        End If

        If TempCustomerTreeName.Trim <> "" Then NisbaNote = NisbaNote & " - [ " & TempCustomerTreeName.Trim & " ]"
        ' Every comma in the finished note, including any inside item or customer names, becomes a
        ' space.
        Return NisbaNote.Replace(",", " ")
    End Function

    Private Function IsSetNisbaTreeByFatora() As Boolean
        Try
            ' Returns False when the settings row or the column is missing, and on any exception,
            ' so the feature is off unless explicitly set to 1.
            If IsNothing(ProgDr) OrElse IsNothing(ProgDr.Table) OrElse Not ProgDr.Table.Columns.Contains("SetNisbaTreeByFatora") Then Return False
            Return OBJ.ToDec(ProgDr("SetNisbaTreeByFatora")) = 1
        Catch
            Return False
        End Try
    End Function

    Private Sub ApplyItemNisbaToFatora(TempItemID As Long, TempItemName As String)
        ApplyItemNisbaToFatoraAsync(False, TempItemID, TempItemName).GetAwaiter().GetResult()
    End Sub

    Private Sub DeleteItemNisbaFromFatora(TempItemID As Long)
        ' Acts only for form type 1 on a saved invoice. It recomputes nisba for the whole invoice
        ' (item 0) rather than for the item passed in.
        If FormType_Number <> 1 Then Exit Sub
        If OBJ.ToDec(FatoraID.Text) = 0 Then Exit Sub

        ApplyItemNisbaToFatora(0, "")
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until the async save core finishes.
    ''' </summary>
    Private Sub BtnSaveItem_Click(sender As Object, e As EventArgs, Optional SkipSearchItem As Boolean = False)
        SaveItemCoreAsync(False, SkipSearchItem, Nothing).GetAwaiter().GetResult()
    End Sub


End Class
