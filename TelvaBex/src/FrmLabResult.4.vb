' Drives the lookup and navigation side of the lab result form: picking an EiadaNo and DocNo
' through FrmSearch dialogs, loading a patient by SickNo, loading a visit by FatoraID, and
' choosing a LabMahlol for a result row in GridView2. Several entry points lead to the same place.
' The invoice prompt, the GridView1 double-click and the visit history dialog each set
' FatoraID.Text and call FatoraID_KeyDown, which reloads the patient through SickNo_KeyDown before
' GetLabRow. Most handlers return at once while serviceLabEnabled is set. When UserDr marks the
' user as a doctor, the pick lists are narrowed to that user's DocNo. FillGrid rebuilds the
' waiting list after a doctor is chosen, a period changes or a list toggle flips.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ComboBoxEdit
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraSplashScreen
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Resources
Imports System.Runtime.ConstrainedExecution
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text.Json
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.XtraCharts.ChartTitle
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraRichEdit.Properties
Imports TelvaBex.VelratoReportsNameSpace
Imports Tesseract


Partial Public Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Opens a FrmSearch over the non-deleted TblEiada rows of the current EiadaTypeNo. For a
    ''' doctor user, the subquery keeps only the first TblDocEiada link of the DocNo mapped to the
    ''' current UserNo, so at most one row appears.
    ''' </summary>
    Private Sub EiadaName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If serviceLabEnabled Then Return
        ' The editor's delete button is routed into the Delete-key path, which clears both
        ' EiadaName and EiadaNo. The mark is paired with ConsumeDeleteButtonClick in
        ' EiadaName_Click, which returns early when it reports a mark, so that click does not also
        ' open the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim Frm As New FrmSearch

        If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then ' If it's a doctor, only show his sections
            Dim Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & EiadaTypeNo & " AND EiadaNo IN (SELECT TOP(1) EiadaNo FROM TblDocEiada" & " WHERE DocNo=(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & "))"
            Frm.Query = Query
        Else
            Dim Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & EiadaTypeNo
            Frm.Query = Query
        End If

        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        Frm.ShowDialog()

        ' A ReturnedNo of 0 means nothing was chosen, so the current selection is kept. Setting
        ' EiadaNo.Text raises txt_EiadaNo_TextChanged, which clears the doctor fields.
        If Frm.ReturnedNo <> 0 Then
            EiadaNo.Text = Frm.ReturnedNo
            EiadaName.Text = Frm.ReturnedName
        End If
    End Sub

    Private Sub EiadaName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaName.KeyDown
        If serviceLabEnabled Then Return
        ' And binds tighter than Or, so this reads as (Enter with empty text) Or Up Or Down. For
        ' example, Enter on "abc" does nothing, while Down opens the search whatever the text.
        If e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            ' Clearing only happens when the editor is not in Standard text style, where the text
            ' is a picked value rather than typed input.
            If EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EiadaName.Text = ""
                EiadaNo.Text = ""
            End If
        End If

    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If serviceLabEnabled Then Return
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            EiadaName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A new EiadaNo invalidates the chosen doctor, so the doctor fields are emptied. This keeps
    ''' DocNo always tied to the current EiadaNo. As a result, every path that changes EiadaNo
    ''' forces the doctor to be picked again.
    ''' </summary>
    Private Sub txt_EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        If serviceLabEnabled Then Return
        DocNo.Text = ""
        DocName.Text = ""
    End Sub

    Private Sub DocName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If serviceLabEnabled Then Return
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' Doctors are listed per EiadaNo through TblDocEiada, so no search is offered until an
        ' EiadaNo is set.
        If OBJ.ToDec(EiadaNo.Text) = 0 Then Exit Sub
        Dim Frm As New FrmSearch

        If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
            ' For a doctor user, the list is limited to the DocNo of the current UserNo. That
            ' DocNo must still be linked to the chosen EiadaNo and not deleted on either side.
            Dim Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) & "  AND a.DocNo =(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & ")"
            Frm.Query = Query
        Else
            Dim Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
            Frm.Query = Query
        End If

        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
        Frm.ShowDialog()

        If Frm.ReturnedNo <> 0 Then
            DocNo.Text = Frm.ReturnedNo
            DocName.Text = Frm.ReturnedName

            ' The waiting list depends on the chosen doctor, so it is rebuilt only when a doctor
            ' is actually returned.
            FillGrid()
        End If
    End Sub

    Private Sub DocName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DocName.KeyDown
        If serviceLabEnabled Then Return
        If e.KeyCode = Keys.Enter And DocName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If DocName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                DocName.Text = ""
                DocNo.Text = ""
            End If
        End If

    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If serviceLabEnabled Then Return
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If DocName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            DocName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs on any key and ignores e, so other handlers call it with Nothing arguments to reload
    ''' the patient named in SickNo.Text. The number is read before BtnNew_Click resets the form,
    ''' and is then used to query TblSick together with the first matching TblCompany ComName.
    ''' </summary>
    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        If serviceLabEnabled Then Return
        Try
            Dim SickNoStr = OBJ.ToDec(SickNo.Text)
            BtnNew_Click(Nothing, Nothing)
            SickNo.Text = ""
            SickName.Text = ""
            sick_barcode.Text = ""
            TreeID.Text = ""
            ComNo.Text = ""
            ComName.Text = ""
            Me.LabDt.Clear()
            ' After the reset, a zero or empty SickNo leaves the form blank rather than running
            ' the query.
            If OBJ.ToDec(SickNoStr) = 0 Then Exit Sub
            OBJ.GetDataRowByQuery("SELECT a.*, (SELECT TOP(1) ComName FROM TblCompany where a.ComNo=ComNo) AS ComName FROM TblSick a WHERE SickNo=" & SickNoStr & " AND Del<>1", Me)
            ' ComNo is re-written through ToDec after the query result is handed to the form along
            ' with it.
            ComNo.Text = OBJ.ToDec(ComNo.Text)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        If serviceLabEnabled Then Return
        ' Asks for a SickNo and checks it against non-deleted TblSick rows. Only on a match is it
        ' put in the box and loaded through SickNo_KeyDown.
        Dim SickNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الحـالة...", "الـبـحـث عـن مـلـف", ""))
        If SickNo <> 0 Then
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(SickNo)) Then
                Me.SickNo.Text = SickNo
                SickNo_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If
    End Sub

    Private Sub FatoraID_DoubleClick(sender As Object, e As EventArgs) Handles FatoraID.DoubleClick
        If serviceLabEnabled Then Return
        Dim FatoraID = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الـفـاتـورة...", "الـبـحـث عـن فـاتـورة", ""))
        If FatoraID <> 0 Then
            ' Accepts the entered number only if a non-deleted TblKhedma row has that FatoraID.
            ' The load itself goes through FatoraID_KeyDown.
            If OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE ISNULL(Del,0)<>1 AND FatoraID=" & OBJ.ToDec(FatoraID)) Then
                Me.FatoraID.Text = FatoraID
                FatoraID_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The id is captured first because SickNo_KeyDown calls BtnNew_Click and resets the form, so
    ''' it must be restored afterward. For example, with SickNo 15 and FatoraID 200, patient 15 is
    ''' reloaded, the box gets 200 back, LabDt is emptied and GetLabRow loads that visit.
    ''' </summary>
    Private Sub FatoraID_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraID.KeyDown
        If serviceLabEnabled Then Return
        Try
            Dim _FatoraID = OBJ.ToDec(FatoraID.Text)
            SickNo_KeyDown(Nothing, Nothing)
            FatoraID.Text = _FatoraID.ToString
            LabDt.Clear()
            If OBJ.ToDec(_FatoraID) = 0 Then Exit Sub
            GetLabRow()
            ' Written again after GetLabRow so the box ends up holding the requested id. ori_doc
            ' then takes that visit's DocNo from TblKhedma.
            FatoraID.Text = _FatoraID

            ori_doc.Text = OBJ.GetValue("SELECT DocNo FROM TblKhedma WHERE ISNULL(Del,0)<>1 AND FatoraID=" + Me.FatoraID.Text, "DocNo")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.FatoraID_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If serviceLabEnabled Then Return
        Try
            ' A focused row with no SickNo means there is nothing to open. A row with SickNo but
            ' FatoraID 0 shows a warning instead of loading.
            If GridView1.GetFocusedRowCellValue(colSickNo) Is Nothing Then Exit Sub
            SickNo.Text = GridView1.GetFocusedRowCellValue(colSickNo).ToString
            FatoraID.Text = GridView1.GetFocusedRowCellValue(colFatoraID).ToString
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                FatoraID_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عذراً... لاتوجد زيارة لهذا الحـالة", "خـطـأ",
                       MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        ' Editing is also blocked when LegacyArchiveReadOnly is set, so archived results cannot
        ' get a new solution.
        If serviceLabEnabled OrElse LegacyArchiveReadOnly Then Return

        Dim EA = TryCast(e, DXMouseEventArgs)
        Dim Info As GridHitInfo = TryCast(sender, GridView).CalcHitInfo(EA.Location)
        If Info.InRow Then

            ' A double-click outside any column maps to "N/A", which matches no Case, so only
            ' double-clicks on the colLabMahlolName cell open the search.
            Select Case If(Info.Column Is Nothing, "N/A", Info.Column.Name)
                Case colLabMahlolName.Name
                    Dim Frm As New FrmSearch
                    Frm.Query = "SELECT LabMahlolNo AS i, LabMahlolNo AS no, LabMahlolName AS name FROM TblLabMahlol a WHERE ISNULL(a.Del,0)<>1"
                    Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـمـحـلول"
                    Frm.ShowDialog()

                    If Frm.ReturnedNo <> 0 Then
                        ' LabMahlolNo is written before the normal value lookup because that query
                        ' reads it back from the row's display text, together with the row's
                        ' ItemID. If no TblLabNormalValue row matches, whatever GetValue returns
                        ' goes into the cell.
                        GridView2.SetFocusedRowCellValue(colLabMahlolNo, Frm.ReturnedNo)
                        GridView2.SetFocusedRowCellValue(colLabMahlolName, Frm.ReturnedName)
                        GridView2.SetFocusedRowCellValue(colLabNormalValue, OBJ.GetValue("SELECT LabNormalValue FROM TblLabNormalValue WHERE ISNULL(Del,0)<>1 AND ItemID=" & OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colItemID)) & " AND LabMahlolNo=" & OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colLabMahlolNo)), "LabNormalValue"))
                    End If

            End Select
        End If
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        If serviceLabEnabled Then Return
        ' The picker returns 0 when nothing is chosen. Otherwise the number is written with the
        ' invariant culture and loaded through SickNo_KeyDown.
        Dim SickNo = HospitalPatientPickerUi.Pick(Me, "", False)

        If SickNo <> 0 Then
            Me.SickNo.Text = SickNo.ToString(CultureInfo.InvariantCulture)
            SickNo_KeyDown(Nothing, Nothing)
        End If
    End Sub

    Private Sub btn_sick_fatora_Click(sender As Object, e As EventArgs) Handles btn_sick_fatora.Click
        If serviceLabEnabled Then Return
        Try
            If OBJ.ToDec(SickNo.Text) = 0 Then
                XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' A SickNo that is not zero is still checked against TblSick before FrmSickFatora
            ' opens.
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(SickNo.Text)) Then
                SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
                Dim Frm As New FrmSickFatora
                Frm.FatType = "Tmp_Fat"

                Dim ___sql = "SELECT TOP(1) a.EiadaTypeNo, a.EiadaTypeName FROM TblEiadaType a JOIN TblEiada b ON a.EiadaTypeNo=b.EiadaTypeNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
                Dim Dt2 = OBJ.GetDataTable(___sql)
                ' An EiadaNo that is set but has no live type row aborts the action, and the wait
                ' form is closed. With EiadaNo 0 the empty result is expected, and only SickNo is
                ' passed on.
                If Dt2.Rows.Count = 0 AndAlso OBJ.ToDec(EiadaNo.Text) <> 0 Then
                    SplashScreenManager.CloseForm(False)
                    Exit Sub
                End If
                ' The current section and doctor are copied into the visit form only when an
                ' EiadaNo is chosen. DocNo and DocName may still be empty at this point.
                If OBJ.ToDec(EiadaNo.Text) <> 0 Then

                    Frm.SelectedEiadaTypeNo = Dt2.Rows(0)("EiadaTypeNo")
                    Frm.SelectedEiadaNo = EiadaNo.Text
                    Frm.SelectedDocNo = DocNo.Text
                    Frm.SelectedEiadaTypeName = Dt2.Rows(0)("EiadaTypeName")
                    Frm.SelectedEiadaName = EiadaName.Text
                    Frm.SelectedDocName = DocName.Text
                End If

                Frm.SelectedSickNo = OBJ.ToDec(SickNo.Text)

                Frm.MinimizeBox = False
                Frm.ShowDialog()
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            SplashScreenManager.CloseForm(False)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.btn_sick_fatora_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub btn_refresh_wait_list_Click(sender As Object, e As EventArgs) Handles btn_refresh_wait_list.Click
        FillGrid()
    End Sub

    Private Sub btn_visit_doc_count_Click(sender As Object, e As EventArgs) Handles btn_visit_doc_count.Click
        If serviceLabEnabled Then Return
        ' Zero converts to False here, so the history opens only for a loaded patient. Visits are
        ' listed newest first by IDNumber.
        If OBJ.ToDec(SickNo.Text) Then
            Dim Frm As New FrmSearchSickHistory
            Frm.GridView1.Columns.ColumnByName("G_visit_no").Visible = False
            Frm.Text &= SickName.Text.Trim
            Dim sql = "SELECT FatoraID, VisitNo, a.EiadaNo, " &
                "(SELECT TOP(1) EiadaName FROM TblEiada WHERE EiadaNo=a.EiadaNo AND ISNULL(Del,0)<>1) AS EiadaName, " &
                "a.DocNo, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo AND ISNULL(Del,0)<>1) AS DocName, SaveDate, " &
                "VisitType FROM TblKhedma a WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & "  AND ISNULL(Del,0)<>1 ORDER BY IDNumber DESC"
            Dim Dt = OBJ.GetDataTable(sql)
            Frm.GridControl1.DataSource = Dt
            Frm.ShowDialog()
            ' A nonzero FatNo chosen in the history dialog is loaded the same way as a typed
            ' FatoraID.
            If OBJ.ToDec(Frm.FatNo) Then
                FatoraID.Text = Frm.FatNo
                FatoraID_KeyDown(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btn_search_waiting_lab_Click(sender As Object, e As EventArgs) Handles btn_search_waiting_lab.Click
        If serviceLabEnabled Then Return
        ' Both list toggles are switched off before the grid is replaced. If switching them raises
        ' Toggled, the FillGrid it runs happens first, so the unfinished-visit list set below is
        ' what stays.
        ch_show_wait_list.IsOn = False
        ch_show_lab_don_list.IsOn = False
        ' HajezNo is returned as 0 only to give G_HajezNo a column, which
        ' GridView1_RowCountChanged numbers afterward. Rows are the visits with VisitDon 0 for the
        ' current EiadaNo and DocNo, oldest first.
        Dim sql = "SELECT HajezNo=0, FatoraID, a.SickNo, (SELECT TOP(1) SickName FROM TblSick WHERE SickNo=a.SickNo AND ISNULL(Del,0)<>1) AS SickName, VisitType, VisitDon, SaveDate FROM TblKhedma a WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND DocNo=" & OBJ.ToDec(DocNo.Text) & " AND VisitDon=0 AND ISNULL(Del,0)<>1 ORDER BY IDNumber"

        Dim Dt = OBJ.GetDataTable(sql)
        GridControl1.DataSource = Dt
    End Sub

    Private Sub btn_kashf_hesab_Click(sender As Object, e As EventArgs) Handles btn_kashf_hesab.Click
        If serviceLabEnabled Then Return
        ' Access is refused only when a user row exists and its BarHospitalDoctorCard flag is 0.
        ' With no UserDr, the report opens.
        If Not IsNothing(UserDr) AndAlso UserDr("BarHospitalDoctorCard") = 0 Then
            XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن",
                                               MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
            Dim Frm As New FrmTreeHaraka
            Frm.Text = "تقرير حركة الأطباء"
            Frm.HospitalColumns = True
            ' The report opens on the tree id in doc_tree_num.
            Frm.SelectedTreeID = OBJ.ToDec(doc_tree_num.Text)
            Frm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Renumbers G_HajezNo from 1 in the order the view shows rows, each time the row count
    ''' changes. For example, 3 rows get 1, 2 and 3. This overwrites the 0 placeholder from the
    ''' waiting query.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        Dim row_num As Integer
        For i As Integer = 0 To GridView1.RowCount - 1
            row_num = i + 1
            GridView1.SetRowCellValue(i, G_HajezNo, row_num)
        Next
    End Sub

    ''' <summary>
    ''' Same sequential numbering for the result rows, written into G_I.
    ''' </summary>
    Private Sub GridView2_RowCountChanged(sender As Object, e As EventArgs) Handles GridView2.RowCountChanged
        Dim row_num As Integer
        For i As Integer = 0 To GridView2.RowCount - 1
            row_num = i + 1
            GridView2.SetRowCellValue(i, G_I, row_num)
        Next
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Skips group and new-item rows, which have negative handles, and empty views.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        If Not IsDBNull(GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_don)) Then
            ' Visits whose G_visit_don displays "1" get a translucent light-green second gradient
            ' color, alpha 150. Every other row resets BackColor2 to BackColor, so no gradient is
            ' left over from an earlier style.
            If GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_don) = "1" Then
                e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
            Else
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If
    End Sub

    Private Sub visit_fatra_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VisitFatra.SelectedIndexChanged
        FillGrid()
    End Sub


    ''' <summary>
    ''' Either list toggle rebuilds the waiting list, since FillGrid reads their state.
    ''' </summary>
    Private Sub ch_show_wait_list_Toggled(sender As Object, e As EventArgs) Handles ch_show_lab_don_list.Toggled, ch_show_wait_list.Toggled
        FillGrid()
    End Sub
End Class
