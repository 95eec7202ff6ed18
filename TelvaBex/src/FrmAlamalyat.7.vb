' Handles the surgical-operation form's delete, new, print and lookup actions. Deletion passes
' through permission, financial-lock and shift checks, then asks for confirmation. It repeats the
' shift and journal checks inside an acquired financial scope, soft-deletes the operation and its
' journal rows, and resets the form through BtnNew_Click. Printing chooses the operations register
' or the single operation note by the selected tab. The note is fed by BuildOperationNoteData,
' whose Header and Doctors tables are linked so the report's detail band lists each operation's
' doctors. Double-clicking the number field loads an existing operation through AmalyaNo_KeyDown.
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors

Partial Public Class FrmAlamalyat
    Inherits XtraForm


    ''' <summary>
    ''' Soft-deletes the shown operation and its journal entry. Each failed check exits before
    ''' anything is written. The checks made before the confirmation are repeated after the lock is
    ''' taken, because the shift or review state can change while the dialog is open.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' The permission check runs only when a user row is loaded; with no UserDr the delete goes
        ' on to the other checks.
        If Not IsNothing(UserDr) Then
            If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat"), Nothing) <> 0) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        '----------------------------
        If GridView1.RowCount = 0 Then
            StatusLabel.Text = "اختر عملية محفوظة أولًا من «سجل العمليات» (F3) ثم احذفها."
            Exit Sub
        End If
        '----------------------------
        If OBJ.ToDec(AmalyaNo.Text, Nothing) = 0 Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار عملية أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The lock is evaluated for this document type and number, and BlocksEditingForUser
        ' decides for the current user whether it stops the delete; its Reason text is shown as
        ' is.
        Dim DeleteLock = VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing, DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing))
        If VelratoHospitalFinancialLock.BlocksEditingForUser(OBJ.ToDec(User, Nothing), DeleteLock) Then
            XtraMessageBox.Show(DeleteLock.Reason, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim StoredShiftError As String = ""
        ' StoredShiftError is filled by the call, and any non-empty value aborts, since a shift id
        ' that could not be read cannot be checked.
        Dim StoredShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblAlamalyat", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), StoredShiftError)
        If StoredShiftError <> "" Then
            XtraMessageBox.Show("تعذر قراءة وردية العملية" & vbCrLf & StoredShiftError, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim ShiftError As String = ""
        ' The label passed here names the operation in whatever message ShiftError receives.
        If Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(StoredShiftID, "عملية جراحية رقم: " & OBJ.ToDec(AmalyaNo.Text, Nothing), ShiftError) Then
            XtraMessageBox.Show(ShiftError, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        '-----------------------------
        Dim R = XtraMessageBox.Show("هل تريد تأكـيــد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        ' Anything other than No continues; Button2 (No) is the default, so pressing Enter cancels
        ' the delete.
        If R <> Windows.Forms.DialogResult.No Then
            ' Using disposes the scope on every exit path, including the early Exit Sub calls
            ' below. A Nothing result, with 5000 passed as the last argument, is reported to the
            ' user as the operation being in use.
            Using FinancialLock = VelratoHospitalFinancialScope.Acquire(OBJ.SQLconn, DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing), 5000)
                If FinancialLock Is Nothing Then
                    XtraMessageBox.Show("العملية قيد الاستخدام. أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Dim CurrentShiftError As String = ""
                Dim CurrentShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblAlamalyat", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), CurrentShiftError)
                ' The shift is read again under the lock. The delete stops if the read fails, the
                ' id differs from the one read before the confirmation, or the shift is no longer
                ' editable. For example, id 12 before the dialog and 13 now means the operation
                ' must be reopened.
                If CurrentShiftError <> "" OrElse CurrentShiftID <> StoredShiftID OrElse
                   Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(StoredShiftID, "عملية جراحية رقم: " & OBJ.ToDec(AmalyaNo.Text, Nothing), ShiftError) Then
                    XtraMessageBox.Show("وردية العملية تغيرت أو أُقفلت. أعد فتح العملية ثم أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' The entry id is read from the stored row, not from the form, so the journal rows
                ' flagged below match what the database links to this operation.
                Dim LockedQaidID As Long = OBJ.ToDec(OBJ.GetValue("SELECT QaidID FROM TblAlamalyat WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing), "QaidID"), Nothing)
                ' Any non-zero result stops the delete; per the message it covers both a reviewed
                ' entry and a check that could not be made.
                If FinancialLock.RecheckJournalReviewed(LockedQaidID, DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing)) <> 0 Then
                    XtraMessageBox.Show("تعذر حذف العملية لأن قيدها تمت مراجعته أو تعذر فحصه. أعد فتح العملية", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                '--------------------------------------
                Dim Iquery_1 = "UPDATE TblAlamalyat SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing)
                OBJ.SqlCommand(Iquery_1, False)
                ''''''''''''''''''''''''
                Dim ChangeDocFilter = "((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(AmalyaNo.Text, Nothing) & ") OR QaidID=" & LockedQaidID & ") "
                ' The entry header table is flagged before its lines table, and both use the same
                ' filter.
                Dim Iquery_2 = "UPDATE TblQaidNo SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', Del=1 WHERE " & ChangeDocFilter
                OBJ.SqlCommand(Iquery_2, False)

                Dim Iquery_3 = "UPDATE TblQaid SET Del=1 WHERE " & ChangeDocFilter
                OBJ.SqlCommand(Iquery_3, False)

                ' Tree balances are resynced only when the operation has a stored entry id.
                If LockedQaidID <> 0 Then
                    SetTreeMelsavelByQaidSync(LockedQaidID)
                End If
                Dim Ticket = "حذف عملية جراحية رقم [ " & OBJ.ToDec(AmalyaNo.Text, Nothing) & " ] للحالة [ " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing), "حذف عملية جراحية", Ticket)
                ' The number is kept before BtnNew_Click clears AmalyaNo, so the status message
                ' can still show the deleted number.
                Dim No = OBJ.ToDec(AmalyaNo.Text, Nothing)
                BtnNew_Click(Nothing, Nothing)
                StatusLabel.Text = "حُذفت العملية رقم " & No & " وقيدها."
                ' The register is rebound only while its tab is shown, so the deleted operation
                ' drops out of the visible list.
                If TabRegister.PageVisible Then BindOperationsRegister()
            End Using
            '--------------------------------------

        End If
    End Sub

    ''' <summary>
    ''' Resets the form for a new entry by clearing controls, times and shift, emptying MyDt and
    ''' unbinding the grid. The grid's row count then becomes 0, so a later delete is refused until
    ''' an operation is loaded.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        enter_time.Text = ""
        exit_time.Text = ""
        txt_enter_time.Time = Nothing
        txt_exit_time.Time = Nothing
        ' The shift is set to the text 0 rather than left empty.
        ShiftID.Text = "0"
        MyDt.Clear()
        GridControl1.DataSource = Nothing
        '-----------
        Tabs.SelectedTabPage = TabOperation
        ' Totals are recomputed after MyDt is cleared, so they show the empty state.
        UpdateOperationTotals()
        StatusLabel.Text = "عملية جديدة: اختر ملف الدخول، ثم القسم والعملية وقيمتها، ثم الأطباء."
        EiadaTypeName.Select()
    End Sub

    ''' <summary>
    ''' Prints the register when its tab is selected and the operation note otherwise. It then
    ''' records a print entry in the user history with document type and number 0, whether or not
    ''' the called print method printed anything.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click

        If Not IsNothing(UserDr) Then
            ' Unlike delete, printing is checked against a resource and action pair, with the user
            ' row's flag passed as the current allowance.
            If Not SilaPermissionEvaluator.CanExecuteResource("hospital.operations", "Print", OBJ.ToDec(UserDr("BarHospitalAmalya"), Nothing) <> 0) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        If Tabs.SelectedTabPage Is TabRegister Then
            PrintOperationsRegister()
        Else
            PrintOperationNote()
            ' the formal operation note
        End If

        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub

    ''' <summary>Builds the operation-note DataSet (linked header + doctors) for the surgical report.</summary>
    Public Function BuildOperationNoteData(ByVal operationNo As Long) As DataSet
        ' Header holds the operation joined to patient, clinic type, clinic, item, ward stay, room
        ' item and company. The inner joins on patient, clinic type and clinic mean a missing link
        ' yields no header row. Money columns come back as text with three decimals, so callers
        ' that sum them convert them back.
        Dim DT As New DataSet
        Dim sqlH As String
        ' The LEFT JOIN to the ward stay skips deleted stays, and an operation with no stay gets
        ' empty room and bed values through ISNULL.
        sqlH = "SELECT a.AmalyaNo, a.SaveDate, FORMAT(a.Alqema, 'n3') AS Alqema, " &
               "FORMAT(a.Almadfo, 'n3') AS Almadfo, a.EnterNo, a.EnterTime, a.ExitTime, " &
               "ISNULL(a.Note, N'') AS Note, " &
               "b.SickNo, b.SickName, ISNULL(b.Sex, N'') AS Sex, b.BirthDate, " &
               "ISNULL(b.BloodGroup, N'') AS BloodGroup, ISNULL(b.Mobile, N'') AS Mobile, " &
               "ISNULL(com.ComName, N'') AS ComName, " &
               "c.EiadaTypeName, d.EiadaName, ISNULL(e.ItemName, N'') AS ItemName, " &
               "ISNULL(rw.ItemName, N'') AS RoomName, ISNULL(w.RoomNo, N'') AS RoomNo, " &
               "ISNULL(w.BedNo, N'') AS BedNo " &
               "FROM TblAlamalyat a " &
               "JOIN TblSick b ON a.SickNo = b.SickNo " &
               "JOIN TblEiadaType c ON a.EiadaTypeNo = c.EiadaTypeNo " &
               "JOIN TblEiada d ON a.EiadaNo = d.EiadaNo " &
               "LEFT JOIN TblItem e ON a.ItemID = e.ItemID " &
               "LEFT JOIN TblEwa w ON a.EnterNo = w.EnterNo AND ISNULL(w.Del, 0) <> 1 " &
               "LEFT JOIN TblItem rw ON w.ItemID = rw.ItemID " &
               "LEFT JOIN TblCompany com ON b.ComNo = com.ComNo " &
               "WHERE a.AmalyaNo = " & OBJ.ToDec(operationNo, Nothing) &
               " AND a.Del <> 1 AND ISNULL(b.Del, 0) <> 1"
        Dim H = OBJ.GetDataTable(sqlH)
        H.TableName = "Header"
        DT.Tables.Add(H)
        Dim sqlD As String
        ' Doctors are ordered by IDNumber, which fixes their order in the report's detail band;
        ' deleted doctor lines and deleted doctors are left out.
        sqlD = "SELECT a.AmalyaNo, b.DocNo, a.DocType, b.DocName, " &
               "FORMAT(a.DocAlqema, 'n3') AS DocAlqema " &
               "FROM TblAlamalyatHaraka a " &
               "JOIN TblDoctor b ON a.DocNo = b.DocNo " &
               "WHERE ISNULL(a.Del, 0) <> 1 AND ISNULL(b.Del, 0) <> 1 " &
               "AND a.AmalyaNo = " & OBJ.ToDec(operationNo, Nothing) &
               " ORDER BY a.IDNumber"
        Dim D = OBJ.GetDataTable(sqlD)
        D.TableName = "Doctors"
        DT.Tables.Add(D)
        ' The relation is added without constraints, so an empty Header does not stop the build
        ' and the caller's empty-header check decides.
        DT.Relations.Add("HeaderDoctors", H.Columns("AmalyaNo"), D.Columns("AmalyaNo"), False)
        Return DT
    End Function

    ''' <summary>Prints the formal operation note report for the currently shown operation.</summary>
    Private Sub PrintOperationNote()
        ' An unsaved operation (number 0) is not printed; the user is told to save first.
        If OBJ.ToDec(AmalyaNo.Text, Nothing) = 0 Then
            StatusLabel.Text = "احفظ العملية أولًا (F10) ثم اطبع تقريرها، أو افتح عملية محفوظة."
            Exit Sub
        End If
        Dim DT = BuildOperationNoteData(OBJ.ToDec(AmalyaNo.Text, Nothing))
        ' No header row means the operation is deleted or a required join found nothing, so
        ' nothing is printed.
        If DT.Tables("Header").Rows.Count = 0 Then
            StatusLabel.Text = "تعذر قراءة العملية رقم " & OBJ.ToDec(AmalyaNo.Text, Nothing) & "؛ لم تُطبع."
            Exit Sub
        End If
        Dim H = DT.Tables("Header").Rows(0)
        ' A new PrinterSettings supplies the default printer name, which the report is then set to
        ' use.
        Dim MyPrinterSetting = New PrinterSettings
        Dim PrinterName = MyPrinterSetting.PrinterName
        Dim MyRpt = New Rpt_Alamalya()
        VelratoReportBranding.ApplyFooter(MyRpt)
        MyRpt.DataSource = DT : MyRpt.DataMember = "Header"        ' root operation; detail band shows the doctors
        MyRpt.DetailReport.DataSource = DT : MyRpt.DetailReport.DataMember = "HeaderDoctors"
        MyRpt.PrinterName = PrinterName
        ' Birth date and stored age in months are both read and handed to the age helper with
        ' today's date, which builds the printed age text.
        Dim BIRTHDATE = OBJ.GetValue("SELECT BirthDate FROM TblSick WHERE SickNo=" & OBJ.ToDec(H("SickNo"), Nothing), "BirthDate")
        Dim AGEMONTHS As Object = OBJ.GetValue("SELECT AgeMonths FROM TblSick WHERE SickNo=" & OBJ.ToDec(H("SickNo"), Nothing), "AgeMonths")
        MyRpt.Parameters("age").Value = VelratoPatientAge.PrintParameter(BIRTHDATE, AGEMONTHS, Now.Date)
        ' The operation's real length, shown in the report header.
        Dim DurationValue As String = ""
        Dim DurationStart, DurationEnd As DateTime
        ' Duration is computed only when both times parse and exit is not before entry; otherwise
        ' the parameter stays empty. Example: entry 08:15 and exit 10:40 give «2 ساعة و25 دقيقة»,
        ' and exit 10:15 gives «2 ساعة», since zero minutes are omitted.
        If DateTime.TryParse(Convert.ToString(H("EnterTime")).Trim, DurationStart) _
           AndAlso DateTime.TryParse(Convert.ToString(H("ExitTime")).Trim, DurationEnd) _
           AndAlso DurationEnd >= DurationStart Then
            Dim DurationSpan = DurationEnd - DurationStart
            ' Hours come from TotalHours, so spans past a day keep counting: 26 hours 5 minutes
            ' prints 26 hours, not 2, and Minutes supplies the remaining 5.
            Dim DurationHours = CInt(Math.Floor(DurationSpan.TotalHours))
            Dim DurationMinutes = DurationSpan.Minutes
            Dim HoursText = DurationHours.ToString("0") & " ساعة"
            Dim MinutesText = If(DurationMinutes > 0, " و" & DurationMinutes.ToString("0") & " دقيقة", "")
            DurationValue = HoursText & MinutesText
        End If
        MyRpt.Parameters("duration").Value = DurationValue
        Dim DoctorsAlqemaTotal As Decimal = 0
        ' Each doctor's fee is converted from the formatted text column back into a decimal,
        ' summed, then formatted again with three decimals.
        For Each DRow As DataRow In DT.Tables("Doctors").Rows
            DoctorsAlqemaTotal += OBJ.ToDec(DRow("DocAlqema"), Nothing)
        Next
        MyRpt.Parameters("doctorsTotal").Value = DoctorsAlqemaTotal.ToString("n3")
        Dim UserNameValue = OBJ.GetValue("SELECT TOP(1) UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName")
        ' When the user table gives no name, the user number itself is printed.
        MyRpt.Parameters("UserName").Value = If(UserNameValue.Trim <> "", UserNameValue.Trim, User)
        MyRpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
        MyRpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
        MyRpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
        ' The logo path is the stored image name under the rsc folder beside the executable.
        MyRpt.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
        ' The document is built before it is handed to the report viewer, which is shown modally,
        ' so the status line updates only after the viewer closes.
        MyRpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = MyRpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        StatusLabel.Text = "طُبع تقرير العملية رقم " & OBJ.ToDec(AmalyaNo.Text, Nothing) & "."
    End Sub
    Private Sub PrintOperationsRegister()
        ' The register grid's row count decides whether there is anything to print, but the
        ' printed rows come from a fresh query over the date range.
        If RegisterView.RowCount = 0 Then
            StatusLabel.Text = "لا عمليات في الفترة المختارة؛ وسّع الفترة ثم اطبع السجل."
            Exit Sub
        End If
        ' Empty date editors default to the last 30 days ending today.
        Dim FromDate As Date = If(RegisterFromDate.EditValue IsNot Nothing, CDate(RegisterFromDate.EditValue), Now.Date.AddDays(-30))
        Dim toDate As Date = If(RegisterToDate.EditValue IsNot Nothing, CDate(RegisterToDate.EditValue), Now.Date)
        ' Doctor lines are inner-joined, so the result has one row per doctor line, and an
        ' operation without doctor lines is left out.
        Dim SQLsql = "SELECT a.SaveDate, a.AmalyaNo AS FatoraID, e.SickName, c.EiadaName, b.DocType, " &
                     "(SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo = b.DocNo) AS DocName, " &
                     "(SELECT TOP(1) ComName FROM TblCompany WHERE ComNo = a.ComNo) AS ComName, " &
                     "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID = a.ItemID) AS ItemName, " &
                     "FORMAT(b.DocAlqema, 'n3') AS DocAlqema, " &
                     "(SELECT TOP(1) UserName FROM TblUser WHERE UserNo = a.SaveUser) AS UserName " &
                     "FROM TblAlamalyat a " &
                     "JOIN TblAlamalyatHaraka b ON a.AmalyaNo = b.AmalyaNo " &
                     "JOIN TblEiada c ON a.EiadaNo = c.EiadaNo " &
                     "JOIN TblSick e ON a.SickNo = e.SickNo " &
                     "WHERE a.Del <> 1 " &
                     "AND a.SaveDate BETWEEN '" & Format(FromDate, "yyyy-MM-dd") & "' AND '" & Format(toDate, "yyyy-MM-dd") &
                     "' ORDER BY b.AmalyaNo DESC"
        Dim DT = OBJ.GetDataTable(SQLsql)
        ' Missing doctor or company names get placeholder text, so those cells are not blank in
        ' the report.
        For i As Integer = 0 To DT.Rows.Count - 1
            If IsDBNull(DT.Rows(i)("DocName")) Then DT.Rows(i)("DocName") = "بدون"
            If IsDBNull(DT.Rows(i)("ComName")) Then DT.Rows(i)("ComName") = "-"
        Next
        Dim MyRpt = New Rpt_harakat_amalyat()
        VelratoReportBranding.ApplyFooter(MyRpt)
        MyRpt.DataSource = DT
        ' SumTotal adds every row's fee, so an operation with several doctors contributes each
        ' doctor's fee once.
        MyRpt.Parameters.Item("SumTotal").Value = OBJ.ToDec(DT.AsEnumerable().Sum(Function(x) CDec(OBJ.ToDec(x("DocAlqema"), Nothing))), "n3")
        MyRpt.Parameters.Item("UserName").Value = User
        ' The report's title and number-column caption are set here to the register's title and
        ' the operation-number caption.
        MyRpt.XrLabel1.Text = "سجـل الـعـمـلـيـات"
        MyRpt.XrTableCell10.Text = "رقم العملية"
        MyRpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = MyRpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        StatusLabel.Text = "طُبع سجل العمليات للفترة " & Format(FromDate, "yyyy-MM-dd") & " إلى " & Format(toDate, "yyyy-MM-dd") & "."
    End Sub

    ''' <summary>
    ''' Asks for an operation number, and a result of 0 does nothing. An existing, undeleted number
    ''' is placed in AmalyaNo and loaded by calling AmalyaNo_KeyDown with no sender or key
    ''' arguments; any other number shows an error.
    ''' </summary>
    Private Sub AmalyaNo_DoubleClick(sender As Object, e As EventArgs) Handles AmalyaNo.DoubleClick
        Dim Amalya = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الـعملـيـة...", "الـبـحـث عـن عملـيـة", ""), Nothing)
        If Amalya <> 0 Then
            If OBJ.CheckRecordExsist("SELECT AmalyaNo FROM TblAlamalyat WHERE AmalyaNo=" & Amalya & " AND Del<>1 ORDER BY AmalyaNo DESC") = True Then
                AmalyaNo.Text = Amalya
                AmalyaNo_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـعملـيـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
    End Sub


End Class
