' Builds a production receipt draft for a work order, recalculates stock balances for an item, and
' opens related document forms from the grid's context menu. SaveFatora first checks that an item
' is chosen. It then finds the receipt books the user may use, picking one itself or through a
' search dialog, asks for an expiry date when the item needs one, and hands a request to
' VelratoProductionReceiptService.CreateDraft. SetItemMelsavel rewrites the item's overall
' balance, its per-store balance and, when a date is given, its per-date balance from movement
' rows, adding any error text to the shared ERR field. Each of the three menu handlers puts the
' focused grid row's work order into GarmetraAmalID and runs GarmetraAmalID_KeyDown before it
' reads TreeCostID and opens FrmFatora with a form type number.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the document id that CreateDraft reports, or 0 when no item is chosen, no book is
    ''' available, the book choice is cancelled, the expiry date is invalid, or an exception is
    ''' caught, so callers can treat 0 as nothing created.
    ''' </summary>
    Public Function SaveFatora() As Long
        Try
            ' A zero or negative item id stops the method here, before any database work.
            If OBJ.ToDec(ItemID.Text, Nothing) <= 0 Then
                XtraMessageBox.Show("الرجاء اختيار المنتج أولاً.", "استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return 0
            End If
            ' A user number of 0 skips the role-group filter below, so every book inside the
            ' branch scope is listed.
            Dim CurrentUserNumber As Long = OBJ.ToDec(User, Nothing)
            Dim ConnectionString As String = OBJ.SQLconn.ConnectionString
            ' The same BranchCondition is appended to both book queries, so the one-row check and
            ' the search dialog see the same set of books.
            Dim BranchCondition As String = VelratoBranchScope.BookCondition("BranchID")

            If CurrentUserNumber <> 0 Then
                ' Limits books to sheets linked to any role group of the current user.
                BranchCondition &= " AND SheetID IN(SELECT gs.SheetID FROM TblGroupAndSheet gs WHERE gs.GroupNo IN(" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(CurrentUserNumber) & "))"
            End If
            Dim BooksData As DataTable = OBJ.GetDataTable("SELECT SheetID,SheetName,BranchID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=16" & BranchCondition & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID"))
            If BooksData Is Nothing OrElse BooksData.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يوجد دفتر استلام إنتاج متاح لهذا المستخدم.", "استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return 0
            End If
            Dim SheetNumber As Long
            ' With exactly one book no dialog is shown; with two or more the user picks one, and a
            ' closed dialog or an empty choice gives 0 and ends the save.
            If BooksData.Rows.Count = 1 Then
                SheetNumber = OBJ.ToDec(BooksData.Rows(0)("SheetID"), Nothing)
            Else
                Using Search As New FrmSearch
                    Search.Query = "SELECT SheetID AS i,SheetID AS no,SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=16" & BranchCondition & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                    Search.GridView1.Columns.ColumnByName("colName").Caption = "اسم الدفتر"
                    Search.Height = 400
                    Search.Text = "اختيار دفتر استلام الإنتاج"
                    Search.ShowDialog(Me)
                    SheetNumber = OBJ.ToDec(Search.ReturnedNo, Nothing)
                End Using
                If SheetNumber <= 0 Then Return 0
            End If
            Try
                ' Finds the chosen book in BooksData to get its branch, passing 0 when BranchID is
                ' null; any failure here is swallowed so the branch notice cannot stop the save.
                Dim SelectedDataRows As DataRow() = BooksData.Select("SheetID=" & SheetNumber.ToString(System.Globalization.CultureInfo.InvariantCulture))
                If SelectedDataRows.Length > 0 Then
                    Dim SheetBranchNumber As Long = If(IsDBNull(SelectedDataRows(0)("BranchID")), 0, OBJ.ToDec(SelectedDataRows(0)("BranchID"), Nothing))
                    VelratoBranchBookNotice.ShowOnce(Me, SheetNumber, SheetBranchNumber, SaveStatus, Nothing)
                End If
            Catch
            End Try
            ' TreeID is read from the TreeDr row's TreeID_TahtAltashgelCost column, so TreeDr must
            ' be loaded before this point; the other fields come from the form's text boxes
            ' through OBJ.ToDec.
            Dim Request As New VelratoProductionReceiptRequest() With {
                .SheetID = SheetNumber,
                .WorkOrderID = OBJ.ToDec(GarmetraAmalID.Text, Nothing),
                .TreeID = OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost"), Nothing),
                .TreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing),
                .StoreID = OBJ.ToDec(StoreID.Text, Nothing),
                .CurrencyID = SysCurrID,
                .UserNumber = CurrentUserNumber,
                .ItemID = OBJ.ToDec(ItemID.Text, Nothing),
                .ItemName = ItemName.Text.Trim,
                .UnitID = OBJ.ToDec(UnitID.Text, Nothing),
                .UnitFactor = OBJ.ToDec(UnitKmia.Text, Nothing),
                .Quantity = OBJ.ToDec(FatoraKmia.Text, Nothing),
                .BaseQuantity = OBJ.ToDec(Kmia.Text, Nothing),
                .Total = OBJ.ToDec(Sum.Text, Nothing),
                .WorkOrderName = GarmetraAmalName.Text.Trim
            }
            ' The expiry prompt appears only when the item's ItemHasSlahia value is nonzero.
            Dim HasSlahia As Long = OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(ItemHasSlahia,0) AS H FROM TblItem WHERE ItemID=" & Request.ItemID, "H"), Nothing)
            If HasSlahia <> 0 Then
                Dim SlahiaText As String = XtraInputBox.Show("هذا المنتج له تاريخ صلاحية. اكتب تاريخ الصلاحية بالشكل yyyy-MM-dd :", "تاريخ صلاحية المنتج", "")
                Dim SlahiaDate As Date
                ' The text is parsed with the invariant culture, so an entry such as 2026-12-31 is
                ' accepted; a cancelled box or unparseable text returns 0 and no draft is created.
                If SlahiaText Is Nothing OrElse Not Date.TryParse(SlahiaText.Trim(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, SlahiaDate) Then
                    XtraMessageBox.Show("لم يُدخل تاريخ صلاحية صحيح؛ لم يُنشأ مستند الاستلام. أعد المحاولة واكتب التاريخ مثل 2026-12-31.", "استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return 0
                End If
                Request.ExpiryDate = SlahiaDate
            End If
            ' CreateDraft can hand back an existing document, marked by WasExisting.
            Dim Result As VelratoProductionReceiptResult = VelratoProductionReceiptService.CreateDraft(ConnectionString, Request, Nothing)

            ' For an existing document no message is shown, but its FatoraID is still returned
            ' below.
            If Not Result.WasExisting Then
                XtraMessageBox.Show("تم إنشاء مسودة [ " & Result.SheetName & " ] رقم [ " & Result.FatoraID & " ]. يجب اعتماد الاستلام قبل إكمال أمر العمل.", "استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Return Result.FatoraID
        Catch ex As Exception
            ' Every exception is reported with its message and this method's name, and the method
            ' returns 0.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إنشاء مستند الاستلام: " & ex.Message, ex, "FrmGarmetraAmal.SaveFatora", Me, ex.Message, MessageBoxIcon.Error, "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' TempItemID defaults to Nothing, which is 0 for a Long. StoreID affects only the per-store
    ''' and per-date rows, while the overall balance covers all stores. Error text from each
    ''' statement is appended to ERR and shown once at the end.
    ''' </summary>
    Public Sub SetItemMelsavel(ByVal StoreID As Long, Optional ByVal TempItemID As Long = Nothing, Optional ByVal TempSlahiaDate As String = "")
        ' The wait form is opened and closed inside empty Try blocks, so a splash-screen failure
        ' cannot stop the recalculation.
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        Catch : End Try

        ' This rebuilds ItemMelsavel as the total of KmiaShra minus the total of KmiaPay over every
        ' store. Rows on stopped sheets, waiting documents and deleted documents are left out, as
        ' are the listed sheet types. For example, 10 in and 3 out gives 7. With no matching rows
        ' the SUM is NULL, which the next statement turns into 0.
        Dim SQL As String = "UPDATE TblItem SET ItemMelsavel=(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS ItemMelsavel FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=" & TempItemID & " AND ItemType<>1 AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND b.DocumentWait<>1 AND b.Del<>1 )  WHERE ItemID=" & TempItemID
        ERR += OBJ.SqlCommand(SQL, False)
        ERR += vbCrLf & OBJ.SqlCommand("UPDATE TblItem SET ItemMelsavel=0 WHERE ItemID=" & TempItemID & " AND ItemMelsavel IS NULL ", False)

        ' A parseable date is rewritten as yyyy-MM-dd so that different spellings of one date
        ' match the same rows, and quotes are doubled for the SQL literal; an empty string skips
        ' the whole per-date section.
        If IsDate(TempSlahiaDate) Then TempSlahiaDate = Format(CDate(TempSlahiaDate), "yyyy-MM-dd")
        TempSlahiaDate = Replace(TempSlahiaDate, "'", "''")
        If TempSlahiaDate <> "" Then
            ' The per-date row is replaced by a delete and then an insert. Its SlahiaMelsavel is
            ' KmiaShra minus KmiaPay for this item, date and store, with the same sheet and
            ' document exclusions as the overall balance, but without the ItemType<>1 filter.
            Dim SQL_ As String = "DELETE FROM TblSlahiaDate  WHERE ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "' AND StoreID=" & OBJ.ToDec(StoreID, Nothing) & " "
            ERR += vbCrLf & OBJ.SqlCommand(SQL_, False)
            Dim SQL_T As String = "INSERT INTO TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel) VALUES (" & TempItemID & ", '" & TempSlahiaDate & "', " & OBJ.ToDec(StoreID, Nothing) & ", " &
                                      "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS SlahiaMelsavel " &
                                          "FROM TblFatoraHaraka a JOIN TblFatora b " &
                                          "ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                                          "JOIN TblSheet s ON a.DocumentType=s.SheetID " &
                                          " WHERE a.ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "' AND a.StoreID=" & OBJ.ToDec(StoreID, Nothing) & " " &
                                          " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " &
                                          "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 " &
                                          "AND b.DocumentWait<>1 AND b.Del<>1 ) )"
            ERR += vbCrLf & OBJ.SqlCommand(SQL_T, False)
            ' This UPDATE has no StoreID filter, so it sets to 0 any NULL balance for this item
            ' and date in every store.
            Dim SQL__ As String = "UPDATE TblSlahiaDate SET SlahiaMelsavel=0 WHERE ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "'  AND SlahiaMelsavel IS NULL "
            ERR += vbCrLf & OBJ.SqlCommand(SQL__, False)
        End If

        ' The per-store row is replaced in the same way, with no ItemType filter; for example, 10
        ' received and 3 issued at this store give a StoreMelsavel of 7, and no rows give NULL,
        ' which the UPDATE below turns into 0.
        ERR += vbCrLf & OBJ.SqlCommand("DELETE FROM TblStoreItem  WHERE ItemID=" & TempItemID & " AND StoreID=" & OBJ.ToDec(StoreID, Nothing) & " ", False)
        Dim SQL2 As String = "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel) VALUES (" & OBJ.ToDec(StoreID, Nothing) & ", " & TempItemID & ", " &
                                      "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS StoreMelsavel " &
                                          "FROM TblFatoraHaraka a JOIN TblFatora b " &
                                          "ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                                          "JOIN TblSheet s ON a.DocumentType=s.SheetID " &
                                          " WHERE a.ItemID=" & TempItemID & " AND a.StoreID=" & OBJ.ToDec(StoreID, Nothing) & " " &
                                          " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 " &
                                          "AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 " &
                                          "AND b.DocumentWait<>1 AND b.Del<>1 ) )"

        ERR += vbCrLf & OBJ.SqlCommand(SQL2, False)

        ERR += vbCrLf & OBJ.SqlCommand("UPDATE TblStoreItem SET StoreMelsavel=0 WHERE ItemID=" & TempItemID & " AND StoreID=" & OBJ.ToDec(StoreID, Nothing) & "  AND StoreMelsavel IS NULL ", False)
        ' Messages from all the statements are shown together, and only when ERR holds non-blank
        ' text.
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل رصـيد الأصنـاف" & vbCrLf & ERR.Trim, "FrmGarmetraAmal.SetItemMelsavel", Me, MessageBoxIcon.Error)
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Index 0 enables the production group. Index 1 disables it and clears its item details, with
    ''' Sar and Sum tagged "CLEAR" only while BtnEntajClearItemDetails_Click runs. Any other index
    ''' leaves the group unchanged, and focus always moves to TreeName.
    ''' </summary>
    Private Sub GarmetraAmalType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GarmetraAmalType.SelectedIndexChanged
        If GarmetraAmalType.SelectedIndex = 0 Then
            GroupEntaj.Enabled = True
        ElseIf GarmetraAmalType.SelectedIndex = 1 Then
            GroupEntaj.Enabled = False
            Sar.Tag = "CLEAR" : Sum.Tag = "CLEAR"
            BtnEntajClearItemDetails_Click(Nothing, Nothing)
            Sar.Tag = "" : Sum.Tag = ""
        End If
        TreeName.Select()
    End Sub

    ''' <summary>
    ''' Opens the dropdown as soon as the control gets focus.
    ''' </summary>
    Private Sub GarmetraAmalType_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GarmetraAmalType.Enter
        GarmetraAmalType.ShowPopup()
    End Sub

    ''' <summary>
    ''' The context menu appears only when the click is on a row, at the mouse position.
    ''' </summary>
    Private Sub gridView1_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If e.HitInfo.InRow = True Then
            Me.PopupMenu1.ShowPopup(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' The permission check runs only when UserDr is loaded, and a 0 in its BarFatoraSarf column
    ''' blocks the action. A blank or zero id on the focused row exits silently. FrmFatora then
    ''' opens modally as form type 15 with document type "7777".
    ''' </summary>
    Private Sub BarFatoraSarf_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraSarf.ItemClick
        Try
            If Not IsNothing(UserDr) Then If UserDr("BarFatoraSarf") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            Dim TempGarmetraAmalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(TempGarmetraAmalID, Nothing) = 0 Then Exit Sub

            ' The id is put in the text box and GarmetraAmalID_KeyDown is run before
            ' TreeCostID.Text is read further down.
            GarmetraAmalID.Text = TempGarmetraAmalID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            Dim FatoraTanfez As New FrmFatora
            FatoraTanfez.Text = ""
            FatoraTanfez.MinimizeBox = False
            FatoraTanfez.SelectedGarmetraAmalID = TempGarmetraAmalID
            FatoraTanfez.SelectedGarmetraAmalDocumentType = "7777"
            FatoraTanfez.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
            FatoraTanfez.FormType_Number = 15

            FatoraTanfez.ShowDialog(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarFatoraSarf_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as BarFatoraSarf_ItemClick, except that the permission column is
    ''' BarFatoraEstelam and the form type is 16.
    ''' </summary>
    Private Sub BarFatoraEstelam_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraEstelam.ItemClick
        Try
            If Not IsNothing(UserDr) Then If UserDr("BarFatoraEstelam") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            Dim TempGarmetraAmalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(TempGarmetraAmalID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = TempGarmetraAmalID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            Dim FatoraTanfez As New FrmFatora
            FatoraTanfez.Text = ""
            FatoraTanfez.MinimizeBox = False
            FatoraTanfez.SelectedGarmetraAmalID = TempGarmetraAmalID
            FatoraTanfez.SelectedGarmetraAmalDocumentType = "7777"
            FatoraTanfez.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
            FatoraTanfez.FormType_Number = 16

            FatoraTanfez.ShowDialog(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarFatoraEstelam_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Checks the BarFatoraEntaj permission and opens FrmFatora as form type 14, either on an
    ''' existing document or as a new one for the focused work order.
    ''' </summary>
    Private Sub BarFatoraEntaj_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraEntaj.ItemClick
        Try
            If Not IsNothing(UserDr) Then If UserDr("BarFatoraEntaj") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            Dim TempGarmetraAmalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(TempGarmetraAmalID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = TempGarmetraAmalID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' Picks the newest document that is not deleted, sits on a type-14 sheet and is linked
            ' to this work order; for example, with ids 40 and 52 the ORDER BY DESC with TOP(1)
            ' gives 52.
            Dim SQL = "SELECT TOP(1) a.FatoraID FROM TblFatora a JOIN TblSheet s ON a.DocumentType=s.SheetID  WHERE a.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & " AND s.DocumentType=14 AND a.Del<>1 ORDER BY a.FatoraID DESC"
            Dim FatoraID = OBJ.ToDec(OBJ.GetValue(SQL, "FatoraID"), Nothing)
            Dim FatoraTanfez As New FrmFatora
            FatoraTanfez.Text = ""
            FatoraTanfez.MinimizeBox = False
            FatoraTanfez.FormType_Number = 14
            ' A found document is opened by its id; otherwise the form gets the work order id and
            ' "7777" so that it starts a new document.
            If FatoraID <> 0 Then
                FatoraTanfez.SelectedFatoraID = FatoraID
            Else
                FatoraTanfez.SelectedGarmetraAmalID = OBJ.ToDec(TempGarmetraAmalID, Nothing)
                FatoraTanfez.SelectedGarmetraAmalDocumentType = "7777"
            End If

            FatoraTanfez.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
            FatoraTanfez.ShowDialog(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarFatoraEntaj_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

End Class
