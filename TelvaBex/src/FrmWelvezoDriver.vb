' Runs a driver maintenance form over TblWelvezoDriver that lists the rows that are not
' soft-deleted in GridControl1, loads one row into the editors by its ID, and adds, edits,
' soft-deletes and prints rows. Grid navigation and WelvezoDriverID_KeyDown share one load path,
' and BtnNew_Click resets the editors and refreshes the grid after each add and delete. Opened
' with the FixedToolWindow border style, the form becomes a picker instead: the edit panels are
' hidden and choosing a row fills ReturnedNo and ReturnedName and closes the form. Every outcome
' passes through the shared ERR variable and is reported through SaveStatus.
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports ZaldaTor.Core
Imports TelvaBex.TelvaBexModule
Imports DevExpress.XtraPrinting
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmWelvezoDriver
    ''' <summary>
    ''' Loads a record by ID through the same path a user uses when typing an ID. Passing Nothing
    ''' for both event arguments is safe because WelvezoDriverID_KeyDown never reads them.
    ''' </summary>
    Friend Sub OpenArchiveRecord(ByVal recordId As Long)
        WelvezoDriverID.Text = recordId.ToString
        WelvezoDriverID_KeyDown(Nothing, Nothing)
    End Sub
#Region " Returned Values "
    ''' <summary>
    ''' These are the picker's results. They are reset to 0 and an empty string on load and on
    ''' Escape, so a caller that reads them after the dialog closes sees 0 unless a row was chosen.
    ''' </summary>
    Public Property ReturnedNo As Long
    Public Property ReturnedName As String
#End Region


    ''' <summary>
    ''' Walks Container's controls recursively. A control tagged "*" with blank trimmed text takes
    ''' focus and makes the check fail. WelvezoDriverName is the only such control, and it sits
    ''' directly in GroupControl1. Any exception also counts as failure.
    ''' </summary>
    Public Function CheckValidation(ByVal Container As Object) As Boolean
        Try
            ' Container is late-bound as Object, so any control or form that exposes Controls can
            ' be passed in.
            For Each ctrl As Control In Container.Controls
                If ctrl.HasChildren Then
                    CheckValidation(ctrl)
                End If
                If ctrl.Tag = "*" Then
                    If ctrl.Text.Trim = "" Then
                        ctrl.Select()
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub FillGrid(Optional ByVal Query As String = "")
        ' Builds the account text as TreeNum-TreeName. WelvezoDriverID_KeyDown uses the same
        ' expression, and both must stay in step so the grid and the editor show the same text.
        Dim ColumnName As String = "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=WelvezoDriverTreeID) AS WelvezoDriverTreeName"
        ' Query is appended straight after the Del<>1 filter, so a non-empty argument must start
        ' with a clause such as AND or ORDER BY. The default empty string lists every row that is
        ' not deleted.
        Dim Sql As String = "SELECT *, " & ColumnName & " FROM TblWelvezoDriver  WHERE Del<>1 " & Query
        OBJ.FillDataGrid(GridControl1, Sql, False)
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ReturnedNo = 0
        ReturnedName = ""
        ' A FixedToolWindow border marks picker mode. The editing surface is hidden and only the
        ' searchable grid is left.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
            PanelControl1.Visible = False
            SaveStatus.Visible = False
            SidePanelTop.Visible = False
            ' BeginInvoke queues the find panel and focus until Load has finished and the form is
            ' shown, so the form's own focus handling does not override them.
            BeginInvoke(Sub()
                            GridView1.ShowFindPanel()
                            GridView1.Focus()
                        End Sub)
        End If
        GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets a memo editor with wrapping turned off. Together with RowAutoHeight
        ' this sets how long cell text is displayed.
        For Each col As GridColumn In GridView1.Columns
            Dim colName As GridColumn = GridView1.Columns.ColumnByName(col.Name)
            colName.AppearanceCell.TextOptions.WordWrap = WordWrap.NoWrap
            Dim memoEdit As New RepositoryItemMemoEdit
            colName.ColumnEdit = memoEdit
        Next
        GridControl1.ForceInitialize()

        ' Starting through BtnNew_Click leaves the form empty, focused on the name and with a
        ' filled grid.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        '----------------------------------------------------------------
        If Not CheckValidation(GroupControl1) Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim SaveOp = SaveStatus.BeginOperation()

        ' An ID of 0, including a blank or non-numeric ID box, means the editors hold a new
        ' record. Any other ID means an update.
        If OBJ.ToDec(WelvezoDriverID.Text) = 0 Then 'إضافة 
            '--------------------------------------------------------  
            If WelvezoDriverNo.Text.Trim = "" Then 'توليد تسلسل آلي
                ' Takes WelvezoDriverNo from the highest-ID row, deleted rows included, and derives
                ' the next serial from it.
                Dim sqlS = "SELECT TOP(1) WelvezoDriverNo FROM TblWelvezoDriver a WHERE WelvezoDriverID<>" & OBJ.ToDec(WelvezoDriverID.Text) & "  ORDER BY WelvezoDriverID DESC"
                ' The last stored serial is handed to GetNextSerial, so numbering continues from
                ' the newest row even after soft deletes.
                WelvezoDriverNo.Text = GetNextSerial(OBJ.GetValue(sqlS, "WelvezoDriverNo"))
            End If
            '****************************************************** 
            Del.Text = 0
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            ' AddNewRowByTableName receives the whole form. The audit fields are filled just
            ' before it, so they must be set before this call to be saved.
            ERR = OBJ.AddNewRowByTableName("TblWelvezoDriver", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR, NameOf(FrmWelvezoDriver) & "." & NameOf(BtnSave_Click), Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            '****************************************************** 
            WelvezoDriverID.Text = OBJ.GetMaxID("TblWelvezoDriver", "WelvezoDriverID", "WHERE SaveUser=" & User) 'Most CURRENT ID FOR ME
            ' If GetNextSerial gave back nothing, the number falls back to the new ID.
            If WelvezoDriverNo.Text.Trim = "" Then
                WelvezoDriverNo.Text = WelvezoDriverID.Text.Trim
            End If
            SaveStatus.ReportSaved(SaveOp, "تم الحفظ")
            SetUserHistory(0, 0, "إضافة سائق", "إضافة السائق [ " & OBJ.ToDec(WelvezoDriverID.Text) & " - " & WelvezoDriverName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            ' After a successful add the editors are cleared and the grid is refreshed for the
            ' next entry.
            BtnNew_Click(Nothing, Nothing)

            '****************************************************** 

        Else 'تعديـل 

            ' Rights are checked only when a user row is loaded. A null UserDr allows the edit.
            If Not IsNothing(UserDr) Then
                If UserDr("ChEditHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            '****************************************************** 
            If WelvezoDriverNo.Text.Trim = "" Then
                WelvezoDriverNo.Text = WelvezoDriverID.Text.Trim
            End If
            ' A Nothing event argument marks a call from code, and the confirmation is skipped.
            ' Otherwise the update goes ahead unless the user picks No.
            If IsNothing(e) OrElse Not XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                '*************************************************************
                ERR = OBJ.UpdateRowByTableName("TblWelvezoDriver", "WelvezoDriverID", WelvezoDriverID.Text, Me, False, False, Nothing)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbNewLine & ERR, NameOf(FrmWelvezoDriver) & "." & NameOf(BtnSave_Click), Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' Setting Del=0 and clearing the delete fields means that saving a record that was
                ' loaded after being soft-deleted restores it. The load path does not filter on
                ' Del.
                Dim sql = "UPDATE TblWelvezoDriver SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE WelvezoDriverID=" & OBJ.ToDec(WelvezoDriverID.Text)
                ERR = OBJ.SqlCommand(sql, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR, NameOf(FrmWelvezoDriver) & "." & NameOf(BtnSave_Click), Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                '*************************************************************
                SaveStatus.ReportSaved(SaveOp, "تم الحفظ")
                ' After an edit, the editors keep the record and only the grid is refreshed,
                ' unlike the add path.
                FillGrid()
                SetUserHistory(0, 0, "تعديل سائق", "تعديل بيانات السائق [ " & OBJ.ToDec(WelvezoDriverID.Text) & " - " & WelvezoDriverName.Text.Trim & " ]  عند الساعة: " & Now & " ")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens until a saved record is loaded, because an ID of 0 means an unsaved form.
    ''' </summary>
    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        '-------------------------------------------------------------------------------
        If OBJ.ToDec(WelvezoDriverID.Text) = 0 Then
            Exit Sub
        End If
        If Not IsNothing(UserDr) Then
            If UserDr("ChDeleteHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        ' This is a soft delete: the row stays in the table with Del=1 and audit fields, and
        ' FillGrid's Del<>1 filter drops it from the list.
        Dim Sql = "UPDATE TblWelvezoDriver SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE WelvezoDriverID=" & OBJ.ToDec(WelvezoDriverID.Text)
        ERR = OBJ.SqlCommand(Sql, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbNewLine & ERR, NameOf(FrmWelvezoDriver) & "." & NameOf(BtnDelete_Click), Me, MessageBoxIcon.Error)
            Exit Sub
        End If
        SetUserHistory(0, 0, "حذف سائق", "حذف السائق [ " & OBJ.ToDec(WelvezoDriverID.Text) & " - " & WelvezoDriverName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        ' Clearing and refilling run inside the BeginLoading scope, and ReportNew is called only
        ' after that scope ends.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            ' DBNull.Value.ToString returns an empty string, so this blanks the audit fields that
            ' ClearControls may leave.
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString
            WelvezoDriverName.Select()
            FillGrid()
        End Using
        SaveStatus.ReportNew()
    End Sub

    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame = New VelratoReportFrameInfo With {
            .Title = "السائقين",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        ' The grid's active filter is carried into the printed frame, so the report states which
        ' subset of drivers it shows.
        frame.AddGridFilter(GridView1)
        Return frame
    End Function

    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' A new printing system and link are built on each click, with GridControl1 as the
        ' printable component laid out right to left.
        Dim PrintingSystem1 As PrintingSystem = New PrintingSystem()
        Dim PrintableComponentLink1 As PrintableComponentLink = New PrintableComponentLink(PrintingSystem1)
        PrintingSystem1.Links.Add(PrintableComponentLink1)
        PrintableComponentLink1.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(PrintableComponentLink1)
        PrintableComponentLink1.RightToLeftLayout = True

        VelratoReportFrame.Apply(PrintableComponentLink1, BuildPrintFrame())

        PrintingSystem1.ExportOptions.PrintPreview.DefaultFileName = "السائقين"
        FrmReport.docViewer.DocumentSource = PrintableComponentLink1
        FrmReport.docViewer.Refresh()
        ' The viewer is refreshed before and after CreateDocument so it shows the finished
        ' document.
        PrintableComponentLink1.CreateDocument()
        FrmReport.docViewer.Refresh()

        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        ' ShowDialog blocks, so the print is written to the user history only after the preview
        ' window closes.
        FrmReport.ShowDialog()
        '-------------------------------------------------------------------------
        SetUserHistory(0, 0, "طباعة السائقين", "طباعة قائمة السائقين  عند الساعة: " & Now & " ")

    End Sub

    ''' <summary>
    ''' This is the single load path, used by typing in the ID box, grid selection and
    ''' OpenArchiveRecord. Sender and e are ignored, so callers pass Nothing.
    ''' </summary>
    Private Sub WelvezoDriverID_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles WelvezoDriverID.KeyDown
        Using SaveStatus.BeginLoading()
            Dim ColumnName As String = "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=WelvezoDriverTreeID) AS WelvezoDriverTreeName"
            ' Unlike FillGrid, there is no Del filter here, so a soft-deleted ID can still be
            ' loaded into the editors.
            Dim Sql As String = "SELECT *, " & ColumnName & " FROM TblWelvezoDriver  WHERE WelvezoDriverID=" & OBJ.ToDec(WelvezoDriverID.Text)
            '-------------------------------------------------------------------------------------------
            ERR = OBJ.GetDataRowByQuery(Sql, Me)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                                                      ERR, NameOf(FrmWelvezoDriver) & "." & NameOf(WelvezoDriverID_KeyDown), Me, MessageBoxIcon.Error)
            End If
        End Using
        ' ERR is read after the loading scope ends, so ReportLoaded runs only when the query
        ' succeeded. The view is logged to the history in either case.
        If ERR = "" Then
            SaveStatus.ReportLoaded()
        End If
        SetUserHistory(0, 0, "عرض بيانات سائق", "عرض بيانات السائق: [ " & OBJ.ToDec(WelvezoDriverID.Text) & " - " & WelvezoDriverName.Text.Trim & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Sub GridView1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        ' The wheel moves row focus by one instead of scrolling. For example, with row 0 focused a
        ' wheel-up leaves V at 0, and on the last row (RowCount-1) a wheel-down does nothing.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim V As Integer
            V = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If V > 0 Then
                    V = V - 1
                    GridView1.FocusedRowHandle = V
                End If
            Else
                If V < GridView1.RowCount - 1 Then
                    V = V + 1
                    GridView1.FocusedRowHandle = V
                End If
            End If
            ' Marking the event handled stops the grid from also scrolling by its default amount.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Both free-text combos open a list of distinct non-empty values already stored in their own
    ''' column.
    ''' </summary>
    Private Sub TreeNat_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles WelvezoDriverAltasnef.ButtonClick, WelvezoDriverGroup.ButtonClick
        Dim Aitem As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Aitem) Then
            ' The control's Name is used as the column name. Each picker combo must be named
            ' exactly after a TblWelvezoDriver column, and its Tag becomes the search column
            ' caption.
            Dim frm As New FrmSearch : frm.Query = "SELECT DISTINCT i=0, no=0, " & Aitem.Name & " AS name FROM TblWelvezoDriver WHERE " & Aitem.Name & " IS NOT NULL AND " & Aitem.Name & "<>'' "
            frm.GridView1.Columns.ColumnByName("colName").Caption = Aitem.Tag
            frm.ShowDialog()
            ' An empty ReturnedName means the search was closed without a choice, and the combo
            ' keeps its text.
            If frm.ReturnedName <> "" Then
                Aitem.Text = frm.ReturnedName
                Aitem.Select()
            End If
        End If
    End Sub
    Private Sub TreeNat_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoDriverAltasnef.KeyDown, WelvezoDriverGroup.KeyDown
        Dim Aitem As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Aitem) Then
            ' And binds tighter than Or, so Up or Down always opens the picker, while Enter opens
            ' it only when the combo is blank.
            If (e.KeyCode = Keys.Enter And Aitem.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                TreeNat_ButtonClick(sender, Nothing)
            ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                ' The combo is cleared on Back and Delete only when it does not allow normal
                ' typing, where those keys would otherwise do nothing.
                If Aitem.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    Aitem.Text = ""
                End If
            End If
        End If
    End Sub
    Private Sub TreeNat_Click(sender As Object, e As EventArgs) Handles WelvezoDriverAltasnef.Click, WelvezoDriverGroup.Click
        Dim Aitem As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Aitem) Then
            ' When typing is disabled, a click anywhere on the combo opens the picker.
            If Aitem.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeNat_ButtonClick(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles WelvezoDriverTreeName.ButtonClick
        ' A click on the delete button clears the account through TreeName_KeyDown. Marking the
        ' click makes TreeName_Click, which fires for the same click, skip opening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim frm As New FrmSearchTree
        ' The search is limited to direct children of the customer root node named in TreeDr.
        frm.SQLConditional = "WHERE TreeParentID=" & TreeDr("TreeID_Customer")
        frm.UseCardRoots(FrmSearchTree.CardRootMatch.DirectParent, OBJ.ToDec(TreeDr("TreeID_Customer")))
        frm.ChildOnly = False
        ' When ProgDr's TreeType is 1, the search grid is grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        frm.ShowDialog()
        ' A TreeID of 0 means nothing was chosen. Otherwise the hidden ID and the displayed name
        ' are set together.
        If frm.TreeID <> 0 Then
            WelvezoDriverTreeID.Text = frm.TreeID
            WelvezoDriverTreeName.Text = frm.TreeName
        End If
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoDriverTreeName.KeyDown
        ' Because AndAlso and And bind tighter than Or, Up or Down always opens the picker, and
        ' Enter on a blank box opens it only when StopAutoSelectUnity is 1. This handler is also
        ' called from TreeName_ButtonClick with a synthetic Delete key.
        If ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And WelvezoDriverTreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' ID and name are cleared as a pair, so no account ID is left behind without its
            ' displayed text.
            If WelvezoDriverTreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                WelvezoDriverTreeName.Text = ""
                WelvezoDriverTreeID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles WelvezoDriverTreeName.Click
        ' If the click came from the delete button, the flag set in TreeName_ButtonClick is
        ' consumed here and the picker is not opened.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If WelvezoDriverTreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim no = OBJ.ToDec(WelvezoDriverID.Text)
        ' Archiving needs a saved record. An unsaved form (ID 0) does nothing.
        If no = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(88888888), no, "بيانات سائق", "driver", False, "إضـافـة مـسـتند | " & WelvezoDriverName.Text)
    End Sub

    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.DoubleClick
        Dim ee As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        ' The hit test limits the action to double-clicks on a data row, not on headers, the find
        ' panel or empty space.
        Dim hi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = TryCast(sender, GridView).CalcHitInfo(ee.Location)
        If hi.InRow OrElse hi.InRowCell Then
            ' Rows whose ID cell shows 0 or no number are ignored.
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colWelvezoDriverID)) <> 0 Then
                Dim No = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colWelvezoDriverID))
                ' The editors are cleared before the new ID is written, so no field from the
                ' previous record remains if the load fails.
                OBJ.ClearControls(Me, "CLEAR")
                WelvezoDriverID.Text = No
                If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
                    ReturnWelvezoDriver()
                Else
                    WelvezoDriverID_KeyDown(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Public Sub ReturnWelvezoDriver()
        ' The values come from the focused grid row's cells, not from the editors, so they match
        ' the row the user picked.
        ReturnedNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colWelvezoDriverID))
        ReturnedName = GridView1.GetFocusedRowCellValue(colWelvezoDriverName).ToString.Trim
        Me.Close()
    End Sub
    Private Sub GridView1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles GridView1.KeyDown
        ' A Nothing event argument lets code trigger the same action as pressing Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount <> 0 Then
                If Not IsNothing(GridView1.GetFocusedRowCellValue(colWelvezoDriverID)) Then
                    If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
                        ReturnWelvezoDriver()
                    Else
                        WelvezoDriverID.Text = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colWelvezoDriverID))
                        WelvezoDriverID_KeyDown(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub FrmWelvezoDriver_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Up and Down on the form move focus into the grid, where arrows then move between rows.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape clears the return values before closing, so a caller of the picker reads 0
            ' and an empty name as "nothing chosen".
            ReturnedNo = 0
            ReturnedName = ""
            Me.Close()
        End If
    End Sub

End Class
