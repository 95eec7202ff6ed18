' Runs the movement grid screen for an account. It bulk-sets the payment state of the listed
' invoices. It drives lookup editors for cost center, currency and work order, each cleared by its
' delete button or the Backspace/Delete keys. It maps mouse-wheel steps to row focus. It also
' maintains a context-menu item for treasury or card settlement. That item is created once, then
' hidden and re-shown per focused row after checking the row's account against the treasury and
' bank parents in TreeDr and the flags in UserDr.
Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Updates every row currently in the grid view, not only a selection. Any dialog answer other
    ''' than Btn1 or Btn2, including closing it, jumps to Final with no change.
    ''' </summary>
    Private Sub BtnSetFatoraType_Click(sender As Object, e As EventArgs) Handles BtnSetFatoraType.Click
        If GridView1.RowCount = 0 Then
            GoTo Final
        End If
        Dim Frm As New FrmMessage
        Frm.Text = "إخـتـيار نـوع الفـاتورة"
        Frm.lbl_text.Text = "الـرجـاء إخـتـيار نـوع الفـاتورة الـمطـلـوب تحديدها للفواتير المحددة"
        Frm.Btn1.Text = "خـالص"
        Frm.Btn2.Text = "غيـر خالـص"
        Frm.Btn3.Text = "إلغـاء"
        Frm.ShowDialog(Me)
        Dim FatoraType As Integer = 0
        Dim FatoraTypeTarget As String = ""
        ' Btn1 maps to FatoraType 0 and Btn2 to 1; the caption is kept only for the success
        ' message.
        If Frm.ResponseButton = "Btn1" Then
            FatoraTypeTarget = "خـالص"
            FatoraType = 0
        ElseIf Frm.ResponseButton = "Btn2" Then
            FatoraTypeTarget = "غيـر خالـص"
            FatoraType = 1
        Else
            GoTo Final
        End If
        ' SqlCommand results are appended here for every row, so a non-empty trimmed ERR means at
        ' least one update reported an error. Each row is sent as its own statement, so rows
        ' updated before a failing one stay updated, which is why the failure text asks the user
        ' to re-read the record.
        ERR = ""
        For I As Integer = 0 To GridView1.RowCount - 1
            Dim DocumentID = OBJ.ToDec(GridView1.GetRowCellDisplayText(I, colDocumentID.FieldName), Nothing)
            Dim FormType = OBJ.ToDec(GridView1.GetRowCellDisplayText(I, colFormType_Number.FieldName), Nothing)
            Dim DocumentType = OBJ.ToDec(GridView1.GetRowCellDisplayText(I, colDocumentType.FieldName), Nothing)
            ' Only rows whose form type is 1 to 4 are written; other rows are skipped silently.
            ' The sadad date is taken from the database server clock, not the client.
            If FormType = 1 Or FormType = 2 Or FormType = 3 Or FormType = 4 Then 'Faturat Bya3
                Dim Sql = "UPDATE TblFatora SET FatoraType=" & FatoraType & ", DocumentDateSadad=GETDATE() " _
                    & " WHERE FatoraID=" & DocumentID & "  AND  DocumentType=" & DocumentType
                ERR += OBJ.SqlCommand(Sql, False)
            End If
        Next
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                "خطأ في تعديل الـفواتير المحددة" & vbCrLf & ERR.Trim,
                "FrmTreeHaraka.BtnSetFatoraType_Click",
                Me,
                MessageBoxIcon.Hand)
            Exit Sub
        End If
        XtraMessageBox.Show("تـم تعديل الـفواتير المحددة إلى: [ " & FatoraTypeTarget & " ] بنـجـاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
Final:
    End Sub


    ''' <summary>
    ''' A press of the editor's delete button clears the fields through the KeyDown Delete path, and
    ''' the click is flagged so TreeCostName_Click ignores it. Otherwise a cost center is picked
    ''' from FrmTreeCost, and the ID and name are both written only when a value comes back.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If TreeCostName.ReadOnly = True Then Return
        Dim Frm As New FrmTreeCost
        Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Frm.ShowDialog()
        If Frm.ReturnedNo = Nothing Then
            Exit Sub
        End If
        TreeCostID.Text = Frm.ReturnedNo
        TreeCostName.Text = Frm.ReturnedName
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Enter opens the picker only while the box is empty, so Enter on a filled box does
        ' nothing here; Up and Down always open it.
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then 'Delete
            ' In Standard text style the user edits text directly, so Backspace/Delete keep their
            ' normal behaviour instead of wiping the ID and name together.
            If TreeCostName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' Checked first so the click raised by the delete button, already handled in ButtonClick,
        ' does not reopen the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If Not TreeCostName.Properties.TextEditStyle = TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Same delete-button and read-only handling as the cost-center lookup. After a currency is
    ''' chosen, the search is rerun so the grid reflects it.
    ''' </summary>
    Private Sub CurrName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles CurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If CurrName.ReadOnly Then
            Exit Sub
        End If
        Dim Frm As New FrmSearch
        ' The search form reads fixed aliases i, no, name, Col5 and Col6. Col5 and Col6 carry cost
        ' and exchange rates and are shown pinned to the right, and deleted currencies (Del=1) are
        ' excluded.
        Frm.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Width = 80
        Frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
        Frm.GridView1.Columns.ColumnByName("colCol6").Width = 80
        Frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Frm.ShowDialog()
        If Frm.ReturnedNo = Nothing Then
            Exit Sub
        End If
        CurrID.Text = Frm.ReturnedNo
        CurrName.Text = Frm.ReturnedName
        Me.BtnSearch_Click(Nothing, Nothing)
    End Sub

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then 'Delete
            If CurrName.ReadOnly Then Exit Sub
            If CurrName.Properties.TextEditStyle = TextEditStyles.Standard Then
                Exit Sub
            End If
            CurrID.Text = ""
            CurrName.Text = ""
        End If
    End Sub

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If Not CurrName.Properties.TextEditStyle = TextEditStyles.Standard Then
            CurrName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles CurrID.TextChanged
        ' Temp is a local that starts as the default empty Color on every call. So an ID that
        ' ToDec turns into 0 sets CurrName's BackColor to that empty value, while any non-zero ID
        ' shades it dark gray.
        Dim Temp As Color
        If OBJ.ToDec(CurrID.Text, Nothing) <> 0 Then
            CurrName.BackColor = Color.DarkGray
        Else
            CurrName.BackColor = Temp
        End If
        If OBJ.ToDec(CurrID.Text, Nothing) = 0 Then
            Temp = CurrName.BackColor
        End If
    End Sub


    ''' <summary>
    ''' Shared by both date editors; a double-click fills the clicked one with today's date with no
    ''' time part.
    ''' </summary>
    Private Sub FromDate_DoubleClick(sender As Object, e As EventArgs) Handles ToDate.DoubleClick, FromDate.DoubleClick
        Dim DateEdit = TryCast(sender, DevExpress.XtraEditors.DateEdit)
        If IsNothing(DateEdit) = False Then
            DateEdit.EditValue = Now.Date
        End If
    End Sub


    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        ' Runs before the flags below are read. The picker and clearing work only when a general
        ' account may be chosen, when there is no opening-statement scope, or when the scope has
        ' no positive WorkOrderID; otherwise every press, delete included, leaves the work order
        ' unchanged.
        ApplyStatementSelectionPolicy()
        If _canChooseGeneralAccount OrElse _openingStatementScope Is Nothing OrElse _openingStatementScope.WorkOrderID <= 0 Then
            If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
                VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
                GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
                Return
            End If
            If GarmetraAmalName.ReadOnly Then
                Exit Sub
            End If
            Dim Frm As New FrmSearchGarmetraAmal
            Frm.DocumentTypeNumber = 7777
            Frm.ShowDialog()
            If Frm.TempGarmetraAmalID = Nothing Then
                Exit Sub
            End If
            GarmetraAmalID.Text = Frm.TempGarmetraAmalID
            ' Writing the state triggers GarmetraAmalState_TextChanged, which recolours the name
            ' box.
            GarmetraAmalState.Text = Frm.TempGarmetraAmalState
            ' The box shows "ID - name", so the ID is kept separately in GarmetraAmalID for queries.
            GarmetraAmalName.Text = Frm.TempGarmetraAmalID & " - " & Frm.TempGarmetraAmalName
        End If
    End Sub

    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ' Up/Down go through ButtonClick, so they obey the same scope check as the button.
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then 'Delete
            If GarmetraAmalName.ReadOnly Then Exit Sub
            If GarmetraAmalName.Properties.TextEditStyle = TextEditStyles.Standard Then
                Exit Sub
            End If
            GarmetraAmalID.Text = ""
            GarmetraAmalState.Text = ""
            GarmetraAmalName.Text = ""
        End If
    End Sub

    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If Not GarmetraAmalName.Properties.TextEditStyle = TextEditStyles.Standard Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        Dim Temp As Color
        ' State 1 is orange, 2 medium sea green, 3 light coral; 0 applies the empty default
        ' colour. Any other value leaves the current colour, e.g. state 4 keeps whatever the
        ' previous state set.
        If OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 0 Then
            GarmetraAmalName.BackColor = Temp
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 1 Then
            GarmetraAmalName.BackColor = Color.Orange
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 2 Then
            GarmetraAmalName.BackColor = Color.MediumSeaGreen
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 3 Then
            GarmetraAmalName.BackColor = Color.LightCoral
        End If
        If OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 0 Then
            Temp = GarmetraAmalName.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Each wheel event moves focus exactly one row, whatever the size of Delta, and stops at the
    ''' first and last rows. Marking the event handled stops the grid's own scrolling; with no rows
    ''' the default behaviour is left alone.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRowHandle As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then 'Mouse Up
                If currentRowHandle > 0 Then
                    GridView1.FocusedRowHandle = currentRowHandle - 1
                End If
            Else
                If currentRowHandle < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentRowHandle + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True 'Prevent Default
        End If
    End Sub


    ''' <summary>
    ''' Shared by the from/to journal ID boxes; a double-click copies the focused row's QaidID
    ''' display text into the box that was clicked.
    ''' </summary>
    Private Sub FromQaidID_DoubleClick(sender As Object, e As EventArgs) Handles FromQaidID.DoubleClick, ToQaidID.DoubleClick
        Dim TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TextEdit) = False Then
            TextEdit.Text = GridView1.GetFocusedRowCellDisplayText(colQaidID)
        End If
    End Sub


    ''' <summary>
    ''' Builds the settlement menu item only on the first call. The item is registered with
    ''' BarManager1 before going into PopupMenu1 and starts hidden. Because creation happens once,
    ''' the ItemClick handler is attached once and never duplicated.
    ''' </summary>
    Private Sub EnsureQaidTaswyaPopupItem()
        If Not BarQaidTaswyaFromTreeHaraka Is Nothing Then Return

        BarQaidTaswyaFromTreeHaraka = New BarButtonItem()
        BarQaidTaswyaFromTreeHaraka.Caption = "تسوية الخزينة"
        BarQaidTaswyaFromTreeHaraka.Name = "BarQaidTaswyaFromTreeHaraka"
        BarQaidTaswyaFromTreeHaraka.ImageOptions.SvgImage = LoadSvg(New ComponentResourceManager(GetType(FrmTreeHaraka)), "SettlementSvg")
        BarQaidTaswyaFromTreeHaraka.Visibility = BarItemVisibility.Never
        BarManager1.Items.Add(BarQaidTaswyaFromTreeHaraka)
        PopupMenu1.AddItem(BarQaidTaswyaFromTreeHaraka).BeginGroup = True
        AddHandler BarQaidTaswyaFromTreeHaraka.ItemClick, AddressOf BarQaidTaswyaFromTreeHaraka_ItemClick
    End Sub

    ''' <summary>
    ''' Prefers the focused row's TreeID column. With no focused data row or no such column, it
    ''' falls back to the TreeID box.
    ''' </summary>
    Private Function GetFocusedHarakaTreeID() As Long
        Dim Row As DataRow = GridView1.GetDataRow(GridView1.FocusedRowHandle)
        If Not IsNothing(Row) AndAlso Row.Table.Columns.Contains("TreeID") Then
            Return OBJ.ToDec(Row("TreeID"), Nothing)
        End If

        Return OBJ.ToDec(TreeID.Text, Nothing)
    End Function

    Private Function GetFocusedHarakaQaidID() As Long
        Return OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidID), Nothing)
    End Function

    ''' <summary>
    ''' Reads DocumentDate from the row when the column exists, else from the grid cell. A null,
    ''' DBNull or unparseable value gives Nothing, and a parsed value is returned without its time
    ''' part.
    ''' </summary>
    Private Function GetFocusedHarakaDocumentDate() As Date?
        Dim Row As DataRow = GridView1.GetDataRow(GridView1.FocusedRowHandle)
        Dim DateValue As Object = Nothing
        If Not IsNothing(Row) AndAlso Row.Table.Columns.Contains("DocumentDate") Then
            DateValue = Row("DocumentDate")
        Else
            DateValue = GridView1.GetFocusedRowCellValue(colDocumentDate)
        End If

        If IsNothing(DateValue) OrElse IsDBNull(DateValue) Then
            Return Nothing
        End If

        Dim ParsedDate As Date
        If Date.TryParse(DateValue.ToString, ParsedDate) Then
            Return ParsedDate.Date
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' A zero QaidID, a deleted or missing journal, or an empty value all give "00:00". Casting to
    ''' time(7) and then varchar(16) keeps the full text, e.g. 14:05:30.1234567.
    ''' </summary>
    Private Function GetFocusedHarakaSaveTime(QaidID As Long) As String
        If QaidID = Nothing Then Return "00:00"
        Dim Sql1 = "SELECT TOP(1) CONVERT(varchar(16), CAST(SaveTime AS time(7))) AS SaveTime FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID, Nothing) & " AND Del<>1"
        Dim SaveTime = OBJ.GetValue(Sql1, "SaveTime")
        If IsNothing(SaveTime) OrElse SaveTime.ToString.Trim = "" Then
            Return "00:00"
        End If
        Return SaveTime.ToString.Trim
    End Function

    ''' <summary>
    ''' A zero for either ID gives False, and equal IDs give True without a query. Otherwise, for
    ''' parent 5, the condition reads "TreeID=5 OR TreeID_1=5 OR … OR TreeID_10=5", so a match in
    ''' any of the ten level columns of ViewTree counts.
    ''' </summary>
    Private Function IsTreeUnderParent(TreeIDValue As Long, ParentTreeID As Long) As Boolean
        If TreeIDValue = Nothing OrElse ParentTreeID = Nothing Then Return False
        If TreeIDValue = ParentTreeID Then Return True

        Dim Where = "TreeID=" & ParentTreeID
        For I As Integer = 1 To 10
            Where &= " OR TreeID_" & I & "=" & ParentTreeID
        Next
        Return OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM ViewTree WHERE TreeID=" & TreeIDValue & " AND (" & Where & ")")
    End Function

    ''' <summary>
    ''' The treasury parent is tested before the bank parent, so an account under both reports
    ''' QaidTaswyaKhazena. Without TreeDr, no type is returned.
    ''' </summary>
    Private Function GetFocusedQaidTaswyaType(TreeIDValue As Long) As String
        If IsNothing(TreeDr) Then Return ""

        If IsTreeUnderParent(TreeIDValue, OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing)) Then
            Return "QaidTaswyaKhazena"
        End If
        If IsTreeUnderParent(TreeIDValue, OBJ.ToDec(TreeDr("TreeID_Bank"), Nothing)) Then
            Return "QaidTaswyaCard"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' With no UserDr row there is no restriction. Each type first needs its settlement flag to be
    ''' non-zero. If changing the account is not allowed, only the user's default account passes,
    ''' e.g. KhazenaID 120 allows tree 120 and rejects 121. Any exception, such as a missing column,
    ''' and any other type give False.
    ''' </summary>
    Private Function CanOpenQaidTaswyaFromTreeHaraka(TreeIDValue As Long, QaidTaswyaType As String) As Boolean
        Try
            If IsNothing(UserDr) Then Return True

            If QaidTaswyaType = "QaidTaswyaKhazena" Then
                If OBJ.ToDec(UserDr("BarQaidTaswya"), Nothing) = 0 Then Return False
                If OBJ.ToDec(UserDr("AllowChangeEsalKhazena"), Nothing) = 0 Then
                    Dim DefaultKhazenaID = OBJ.ToDec(UserDr("KhazenaID"), Nothing)
                    If DefaultKhazenaID = 0 OrElse DefaultKhazenaID <> TreeIDValue Then Return False
                End If
                Return True
            End If

            If QaidTaswyaType = "QaidTaswyaCard" Then
                If OBJ.ToDec(UserDr("BarQaidTaswyaCard"), Nothing) = 0 Then Return False
                If OBJ.ToDec(UserDr("AllowChangeCardKhazena"), Nothing) = 0 Then
                    Dim DefaultCardKhazenaID = OBJ.ToDec(UserDr("CardKhazenaID"), Nothing)
                    If DefaultCardKhazenaID = 0 OrElse DefaultCardKhazenaID <> TreeIDValue Then Return False
                End If
                Return True
            End If
        Catch
            Return False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The item is hidden up front so that every early return leaves it hidden. It needs a non-zero
    ''' tree ID and journal ID, a recognised settlement type and permission.
    ''' </summary>
    Private Sub UpdateQaidTaswyaPopupItemState()
        EnsureQaidTaswyaPopupItem()
        BarQaidTaswyaFromTreeHaraka.Visibility = BarItemVisibility.Never

        Dim TreeIDValue = GetFocusedHarakaTreeID()
        Dim QaidID = GetFocusedHarakaQaidID()
        If TreeIDValue = Nothing OrElse QaidID = Nothing Then Return

        Dim QaidTaswyaType = GetFocusedQaidTaswyaType(TreeIDValue)
        If QaidTaswyaType.Trim = "" OrElse Not CanOpenQaidTaswyaFromTreeHaraka(TreeIDValue, QaidTaswyaType) Then Return

        If QaidTaswyaType = "QaidTaswyaKhazena" Then
            BarQaidTaswyaFromTreeHaraka.Caption = "تسوية الخزينة"
        ElseIf QaidTaswyaType = "QaidTaswyaCard" Then
            BarQaidTaswyaFromTreeHaraka.Caption = "تسوية البطاقة"
        End If

        ' Even after a card caption is set, the item is shown only when SelectedTreeParentID
        ' equals the treasury parent in TreeDr.
        If SelectedTreeParentID = TreeDr("TreeID_Khazena") Then
            BarQaidTaswyaFromTreeHaraka.Visibility = BarItemVisibility.Always
        Else
            BarQaidTaswyaFromTreeHaraka.Visibility = BarItemVisibility.Never
        End If
    End Sub

End Class
