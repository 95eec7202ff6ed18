' Maintains hospital department records (TblEiada rows), each with a type, a linked store and an
' investor account with a percentage. The grid lists non-deleted departments. Double-clicking a
' row, or picking a name in the name combo, loads that record through LoadClinic, which sets
' LoadedEiadaNo; that value then decides whether saving edits or inserts. Saving goes through
' HospitalBootstrapService.SaveClinic, deleting is a soft delete (Del=1) that also hides the tree
' account, and save and delete both end with BtnNew_Click, which clears the form and reloads every
' list. FocussedControl is shared state: combo handlers act only when it holds the combo the user
' entered, and programmatic loads clear it so their text changes don't set off those handlers.
Imports DevExpress.XtraEditors

Public Class FrmEiada
    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' Number of the record currently loaded; 0 means a new record. BtnSave_Click treats any value
    ''' above 0 as an edit.
    ''' </summary>
    Dim LoadedEiadaNo As Long = 0
    ''' <summary>
    ''' AllDocExam of the loaded record. No control shows it; it is sent back unchanged on save so
    ''' an edit keeps it, and it is 0 for a new record.
    ''' </summary>
    Dim LoadedAllDocExam As Integer = 0
    ''' <summary>
    ''' The combo the user last entered, or Nothing while code fills controls, so change handlers
    ''' can tell typing from programmatic updates.
    ''' </summary>
    Dim FocussedControl As Object

    Private Sub FrmEiada_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form opens in new-record state by reusing the New button handler.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns False without touching the form for a non-positive number, and also when no
    ''' non-deleted row is found (after a warning). The type, investor account and store names come
    ''' from subqueries, so one row fills every control.
    ''' </summary>
    Private Function LoadClinic(clinicNo As Long) As Boolean
        If clinicNo <= 0 Then
            Return False
        End If

        Dim SQL As String = "SELECT a.*, (SELECT EiadaTypeName FROM TblEiadaType WHERE EiadaTypeNo=a.EiadaTypeNo AND ISNULL(Del,0)<>1) AS EiadaTypeName, (SELECT TreeName FROM TblTree WHERE TreeID=a.MostatmerNum) AS MostathmerTreeName, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName FROM TblEiada a WHERE EiadaNo=" & clinicNo & " AND ISNULL(a.Del,0)<>1"
        Dim Dt As DataTable = OBJ.GetDataTable(SQL)
        If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Then
            XtraMessageBox.Show("تعذر تحميل بيانات القسم، يرجى تحديث القائمة والمحاولة مرة أخرى", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim dr As DataRow = Dt.Rows(0)
        ' FocussedControl is cleared while the fields are filled so that setting the combo texts
        ' neither re-enters LoadClinic through EiadaName_SelectedIndexChanged nor resets
        ' EiadaTypeNo in ClinicTypeTextChanged. The Finally restores it even if a conversion
        ' throws.
        Dim focusedBeforeLoad As Object = FocussedControl
        FocussedControl = Nothing
        Try
            ' Reset first and assigned last, so it names a record only once every field has been
            ' copied.
            LoadedEiadaNo = 0
            EiadaNo.Text = OBJ.ToDec(dr("EiadaNo"))
            TreeID.Text = OBJ.ToDec(dr("TreeID"))
            EiadaTypeNo.Text = OBJ.ToDec(dr("EiadaTypeNo"))

            EiadaTypeName.Text = Convert.ToString(dr("EiadaTypeName"))
            EiadaName.Text = Convert.ToString(dr("EiadaName"))
            mostatmer_num.Text = OBJ.ToDec(dr("MostatmerNum"))
            mostatmer_nisba.Text = Convert.ToString(dr("MostatmerNisba"))
            MostathmerTreeName.Text = Convert.ToString(dr("MostathmerTreeName"))
            ' The store name from the query is passed so no second lookup is needed; a blank name
            ' makes SetStoreValue query TblStore itself.
            SetStoreValue(OBJ.ToDec(dr("StoreID")), Convert.ToString(dr("StoreName")))
            LoadedAllDocExam = OBJ.ToDec(dr("AllDocExam"))
            LoadedEiadaNo = OBJ.ToDec(dr("EiadaNo"))
        Finally
            FocussedControl = focusedBeforeLoad
        End Try

        Return True
    End Function

    ''' <summary>
    ''' StoreID is normalised through ToDec. A result of 0 clears the name, and the name is read
    ''' from TblStore only when the caller passes a blank one. Example: SetStoreValue(5) sets
    ''' StoreID to 5 and fetches the name of store 5.
    ''' </summary>
    Private Sub SetStoreValue(storeIDValue As Long, Optional storeNameValue As String = "")
        StoreID.Text = OBJ.ToDec(storeIDValue)

        If OBJ.ToDec(StoreID.Text) = 0 Then
            StoreName.Text = ""
            Return
        End If

        If storeNameValue.Trim = "" Then
            storeNameValue = OBJ.GetValue("SELECT TOP(1) StoreName FROM TblStore WHERE StoreID=" & OBJ.ToDec(StoreID.Text), "StoreName")
        End If
        StoreName.Text = storeNameValue.Trim
    End Sub

    ''' <summary>
    ''' Writes the form's store into the focused grid row only when that row is the loaded record:
    ''' if record 7 is loaded but row 9 is focused, nothing changes. Only the grid cells change, not
    ''' the database.
    ''' </summary>
    Private Sub RefreshFocusedGridStoreCell()
        If GridView1.FocusedRowHandle < 0 OrElse LoadedEiadaNo = 0 OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colEiadaNo)) <> LoadedEiadaNo Then
            Return
        End If

        GridView1.SetFocusedRowCellValue(colStoreID, OBJ.ToDec(StoreID.Text))
        GridView1.SetFocusedRowCellValue(colStoreName, StoreName.Text.Trim)
    End Sub

    ''' <summary>
    ''' Runs only when no store is chosen. The INFORMATION_SCHEMA check makes sure TblUser has a
    ''' StoreID column before querying it, and a user store of 0 leaves the field empty.
    ''' </summary>
    Private Sub SetDefaultStoreFromUser()
        If OBJ.ToDec(StoreID.Text) <> 0 Then
            Return
        End If
        If Not OBJ.CheckRecordExsist("SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='TblUser' AND COLUMN_NAME='StoreID'") Then
            Return
        End If

        Dim userStoreID As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) StoreID FROM TblUser WHERE UserNo=" & TelvaBex.User, "StoreID"))
        If userStoreID <> 0 Then
            SetStoreValue(userStoreID)
        End If
    End Sub

    ''' <summary>
    ''' ReturnedNo 0 means the dialog closed without a choice, so the current store is kept.
    ''' </summary>
    Private Sub SelectStore()
        Dim FrmChildSearch As New FrmSearch
        With FrmChildSearch
            .Text = "المخازن"
            .Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore ORDER BY StoreName"
            .ShowDialog()
            If .ReturnedNo <> 0 Then
                SetStoreValue(.ReturnedNo, .ReturnedName)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The name is a fixed prefix plus the trimmed department name; a blank department name gives
    ''' "".
    ''' </summary>
    Private Function GetClinicStoreName() As String
        If EiadaName.Text.Trim = "" Then
            Return ""
        End If
        Return "مخزن " & EiadaName.Text.Trim
    End Function

    ''' <summary>
    ''' Reuses a store whose name matches exactly, or inserts one, then puts it in the form and the
    ''' grid. Single quotes are doubled so a name containing an apostrophe still forms valid SQL.
    ''' Returns False if the name is blank or the insert or update fails.
    ''' </summary>
    Private Function CreateOrSelectClinicStore() As Boolean
        If EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجاء إدخال اسم القسم أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim storeNameValue As String = GetClinicStoreName()
        Dim escapedStoreName As String = storeNameValue.Replace("'", "''")
        ' When several stores share the name, the lowest StoreID is used.
        Dim storeIDValue As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) StoreID FROM TblStore WHERE StoreName=N'" & escapedStoreName & "' ORDER BY StoreID", "StoreID"))

        If storeIDValue = 0 Then
            ERR = OBJ.SqlCommand("INSERT INTO TblStore (StoreName, StoreTreeID) VALUES (N'" & escapedStoreName & "', 0)", False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ مخزن العيادة" & vbCrLf & ERR.Trim, "FrmEiada.CreateOrSelectClinicStore", Me, MessageBoxIcon.Error)
                Return False
            End If
            ' The insert returns only error text, so the new ID is read back as the highest
            ' StoreID with that name.
            storeIDValue = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) StoreID FROM TblStore WHERE StoreName=N'" & escapedStoreName & "' ORDER BY StoreID DESC", "StoreID"))
            SetUserHistory(0, storeIDValue, "إضافة مخزن", "إضافة مخزن العيادة: [ " & storeNameValue & " ]  عند الساعة: " & Now & " ")
        End If

        SetStoreValue(storeIDValue, storeNameValue)
        RefreshFocusedGridStoreCell()

        ' The store is linked in the database only when the loaded record still exists undeleted;
        ' for a new record the ID stays in the form until BtnSave_Click sends it.
        If LoadedEiadaNo > 0 AndAlso OBJ.CheckRecordExsist("SELECT TOP(1) EiadaNo FROM TblEiada WHERE EiadaNo=" & LoadedEiadaNo & " AND ISNULL(Del,0)<>1") Then
            ERR = OBJ.SqlCommand("UPDATE TblEiada SET StoreID=" & OBJ.ToDec(StoreID.Text) & " WHERE EiadaNo=" & LoadedEiadaNo, False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "تم حفظ المخزن ولم يتم ربطه بالقسم" & vbCrLf & ERR.Trim, "FrmEiada.CreateOrSelectClinicStore", Me, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks that a name and a type are entered, asks for confirmation only on edits, then hands
    ''' every field to the service in one request.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـقـسـم أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If EiadaTypeName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال نـوع الـقـسـم أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Runs before the request is built so that a record saved without a store takes the user's
        ' default store.
        SetDefaultStoreFromUser()
        Dim IsEdit As Boolean = LoadedEiadaNo > 0
        If IsEdit Then
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        End If

        Dim request As New HospitalClinicSaveRequest With {
            .ExistingEiadaNo = LoadedEiadaNo,
            .EiadaName = EiadaName.Text.Trim,
            .EiadaTypeNo = OBJ.ToDec(EiadaTypeNo.Text),
            .EiadaTypeName = EiadaTypeName.Text.Trim,
            .StoreID = OBJ.ToDec(StoreID.Text),
            .AllDocExam = LoadedAllDocExam,
            .MostatmerNum = OBJ.ToDec(mostatmer_num.Text),
            .MostatmerNisba = mostatmer_nisba.Text.Trim
        }

        Dim result As HospitalClinicSaveResult
        ' A thrown exception is reported and the form keeps its input for a retry; an unsuccessful
        ' result shows the service's own message instead.
        Try
            result = HospitalBootstrapService.SaveClinic(OBJ.SQLconn.ConnectionString, request, TelvaBex.User)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم حفظ القسم.", ex, "FrmEiada.BtnSave_Click", Me, "لم يتم حفظ القسم" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            Return
        End Try

        If Not result.Success Then
            XtraMessageBox.Show(result.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The number the service assigned is used for the history entry; the form is then cleared
        ' by BtnNew_Click.
        LoadedEiadaNo = result.EiadaNo
        EiadaNo.Text = result.EiadaNo
        TreeID.Text = result.TreeID
        Dim historyName As String = If(IsEdit, "تعديل قسم مستشفى", "إضافة قسم مستشفى")
        SetUserHistory(0, result.EiadaNo, historyName, historyName & " [ " & result.EiadaNo & " - " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        ' Only inserts get a success message, since edits were already confirmed.
        If Not IsEdit Then
            XtraMessageBox.Show("تم حفظ القسم وحسابه بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Needs a loaded record, and refuses while any non-deleted TblDoctor row refers to it. The No
    ''' button is the dialog's default.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If LoadedEiadaNo = 0 Then Exit Sub
        If EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـقـسـم أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' EiadaNo.Text equals LoadedEiadaNo here because LoadClinic set both from the same row.
        If OBJ.CheckRecordExsist("SELECT * FROM TblDoctor WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND ISNULL(Del,0)<>1") Then
            XtraMessageBox.Show("لا يـمـكن حـذف هـذا الـقـسـم لأن لـديـه حـركـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub

        Dim SQL As String = "UPDATE TblEiada SET Del=1, DeleteUser=" & TelvaBex.User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
        ERR = OBJ.SqlCommand(SQL, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmEiada.BtnDelete_Click", Me, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Runs only after the department is marked deleted. If this step fails, the department
        ' stays deleted, its account stays visible and no history is written.
        ERR = OBJ.SqlCommand("UPDATE TblTree SET HideTree=1 WHERE TreeID=" & OBJ.ToDec(TreeID.Text), False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmEiada.BtnDelete_Click", Me, MessageBoxIcon.Warning)
        Else
            SetUserHistory(0, OBJ.ToDec(EiadaNo.Text), "حذف قسم مستشفى", "حذف قسم مستشفى [ " & OBJ.ToDec(EiadaNo.Text) & " - " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If

        ' The form is reset after failures too, so the user reloads the record from the grid.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clears the loaded state and reloads the grid and both combos. The grid uses an inner join,
    ''' so departments whose type is deleted are not listed. The proposed number is the maximum plus
    ''' one (a maximum of 12 shows 13) and is only shown; saving relies on LoadedEiadaNo being 0 and
    ''' on the number the service returns.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        FocussedControl = Nothing
        LoadedEiadaNo = 0
        LoadedAllDocExam = 0
        ' FocussedControl is already Nothing, so the TextChanged handlers fired by clearing don't
        ' treat it as typing.
        OBJ.ClearControls(Me, "CLEAR")
        OBJ.FillDataGrid(GridControl1, "SELECT a.*, b.EiadaTypeName, s.StoreName FROM TblEiada a JOIN TblEiadaType b ON a.EiadaTypeNo=b.EiadaTypeNo LEFT JOIN TblStore s ON a.StoreID=s.StoreID WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 ORDER BY EiadaNo", False)
        OBJ.FillDxList(EiadaName, "SELECT * FROM TblEiada WHERE ISNULL(Del,0)<>1", "EiadaName", "EiadaNo")
        OBJ.FillDxList(EiadaTypeName, "SELECT * FROM TblEiadaType WHERE ISNULL(Del,0)<>1", "EiadaTypeName", "EiadaTypeNo")
        SetDefaultStoreFromUser()
        EiadaNo.Text = OBJ.GetMaxID("TblEiada", "EiadaNo", "") + 1
        EiadaTypeName.Select()
        ' EiadaTypeName.Select() fires Enter, which sets FocussedControl to the type combo, so it
        ' is cleared again and the form starts with no user-entered combo.
        FocussedControl = Nothing
    End Sub

    ''' <summary>
    ''' Prints the grid as currently filtered; the title comes from the form caption.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim frame As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }

        SilaGridPrint.ShowPreview(GridView1.GridControl, frame)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Text & " ]  عند الساعة: " & Now & " ")
    End Sub

    ''' <summary>
    ''' Copies the selected item's Value1 into EiadaTypeNo and limits the grid to that type. Errors
    ''' are swallowed, for example when SelectedItem is Nothing, and the grid then stays as it was.
    ''' </summary>
    Private Sub EiadaTypeName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EiadaTypeName.SelectedIndexChanged
        Try
            EiadaTypeNo.Text = EiadaTypeName.SelectedItem.Value1

            Dim SQL As String = "SELECT a.*, b.EiadaTypeName, s.StoreName FROM TblEiada a JOIN TblEiadaType b ON a.EiadaTypeNo=b.EiadaTypeNo LEFT JOIN TblStore s ON a.StoreID=s.StoreID WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND b.EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text) & " ORDER BY EiadaNo"
            OBJ.FillDataGrid(GridControl1, SQL, False)
        Catch msg As Exception
        End Try
    End Sub

    Private Sub EiadaName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EiadaName.SelectedIndexChanged
        Try
            ' Loads only when the user is in the name combo; fills done by code run with
            ' FocussedControl Nothing.
            If IsNothing(FocussedControl) OrElse FocussedControl.Name <> EiadaName.Name Then Exit Sub

            LoadClinic(OBJ.ToDec(EiadaName.SelectedItem.Value1))
        Catch msg As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Enter saves the typed type through the service and Delete soft-deletes it by name, but the
    ''' two fixed names compared below are never saved or deleted here.
    ''' </summary>
    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        If EiadaTypeName.Text.Trim <> "" Then
            If e.KeyCode = Keys.Enter Then
                If Not (EiadaTypeName.Text.Trim = "العيادات" Or EiadaTypeName.Text.Trim = "الملاحظة") Then
                    Dim typeName As String = EiadaTypeName.Text.Trim
                    Dim result As HospitalClinicTypeSaveResult = HospitalBootstrapService.SaveClinicType(OBJ.SQLconn.ConnectionString, typeName, TelvaBex.User)

                    If Not result.Success Then
                        XtraMessageBox.Show(Me, result.Message, "نوع القسم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If

                    ' Cleared so that refilling the list and restoring the typed text doesn't make
                    ' ClinicTypeTextChanged reset the new EiadaTypeNo to 0.
                    Dim focusedBeforeTypeRefresh As Object = FocussedControl
                    FocussedControl = Nothing
                    Try
                        OBJ.FillDxList(EiadaTypeName, "SELECT * FROM TblEiadaType WHERE ISNULL(Del,0)<>1", "EiadaTypeName", "EiadaTypeNo")
                        EiadaTypeName.Text = typeName
                        EiadaTypeNo.Text = result.EiadaTypeNo.ToString()
                    Finally
                        FocussedControl = focusedBeforeTypeRefresh
                    End Try
                    ' The Enter key is consumed here and goes no further.
                    e.Handled = True
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
            ElseIf e.KeyCode = Keys.Delete Then
                If Not (EiadaTypeName.Text.Trim = "العيادات" Or EiadaTypeName.Text.Trim = "الملاحظة") Then
                    ' Usage is checked by type name, the same key the update below uses.
                    If OBJ.CheckRecordExsist("SELECT * FROM TblEiada a JOIN TblEiadaType b ON a.EiadaTypeNo=b.EiadaTypeNo WHERE b.EiadaTypeName=N'" & EiadaTypeName.Text.Trim.Replace("'", "''") & "' AND ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1") Then
                        XtraMessageBox.Show("لا يـمـكن حـذف نـوع الـقـسـم لأن لـديـه حـركـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    Dim SQL As String = "UPDATE TblEiadaType SET Del=1, DeleteUser=" & TelvaBex.User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE EiadaTypeName=N'" & EiadaTypeName.Text.Trim.Replace("'", "''") & "'"
                    ERR = OBJ.SqlCommand(SQL, False)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmEiada.EiadaTypeName_KeyDown", Me, MessageBoxIcon.Warning)
                    End If
                    ' The list is reloaded even when the update failed.
                    OBJ.FillDxList(EiadaTypeName, "SELECT * FROM TblEiadaType WHERE ISNULL(Del,0)<>1", "EiadaTypeName", "EiadaTypeNo")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the number is a non-deleted type, the combo text follows its name; unknown numbers and
    ''' 0 leave the text alone.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        If OBJ.CheckRecordExsist("SELECT EiadaTypeNo FROM TblEiadaType WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text) & " AND ISNULL(Del,0)<>1") Then
            Dim TypeName As String = OBJ.GetValue("SELECT EiadaTypeName FROM TblEiadaType WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text) & " AND ISNULL(Del,0)<>1", "EiadaTypeName")
            If EiadaTypeName.Text.Trim <> TypeName Then
                EiadaTypeName.Text = TypeName
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the user types in the type combo and the text no longer equals the stored name of the
    ''' current number, the number is set to "0". Example: type 3 is stored as "A"; typing "B" gives
    ''' 0, so BtnSave_Click sends the name with type number 0. The comparison is ordinal after
    ''' trimming, so a change of case alone counts as different.
    ''' </summary>
    Private Sub ClinicTypeTextChanged(sender As Object, e As EventArgs) Handles EiadaTypeName.TextChanged
        If FocussedControl Is EiadaTypeName AndAlso OBJ.ToDec(EiadaTypeNo.Text) > 0 AndAlso
                Not String.Equals(Convert.ToString(OBJ.GetValue("SELECT EiadaTypeName FROM TblEiadaType WHERE EiadaTypeNo=" & CLng(OBJ.ToDec(EiadaTypeNo.Text)), "EiadaTypeName")).Trim, EiadaTypeName.Text.Trim, StringComparison.Ordinal) Then
            EiadaTypeNo.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' The second assignment wins: FocussedControl ends up as the sender cast to ComboBoxEdit, or
    ''' Nothing for any other sender.
    ''' </summary>
    Private Sub ComboBoxEdit_Enter(sender As Object, e As EventArgs) Handles EiadaTypeName.Enter, EiadaName.Enter
        FocussedControl = sender
        FocussedControl = TryCast(sender, ComboBoxEdit)
    End Sub

    ''' <summary>
    ''' While the user types in the name combo, or when its text is blank, the selected index
    ''' follows the text. That index change fires EiadaName_SelectedIndexChanged, so typing an
    ''' existing name loads that record.
    ''' </summary>
    Private Sub EiadaName_TextChanged(sender As Object, e As EventArgs) Handles EiadaName.TextChanged
        If EiadaName.Text.Trim = "" Or (Not IsNothing(FocussedControl) AndAlso FocussedControl.Name = EiadaName.Name) Then
            EiadaName.SelectedIndex = OBJ.GetIndexOfItem(EiadaName, EiadaName.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Loads the row's record, then applies the store shown in the row over the one LoadClinic set.
    ''' </summary>
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            If GridView1.GetFocusedRowCellValue(colEiadaNo) = Nothing Then Exit Sub

            Dim ClinicNo As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colEiadaNo))
            Dim StoreIDValue As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colStoreID))
            Dim StoreNameValue As String = GridView1.GetFocusedRowCellDisplayText(colStoreName)
            ' When LoadClinic fails, the form has not been changed, so nothing else is applied.
            If Not LoadClinic(ClinicNo) Then Return
            ' A row with no store falls back to the store LoadClinic just loaded; a blank display
            ' name then makes SetStoreValue look the name up.
            If StoreIDValue = 0 Then
                StoreIDValue = OBJ.ToDec(StoreID.Text)
            End If
            SetStoreValue(StoreIDValue, StoreNameValue)
        Catch msg As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", msg, "FrmEiada.GridView_DoubleClick", Me, msg.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the account picker, grouped by colTreeType when ProgDr TreeType is 1. A returned
    ''' TreeID of 0 means no choice, and the fields stay as they were.
    ''' </summary>
    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles MostathmerTreeName.ButtonClick
        Dim FrmSearch As New FrmSearchTree
        FrmSearch.ChildOnly = False
        If ProgDr!TreeType = 1 Then
            FrmSearch.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        With FrmSearch
            .ShowDialog()
            If .TreeID <> 0 Then
                mostatmer_num.Text = .TreeID
                MostathmerTreeName.Text = .TreeName
            End If
        End With
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles MostathmerTreeName.KeyDown
        ' And and AndAlso bind tighter than Or, so Up or Down always opens the picker, while Enter
        ' opens it only when StopAutoSelectUnity is 1 and the box is empty.
        If ProgDr!StopAutoSelectUnity = 1 AndAlso e.KeyCode = Keys.Enter And MostathmerTreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete clear the account only when the editor is not in Standard text-edit
            ' style.
            If MostathmerTreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                MostathmerTreeName.Text = ""
                mostatmer_num.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles MostathmerTreeName.Click
        ' In a non-Standard edit style a click opens the picker in place of text entry.
        If MostathmerTreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        ' The mark lets StoreName_Click ignore the click that follows the delete button, so
        ' clearing the store does not also open the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            SelectStore()
        End If
    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        ' Uses the same key logic as TreeName_KeyDown, but Back and Delete clear the store in
        ' every edit style, and the grid row is not updated.
        If TelvaBex.ProgDr!StopAutoSelectUnity = 1 AndAlso e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SelectStore()
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            StoreID.Text = ""
            StoreName.Text = ""
        End If
    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        ' Returns at once when a delete-button click was marked by StoreName_ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            SelectStore()
        End If
    End Sub

    Private Sub BtnCreateStore_Click(sender As Object, e As EventArgs) Handles BtnCreateStore.Click
        ' Failures have already been reported inside CreateOrSelectClinicStore, so only success is
        ' announced here.
        If CreateOrSelectClinicStore() Then
            XtraMessageBox.Show("تم ربط مخزن العيادة بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub alnisba_nisba_Enter(sender As Object, e As EventArgs) Handles mostatmer_nisba.Enter
        mostatmer_nisba.SelectAll()
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mostatmer_nisba.KeyPress
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(txt, e, 3)
    End Sub

    Private Sub alnisba_TextChanged(sender As Object, e As EventArgs) Handles mostatmer_nisba.TextChanged
        ' Text that already contains " %" is left alone; this also stops the assignment below from
        ' re-entering endlessly.
        If mostatmer_nisba.Text = "" Or mostatmer_nisba.Text.Contains(" %") Then Exit Sub
        Dim num As Object = OBJ.ToDec(mostatmer_nisba.Text.Split("%"c)(0))
        ' Example: typing "12" becomes "12 %", and the caret is put before the two-character
        ' suffix so further digits go in front of it.
        mostatmer_nisba.Text = num & " %"
        mostatmer_nisba.SelectionStart = mostatmer_nisba.Text.Length - 2
    End Sub

    ''' <summary>
    ''' F10 and F11 both save. Esc closes the form only with no modifier keys held and only when
    ''' VelratoEscClose.ShouldClose allows it.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F10 Then  'save /F10
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then  'delete /F12
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then  'new /F1
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then  'print grid /F2
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso CInt(e.Modifiers) = 0 AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub
End Class
