' Loads, saves and prints laboratory results for the visit invoice in FatoraID. It follows one of
' two paths. When serviceLabEnabled is set, each handler hands off to the service-lab routines and
' exits early. Otherwise it works directly on the invoice's TblFatoraHaraka lines. GetLabRow fills
' the shared LabDt table that backs GridControl2. BtnSave_Click reads LabDt for the visit-done
' flag, writes the grid cells back, then reloads through GetLabRow and FillGrid. Printing reads
' stored results again rather than the grid, so edits must be saved to appear on a report.
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Core
Partial Public Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Fills LabDt with the invoice's visible fat_khedma lines, then fills in any missing analysis
    ''' number, analysis name or normal value row by row before binding the grid.
    ''' </summary>
    Public Sub GetLabRow()
        If serviceLabEnabled Then
            LoadServiceLab()
            Exit Sub
        End If

        ' Analysis name, normal value, doctor name and exam number come from correlated TOP(1)
        ' subqueries, and f.* repeats every TblKhedma column on each line.
        Dim sql As String = "SELECT i=0, a.IDNumber, a.ItemID, a.ItemName, a.LabMahlolNo, (SELECT TOP(1) LabMahlolName FROM TblLabMahlol WHERE LabMahlolNo=a.LabMahlolNo) AS LabMahlolName, " _
                          & "(SELECT TOP(1) LabNormalValue FROM TblLabNormalValue WHERE ItemID=a.ItemID AND LabMahlolNo=a.LabMahlolNo) AS LabNormalValue, " _
                          & "a.LabResult AS LabResult, ISNULL(lt.LegacyClassificationName,N'') AS ItemAltasnef, g.ItemCode, ISNULL(cp.FullPath,N'') AS ItemCategory, a.EiadaTypeNo, a.EiadaNo, a.DocNo, a.[LineIndex], c.EiadaTypeName, b.EiadaName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo AND ISNULL(Del,0)<>1) As DocName, (SELECT TOP(1) ExamNo FROM TblItem WHERE ItemID=a.ItemID) As ExamNo, f.* " _
                          & "FROM TblFatoraHaraka a JOIN TblEiada b On a.EiadaNo =b.EiadaNo JOIN TblEiadaType c On b.EiadaTypeNo=c.EiadaTypeNo JOIN TblKhedma f On a.FatoraID=f.FatoraID JOIN TblItem g On a.ItemID=g.ItemID LEFT JOIN ViewItemCategoryPath cp ON cp.CategoryID=g.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy lt ON lt.ItemID=g.ItemID WHERE a.FatoraID=" & OBJ.ToDec(FatoraID.Text) _
                          & " And (a.HideRow=0 OR a.HideRow IS NULL)" _
                          & " And a.HospitalInfo=N'fat_khedma' ORDER BY a.IDNumber "
        ' When the query returns nothing or no rows, the loop is skipped but the grid is still
        ' rebound at the end.
        LabDt = OBJ.GetDataTable(sql)
        If Not IsNothing(LabDt) AndAlso Not LabDt.Rows.Count = 0 Then
            For i As Integer = 0 To LabDt.Rows.Count - 1
                Dim ItemID = OBJ.ToDec(LabDt.Rows(i)("ItemID"))
                Dim sql_str As String
                ' A line with a null or zero analysis number takes the item's default from
                ' TblItem. For example, ItemID 12 stored with 0 picks up TblItem's value, say 5,
                ' and the later lookups then use the pair (12, 5).
                If IsDBNull(LabDt.Rows(i)("LabMahlolNo")) OrElse OBJ.ToDec(LabDt.Rows(i)("LabMahlolNo")) = 0 Then
                    sql_str = "SELECT LabMahlolNo FROM TblItem WHERE ItemID=" & ItemID
                    LabDt.Rows(i)("LabMahlolNo") = OBJ.GetValue(sql_str, "LabMahlolNo")
                End If
                ' The value is re-read after the possible fill above. The main query's subqueries
                ' matched on the original a.LabMahlolNo, so they returned nothing when that number
                ' was missing.
                Dim LabMahlolNo = OBJ.ToDec(LabDt.Rows(i)("LabMahlolNo"))
                If IsDBNull(LabDt.Rows(i)("LabMahlolName")) OrElse LabDt.Rows(i)("LabMahlolName") = "" Then
                    ' Unlike the subquery in the main query, this fallback skips deleted analysis
                    ' rows.
                    sql_str = "SELECT LabMahlolName FROM TblLabMahlol WHERE ISNULL(Del,0)<>1 AND LabMahlolNo=" & LabMahlolNo
                    LabDt.Rows(i)("LabMahlolName") = OBJ.GetValue(sql_str, "LabMahlolName")
                End If
                ' Normal values are keyed by both item and analysis number, so a line needs both
                ' to find one.
                If IsDBNull(LabDt.Rows(i)("LabNormalValue")) OrElse LabDt.Rows(i)("LabNormalValue") = "" Then
                    sql_str = "SELECT LabNormalValue FROM TblLabNormalValue WHERE ISNULL(Del,0)<>1 AND ItemID=" & ItemID & " AND LabMahlolNo=" & LabMahlolNo
                    LabDt.Rows(i)("LabNormalValue") = OBJ.GetValue(sql_str, "LabNormalValue")
                End If
            Next
        End If
        ' Binding even an empty result clears rows left over from a previous invoice.
        GridControl2.DataSource = LabDt
    End Sub

    Private Sub FrmLabResult_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If serviceLabEnabled Then
            Try
                LoadServiceLab()
            Catch ex As Exception
                ' The form is closed after the error so it is not left open with nothing loaded.
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.FrmLabResult_Load", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                Me.Close()
            End Try
            Exit Sub
        End If

        ' Runs the patient-number key handler directly, with Nothing for both arguments, before
        ' the doctor and clinic lookup.
        Call SickNo_KeyDown(Nothing, Nothing)
        ' The clinic type is found by a fixed type name. Its number limits the next query to the
        ' user's clinics of that type.
        EiadaTypeNo = OBJ.GetValue("SELECT EiadaTypeNo FROM TblEiadaType WHERE EiadaTypeName=N'المختبر'", "EiadaTypeNo")

        ' Lists the current user's doctor and clinic links, ignoring deleted doctor, link and
        ' clinic rows.
        Dim sql As String = "SELECT a.DocNo, b.DocName, b.TreeID AS DocTreeID, c.EiadaTypeNo, c.EiadaNo, d.EiadaName " _
                          & "FROM TblUser a JOIN TblDoctor b ON a.DocNo =b.DocNo " _
                          & "JOIN TblDocEiada c ON a.DocNo =c.DocNo " _
                          & "JOIN TblEiada d ON c.EiadaNo =d.EiadaNo " _
                          & "WHERE ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND a.UserNo=" & User & " AND c.EiadaTypeNo=" & EiadaTypeNo
        Dim DT_user_doc As DataTable = OBJ.GetDataTable(sql)
        If Not IsNothing(DT_user_doc) Then
            ' Only the first doctor and clinic row for this user in the laboratory clinic type is
            ' used. If there is none, the fields stay empty and the grid is not filled.
            If DT_user_doc.Rows.Count > 0 Then
                EiadaNo.Text = DT_user_doc.Rows(0)("EiadaNo")
                EiadaName.Text = DT_user_doc.Rows(0)("EiadaName")
                DocNo.Text = DT_user_doc.Rows(0)("DocNo")
                DocName.Text = DT_user_doc.Rows(0)("DocName")
                doc_tree_num.Text = DT_user_doc.Rows(0)("DocTreeID")
                FillGrid()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Legacy save: sets the visit-done flag on TblKhedma, then updates each result line, then
    ''' reloads and logs.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' In read-only archive mode the click does nothing and shows no message.
        If LegacyArchiveReadOnly Then Exit Sub
        If serviceLabEnabled Then
            SaveServiceLab()
            Exit Sub
        End If

        ' Compares the visit's original doctor in ori_doc with DocNo. The refusal message appears
        ' only when e is not Nothing, so calls made from code exit silently.
        If User <> 0 AndAlso ((ori_doc.Text <> DocNo.Text) And OBJ.ToDec(DocNo.Text)) <> 0 Then
            If Not IsNothing(e) Then
                XtraMessageBox.Show("عـذراً... لـيـس لـديـك الـصلاحـيـات اللازمـة للتـعـديـل", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Exit Sub
        Else
            ' A zero invoice number means no visit is loaded, so nothing is written.
            If OBJ.ToDec(FatoraID.Text) = 0 Then
                XtraMessageBox.Show("عـذراً... الـرجاء إخـتـيـار زيـارة أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else

                ' The flag starts at 1 and drops to 0 at the first line whose result is null or
                ' blank. Three lines with one blank give 0, and an empty LabDt keeps 1.
                visit_don.Text = "1"
                For i As Integer = 0 To LabDt.Rows.Count - 1
                    If IsDBNull(LabDt.Rows(i)("LabResult")) OrElse LabDt.Rows(i)("LabResult").ToString.Trim = "" Then
                        visit_don.Text = "0"
                        Exit For
                    End If
                Next

                ' The flag is written before any line. If it fails, no line is touched, but it
                ' stays written if a later line update fails.
                ERR = OBJ.SqlCommand("UPDATE TblKhedma SET VisitDon=" & visit_don.Text & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text), False)
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ نتيجة التحاليل " & vbCrLf & ERR, "FrmLabResult.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Values are read from the grid's display text rather than LabDt. Each statement's
                ' returned text is appended to ERR after a line break, so the Trim test below
                ' reports only when some statement returned text.
                For i As Integer = 0 To GridView2.RowCount - 1
                    ' Single quotes in the result are doubled. A line is matched by invoice,
                    ' IDNumber and the fat_khedma marker.
                    Dim sql As String = "UPDATE TblFatoraHaraka SET LabMahlolNo=" & OBJ.ToDec(GridView2.GetRowCellDisplayText(i, colLabMahlolNo)) & ", LabResult=N'" & GridView2.GetRowCellDisplayText(i, colLabResult).Replace("'", "''") & "' WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " And IDNumber=" & OBJ.ToDec(GridView2.GetRowCellDisplayText(i, G_IDNumber)) & " AND HospitalInfo=N'fat_khedma'"
                    ERR &= vbCrLf & OBJ.SqlCommand(sql, False)
                Next
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ نتيجة التحاليل " & vbCrLf & ERR, "FrmLabResult.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Reloading from the database makes the grid show what was stored before the
                ' history entry and confirmation.
                GetLabRow()
                FillGrid()
                SetUserHistory(0, OBJ.ToDec(FatoraID.Text), "حفظ نتيجة معمل", "حفظ نتيجة معمل للفاتورة رقم [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " ")
                XtraMessageBox.Show("تـمـت عملية إدراج نتيجة التحاليل بنجاح", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        If serviceLabEnabled Then
            Try
                ' PostEditor commits the cell being edited so serviceLabDirty accounts for it. Any
                ' answer other than Yes keeps the unsaved result.
                GridView2.PostEditor()
                If serviceLabDirty AndAlso XtraMessageBox.Show("توجد نتيجة غير محفوظة. هل تريد تجاهلها؟", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                    Exit Sub
                End If
                LoadServiceLab()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.BtnNew_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
            Exit Sub
        End If

        ' The legacy reset clears the controls, then restores defaults. VisitFatra falls back to
        ' its first entry when it has neither a selection nor text.
        OBJ.ClearControls(Me, "CLEAR")
        del.Text = "0"
        SaveDate.Text = Format(Now, "yyyy-MM-dd")
        VisitFatra.Text = SelectedVisitFatra
        If VisitFatra.SelectedIndex = -1 AndAlso VisitFatra.Text.Trim = "" Then VisitFatra.SelectedIndex = 0
        ch_show_wait_list.IsOn = True
        ' Clear removes rows but keeps LabDt's columns, so the grid binding stays valid for
        ' FillGrid.
        LabDt.Clear()
        Skip_Event = False
        FillGrid()
    End Sub

    ''' <summary>
    ''' Handling MouseDown exposes which button was pressed: left prints directly, right opens a
    ''' preview. The permission check runs only when UserDr is loaded, and it passes whether the
    ''' user's BarHospitalLabResult value is nonzero.
    ''' </summary>
    Private Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.lab", "Print", OBJ.ToDec(UserDr("BarHospitalLabResult")) <> 0) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If serviceLabEnabled Then
            Try
                GridView2.PostEditor()
                ' Unsaved service-lab edits block the preview because the report is built from the
                ' stored context, not the grid.
                If serviceLabDirty Then
                    XtraMessageBox.Show(Me, "احفظ النتيجة قبل معاينة التقرير.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The context is loaded again from the connection so the report shows saved
                ' values.
                Dim loaded As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(serviceLabConnection, serviceLabContext.MedicalServiceID, MedicalClinicalSql.UserNo())
                Using reportTable As New DataTable()
                    reportTable.Columns.Add("SectionTitle", GetType(String))
                    reportTable.Columns.Add("SectionBody", GetType(String))
                    ' The first section pairs the item name with its result, or "Not documented"
                    ' when the result is blank. A Documentation section is added only when there
                    ' is text for it.
                    reportTable.Rows.Add(loaded.ItemName, If(String.IsNullOrWhiteSpace(loaded.LabResult), "Not documented", loaded.LabResult))
                    If Not String.IsNullOrWhiteSpace(loaded.Documentation) Then
                        reportTable.Rows.Add("Documentation", loaded.Documentation)
                    End If

                    Using report As New RptMedicalClinicalRecord()
                        VelratoReportBranding.ApplyFooter(report)
                        report.ConfigureReport(reportTable, Convert.ToString(OBJ.GetValue("SELECT Titel FROM TblInfo", "Titel")), "Patient: " & loaded.SickName & " | MRN: " & loaded.SickNo.ToString, loaded.EiadaName & " | " & loaded.DocName & " | Order: " & loaded.FatoraID.ToString & " | Requested: " & loaded.RequestedDate.ToString("yyyy-MM-dd") & " | Status: " & loaded.Status, "Laboratory Result")
                        report.CreateDocument()
                        ' The service path always previews, whichever mouse button was used.
                        Using reportPrintTool As New ReportPrintTool(report, False)
                            reportPrintTool.ShowPreviewDialog()
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
            Exit Sub
        End If

        Try
            ' Confirms that the invoice's patient, visit, doctor and clinic rows exist and are not
            ' deleted before the report query runs.
            Dim sql As String = "SELECT * FROM TblSick a JOIN TblKhedma b ON a.SickNo =b.SickNo JOIN TblDoctor c ON b.DocNo =c.DocNo JOIN TblEiada d ON b.EiadaNo =d.EiadaNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND b.FatoraID=" & OBJ.ToDec(FatoraID.Text)
            If OBJ.GetDataTable(sql).Rows.Count = 0 Then XtraMessageBox.Show("عذراً... هــذه التحاليل غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ التحاليل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            ' Only lines with a non-empty result are kept, and the classification name is appended
            ' to the result text. GROUP BY merges rows that match in every grouped column.
            sql = "SELECT i=0, a.IDNumber, a.ItemID, a.ItemName, ISNULL(lt.LegacyGroupName,N'') AS ItemGroup, g.ItemCode, ISNULL(cp.FullPath,N'') AS ItemCategory, a.LabMahlolNo, " _
                & "(SELECT TOP(1) LabMahlolName FROM TblLabMahlol WHERE LabMahlolNo=a.LabMahlolNo) AS LabMahlolName, " _
                & "(SELECT TOP(1) LabNormalValue FROM TblLabNormalValue WHERE ItemID=a.ItemID AND LabMahlolNo=a.LabMahlolNo) AS LabNormalValue, " _
                & "(a.LabResult + ' ' + ISNULL(lt.LegacyClassificationName,N'')) AS LabResult, " _
                & "(SELECT TOP(1) SickName FROM TblSick WHERE SickNo=f.SickNo) AS SickName, " _
                & "(SELECT TOP(1) BirthDate FROM TblSick WHERE SickNo=f.SickNo) AS BirthDate, " _
                & "a.EiadaTypeNo, a.EiadaNo, a.DocNo, a.[LineIndex], c.EiadaTypeName, b.EiadaName, " _
                & "(SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo AND ISNULL(Del,0)<>1) As DocName, " _
                & "(SELECT TOP(1) ExamNo FROM TblItem WHERE ItemID=a.ItemID) As ExamNo, " _
                & "f.SickNo, f.SaveDate, f. SaveTime " _
                & "FROM TblFatoraHaraka a JOIN TblEiada b On a.EiadaNo =b.EiadaNo " _
                & "JOIN TblEiadaType c On b.EiadaTypeNo=c.EiadaTypeNo " _
                & "JOIN TblKhedma f On a.FatoraID=f.FatoraID JOIN TblItem g On a.ItemID=g.ItemID LEFT JOIN ViewItemCategoryPath cp ON cp.CategoryID=g.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy lt ON lt.ItemID=g.ItemID WHERE a.FatoraID=" & OBJ.ToDec(FatoraID.Text) _
                & " And a.LabResult<>'' AND a.LabResult IS NOT NULL" _
                & " AND (a.HideRow=0 OR a.HideRow IS NULL)" _
                & " And a.HospitalInfo=N'fat_khedma'" _
                & " GROUP BY lt.LegacyGroupName, g.ItemCode, cp.FullPath, a.IDNumber, a.ItemID, a.ItemName," _
                & " a.LabMahlolNo, a.LabResult, lt.LegacyClassificationName, f.SickNo," _
                & " a.EiadaTypeNo, a.EiadaNo, a.DocNo, a.[LineIndex]," _
                & " c.EiadaTypeName, b.EiadaName, f.SickNo, f.SaveDate, f. SaveTime" _
                & " ORDER BY a.IDNumber"
            Dim DT As DataTable = OBJ.GetDataTable(sql)
            ' Reaching this check means the invoice exists but has no saved results yet.
            If DT.Rows.Count = 0 Then XtraMessageBox.Show("عذراً... هــذه هــذه التحاليل غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ التحاليل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            ' A new PrinterSettings reports the default printer, which is used both for the report
            ' and for direct printing.
            Dim PrinterSetting As New PrinterSettings
            Dim PrinterName = PrinterSetting.PrinterName
            Dim Rpt As New Rpt_lab_result
            VelratoReportBranding.ApplyFooter(Rpt)
            Rpt.DataSource = DT
            Rpt.PrinterName = PrinterName
            ' The age parameter is computed for today from the birth date and stored months of the
            ' first line's patient.
            Dim BirthDate As String = OBJ.GetValue("SELECT BirthDate FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(DT.Rows(0)("SickNo")), "BirthDate")
            Dim AgeMonths As String = OBJ.GetValue("SELECT AgeMonths FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(DT.Rows(0)("SickNo")), "AgeMonths")
            Rpt.Parameters("age").Value = VelratoPatientAge.PrintParameter(BirthDate, AgeMonths, Now.Date)
            Rpt.Parameters("UserName").Value = UserCaption
            Rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
            Rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
            Rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
            ' The logo file is expected in the rsc folder under the application's startup path.
            Rpt.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
            Rpt.CreateDocument()
            ' When e is Nothing (a call from code) or the left button is pressed, the report
            ' prints straight to the default printer and is disposed. A right click opens the
            ' preview, and only that branch writes a history entry. Other buttons do neither.
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                Rpt.PrinterName = PrinterName
                Using tool As ReportPrintTool = New ReportPrintTool(Rpt, False)
                    tool.Print(PrinterName)
                End Using
                Rpt.Dispose()
            ElseIf e.Button = MouseButtons.Right Then
                FrmReport.docViewer.DocumentSource = Rpt
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
                SetUserHistory(0, OBJ.ToDec(FatoraID.Text), "طباعة نتيجة معمل", "طباعة نتيجة معمل للفاتورة رقم [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " ")
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
