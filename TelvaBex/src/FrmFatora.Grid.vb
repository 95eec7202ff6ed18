Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Writes the user's new third sale price for an item to TblItem, then logs the change and
    ''' refreshes the grid row. FatoraID_Ref, DocumentType_Sheet_Ref and the connection string are
    ''' captured before the await. After the write, they are compared with the live form state, so a
    ''' document or database switch during the write is detected.
    ''' </summary>
    Private Async Function UpdateGridThirdSalePriceFromUserAsync(useAsyncIO As Boolean,
                                                                 TempIDNumber As Long,
                                                                 TempItemID As Long,
                                                                 TempItemName As String,
                                                                 OldItemSarPay As Decimal,
                                                                 NewItemSarPay As Decimal) As Task
        Dim TempID As String
        Dim objec
        Dim FatoraID_Ref
        Dim DocumentType_Sheet_Ref
        Dim CurrentConnectionString As String

        ' A FatoraID text that cannot be converted falls back to Nothing, and the later CDec and
        ' CLng calls receive that value.
        FatoraID_Ref = OBJ.ToDec(FatoraID.Text, Nothing)
        DocumentType_Sheet_Ref = DocumentType_Sheet
        CurrentConnectionString = OBJ.SQLconn.ConnectionString

        TempID = "UPDATE TblItem SET ItemSarJJ=" & NewItemSarPay & " WHERE ItemID=" & TempItemID

        ' The batch holds one statement. The returned text is the error report, and blank means
        ' success.
        ERR = Await RunItemEntrySqlBatchAsync(useAsyncIO, New String() {TempID})

        ' Any non-blank error text ends the method here, so no history entry is written and the
        ' grid is not refreshed.
        If ERR.Trim <> "" Then ShowWriterRefusal("FrmFatora.UpdateGridThirdSalePriceFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.") : Exit Function

        ' If the database or the open document changed while awaiting, the price is already saved
        ' but the history and the refresh are skipped. Logging for an unrelated document is
        ' avoided that way.
        If String.Equals(CurrentConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
           IsCurrentGridPriceOperation(CDec(FatoraID_Ref), CInt(DocumentType_Sheet_Ref), TempItemID) Then

            objec = "تعديل سعر البيع الثالث للصنف: [ " & TempItemID & " - " & TempItemName & " ] " &
                                                " في [ " & LblTitel.Text & " ] رقم: [ " & FatoraID_Ref & " ] " &
                                                " من: [ " & OldItemSarPay & " ] إلى: [ " & NewItemSarPay & " ] " &
                                                " عند الساعة: " & Now & " "
            SetUserHistory(CLng(DocumentType_Sheet_Ref), CLng(FatoraID_Ref),
                            "تعديل سعر بيع صنف", CStr(objec))

            ' Only the row with this IDNumber is reloaded. CInt throws an OverflowException for an
            ' IDNumber beyond the Int32 range.
            FillGrid("", CInt(TempIDNumber), False, FatoraGridRefreshMode.SingleRow)
        End If
    End Function

    ''' <summary>
    ''' Async Sub that returns to the caller at its first await. The tracked runner does the work
    ''' with asynchronous I/O enabled.
    ''' </summary>
    Private Async Sub DispatchGridExpiryDateUpdate(TempIDNumber As Long,
                                                   TempItemID As Long,
                                                   OldSlahiaDate As String)
        Await RunTrackedUserItemEntryAsync(Function() UpdateGridExpiryDateFromUserAsync(True, TempIDNumber, TempItemID, OldSlahiaDate))
    End Sub

    ''' <summary>
    ''' Lists the item's expiry dates with balances in the current store and lets the user pick one.
    ''' The chosen date is written to the movement row, the row is refreshed and the change is
    ''' logged. Each await or dialog is followed by a check of the captured connection, document,
    ''' form type and store against the live form.
    ''' </summary>
    Private Async Function UpdateGridExpiryDateFromUserAsync(useAsyncIO As Boolean,
                                                             TempIDNumber As Long,
                                                             TempItemID As Long,
                                                             OldSlahiaDate As String) As Task
        Dim TempID As String
        Dim TempFilter
        Dim NewSlahiaDate As String
        Dim FatoraID_Ref
        Dim DocumentType_Sheet_Ref
        Dim FormType_Number_Ref
        Dim objec
        Dim StoreID_Ref
        Dim CurrentConnectionString As String
        Dim CurrentDocumentTitle As String
        Dim CurrentItemName As String

        FatoraID_Ref = OBJ.ToDec(FatoraID.Text, Nothing)
        DocumentType_Sheet_Ref = DocumentType_Sheet
        FormType_Number_Ref = FormType_Number
        StoreID_Ref = OBJ.ToDec(StoreID.Text, Nothing)
        CurrentConnectionString = OBJ.SQLconn.ConnectionString
        CurrentDocumentTitle = LblTitel.Text
        ' The item name is read from the focused row now, because focus may move before the
        ' history text is built.
        CurrentItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

        ' The i, no, name and Col5 aliases feed the search form's colName and colCol5 columns.
        ' Grouping by date merges the rows: two rows for the same date with balances 5 and 3
        ' appear once, showing 8.
        TempID = "SELECT i=0, no=0, FORMAT(SlahiaDate, 'yyyy-MM-dd') AS name, " &
                 "SUM(SlahiaMelsavel) AS Col5 "
        TempFilter = "FROM TblSlahiaDate " &
                     "WHERE ItemID=" & TempItemID &
                     " AND StoreID=" & StoreID_Ref &
                     (" GROUP BY SlahiaDate" & " ORDER BY SlahiaDate")

        ''''' بحث
        Dim frm = New FrmSearch
        frm.DT = Await GetItemEntryDataTableAsync(useAsyncIO, TempID & TempFilter, Nothing)

        ' If the context changed during the query, the dialog is never shown and the form is
        ' released right away.
        If Not String.Equals(CurrentConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           Not IsCurrentGridPriceOperation(CDec(FatoraID_Ref), CInt(DocumentType_Sheet_Ref), TempItemID) OrElse
           FormType_Number_Ref <> FormType_Number OrElse
           StoreID_Ref <> OBJ.ToDec(StoreID.Text, Nothing) Then
            frm.Dispose()
            Exit Function
        End If

        frm.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
        frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        frm.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
        frm.GridView1.Columns.ColumnByName("colCol5").Fixed = FixedStyle.Right

        ' The Finally block disposes the search form on every exit below, including cancel and a
        ' context change.
        Try
            frm.ShowDialog()
            ' An empty ReturnedName means the user closed the dialog without choosing.
            If frm.ReturnedName = "" Then Exit Function

            If Not String.Equals(CurrentConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
               Not IsCurrentGridPriceOperation(CDec(FatoraID_Ref), CInt(DocumentType_Sheet_Ref), TempItemID) OrElse
               FormType_Number_Ref <> FormType_Number OrElse
               StoreID_Ref <> OBJ.ToDec(StoreID.Text, Nothing) Then
                Exit Function
            End If

            ' The picked text is parsed with CDate and normalised to yyyy-MM-dd before it goes
            ' into the SQL.
            NewSlahiaDate = Format(CDate(frm.ReturnedName), "yyyy-MM-dd")
        Finally
            frm.Dispose()
        End Try

        TempID = "UPDATE TblFatoraHaraka SET SlahiaDate='" & NewSlahiaDate & "' WHERE IDNumber=" & (TempIDNumber)

        ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO, TempID)
        ' For form type 10 the row at the next IDNumber gets the same date. For example, editing
        ' row 500 also updates row 501. The second update runs even if the first reported an
        ' error.
        If FormType_Number_Ref = 10 Then

            Dim TempSaveErr As String
            TempSaveErr = ERR

            TempID = "UPDATE TblFatoraHaraka SET SlahiaDate='" & NewSlahiaDate & "' WHERE IDNumber=" & (TempIDNumber + 1)
            ' The two error texts are concatenated, so a failure from either update stops the
            ' method below.
            ERR = TempSaveErr & Await RunItemEntrySqlCommandAsync(useAsyncIO, TempID)

        End If

        If ERR.Trim <> "" Then ShowWriterRefusal("FrmFatora.UpdateGridExpiryDateFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.") : Exit Function

        ' The date is already saved at this point. A changed context only skips the refresh and
        ' the history.
        If Not String.Equals(CurrentConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           Not IsCurrentGridPriceOperation(CDec(FatoraID_Ref), CInt(DocumentType_Sheet_Ref), TempItemID) OrElse
           FormType_Number_Ref <> FormType_Number OrElse
           StoreID_Ref <> OBJ.ToDec(StoreID.Text, Nothing) Then
            Exit Function
        End If

        FillGrid("", CInt(TempIDNumber), False, FatoraGridRefreshMode.SingleRow)

        ' The captured title and item name are used, not the live controls, so the entry describes
        ' the document that was edited.
        objec = "تعديل تاريخ صلاحية الصنف: [ " & TempItemID & " - " & CurrentItemName & " ] " &
                                                " في [ " & CurrentDocumentTitle & " ] رقم: [ " & FatoraID_Ref & " ] " &
                                                " من: [ " & OldSlahiaDate & " ] إلى: [ " & NewSlahiaDate & " ] " &
                                                " عند الساعة: " & Now & " "
        SetUserHistory(CLng(DocumentType_Sheet_Ref), CLng(FatoraID_Ref),
                        "تعديل صلاحية الصنف", CStr(objec))

    End Function

    ''' <summary>
    ''' Fire-and-forget counterpart for a dimension column edit. It passes the field name, the
    ''' caption, the old and new values, and the item name through to the tracked runner with
    ''' asynchronous I/O enabled.
    ''' </summary>
    Private Async Sub DispatchGridDimensionUpdate(TempItemID As Long,
                                                  TempIDNumber As Long,
                                                  ColFieldName As String,
                                                  ColCaption As String,
                                                  OldDimensionValue As Decimal,
                                                  NewDimensionValue As Decimal,
                                                  TempItemName As String)
        Await RunTrackedUserItemEntryAsync(
            Function() UpdateGridDimensionFromUserAsync(True, TempItemID, TempIDNumber, ColFieldName, ColCaption,
                                                OldDimensionValue, NewDimensionValue, TempItemName))
    End Sub

End Class
