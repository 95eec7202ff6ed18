' Manages transport lists and their per-city price rows on one form, and also serves as a picker
' when shown as a fixed tool window. The list header sits in GroupControl1 and is inserted,
' updated, soft-deleted and reloaded through the OBJ helpers, which read and write the form's own
' controls. Price rows are edited in the city section GroupControl2 and listed in GridControl1,
' which FillGrid reloads for whatever ID is in WelvezoNaqlListID. That text box is the shared
' state many handlers read, with 0 meaning no saved list is loaded. In picker mode, Enter or a
' double-click on a row fills ReturnedNo and ReturnedName and closes the form, while Escape clears
' them.
Imports DevExpress.XtraEditors

Public Class FrmWelvezoNaqlList
    Dim TempFrmSearchTree As New FrmSearchTree
    ''' <summary>
    ''' Walks the controls of Container depth first and returns False at the first field tagged "*"
    ''' whose trimmed text is empty, selecting that field so the user lands on it. Container is
    ''' typed Object, so its Controls member is resolved at run time. A container is checked against
    ''' its own Tag after its children have been walked.
    ''' </summary>
    Public Function CheckValidation(ByVal Container As Object) As Boolean
        Try
            For Each ctrl As Control In Container.Controls
                ' Nested panels are walked too. The city section (GroupControl2) is left out: its
                ' price-row fields are filled only after the list is saved.
                If ctrl.HasChildren AndAlso ctrl IsNot GroupControl2 AndAlso Not CheckValidation(ctrl) Then Return False
                If ctrl.Tag = "*" AndAlso ctrl.Text.Trim = "" Then
                    ctrl.Select()
                    Return False
                End If
            Next
        Catch ex As Exception
            ' Any exception during the walk counts as invalid, so a save is blocked rather than
            ' going ahead with unchecked fields.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reloads the grid with the price rows of the list in WelvezoNaqlListID, adding the list name
    ''' and the city name through correlated subqueries. Query is appended as raw text after the
    ''' WHERE clause, so a caller must begin it with a connector such as " AND"; the default empty
    ''' string adds nothing.
    ''' </summary>
    Public Sub FillGrid(Optional ByVal Query As String = "")
        ' Grouping and the old data source are dropped first, so the new result set binds to a
        ' clean view.
        GridView1.ClearGrouping()
        GridControl1.DataSource = Nothing

        Dim H As String = "(SELECT WelvezoNaqlListName FROM TblWelvezoNaqlList WHERE WelvezoNaqlListID=a.WelvezoNaqlListID) AS WelvezoNaqlListName"
        Dim N As String = "(SELECT WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=a.WelvezoNaqlCityID) AS WelvezoNaqlCityName"

        ' Example: list ID 7 with Query " AND WelvezoNaqlCityID=3" gives "... FROM
        ' TblWelvezoNaqlListPrice a WHERE WelvezoNaqlListID=7 AND WelvezoNaqlCityID=3".
        Dim SQLString As Object = "SELECT *, " & H & ", " & N & " FROM TblWelvezoNaqlListPrice a WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & Query
        OBJ.FillDataGrid(GridControl1, SQLString, False)
        ' Focus goes back to the city field so the next price row can be entered right away.
        WelvezoNaqlCityName.Select()

    End Sub

    ''' <summary>
    ''' Resets the picker results and switches to the picker layout when the form is a fixed tool
    ''' window. It then gives every grid column a memo editor and ends with BtnNew_Click, so the
    ''' form opens on an empty list.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReturnedNo = 0
        ReturnedName = ""
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
            PanelControl1.Visible = False
            ' BeginInvoke defers showing the find panel and focusing the grid until Load has
            ' finished.
            BeginInvoke(New MethodInvoker(Sub()
                                              GridView1.ShowFindPanel()
                                              GridView1.Focus()
                                          End Sub))
        End If
        GridView1.OptionsView.RowAutoHeight = True
        ' التأكد من أن الحقول تحتوي على مربعات نص
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim column As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(col.Name)
            column.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            Dim reps = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
            column.ColumnEdit = reps
        Next
        ' ForceInitialize makes the grid build its view before BtnNew_Click calls FillGrid.
        GridControl1.ForceInitialize()
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Inserts the list header when WelvezoNaqlListID is 0 and updates it otherwise, then logs the
    ''' action through SetUserHistory. Only the header fields block the save, because
    ''' CheckValidation skips the city section.
    ''' </summary>
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        If Not CheckValidation(GroupControl1) Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A zero ID means a new list. The save audit fields and Del are set on the form before the
        ' insert, because the insert is handed the form itself.
        If OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) = 0 Then
            Del.Text = 0
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            ERR = OBJ.AddNewRowByTableName("TblWelvezoNaqlList", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If
            ' The new list's ID is taken as the highest WelvezoNaqlListID saved by the current
            ' user.
            WelvezoNaqlListID.Text = OBJ.GetMaxID("TblWelvezoNaqlList", "WelvezoNaqlListID", "WHERE SaveUser=" & User)
            ' The history text carries the new ID and trimmed name, for example "[ 12 - North ]"
            ' for ID 12 and name "North".
            Dim Ac As String = "إضافة قائمة نقل" : Dim acc As String = "إضافة قائمة النقل [ " & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & " - " & WelvezoNaqlListName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, 0, Ac, acc)

        Else
            ' IsNothing(e) is tested first with OrElse, so a call made without event args updates
            ' without the Yes/No prompt. Any answer other than No goes ahead.
            If IsNothing(e) OrElse XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> vbNo Then
                ' The form's fields are written first. The following UPDATE then stamps the edit
                ' audit columns, sets Del back to 0 and clears the delete audit columns, so saving
                ' a soft-deleted list restores it.
                ERR = OBJ.UpdateRowByTableName("TblWelvezoNaqlList", "WelvezoNaqlListID", WelvezoNaqlListID.Text, Me, False, False, Nothing)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnSave_Click", Me, MessageBoxIcon.Hand)
                    Exit Sub
                End If
                Dim SQLString As Object = "UPDATE TblWelvezoNaqlList SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing)
                ERR = OBJ.SqlCommand(SQLString, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnSave_Click", Me, MessageBoxIcon.Hand)
                    Exit Sub
                End If
                ' The grid is reloaded so the list-name subquery shows the edited name.
                FillGrid()

                Dim Ac As String = "تعديل قائمة نقل" : Dim acc As String = "تعديل بيانات قائمة النقل [ " & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & " - " & WelvezoNaqlListName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, 0, Ac, acc)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Soft-deletes the loaded list by setting Del=1 and the delete audit columns; no price row is
    ''' removed here. Nothing happens when no list is loaded or when the user answers No.
    ''' </summary>
    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) <> 0 AndAlso XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> vbNo Then
            Dim SQLString As Object = "UPDATE TblWelvezoNaqlList SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing)
            ERR = OBJ.SqlCommand(SQLString, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnDelete_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If

            ' The history text is built before BtnNew_Click clears the form, so it still holds the
            ' deleted list's ID and name.
            Dim Ac As String = "حذف قائمة نقل" : Dim acc As String = "حذف قائمة النقل [ " & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & " - " & WelvezoNaqlListName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, 0, Ac, acc)

            BtnNew_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Resets the form for a new entry. When a price row is loaded (IDNumber non-zero), only the
    ''' city section is cleared through BtnClearWelvezoList_Click; otherwise every control on the
    ''' form is cleared.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        If OBJ.ToDec(IDNumber.Text, Nothing) <> 0 Then
            BtnClearWelvezoList_Click(Nothing, Nothing)
        Else
            OBJ.ClearControls(Me, "CLEAR")
        End If
        ' DBNull.Value.ToString is an empty string, so these three lines blank the save audit
        ' fields.
        SaveUser.Text = DBNull.Value.ToString
        SaveDate.Text = DBNull.Value.ToString
        SaveTime.Text = DBNull.Value.ToString
        WelvezoNaqlListName.Select()

        FillGrid()
    End Sub


    '-----------------------------------------------

    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        ' Builds the report header: the title, the printing user and time, the list name as a
        ' filter line, and the grid's active filter.
        Dim info As New VelratoReportFrameInfo() With {
            .Title = "أسماء قوائم النقل",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        info.AddFilter("القائمة", WelvezoNaqlListName.Text)
        info.AddGridFilter(GridView1)
        Return info
    End Function

    ''' <summary>
    ''' Prints the price grid only when a list is loaded. The grid is wrapped in a
    ''' PrintableComponentLink, laid out right to left, framed with BuildPrintFrame and shown
    ''' modally in FrmReport's viewer.
    ''' </summary>
    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        If OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) <> 0 Then
            Dim PrintSystem As New DevExpress.XtraPrinting.PrintingSystem
            Dim PrintableComponentLink As New DevExpress.XtraPrinting.PrintableComponentLink(PrintSystem)
            PrintSystem.Links.Add(PrintableComponentLink)
            PrintableComponentLink.Component = GridControl1
            SilaGridPrint.PrepareRightToLeft(PrintableComponentLink)
            PrintableComponentLink.RightToLeftLayout = True
            VelratoReportFrame.Apply(PrintableComponentLink, BuildPrintFrame())

            PrintSystem.ExportOptions.PrintPreview.DefaultFileName = "أسماء قوائم النقل"
            FrmReport.docViewer.DocumentSource = PrintableComponentLink
            FrmReport.docViewer.Refresh()
            ' The document is generated after the link has been assigned to the viewer, and the
            ' second Refresh shows the generated pages.
            PrintableComponentLink.CreateDocument()
            FrmReport.docViewer.Refresh()
            FrmReport.DocumentTitel = Text
            ' FrmReport's other fields are set to empty strings, so nothing set by an earlier use
            ' of that form carries into this report.
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = "" : FrmReport.ShowDialog()

            ' The print is logged only after the report dialog has closed.
            SetUserHistory(0, 0, "طباعة قوائم النقل", "طباعة قائمة قوائم النقل " & " عند الساعة: " & Now & " ")
        End If
    End Sub


    '_------------------------------------------------------

    Private Sub WelvezoNaqlListID_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoNaqlListID.KeyDown
        ' Runs on every key pressed in the ID box, and is also called directly with Nothing
        ' arguments from GridView1_KeyDown. It loads the header row for the ID in the box onto the
        ' form and then logs a view entry. It does not reload the grid.
        ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblWelvezoNaqlList  WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing), Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmWelvezoNaqlList.WelvezoNaqlListID_KeyDown", Me, MessageBoxIcon.Hand)
        End If
        SetUserHistory(0, 0, "عرض بيانات قائمة نقل", "عرض بيانات قائمة النقل: [ " & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & " - " & WelvezoNaqlListName.Text.Trim & " ]  عند الساعة: " & Now & " ")
    End Sub


    ''' <summary>
    ''' Adds or updates one city price row of the loaded list. With no city chosen, it opens the
    ''' city picker and stops, so the user presses the button again after picking. A duplicate check
    ''' then refuses a city already in the list. Otherwise IDNumber 0 takes the insert path and any
    ''' other value updates the row being edited.
    ''' </summary>
    Private Sub BtnAddWelvezoNaqlCity_Click(sender As Object, e As EventArgs) Handles BtnAddWelvezoNaqlCity.Click
        Try
            ' Price rows need a saved list, because they are keyed by WelvezoNaqlListID.
            If OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار قائمة النقل أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If OBJ.ToDec(WelvezoNaqlCityID.Text, Nothing) = 0 Then : WelvezoNaqlCity_ButtonClick(Nothing, Nothing) : Exit Sub : End If

            ' The IDNumber<> clause leaves out the row being edited, so re-saving a row with its
            ' own city is not a duplicate. Example: list 5, city 3 while editing row 40 looks for
            ' other rows with list 5 and city 3. When adding, IDNumber is 0, so any existing row
            ' for that list and city matches.
            Dim sqlString As Object = "SELECT TOP(1) WelvezoNaqlListID FROM TblWelvezoNaqlListPrice WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) & " AND WelvezoNaqlCityID=" & OBJ.ToDec(WelvezoNaqlCityID.Text, Nothing) & " AND IDNumber<>" & OBJ.ToDec(IDNumber.Text, Nothing) & " "
            If OBJ.CheckRecordExsist(sqlString) Then
                XtraMessageBox.Show("اسم المدينة موجود مسبقاً في هذه القائمة", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' On a duplicate, the city fields are cleared and the grid is reloaded before
                ' leaving.
                BtnClearWelvezoList_Click(Nothing, Nothing)
                Exit Sub
            Else
                If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then
                    Dim objDict As New Dictionary(Of String, Object) From {
                        {"WelvezoNaqlListID", OBJ.ToDec(WelvezoNaqlListID.Text, Nothing)},
                        {"WelvezoNaqlCityID", OBJ.ToDec(WelvezoNaqlCityID.Text, Nothing)},
                        {"WelvezoHajezKmia", OBJ.ToDec(WelvezoHajezKmia.Text, Nothing)},
                        {"WelvezoNaqlQema", OBJ.ToDec(WelvezoNaqlQema.Text, Nothing)}
                        }
                    ' The condition is built from the current IDNumber, which is 0 on this path,
                    ' giving "IDNumber=0". The dictionary supplies the four column values for the
                    ' row.
                    ERR = OBJ.ReplaceFieldRow("TblWelvezoNaqlListPrice", "IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing) & "", objDict)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل بشكل صحيح" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnAddWelvezoNaqlCity_Click", Me, MessageBoxIcon.Hand)
                    End If
                    ' The history text is captured before BtnClearWelvezoList_Click empties the
                    ' city name.
                    Dim ss2 As String = "إضافة المدينة [ " & WelvezoNaqlCityName.Text.Trim & " ]  إلى قائمة [ " & WelvezoNaqlListName.Text & " ]  عند الساعة:  " & Now & "  "
                    BtnClearWelvezoList_Click(Nothing, Nothing)
                    ' The city picker reopens straight away, so several cities can be added in a
                    ' row.
                    WelvezoNaqlCity_ButtonClick(Nothing, Nothing)
                    Dim Ac As String = "إضافة مدينة لقائمة نقل" : Dim acc As String = ss2
                    SetUserHistory(0, 0, Ac, acc)

                Else
                    ' The update reads its field values from GroupControl1. The validation walk
                    ' shows that this group contains the city section GroupControl2.
                    ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblWelvezoNaqlListPrice WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing), GroupControl1)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل بشكل صحيح" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnAddWelvezoNaqlCity_Click", Me, MessageBoxIcon.Hand)
                    End If
                    Dim ss2 As String = "تعديل المدينة [ " & WelvezoNaqlCityName.Text.Trim & " ]  في قائمة [ " & WelvezoNaqlListName.Text & " ]  عند الساعة:  " & Now & "  "
                    Dim Ac As String = "تعديل مدينة في قائمة نقل" : Dim acc As String = ss2
                    SetUserHistory(0, 0, Ac, acc)
                    BtnClearWelvezoList_Click(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmWelvezoNaqlList.BtnAddWelvezoNaqlCity_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a price row outright, while the list itself is only flagged as deleted. It needs a
    ''' row loaded into the city fields and a loaded list, and it asks for confirmation with No as
    ''' the default button. The guard reads IDNumber from the city fields, but the confirmation name
    ''' and the DELETE use the grid's focused row. A double-click loads both from the same row.
    ''' </summary>
    Private Sub BtnRemoveWelvezoNaqlCity_Click(sender As Object, e As EventArgs) Handles BtnRemoveWelvezoNaqlCity.Click
        Try
            ' With no row loaded, the button only clears the city section.
            If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then : BtnClearWelvezoList_Click(Nothing, Nothing) : Exit Sub : End If

            If OBJ.ToDec(WelvezoNaqlListID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار قائمة النقل أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim TNumber As String = GridView1.GetFocusedRowCellDisplayText(colWelvezoNaqlCityName)
            If XtraMessageBox.Show("هل تريد تأكـيـد حذف المدينة [ " & TNumber & " ] من القائمة ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = vbNo Then Exit Sub
            ERR = OBJ.SqlCommand("DELETE FROM TblWelvezoNaqlListPrice WHERE IDNumber=" & OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing) & "", False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل بشكل صحيح" & vbCrLf & ERR, "FrmWelvezoNaqlList.BtnRemoveWelvezoNaqlCity_Click", Me, MessageBoxIcon.Hand)
            End If
            Dim ss2 As String = "حذف المدينة [ " & TNumber & " ]  من قائمة [ " & WelvezoNaqlListName.Text & " ]  عند الساعة:  " & Now & "  "
            Dim Ac As String = "حذف مدينة لقائمة نقل" : Dim acc As String = ss2
            SetUserHistory(0, 0, Ac, acc)
            BtnClearWelvezoList_Click(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmWelvezoNaqlList.BtnRemoveWelvezoNaqlCity_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the grid, then clears only the city section, so the list header stays loaded.
    ''' </summary>
    Private Sub BtnClearWelvezoList_Click(sender As Object, e As EventArgs) Handles BtnClearWelvezoList.Click

        FillGrid()
        OBJ.ClearControls(GroupControl2, "CLEAR")
        WelvezoNaqlCityName.Select()
    End Sub

    ''' <summary>
    ''' Opens FrmSearch over lists whose Del is not 1. The query returns i, no and name columns, the
    ''' same shape the city picker uses. On a pick, the header is reloaded onto the form and the
    ''' grid is filled.
    ''' </summary>
    Private Sub WelvezoNaqlListName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles WelvezoNaqlListName.ButtonClick
        Dim search As New FrmSearch()

        ' In SQL a NULL Del also fails Del<>1, so only rows with a non-null Del other than 1 are
        ' listed.
        search.Query = "SELECT WelvezoNaqlListID AS i, WelvezoNaqlListID AS no, WelvezoNaqlListName AS name FROM TblWelvezoNaqlList WHERE Del<>1"
        search.GridView1.Columns.ColumnByName("colName").Caption = "قوائم النقل"
        search.ShowDialog()

        ' A ReturnedNo of 0 means the search closed without a pick, and the form is left
        ' unchanged.
        If search.ReturnedNo <> 0 Then
            ' The ID is set before the reload and FillGrid, because both read it from
            ' WelvezoNaqlListID.
            WelvezoNaqlListID.Text = search.ReturnedNo : WelvezoNaqlListName.Text = search.ReturnedName

            ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblWelvezoNaqlList a WHERE WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text, Nothing), Me)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmWelvezoNaqlList.WelvezoNaqlListName_ButtonClick", Me, MessageBoxIcon.Hand)
            End If
            FillGrid()
        End If
    End Sub

    Private Sub WelvezoNaqlListName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WelvezoNaqlListName.KeyDown
        ' Enter opens the picker only when the field is empty; Up or Down always opens it.
        ' Backspace or Delete clears both the ID and the name.
        If (e.KeyCode = Keys.Enter And WelvezoNaqlListName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            WelvezoNaqlListName_ButtonClick(Nothing, Nothing)

        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso WelvezoNaqlListName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            WelvezoNaqlListID.Text = "" : WelvezoNaqlListName.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' In a non-Standard style, clicking the text area opens the picker just as the button does.
    ''' </summary>
    Private Sub WelvezoNaqlListName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WelvezoNaqlListName.Click
        If WelvezoNaqlListName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then WelvezoNaqlListName_ButtonClick(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Moves the focused row one step per wheel notch: a positive Delta goes to the previous row
    ''' and any other value to the next. The move stops at the first and last rows.
    ''' </summary>
    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If GridView1.RowCount <= 0 Then Exit Sub

        GridView1.Focus()
        Dim focusedRowHandle As Integer = GridView1.FocusedRowHandle

        If e.Delta > 0 Then
            If focusedRowHandle > 0 Then

                GridView1.FocusedRowHandle = focusedRowHandle - 1
            End If

        Else

            If focusedRowHandle < GridView1.RowCount - 1 Then

                GridView1.FocusedRowHandle = focusedRowHandle + 1
            End If
        End If


        ' WinForms passes HandledMouseEventArgs for MouseWheel, so the cast holds there. Marking
        ' it handled stops the grid from also scrolling.
        DirectCast(e, System.Windows.Forms.HandledMouseEventArgs).Handled = True

    End Sub
    ''' <summary>
    ''' Picker results read by the caller after the form closes; 0 and an empty name mean nothing
    ''' was picked.
    ''' </summary>
    Public Property ReturnedNo As Long
    Public Property ReturnedName As String
    ''' <summary>
    ''' Copies the focused row's list ID and trimmed name into the results and closes the form. The
    ''' focused row must have a name value, since ToString is called on it.
    ''' </summary>
    Public Sub ReturnWelvezoNaqlList()
        ReturnedNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colWelvezoNaqlListID), Nothing)
        ReturnedName = GridView1.GetFocusedRowCellValue(colWelvezoNaqlListName).ToString().Trim()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter on a row with a list ID returns that row in picker mode. Otherwise it reloads the
    ''' header through WelvezoNaqlListID_KeyDown, which uses the ID in the WelvezoNaqlListID box. A
    ''' Nothing e is treated like Enter.
    ''' </summary>
    Private Sub GridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount <> 0 AndAlso Not IsNothing(GridView1.GetFocusedRowCellValue(colWelvezoNaqlListID)) Then

                If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
                    ReturnWelvezoNaqlList()
                Else
                    WelvezoNaqlListID_KeyDown(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles double-clicks on GridView1. CalcHitInfo limits it to clicks on a row, not on a
    ''' header or an empty area, and the row must have a non-zero IDNumber. In picker mode the row
    ''' is returned. Otherwise the price row is loaded into the city section, so the next add takes
    ''' the update path.
    ''' </summary>
    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim ee As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
        info = (TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)).CalcHitInfo(ee.Location)

        If info.InRow OrElse info.InRowCell Then

            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing) <> 0 Then
                Dim TextID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing)

                If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
                    ReturnWelvezoNaqlList()
                Else
                    ' The city fields are cleared first, so no value from an earlier row stays in
                    ' a field this query does not fill.
                    OBJ.ClearControls(GroupControl2, "CLEAR")
                    WelvezoNaqlCityName.Select()
                    ' The subquery puts the city name into WelvezoNaqlCityName alongside the row's
                    ' own fields.
                    Dim SS As Object = "SELECT *, (SELECT WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=a.WelvezoNaqlCityID) AS WelvezoNaqlCityName FROM TblWelvezoNaqlListPrice a WHERE IDNumber=" & TextID
                    ERR = OBJ.GetDataRowByQuery(SS, GroupControl2)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmWelvezoNaqlList.GridView2_DoubleClick", Me, MessageBoxIcon.Hand)
                    End If
                End If
            End If
        End If

    End Sub


    Private Sub FrmWelvezoNaqlList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Up or Down moves focus to the grid. Escape clears the return values so a
        ' picker caller sees no selection.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            ReturnedNo = 0 : ReturnedName = ""
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' A delete button on the editor becomes a Delete key press, which clears the city ID and name.
    ''' MarkDeleteButtonClick flags the sender so that WelvezoNaqlCity_Click skips the click that
    ''' follows.
    ''' </summary>
    Private Sub WelvezoNaqlCity_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles WelvezoNaqlCityName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WelvezoNaqlCity_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' The picker opens only when the city box is editable. FrmSearchListEditor gets the city
        ' table and its columns. InUseQuery takes a city ID in place of {0} and finds a price row
        ' that uses that city.
        If Not WelvezoNaqlCityName.ReadOnly Then
            Dim SearchEO As New FrmSearchListEditor
            SearchEO.RightToLeft = Me.RightToLeft
            SearchEO.RightToLeftLayout = True
            SearchEO.Text = "الـبـحـث"
            SearchEO.Frm_load = 1
            SearchEO.ItemCaption = "الجهة/ المدينة"
            SearchEO.Tbl_Name = "TblWelvezoNaqlCity"
            SearchEO.Col_Id = "WelvezoNaqlCityID"
            SearchEO.Col_Name = "WelvezoNaqlCityName"

            SearchEO.InUseQuery = "SELECT TOP(1) IDNumber FROM TblWelvezoNaqlListPrice WHERE WelvezoNaqlCityID={0}"
            ' Del is returned as a column here and is not filtered in the query, unlike the list
            ' picker.
            SearchEO.Query = "SELECT " & SearchEO.Col_Id & " AS i, " & SearchEO.Col_Id & " AS no, " & SearchEO.Col_Name & " AS name, Del FROM " & SearchEO.Tbl_Name & ""
            SearchEO.ShowDialog()
            If SearchEO.ReturnedNo <> 0 Then
                WelvezoNaqlCityID.Text = SearchEO.ReturnedNo
                WelvezoNaqlCityName.Text = SearchEO.ReturnedName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same key rules as the list name box: Enter on an empty box, Up or Down opens the city
    ''' picker, and Back or Delete clears the city ID and name in a non-Standard style.
    ''' </summary>
    Private Sub WelvezoNaqlCity_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WelvezoNaqlCityName.KeyDown
        If (e.KeyCode = Keys.Enter And WelvezoNaqlCityName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            WelvezoNaqlCity_ButtonClick(Nothing, Nothing)

        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso WelvezoNaqlCityName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            WelvezoNaqlCityID.Text = "" : WelvezoNaqlCityName.Text = ""
        End If
    End Sub

    Private Sub WelvezoNaqlCity_Click(sender As Object, e As EventArgs) Handles WelvezoNaqlCityName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If WelvezoNaqlCityName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then WelvezoNaqlCity_ButtonClick(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Sets the unit text from the load type. Index 0 and index 1 each map to a fixed unit word.
    ''' Any other index, including -1 with nothing selected, blanks it.
    ''' </summary>
    Private Sub WelvezoHajezType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles WelvezoHajezType.SelectedIndexChanged
        If WelvezoHajezType.SelectedIndex = 0 Then
            TxtWasnName.Text = "قنطار"
        ElseIf WelvezoHajezType.SelectedIndex = 1 Then
            TxtWasnName.Text = "طن"
        Else
            TxtWasnName.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Setting the text inside the other handler raises this event once more. That second pass
    ''' assigns the same text, so no further change follows.
    ''' </summary>
    Private Sub TxtWasnName_EditValueChanged(sender As Object, e As EventArgs) Handles TxtWasnName.EditValueChanged
        ' Any change to the unit text is overwritten from the load type, so the unit always
        ' follows WelvezoHajezType.
        WelvezoHajezType_SelectedIndexChanged(Nothing, Nothing)

    End Sub

End Class
