' Row-style handlers shade grid rows from cell values: gift and marble-group rows, lines priced at
' or below scaled cost, storeless rows, and rows by invoice type or waiting state. Other handlers
' load a returned invoice or one of its lines into this form, edit the line total, and clear the
' cost and profit read-outs. The cost check divides by the CurrSarf value, so a zero is replaced
' with 1, either at once or by one deferred write. The `_itemCostDisplayVersion` and
' `_invoiceProfitDisplayVersion` counters are bumped each time their read-outs are cleared.
' `SkipEvent` is raised around programmatic writes to Sum and CurrSar.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Properties"




#End Region


#Region "Row_Style" 'تنسيق الخلايا'
    ''' <summary>
    ''' Styles each GridView1 row in two stages. Gift-parent and marble-group rows first get a
    ''' tinted background and the child-row font. Then, for most form types, any line whose price is
    ''' at or below its scaled cost gets a coral gradient end colour.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle


        ' Negative handles belong to group or special rows, which have no data row to inspect.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub

        ' GetDataRow can return Nothing, so each flag below tests for it before reading columns.
        Dim standaloneGridRow As DataRow = GridView1.GetDataRow(e.RowHandle)

        ' A row counts as a gift parent only when its table has GiftOfIDNumber and the value
        ' converts to more than zero.
        Dim isGiftParentFromGrid As Object =
            standaloneGridRow IsNot Nothing AndAlso standaloneGridRow.Table.Columns.Contains("GiftOfIDNumber") _
            AndAlso OBJ.ToDec(standaloneGridRow("GiftOfIDNumber")) > 0

        ' A marble-group child must not be a gift parent, must have a non-null MarbleGroupID and
        ' ExpenseItemType 1, and must not be flagged as a base line (MarbleBaseLine absent or not
        ' 1).
        Dim containsMarbleGroupFromGrid As Object =
        Not isGiftParentFromGrid AndAlso
        standaloneGridRow IsNot Nothing AndAlso
        standaloneGridRow.Table.Columns.Contains("MarbleGroupID") AndAlso
        Not standaloneGridRow.IsNull("MarbleGroupID") AndAlso
        standaloneGridRow.Table.Columns.Contains("ExpenseItemType") AndAlso
        OBJ.ToDec(standaloneGridRow("ExpenseItemType")) = 1 AndAlso
        (Not standaloneGridRow.Table.Columns.Contains("MarbleBaseLine") OrElse
         OBJ.ToDec(standaloneGridRow("MarbleBaseLine")) <> 1)



        ' Both kinds get a background blended 8% from the window colour toward the text colour.
        ' BackColor and BackColor2 are set to the same value so the row shows no gradient.
        If isGiftParentFromGrid OrElse containsMarbleGroupFromGrid Then
            Dim giftBg As System.Drawing.Color = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.WindowTextColor, 0.08F)
            e.Appearance.BackColor = giftBg
            e.Appearance.BackColor2 = giftBg

            Dim giftFont As Font = ChildRowFont()
            If giftFont IsNot Nothing Then e.Appearance.Font = giftFont
            ' Gift parents stop here. Marble-group rows go on to the cost check, which can still
            ' replace BackColor2 with coral.
            If isGiftParentFromGrid Then Exit Sub
        End If



        ' Form types 1, 3, 5 and 17 skip the cost check, so their rows keep only the styling
        ' above.
        If FormType_Number <> 1 And FormType_Number <> 3 And FormType_Number <> 5 And FormType_Number <> 17 Then
            ' The check runs when no user row is loaded or the user's BarItem value is non-zero.
            If IsNothing(UserDr) OrElse UserDr("BarItem") <> 0 Then

                ' CurrSarf is the divisor in the cost formula below, so a zero value (Decimal
                ' Nothing equals 0) must become 1.
                Dim MouseHoverItem As Decimal = OBJ.ToDec(CurrSarf.Text)
                If MouseHoverItem = Nothing Then
                    ' On the fast path the control text is not written during painting. The local
                    ' value becomes 1, and at most one deferred write is queued. The write is
                    ' guarded by `_currSarfFixPosted` and rechecks the text before setting it.
                    If _gridMoveFastPath Then
                        MouseHoverItem = 1
                        If Not _currSarfFixPosted AndAlso IsHandleCreated Then
                            _currSarfFixPosted = True
                            BeginInvoke(CType(Sub()
                                                  _currSarfFixPosted = False
                                                  If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
                                              End Sub, MethodInvoker))
                        End If
                    Else
                        ' Off the fast path the text is corrected immediately and read back as the
                        ' divisor.
                        CurrSarf.Text = 1
                        MouseHoverItem = OBJ.ToDec(CurrSarf.Text)
                    End If
                End If

                ' Only evaluate if item is not offer-related
                Dim IsItemOnPay As Boolean = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colItemOnPay)) = 0
                ' Stays False for rows whose ItemOnPay converts to non-zero, so those rows never
                ' get the coral colour.
                Dim IsLowerThanCost As Boolean = False

                ' Only apply condition if it is NOT an offer item
                If IsItemOnPay Then
                    ' Price, cost and unit quantity are converted to decimals from the row's cell
                    ' values, not its display text.
                    Dim CurrSarItem As Object = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colCurrSar))
                    Dim CostMain_Buy As Object = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colItemCost))
                    Dim UnitKmia As Object = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colUnitKmia))
                    ' The cost is scaled as cost / CurrSarf × unit quantity. Example: cost 10,
                    ' CurrSarf 2, quantity 3 gives 15, so a price of 15 or less is flagged.
                    Dim ComputeResult As Object = (CostMain_Buy / MouseHoverItem) * UnitKmia
                    IsLowerThanCost = CurrSarItem <= ComputeResult
                End If

                ' Apply styling only if not offer, and condition met
                If IsItemOnPay Then
                    If IsLowerThanCost Then
                        ' The half-transparent coral goes only into BackColor2, the gradient end,
                        ' and the method returns so the reset below does not undo it.
                        e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
                        Exit Sub
                    End If
                End If
                ' Otherwise the gradient end matches the background. For marble rows this is the
                ' blended tint set above.
                e.Appearance.BackColor2 = e.Appearance.BackColor

            End If
        End If
    End Sub
    ''' <summary>
    ''' Rows whose ItemStoreID display text converts to 0 get a light-blue gradient end; all others
    ''' show a flat background. This applies only when no user row is loaded or BarItem is non-zero.
    ''' </summary>
    Private Sub GridView5_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView5.RowStyle

        If GridView5.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub

        If IsNothing(UserDr) OrElse UserDr("BarItem") <> 0 Then


            Dim IsItemStore As Boolean = OBJ.ToDec(GridView5.GetRowCellDisplayText(e.RowHandle, colItemStoreID)) = 0
            If IsItemStore Then
                e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightBlue)
            Else
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If

        End If
    End Sub
    ''' <summary>
    ''' Colours GridView7 rows by invoice type and waiting state. Type 2 takes priority over the
    ''' waiting flag.
    ''' </summary>
    Private Sub GridView7_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView7.RowStyle
        If GridView7.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' A non-numeric DocumentWait cell is written back as 0, so this style handler also changes
        ' the row data.
        If Not IsNumeric(GridView7.GetRowCellDisplayText(e.RowHandle, colDocumentWait)) Then GridView7.SetRowCellValue(e.RowHandle, colDocumentWait, 0)


        ' Invoice type 2 is shown light blue and returns early, so the DocumentWait test below
        ' never applies to it.
        If OBJ.ToDec(GridView7.GetRowCellDisplayText(e.RowHandle, colFatoraType)) = 2 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightBlue)
            Exit Sub
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If


        ' A DocumentWait value of 1 is shown orange; any other value gets a flat background.
        If OBJ.ToDec(GridView7.GetRowCellDisplayText(e.RowHandle, colDocumentWait)) = 1 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

    End Sub
#End Region


#Region "View"

    ''' <summary>
    ''' Loads the double-clicked returned line into the item-entry area. It passes the line's item
    ''' ID, price and unit to BtnEnter_Click after clearing the current item details.
    ''' </summary>
    Private Sub GridView3_DoubleClick(sender As Object, e As EventArgs) Handles GridView3.DoubleClick
        Try
            Dim ItemId As Object
            Dim CurrSar As Object


            ItemId = OBJ.ToDec(GridView3.GetFocusedRowCellDisplayText(colItemID_Mardod))
            CurrSar = OBJ.ToDec(GridView3.GetFocusedRowCellDisplayText(colSar_Mardod))
            Dim UnitId As Object
            UnitId = OBJ.ToDec(GridView3.GetFocusedRowCellDisplayText(colUnitID_Mardod))

            ' A zero item ID means an empty or unreadable row, so nothing is loaded.
            If ItemId = 0 Then
                Exit Sub
            End If

            ClearItemDetails(False)

            BtnEnter_Click(Nothing, Nothing, ItemId, CurrSar, UnitId)
        Catch ex As Exception
            ' Any failure, including one inside BtnEnter_Click, is reported through the shared
            ' error dialog instead of propagating.
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.GridView3_DoubleClick", Me, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Leaving either field clears both read-outs. The version counter is bumped atomically first,
    ''' so its value changes on every clear.
    ''' </summary>
    Private Sub ShowItemCost_MouseLeave(sender As Object, e As EventArgs) Handles ShowItemCost.MouseLeave, ItemLastSarShra.MouseLeave
        Interlocked.Increment(_itemCostDisplayVersion)
        ShowItemCost.Text = "0.000"
        ItemLastSarShra.Text = ""
    End Sub
    ''' <summary>
    ''' Clears the same read-outs after a delay, then disables the timer so it fires once per
    ''' enabling.
    ''' </summary>
    Private Sub TimerShowItemCost_Tick(sender As Object, e As EventArgs) Handles TimerShowItemCost.Tick
        Interlocked.Increment(_itemCostDisplayVersion)
        ShowItemCost.Text = "0.000"
        ItemLastSarShra.Text = ""

        TimerShowItemCost.Enabled = False
    End Sub
    ''' <summary>
    ''' Clears the profit read-out and bumps its own counter, separate from the item-cost one.
    ''' </summary>
    Private Sub ShowFatoraRebah_MouseLeave(sender As Object, e As EventArgs) Handles ShowFatoraRebah.MouseLeave
        Interlocked.Increment(_invoiceProfitDisplayVersion)
        ShowFatoraRebah.Text = "0.000"
    End Sub
    Private Sub TimerShowFatoraRebah_Tick(sender As Object, e As EventArgs) Handles TimerShowFatoraRebah.Tick
        Interlocked.Increment(_invoiceProfitDisplayVersion)
        ShowFatoraRebah.Text = "0.000"
        TimerShowFatoraRebah.Enabled = False
    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' Lets a permitted user type a new line total and derives the unit price from it. When no user
    ''' row is loaded, the permission check is skipped.
    ''' </summary>
    Private Sub Sum_DoubleClick(sender As Object, e As EventArgs, Optional TempKeyChar As Decimal = Nothing) Handles Sum.DoubleClick
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        Dim Total = Me.Sum.Text


        ' A non-zero TempKeyChar seeds the input box instead of the current total. A zero cannot
        ' act as a seed because Decimal Nothing equals 0.
        If TempKeyChar <> Nothing Then
            Total = TempKeyChar
        End If

        Dim Msg = XtraInputBox.Show("الـرجـاء إدخـال المجمـوع...", "المجموع", Total)

        If Not IsNothing(Msg) AndAlso (Msg.ToString.Trim <> "") Then

            ' The entered text goes through CalcQema before being converted.
            Msg = CalcQema(Msg)

            ' SkipEvent is raised while Sum and CurrSar are written together and lowered
            ' afterwards.
            SkipEvent = True
            Me.Sum.Text = OBJ.ToDec(Msg, "n3")
            ' Unit price is total / FatoraKmia, with 6 decimals for form types 2 and 14 and 3
            ' otherwise. Example: total 100 over quantity 3 gives 33.333, or 33.333333 for those
            ' types.
            Me.CurrSar.Text = OBJ.ToDec(Msg / OBJ.ToDec(FatoraKmia.Text), If(FormType_Number = 2 OrElse FormType_Number = 14, "n6", "n3"))
            SkipEvent = False


            ' Focus returns to Sum with its text selected, ready for another entry.
            Me.Sum.Select()
            Me.Sum.SelectAll()


        End If
    End Sub


#Region "Slect Fatora Mardod"
    ''' <summary>
    ''' Finds a returned invoice and loads it into the returns tab. A left click, or a call with e =
    ''' Nothing and an optional ID, works from a typed number; a right click browses invoices of a
    ''' chosen book. Both paths end by loading the invoice and logging a history entry.
    ''' </summary>
    Private Sub BtnSelectMardodFatora_MouseDown(sender As Object, e As MouseEventArgs, Optional TempFatoraID As String = "") Handles BtnSelectMardodFatora.MouseDown
        Try
            Dim DocumentType As Integer = 0
            Dim PageTitle As String

            ' A Nothing argument for e lets code call this without a mouse event, using
            ' TempFatoraID if one is given.
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                If TempFatoraID.Trim = "" Then
                    TempFatoraID = XtraInputBox.Show("الـرجـاء إدخـال رقـم الـفـاتـورة...", "الـبـحـث عـن الـفـاتـورة", "")


                    If IsNothing(TempFatoraID) OrElse TempFatoraID.ToString.Trim = "" Then
                        Exit Sub
                    End If
                End If


                DocumentType = FormTypeMardod_Number


                ' Input of the form "book-number" gives the document type directly. For example,
                ' "3-125" gives DocumentType 3 and invoice 125, and the book lookup is skipped.
                If TempFatoraID.Contains("-") Then
                    DocumentType = OBJ.ToDec(TempFatoraID.Split("-")(0))
                    TempFatoraID = OBJ.ToDec(TempFatoraID.Split("-")(1))
                Else
                    Dim Dt As New DataTable

                    If FormTypeMardod_Number <> 0 Then
                        Dim BookConditions = VelratoBranchScope.BookCondition("BranchID")
                        ' A user number of 0 skips the group filter, so every book in branch scope
                        ' is offered.
                        If OBJ.ToDec(TelvaBexModule.User) <> 0 Then BookConditions &= " And SheetID In (Select SheetID FROM TblGroupAndSheet WHERE GroupNo=(Select GroupNo FROM TblUser WHERE UserNo=" & TelvaBexModule.User & "))"
                        Dt = OBJ.GetDataTable("Select * FROM TblSheet WHERE Del<>1 And DocumentType=" & FormTypeMardod_Number & BookConditions)

                        If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Then
                            XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                        Else
                            Dim CountTable = Dt.Rows.Count
                            ' With several books the user picks one; with exactly one it is chosen
                            ' automatically.
                            If CountTable > 1 Then
                                Dim FrmSearch = New FrmSearch
                                Dim SheetsQuery = "Select SheetID As i, SheetID As no, SheetName As name, TblNoName As Col5 FROM TblSheet WHERE Del<>1 And DocumentType=" & FormTypeMardod_Number & BookConditions & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")

                                FrmSearch.Query = SheetsQuery
                                FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                                FrmSearch.Height = 400
                                FrmSearch.Text = "الـرجـاء إخـتـيـار دفـتـر"

                                Try
                                    FrmSearch.ShowDialog()
                                    ' Closing the picker without a choice leaves ReturnedNo as
                                    ' Nothing, which aborts with a warning.
                                    If FrmSearch.ReturnedNo = Nothing Then
                                        XtraMessageBox.Show("يجب إختيار دفتر أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                                    Else
                                        DocumentType = OBJ.ToDec(FrmSearch.ReturnedNo)
                                    End If
                                Finally
                                    FrmSearch.Dispose()
                                End Try

                            ElseIf CountTable = 1 Then
                                DocumentType = OBJ.ToDec(Dt.Rows(0)("SheetID"))
                            End If
                        End If
                    Else
                        XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                    End If

                    ' A document type of 0 means no book was resolved, so the invoice lookup is
                    ' not attempted.
                    If DocumentType = Nothing Then
                        XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                    End If

                End If

                ' The invoice must exist under the resolved book and not be marked deleted.
                Dim Query = "Select FatoraID FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(TempFatoraID) & "  And DocumentType=" & DocumentType & " And Del<>1 "

                If OBJ.CheckRecordExsist(Query) = False Then
                    XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                End If
            ElseIf e.Button = MouseButtons.Right Then

                Dim BookNo = 0
                Dim BookName = ""
                Dim BookCol5 = ""
                ' The right-click path always lists books of document type 1, whatever this form's
                ' return type is.
                Dim SheetDocumentType = "1"

                Dim Dt As New DataTable

                Dim FrmSearchFatora As FrmSearchFatora

                ' This path is gated on FormType_Number, unlike the left-click path, which checks
                ' FormTypeMardod_Number.
                If FormType_Number <> 0 Then
                    Dim BookConditions = VelratoBranchScope.BookCondition("BranchID")
                    If OBJ.ToDec(TelvaBexModule.User) <> 0 Then BookConditions &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & TelvaBexModule.User & "))"
                    Dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & SheetDocumentType & BookConditions)

                    If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Then
                        XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                    Else
                        Dim CountTable = Dt.Rows.Count
                        If CountTable > 1 Then
                            Dim FrmSearch = New FrmSearch
                            Dim Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & SheetDocumentType & BookConditions & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                            FrmSearch.Query = Query
                            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                            FrmSearch.Height = 400
                            FrmSearch.Text = "الـرجـاء إخـتـيـار دفـتـر"

                            Try
                                FrmSearch.ShowDialog()
                                If FrmSearch.ReturnedNo = Nothing Then
                                    Exit Sub
                                Else
                                    BookNo = OBJ.ToDec(FrmSearch.ReturnedNo)
                                    BookName = FrmSearch.ReturnedName
                                    BookCol5 = FrmSearch.ReturnedCol5
                                End If
                            Finally
                                FrmSearch.Dispose()
                            End Try

                            ' Reloads the picked book's row, so the final check below confirms
                            ' that the chosen SheetID still exists and is not deleted.
                            Dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & BookNo)

                            If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Then
                                XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                            End If
                        ElseIf CountTable = 1 Then
                            BookNo = OBJ.ToDec(Dt.Rows(0)("SheetID"))
                            BookName = Dt.Rows(0)("SheetName")
                            BookCol5 = Dt.Rows(0)("TblNoName")
                        End If
                    End If
                Else
                    XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                End If

                ' A last guard covers an empty table or a zero book number from either branch.
                If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Or BookNo = Nothing Then
                    XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                End If

                ' The chosen book number is shown in FatoraDocumentType before any invoice is
                ' picked.
                FatoraDocumentType.Text = BookNo

                FrmSearchFatora = New FrmSearchFatora
                FrmSearchFatora.DocumentType_Sheet = BookNo
                Try
                    FrmSearchFatora.ShowDialog()
                    ' A FatoraID of 0 means the search dialog closed without a selection.
                    If FrmSearchFatora.FatoraID = 0 Then
                        Exit Sub
                    Else
                        DocumentType = BookNo
                        TempFatoraID = FrmSearchFatora.FatoraID
                    End If
                Finally
                    FrmSearchFatora.Dispose()
                End Try
            End If


            ' The tab caption is rebuilt from its Tag plus the invoice number, so Tag must hold
            ' the base caption.
            XtraTabPageMardodat.Text = XtraTabPageMardodat.Tag & " - رقـم: " & TempFatoraID
            Get_FatoraMardod(TempFatoraID, DocumentType)

            'Log history - view fatora
            PageTitle = "عرض " & XtraTabPageMardodat.Tag & "  رقم: [ " & TempFatoraID & " ]  في فاتورة [ " & LblTitel.Text & " ]  عند الساعة: " & Now() & " "
            ' The history entry is recorded under this form's own book and invoice ID, not under
            ' the returned invoice's.
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "عرض فاتورة", PageTitle)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmFatora.BtnSelectMardodFatora_MouseDown", Me, "", "")
        End Try
    End Sub
#End Region


#End Region


End Class
