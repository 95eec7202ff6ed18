' Handles the lookup fields of this document form: the destination store, SlahiaDate and the work
' order (GarmetraAmal). Most of these fields follow one pattern. ButtonClick opens a search
' dialog, or sends its delete button to KeyDown as a Delete key, which clears the field. KeyDown
' reopens the dialog on arrow keys, and Click reopens it unless the delete mark set in ButtonClick
' is consumed. A chosen value is written into paired ID and name text boxes. On a saved document
' (FatoraID not zero), a store or work-order change is written to user history with the old and
' new names, and a work-order pick also fills the project, tree, cost and loading fields from that
' work order's row.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Properties"

#Region "SystemProperties"

#End Region

#End Region

    Private Sub ToStoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ToStoreName.ButtonClick
        ' The delete button is marked first so the Click event that follows can see the mark
        ' through ConsumeDeleteButtonClick and skip reopening the picker. The clearing itself is
        ' left to the Delete branch of KeyDown.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ToStoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If Not ToStoreName.ReadOnly Then
            ' Filters, find text, grouping and sorting are cleared before RowCount is read, so the
            ' check below counts every row rather than only the visible ones. This clearing
            ' happens even when the picker then stays closed.
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            ' For FormType_Number 10, the store can only be picked while the grid has no rows. For
            ' example, type 10 with 3 rows does nothing, while type 10 with 0 rows, or any other
            ' type, opens the search.
            If Not FormType_Number = 10 OrElse GridView1.RowCount <= 0 Then
                ' The old name is captured before the dialog so the history entry can show the
                ' store before and after the change.
                Dim oldName As String = ToStoreName.Text.Trim()
                Dim frm As New FrmSearch()
                frm.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
                frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم مخـزن الإدخـال"
                Try
                    frm.ShowDialog()
                    ' ReturnedNo of 0 means nothing was chosen. Returning inside Try still
                    ' disposes the dialog through Finally and skips the history entry.
                    If frm.ReturnedNo = 0 Then
                        Return
                    End If
                    ToStoreID.Text = CStr(frm.ReturnedNo)
                    ToStoreName.Text = frm.ReturnedName
                Finally
                    frm.Dispose()
                End Try
                Dim newName As String = ToStoreName.Text.Trim()
                ' History is written only for a saved document and is written even if the same
                ' store was picked again.
                If OBJ.ToDec(FatoraID.Text) <> 0 Then
                    Dim historyText As String = "تعديل مخزن الإخراج في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
                    historyText = historyText & " من: [ " & oldName & " ] إلى: [ " & newName & " ]  عند الساعة: " & CStr(Now) & " "
                    SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text)), "تعديل مخزن", historyText)
                End If
            End If
        End If
    End Sub

    Private Sub ToStoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles ToStoreName.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with empty text) Or Up Or Down. Enter
        ' on a filled field therefore does not open the picker, but either arrow key always does.
        If e.KeyCode = Keys.Return And ToStoreName.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ToStoreName_ButtonClick(Nothing, Nothing)
            Return
        End If
        ' Only a styled (non-Standard) editor is cleared, and the ID and name are cleared together
        ' so they stay in step.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ToStoreName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            ToStoreID.Text = ""
            ToStoreName.Text = ""
        End If
    End Sub

    Private Sub ToStoreName_Click(sender As Object, e As EventArgs) Handles ToStoreName.Click
        ' Opens the picker on any click except the one paired with a delete-button press.
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) AndAlso ToStoreName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            ToStoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub BtnSearchSlahiaDate_Click(sender As Object, e As EventArgs) Handles BtnSearchSlahiaDate.Click
        ' Form types other than 2 and 6 pick from the SlahiaDate values already recorded for the
        ' current ItemID and StoreID. Types 2 and 6 take a free date from an input box instead.
        If FormType_Number <> 2 And FormType_Number <> 6 Then
            Dim frm As New FrmSearch()
            ' Each distinct SlahiaDate is returned with its summed SlahiaMelsavel as Col5, listed
            ' largest balance first. The i and no columns are fixed at 0, so the choice is read
            ' from ReturnedName.
            Dim sql As String = "SELECT i=0, no=0, SlahiaDate AS name, SUM(SlahiaMelsavel) AS Col5 FROM TblSlahiaDate"
            sql = sql & " WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND StoreID=" & OBJ.ToDec(StoreID.Text)
            sql &= " GROUP BY SlahiaDate ORDER BY Col5 DESC"
            frm.Query = sql
            frm.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
            frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
            frm.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
            frm.GridView1.Columns.ColumnByName("colCol5").Fixed = FixedStyle.Right
            Try
                frm.ShowDialog()
                If frm.ReturnedName = "" Then
                    Return
                End If
                ' An empty ReturnedName means the dialog was closed without a choice. Otherwise
                ' CDate then CStr rewrites the date in the current culture's date format.
                SlahiaDate.Text = CStr(CDate(frm.ReturnedName))
            Finally
                frm.Dispose()
            End Try
        Else
            Dim inputArgs As New XtraInputBoxArgs()
            inputArgs.Caption = "الرجاء إدخال تاريخ الصلاحية"
            inputArgs.Prompt = "تاريخ الصلاحية"
            inputArgs.DefaultButtonIndex = 0
            ' The DateEdit uses the SysDateFormat mask and defaults to today. The answer is kept
            ' only when it is non-null and parses as a date, so cancelling leaves SlahiaDate
            ' unchanged.
            Dim dateEditor As New DateEdit()
            dateEditor.Properties.CalendarView = CalendarView.TouchUI
            dateEditor.Properties.Mask.EditMask = CStr(SysDateFormat)
            inputArgs.Editor = dateEditor
            inputArgs.DefaultResponse = DateTime.Now.Date
            Dim result As Object = XtraInputBox.Show(inputArgs)
            If Not IsNothing(result) AndAlso IsDate(result) Then
                SlahiaDate.Text = CStr(result)
            End If
        End If
    End Sub

    Private Sub SlahiaDate_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SlahiaDate.ButtonClick
        ' The e IsNot Nothing test is needed because KeyDown and Click call this handler with
        ' Nothing. The entry button defers to BtnSearchSlahiaDate_Click.
        If e IsNot Nothing AndAlso e.Button Is EntrySlahiaInputButton Then
            BtnSearchSlahiaDate_Click(BtnSearchSlahiaDate, EventArgs.Empty)
            Return
        End If
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SlahiaDate_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' This repeats both paths of BtnSearchSlahiaDate_Click, the recorded-date search and the
        ' free-entry input box, with the same form-type split.
        If FormType_Number <> 2 And FormType_Number <> 6 Then
            Dim frm As New FrmSearch()
            Dim sql As String = "SELECT i=0, no=0, SlahiaDate AS name, SUM(SlahiaMelsavel) AS Col5 FROM TblSlahiaDate"
            sql = sql & " WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND StoreID=" & OBJ.ToDec(StoreID.Text)
            sql &= " GROUP BY SlahiaDate ORDER BY Col5 DESC"
            frm.Query = sql
            frm.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
            frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
            frm.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
            frm.GridView1.Columns.ColumnByName("colCol5").Fixed = FixedStyle.Right
            Try
                frm.ShowDialog()
                If frm.ReturnedName = "" Then
                    Return
                End If
                SlahiaDate.Text = CStr(CDate(frm.ReturnedName))
            Finally
                frm.Dispose()
            End Try
        Else
            Dim inputArgs As New XtraInputBoxArgs()
            inputArgs.Caption = "الرجاء إدخال تاريخ الصلاحية"
            inputArgs.Prompt = "تاريخ الصلاحية"
            inputArgs.DefaultButtonIndex = 0
            Dim dateEditor As New DateEdit()
            dateEditor.Properties.CalendarView = CalendarView.TouchUI
            dateEditor.Properties.Mask.EditMask = CStr(SysDateFormat)
            inputArgs.Editor = dateEditor
            inputArgs.DefaultResponse = DateTime.Now.Date
            Dim result As Object = XtraInputBox.Show(inputArgs)
            If Not IsNothing(result) AndAlso IsDate(result) Then
                SlahiaDate.Text = CStr(result)
            End If
        End If
    End Sub

    Private Sub SlahiaDate_KeyDown(sender As Object, e As KeyEventArgs) Handles SlahiaDate.KeyDown
        ' Same precedence as the store field: Enter with empty text, or Up or Down. The picker
        ' opens only on an IsSlahiaForm form and only when the item has ItemHasSlahia = 1 and Del
        ' is not 1.
        If e.KeyCode = Keys.Return And SlahiaDate.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            If IsSlahiaForm = True Then
                Dim sql As String = "SELECT TOP(1) ItemHasSlahia FROM TblItem WHERE ItemID=" & OBJ.ToDec(ItemID.Text)
                sql &= " AND ItemHasSlahia=1 AND Del<>1 "
                If OBJ.CheckRecordExsist(sql) Then
                    SlahiaDate_ButtonClick(Nothing, Nothing)
                    Return
                End If
            End If
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso SlahiaDate.Properties.TextEditStyle <> TextEditStyles.Standard Then
            SlahiaDate.Text = ""
        End If
    End Sub

    Private Sub SlahiaDate_Click(sender As Object, e As EventArgs) Handles SlahiaDate.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) AndAlso SlahiaDate.Properties.TextEditStyle <> TextEditStyles.Standard Then
            SlahiaDate_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If Not GarmetraAmalName.ReadOnly Then
            Dim oldName As String = GarmetraAmalName.Text.Trim()
            Dim frm As New FrmSearchGarmetraAmal()
            ' The value 7777 is passed to the dialog and is used again as the DocumentType filter
            ' when the chosen row is reloaded below.
            frm.DocumentTypeNumber = 7777
            Try
                frm.ShowDialog()
                If frm.TempGarmetraAmalID <> 0 Then
                    ' A work order whose state is 3 is refused with a message. The Return skips
                    ' every field update, and Finally still disposes the dialog.
                    If OBJ.ToDec(frm.TempGarmetraAmalState) = 3 Then
                        XtraMessageBox.Show("أمر العمل هذا موقوف, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    GarmetraAmalID.Text = CStr(frm.TempGarmetraAmalID)
                    ' Setting GarmetraAmalState raises its TextChanged handler, which recolours
                    ' the name field. The name is stored as "ID - name", for example "15 -
                    ' Cutting".
                    GarmetraAmalState.Text = CStr(frm.TempGarmetraAmalState)
                    GarmetraAmalName.Text = CStr(frm.TempGarmetraAmalID) & " - " & frm.TempGarmetraAmalName
                    GarmetraAmalHarakaType.SelectedIndex = 0
                End If
            Finally
                frm.Dispose()
            End Try
            ' This block runs whenever GarmetraAmalID holds a non-zero value, including one kept
            ' from an earlier pick when the dialog was cancelled.
            If Not OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                Dim table As DataTable = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777")
                If Not IsNothing(table) AndAlso table.Rows.Count > 0 Then
                    SilaDimensionUi.FillProjectFromWorkOrder(table.Rows(0), ProjectID, ProjectName, ProjectItemID)
                    ' TreeID is filled from TreeDr only for document types other than 14, and only
                    ' when no tree is set yet, so a tree the user already chose is kept.
                    If DocumentType_Sheet <> 14 AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
                        TreeID.Text = CStr(OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost")))
                        TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
                    End If
                    TreeCostID.Text = CStr(OBJ.ToDec(table.Rows(0)("TreeCostID")))
                    TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text), "TreeCostName")
                    ' The production item is taken from the work order only when the
                    ' manufacturing-batch UI is inactive.
                    If Not IsManufacturingBatchUiActive Then
                        EntajItemID.Text = CStr(OBJ.ToDec(table.Rows(0)("ItemID")))
                        EntajItemName.Text = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE ItemID=" & OBJ.ToDec(EntajItemID.Text), "ItemName")
                    End If
                    ' The "n3" format gives three decimals with group separators. For example,
                    ' 1234.5 shows as "1,234.500" under an en-US culture.
                    AltahmelQema.Text = ReadAvailableWorkOrderLoading().ToString("n3")
                End If
                ' Type 14 sends focus to the production item. Other types clear the barcode and
                ' focus it for line entry.
                If DocumentType_Sheet = 14 Then
                    EntajItemName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
                Dim newName As String = GarmetraAmalName.Text.Trim()
                If OBJ.ToDec(FatoraID.Text) <> 0 Then
                    Dim historyText As String = "تعديل أمر العمل في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
                    historyText = historyText & " من: [ " & oldName & " ] إلى: [ " & newName & " ]  عند الساعة: " & CStr(Now) & " "
                    SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text)), "تعديل أمر العمل", historyText)
                End If
            End If
        End If
    End Sub

    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        ' Unlike the store and SlahiaDate fields, Enter does not open this picker; only the arrow
        ' keys do.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
            Return
        End If
        ' The delete path clears every field a pick fills except the project and tree fields. It
        ' is also blocked when the field is ReadOnly, which the store field does not check.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Not GarmetraAmalName.ReadOnly AndAlso GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            GarmetraAmalID.Text = ""
            GarmetraAmalState.Text = ""
            GarmetraAmalName.Text = ""
            AltahmelQema.Text = ""
            GarmetraAmalHarakaType.SelectedIndex = -1
        End If
    End Sub

    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) AndAlso GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        Dim defaultColor As Color
        ' States 1, 2 and 3 map to orange, medium sea green and light coral. Any value outside 0
        ' to 3 leaves the background as it was.
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, defaultColor)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.LightCoral)
        End If
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            defaultColor = GarmetraAmalName.BackColor
        End If
    End Sub

    Private Sub BtnWaithigFatoraMesg_Click(sender As Object, e As EventArgs) Handles BtnWaithigFatoraMesg.Click
        ' The button forwards to BtnFatoraDon and runs that button's click only while it is
        ' enabled.
        If BtnFatoraDon.Enabled Then
            BtnFatoraDon.PerformClick()
        End If
    End Sub

End Class
