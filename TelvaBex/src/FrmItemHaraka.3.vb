' Drives the item, expiry-date, store and cost-center pickers of a report form, and opens source
' documents from its results grid. Item selection is guarded by _itemSelectionRevision: every
' ItemID change, form close and applied selection bumps it, so a request that captured an older
' revision is dropped. _applyingReportItemSelection marks writes made by the code itself, so
' ReportItemIdentityChanged does not wipe the name, barcode and results while they are being
' filled. ApplyReportItemSelection checks the item against the current filter, reads its name,
' re-checks that the request is still current, and then writes all three fields. A grid
' double-click maps the row's sheet to a document type, checks the user's permission and opens the
' matching document form.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Any change to ItemID bumps the revision, which makes every pending selection stale. When the
    ''' user made the change, the name and barcode no longer describe the typed ID, so they are
    ''' blanked and the report results are cleared. The Nothing checks cover the event firing before
    ''' those editors exist.
    ''' </summary>
    Private Sub ReportItemIdentityChanged(sender As Object, e As EventArgs) Handles ItemID.EditValueChanged
        Me._itemSelectionRevision += 1
        If Not Me._applyingReportItemSelection Then
            If Me.ItemName IsNot Nothing Then
                Me.ItemName.Text = ""
            End If
            If Me.TxtItemBarcode IsNot Nothing Then
                Me.TxtItemBarcode.Text = ""
            End If
            Me.ClearReportItemResults()
        End If
    End Sub

    ''' <summary>
    ''' Bumping on close means a selection still in progress fails IsCurrentItemSelectionRequest, so
    ''' nothing is written into a closing form.
    ''' </summary>
    Private Sub ReportItemPickerClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me._itemSelectionRevision += 1
    End Sub

    ''' <summary>
    ''' The item may be changed only while the form is alive and the name editor exists, is enabled
    ''' and is editable. ApplyReportItemSelection checks this both before and after its database
    ''' lookup.
    ''' </summary>
    Private Function CanEditReportItemSelection() As Boolean
        Return Not Me.IsDisposed AndAlso
               Not Me.Disposing AndAlso
               Me.ItemName IsNot Nothing AndAlso
               Not Me.ItemName.IsDisposed AndAlso
               Me.ItemName.Enabled AndAlso
               Not Me.ItemName.Properties.ReadOnly
    End Function

    ''' <summary>
    ''' This entry point respects the editor's lock and does nothing while editing is disabled.
    ''' ClearReportItemSelection itself clears unconditionally.
    ''' </summary>
    Private Sub ClearReportItemSelectionFromEditor()
        If Not Me.CanEditReportItemSelection() Then Exit Sub

        Me.ClearReportItemSelection()
    End Sub

    Private Sub ClearReportItemSelection()
        ' Bumping first makes any pending request stale. The flag stops ReportItemIdentityChanged
        ' from clearing the results once per field. Finally resets the flag even if a setter
        ' throws; otherwise later user edits would no longer clear the name and results.
        Me._itemSelectionRevision += 1
        Me._applyingReportItemSelection = True
        Try
            Me.ItemID.Text = ""
            Me.ItemName.Text = ""
            Me.TxtItemBarcode.Text = ""
        Finally
            Me._applyingReportItemSelection = False
        End Try

        ' Results are cleared once, after the flag is back off.
        Me.ClearReportItemResults()
    End Sub

    ''' <summary>
    ''' A request is current only if the form is alive, nothing has bumped the revision since the
    ''' request captured it, and OBJ.SQLconn still has exactly the same connection string (ordinal
    ''' compare). So a result read from a database that has since been switched is discarded.
    ''' Example: the request captured revision 4, the user then typed in ItemID, the revision became
    ''' 5, and this returns False.
    ''' </summary>
    Private Function IsCurrentItemSelectionRequest(ByVal connectionString As String, ByVal revision As Integer) As Boolean
        Return Not Me.IsDisposed AndAlso
               Not Me.Disposing AndAlso
               revision = Me._itemSelectionRevision AndAlso
               OBJ.SQLconn IsNot Nothing AndAlso
               String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns True once the item has been written into the editors. A non-positive ID, a locked
    ''' editor or a stale request returns False silently. A filter mismatch or a missing or deleted
    ''' row shows an information box and returns False.
    ''' </summary>
    Private Function ApplyReportItemSelection(ByVal selectedID As Long,
                                              ByVal barcode As String,
                                              ByVal connectionString As String,
                                              ByVal revision As Integer) As Boolean
        If selectedID <= 0 OrElse Not Me.CanEditReportItemSelection() OrElse Not Me.IsCurrentItemSelectionRequest(connectionString, revision) Then
            Return False
        End If

        Try
            ' The item must still satisfy the category, group and classification filter from
            ' CurrentItemFilter, the same filter the search dialog receives.
            If Not SilaItemMasterQueryHelper.MatchesItem(connectionString, selectedID, Me.CurrentItemFilter()) Then
                XtraMessageBox.Show("الصنف غير متاح ضمن فلاتر الأصناف الحالية.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Dim selectedItemName As String
            ' The lookup opens its own connection from the captured string, so it queries the
            ' database the request started against. ISNULL(Del,0)=0 skips rows marked deleted, and
            ' a NULL name is treated as a missing item.
            Using dbConn As New SqlConnection(connectionString),
                  command As New SqlCommand("SELECT ItemName FROM dbo.TblItem WHERE ItemID=@ItemID AND ISNULL(Del,0)=0", dbConn)
                command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = selectedID
                dbConn.Open()
                Dim result = command.ExecuteScalar()
                If result Is Nothing OrElse IsDBNull(result) Then
                    XtraMessageBox.Show("تعذر العثور على الصنف المحدد.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

                selectedItemName = Convert.ToString(result)
            End Using

            ' The lock and revision are checked again after the lookup, so a form that was closed,
            ' locked or given another selection in the meantime is left untouched.
            If Not Me.CanEditReportItemSelection() OrElse Not Me.IsCurrentItemSelectionRequest(connectionString, revision) Then
                Return False
            End If

            ' The change is measured before writing, so results are cleared only when something
            ' really differs. A null barcode compares as empty. Example: the fields already hold
            ' "12", the same name and "", and selectedID is 12; this gives False and the grid is
            ' kept.
            Dim selectionChanged As Boolean =
                CLng(OBJ.ToDec(Me.ItemID.Text)) <> selectedID OrElse
                Not String.Equals(Me.ItemName.Text, selectedItemName, StringComparison.Ordinal) OrElse
                Not String.Equals(Me.TxtItemBarcode.Text, If(barcode, ""), StringComparison.Ordinal)

            ' The revision is bumped and the fields are written under the flag, so
            ' ReportItemIdentityChanged neither blanks the name and barcode just set nor clears
            ' the results. Any request captured earlier becomes stale.
            Me._itemSelectionRevision += 1
            Me._applyingReportItemSelection = True
            Try
                Me.ItemID.Text = selectedID.ToString(CultureInfo.InvariantCulture)
                Me.ItemName.Text = selectedItemName
                Me.TxtItemBarcode.Text = If(barcode, "")
            Finally
                Me._applyingReportItemSelection = False
            End Try

            If selectionChanged Then
                Me.ClearReportItemResults()
            End If

            Return True
        Catch ex As Exception
            ' The error is reported only while the request is still current, so a failure of a
            ' superseded request stays silent. False is returned either way.
            If Me.IsCurrentItemSelectionRequest(connectionString, revision) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر اختيار الصنف.", ex, "FrmItemHaraka.ApplyReportItemSelection", Me, "تعذر اختيار الصنف." & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens FrmSearchItem modally with the current filter and the remembered-state key. Nothing
    ''' happens while a barcode lookup is running. The connection string and revision are captured
    ''' before the dialog, so editing ItemID or switching connection during the dialog turns its
    ''' result stale.
    ''' </summary>
    Private Sub SelectReportItem()
        If Not Me.CanEditReportItemSelection() Then Exit Sub
        If Me._itemBarcodeLookupRunning Then Exit Sub

        Dim connectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim revision As Integer = Me._itemSelectionRevision

        Using frm As New FrmSearchItem
            Dim filter = Me.CurrentItemFilter()
            frm.SelectedItemCategoryID = filter.ItemCategoryID
            frm.SelectedItemFilterGroupID = filter.ItemFilterGroupID
            frm.SelectedItemFilterClassificationID = filter.ItemFilterClassificationID
            frm.RememberStateKey = "FrmItemHaraka"
            frm.ShowDialog(Me)

            ' ItemID 0 means the dialog closed without a choice. On success focus moves on to
            ' FromDate. Otherwise focus returns to the name editor if the form still exists.
            If frm.ItemID > 0 Then
                If Me.ApplyReportItemSelection(frm.ItemID, "", connectionString, revision) Then
                    Me.FromDate.Select()
                    Exit Sub
                End If
            End If

            If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                Me.ItemName.Select()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Enter applies the typed ID; passing e as Nothing also counts as Enter. Text that converts to
    ''' zero or less is ignored. The current revision is passed, so only a bump during the lookup
    ''' makes the request stale.
    ''' </summary>
    Private Sub ItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemID.KeyDown
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub

        Dim selectedID As Long = CLng(OBJ.ToDec(Me.ItemID.Text))
        If selectedID <= 0 Then Exit Sub

        Dim connectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        If Me.ApplyReportItemSelection(selectedID, "", connectionString, Me._itemSelectionRevision) Then
            Me.FromDate.Select()
        End If
    End Sub

    Private Sub BtnSearchItem_Click(sender As Object, e As EventArgs) Handles BtnSearchItem.Click
        Me.SelectReportItem()
    End Sub

    ''' <summary>
    ''' Enter is consumed so no other handler or keypress sees it. An empty name opens the search
    ''' dialog. Any other text just moves focus to FromDate, without looking up the typed name.
    ''' </summary>
    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If e.Handled OrElse e.KeyCode <> Keys.Enter OrElse Not Me.CanEditReportItemSelection() Then Exit Sub

        e.Handled = True
        e.SuppressKeyPress = True
        If Me.ItemName.Text.Trim = "" Then
            Me.SelectReportItem()
            Exit Sub
        End If

        Me.FromDate.Select()
    End Sub

    ''' <summary>
    ''' The sheet ID and document ID come from the focused row's display text. A row whose document
    ''' ID converts to 0 does nothing.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim DocumentType_Sheet = OBJ.ToDec(Me.GridView1.GetFocusedRowCellDisplayText(Me.colDocumentType))
            Dim SelectedFatoraID = OBJ.ToDec(Me.GridView1.GetFocusedRowCellDisplayText(Me.colFatoraID))
            If SelectedFatoraID = 0 Then Exit Sub


            ' The sheet's DocumentType selects both the permission column below and the form that
            ' opens.
            Dim FormType_Number = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & DocumentType_Sheet, "DocumentType"))


            ' Permission starts at 1. When UserDr is Nothing, no check is made at all. A type
            ' number with no mapped column, such as 19, keeps the 1 but still goes through the
            ' sheet-group check.
            Dim Permission As Integer = 1
            If IsNothing(UserDr) = False Then
                If FormType_Number = 1 Then
                    Permission = UserDr.Item("BarFatoraPay")
                ElseIf FormType_Number = 2 Then
                    Permission = UserDr.Item("BarFatoraShra")
                ElseIf FormType_Number = 3 Then
                    Permission = UserDr.Item("BarFatoraReturnPay")
                ElseIf FormType_Number = 4 Then
                    Permission = UserDr.Item("BarFatoraReturnShra")
                ElseIf FormType_Number = 5 Then
                    Permission = UserDr.Item("BarFatoraTempPay")
                ElseIf FormType_Number = 6 Then
                    Permission = UserDr.Item("BarFatoraFirst")
                ElseIf FormType_Number = 7 Then
                    Permission = UserDr.Item("BarItemJard")
                ElseIf FormType_Number = 24 Then
                    Permission = UserDr.Item("BarItemJardMemo")
                ElseIf FormType_Number = 8 Then
                    Permission = UserDr.Item("BarEsalQabd")
                ElseIf FormType_Number = 9 Then
                    Permission = UserDr.Item("BarEsalSarf")
                ElseIf FormType_Number = 10 Then
                    Permission = UserDr.Item("BarFatoraStore")
                ElseIf FormType_Number = 11 Then
                    Permission = UserDr.Item("BarQaidMaly")
                ElseIf FormType_Number = 12 Then
                    Permission = UserDr.Item("BarEsalTahweel")
                ElseIf FormType_Number = 13 Then
                    Permission = UserDr.Item("BarFatoraTempShra")
                ElseIf FormType_Number = 14 Then
                    Permission = UserDr.Item("BarFatoraEntaj")
                ElseIf FormType_Number = 15 Then
                    Permission = UserDr.Item("BarFatoraSarf")
                ElseIf FormType_Number = 16 Then
                    Permission = UserDr.Item("BarFatoraEstelam")
                ElseIf FormType_Number = 17 Then
                    Permission = UserDr.Item("BarFatoraGarmetraPayNo")
                ElseIf FormType_Number = 18 Then
                    Permission = UserDr.Item("BarFatoraGarmetraShraNo")
                End If

                ' Even when the column allows access, the sheet must be undeleted, of this
                ' document type, and linked through TblGroupAndSheet to the group of the current
                ' User. Otherwise access is refused.
                If Permission = 1 Then
                    Dim SQL As Object
                    SQL = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & " AND SheetID=" & DocumentType_Sheet & _
                             " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    If Not OBJ.CheckRecordExsist(SQL) Then
                        Permission = 0
                    End If
                End If

            End If

            ' A value of 0 is what refuses access here, whether it came from the user's column or
            ' from the failed sheet check.
            If Permission = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' SilaReferenceDocuments.Open gets the first chance. When it returns True, the
            ' document was handled and none of the forms below open.
            If SilaReferenceDocuments.Open(CInt(FormType_Number), CLng(DocumentType_Sheet), CLng(SelectedFatoraID), Me) Then Exit Sub

            ' As a fallback, types 7 and 24 open their own forms with their numbering table names,
            ' and every other type opens FrmFatora. All of them are shown modelessly and owned by
            ' this form.
            If FormType_Number = 7 Then
                Dim Opened As New FrmItemJard, OpenedFORM As Form = Opened
                Opened.FormType_Number = 7
                Opened.DocumentType_Sheet = DocumentType_Sheet
                Opened.TblFatoraNo = "TblFatoraJardNo"
                Opened.SelectedFatoraID = SelectedFatoraID
                Opened.MinimizeBox = False
                OpenedFORM.Show(Me)
            ElseIf FormType_Number = 24 Then
                Dim Opened As New FrmItemJardMemo, OpenedFORM As Form = Opened
                Opened.FormType_Number = 24
                Opened.DocumentType_Sheet = DocumentType_Sheet
                Opened.TblFatoraNo = "TblFatoraJardMemoNo"
                Opened.SelectedFatoraID = SelectedFatoraID
                Opened.MinimizeBox = False
                OpenedFORM.Show(Me)
            Else
                Dim Opened As New FrmFatora, OpenedFORM As Form = Opened
                Opened.DocumentType_Sheet = DocumentType_Sheet
                Opened.SelectedFatoraID = SelectedFatoraID
                Opened.MinimizeBox = False
                OpenedFORM.Show(Me)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemHaraka.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' The delete button is routed through the Delete-key path and marked, so SlahiaDate_Click
    ''' consumes the Click that follows instead of reopening the picker.
    ''' </summary>
    Private Sub SlahiaDate_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SlahiaDate.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.SlahiaDate_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim FRM As New FrmSearch
        ' The list covers expiry dates of the current item, with SlahiaMelsavel summed per date
        ' and the largest balance first. It is limited to stores with StoreID>0 that still exist
        ' in TblStore, and to the selected store when one is set.
        Dim StoreQuery As String = " AND StoreID>0 AND EXISTS(SELECT 1 FROM dbo.TblStore validExpiryStore WHERE validExpiryStore.StoreID=TblSlahiaDate.StoreID)"

        If OBJ.ToDec(StoreID.Text) <> 0 Then
            StoreQuery &= " AND StoreID=" & OBJ.ToDec(StoreID.Text)
        End If

        FRM.Query = "SELECT i=0, no=0, SlahiaDate AS name, SUM(SlahiaMelsavel) AS Col5 " &
                    "FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) &
                    " " & StoreQuery & " GROUP BY SlahiaDate ORDER BY Col5 DESC"
        FRM.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
        FRM.GridView1.Columns.ColumnByName("colCol5").Visible = True
        FRM.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
        FRM.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FRM.ShowDialog()
        ' The returned name is the date text. It is converted with CDate, so it is parsed with the
        ' current culture.
        If FRM.ReturnedName <> "" Then
            SlahiaDate.Text = CDate(FRM.ReturnedName)
        End If
        FRM.Dispose()
    End Sub

    Private Sub SlahiaDate_KeyDown(sender As Object, e As KeyEventArgs) Handles SlahiaDate.KeyDown
        ' And binds tighter than Or, so the condition reads as (Enter with empty text) or Up or
        ' Down. The picker opens only if FormAccess grants the expiry-date screen. Backspace and
        ' Delete blank the date only when the editor is not in Standard text mode, where those
        ' keys edit the text normally.
        If e.KeyCode = Keys.Enter And SlahiaDate.Text.Trim = "" Or
         e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            If GlobalVariables.FormAccess("تواريخ الصلاحية", False) = True Then
                SlahiaDate_ButtonClick(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If SlahiaDate.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                SlahiaDate.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click opens the picker only in non-Standard modes, and not when the click belongs to a
    ''' delete-button press that was just handled.
    ''' </summary>
    Private Sub SlahiaDate_Click(sender As Object, e As EventArgs) Handles SlahiaDate.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If SlahiaDate.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            SlahiaDate_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' This uses the same delete-button routing as the expiry date. A read-only store editor cannot
    ''' be changed by picking. ReturnedNo 0 means nothing was chosen; otherwise the ID and the name
    ''' are set together.
    ''' </summary>
    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If StoreName.ReadOnly = True Then Exit Sub

        Dim FRM As New FrmSearch
        FRM.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
        FRM.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        FRM.ShowDialog()
        If FRM.ReturnedNo <> 0 Then
            StoreID.Text = FRM.ReturnedNo : StoreName.Text = FRM.ReturnedName
        End If
        FRM.Dispose()
    End Sub

    ''' <summary>
    ''' The ID and name are cleared together so that no hidden StoreID keeps filtering after the
    ''' name is gone. The read-only check mirrors the one in StoreName_ButtonClick.
    ''' </summary>
    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        If e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or
             e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso StoreName.ReadOnly = False Then
                StoreID.Text = "" : StoreName.Text = ""
            End If
        End If
    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            StoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The cost-center picker follows the store pattern: delete routing, no picking when read-only,
    ''' and ID and name set together when ReturnedNo is not 0.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName.ReadOnly = True Then Exit Sub


        TreeCostName.Text.Trim()
        Dim FRM As New FrmTreeCost
        FRM.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        FRM.ShowDialog()
        If FRM.ReturnedNo <> 0 Then
            TreeCostID.Text = FRM.ReturnedNo : TreeCostName.Text = FRM.ReturnedName : TreeCostName.Text.Trim()
        End If
        FRM.Dispose()
    End Sub

    ''' <summary>
    ''' Up, Down, or Enter with empty text opens the cost-center picker. Backspace and Delete blank
    ''' the name and TreeCostID only when the editor is editable and not in Standard mode.
    ''' </summary>
    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or
             e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso TreeCostName.ReadOnly = False Then
                TreeCostName.Text = "" : TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' ChWaitHarakaOnly and ChHajezHarakaOnly exclude each other. Turning one on turns the other
    ''' off, and turning one off leaves the other unchanged.
    ''' </summary>
    Private Sub ChWaitFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChWaitHarakaOnly.Toggled
        If ChWaitHarakaOnly.IsOn = True Then
            ChHajezHarakaOnly.IsOn = False
        End If
    End Sub

    Private Sub ChHajezFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChHajezHarakaOnly.Toggled
        If ChHajezHarakaOnly.IsOn = True Then
            ChWaitHarakaOnly.IsOn = False
        End If
    End Sub

End Class
