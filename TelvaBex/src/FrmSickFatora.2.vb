' Runs the medical side of a service invoice form: starting a laboratory request, reserving
' invoice numbers, loading an invoice header, tying grid lines to medical service ids during a
' save, hiding financial controls, and checking the context of a service order. The save path runs
' BeginMedicalInvoiceSave first. It opens MedicalSaveScope, gives each qualifying grid row a
' MedicalServiceID, validates and prepares the changes, and records the prepared ids in
' PreparedMedicalIds. BindMedicalSavedLine depends on both of these and throws if no scope exists.
' ReservedMedicalInvoice and LastInvoiceSaveSucceeded are shared between the reservation, the save
' and the reset. MedicalOrderMode has to be set before the form's handle exists.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shared by every instance of the form, with keys compared without regard to case.
    ''' </summary>
    Private Shared QuickServiceHasCodeCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    Private Shared EmptyKhedmaSchemaKey As String = ""
    ''' <summary>
    ''' Ids passed to PrepareInvoiceChanges in the last prepared save. The set is replaced on each
    ''' successful prepare, and BindMedicalSavedLine binds only ids found in it.
    ''' </summary>
    Private PreparedMedicalIds As New HashSet(Of Guid)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Returns False while a save is running or in order mode. An open invoice is one with grid
    ''' rows or a patient number above zero. For such an invoice, Yes saves it and stops unless that
    ''' save succeeded, No drops it, and Cancel keeps it. The form is then reset with BtnNew_Click
    ''' and filled with the chosen clinic type and clinic.
    ''' </summary>
    Public Function BeginLaboratoryInvoice(typeNo As Long, clinicNo As Long, typeName As String, clinicName As String) As Boolean
        If InvoiceSaveInProgress OrElse MedicalOrderMode Then Return False
        If GridView1.DataRowCount > 0 OrElse OBJ.ToDec(SickNo.Text, Nothing) > 0 Then
            Dim choice = DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                "توجد فاتورة مفتوحة. هل تريد حفظها قبل بدء طلب المختبر؟" & Environment.NewLine &
                "نعم: حفظ، لا: بدء طلب جديد دون حفظ التغييرات، إلغاء: العودة للفاتورة.",
                "طلب مختبر جديد", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If choice = DialogResult.Cancel Then Return False
            If choice = DialogResult.Yes Then
                BtnSave_Click(Nothing, EventArgs.Empty)
                ' BtnSave_Click reports its outcome only through LastInvoiceSaveSucceeded, so a
                ' failed save keeps the old invoice on screen.
                If Not LastInvoiceSaveSucceeded Then Return False
            End If
        End If
        ' The Selected* values are stored before BtnNew_Click runs. The visible fields are written
        ' only after the reset.
        SelectedEiadaTypeNo = typeNo
        SelectedEiadaNo = clinicNo
        SelectedEiadaTypeName = typeName
        SelectedEiadaName = clinicName
        BtnNew_Click(Nothing, Nothing)
        SickNo.Text = ""
        SickName.Text = ""
        EiadaTypeNo.Text = typeNo.ToString()
        EiadaNo.Text = clinicNo.ToString()
        EiadaTypeName.Text = typeName
        EiadaName.Text = clinicName
        ' The clinic fields stay locked so a laboratory request cannot be moved to another clinic
        ' or clinic type.
        EiadaTypeName.Enabled = False
        EiadaName.Enabled = False
        SickNo.Focus()
        Return True
    End Function
    ''' <summary>
    ''' Set by the save and read both by BeginLaboratoryInvoice and by
    ''' ResetUnwrittenMedicalReservation.
    ''' </summary>
    Public Property LastInvoiceSaveSucceeded As Boolean
    ''' <summary>
    ''' Inserts a row into TblKhedmaNo and reads the new FatoraID through OUTPUT INSERTED. Every
    ''' call uses up a new number, even if the invoice is never saved. The number is also stored in
    ''' ReservedMedicalInvoice for the reset after a failed save.
    ''' </summary>
    Private Function ReserveMedicalInvoiceNumber() As Long
        Using con As New System.Data.SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString()),
              cmd As New System.Data.SqlClient.SqlCommand("INSERT dbo.TblKhedmaNo(SaveUser) OUTPUT INSERTED.FatoraID VALUES(@user)", con)
            cmd.Parameters.Add("@user", System.Data.SqlDbType.BigInt).Value = MedicalClinicalSql.UserNo()
            con.Open()
            ReservedMedicalInvoice = Convert.ToInt64(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            Return ReservedMedicalInvoice
        End Using
    End Function

    ''' <summary>
    ''' After a failed save, returns FatoraID to "0" when the reserved number never reached
    ''' TblKhedma and the field still shows it. Any database error is swallowed and leaves the field
    ''' as it is.
    ''' </summary>
    Private Sub ResetUnwrittenMedicalReservation()
        If LastInvoiceSaveSucceeded OrElse ReservedMedicalInvoice <= 0 Then Return
        Try
            Using con As New System.Data.SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString()),
                  cmd As New System.Data.SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblKhedma WHERE FatoraID=@bill", con)
                cmd.Parameters.Add("@bill", System.Data.SqlDbType.BigInt).Value = ReservedMedicalInvoice
                con.Open()
                If Convert.ToInt64(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 0 AndAlso
                   CLng(OBJ.ToDec(FatoraID.Text, Nothing)) = ReservedMedicalInvoice Then FatoraID.Text = "0"
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True only when the invoice has exactly one publishing state row for this sheet, that row has
    ''' a snapshot, and it joins to a deleted TblKhedma row of the same patient. Returns False at
    ''' once for bill zero or below, or when the IsPublishing column does not exist.
    ''' </summary>
    Private Function HasMedicalDeletionRecovery(bill As Long) As Boolean
        If bill <= 0 OrElse Not MedicalClinicalSql.ColumnExists("TblMedicalServiceInvoiceState", "IsPublishing") Then Return False
        Using con As New System.Data.SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString()),
              cmd As New System.Data.SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblMedicalServiceInvoiceState p JOIN dbo.TblKhedma k ON k.FatoraID=p.FatoraID AND k.SickNo=p.SickNo WHERE p.FatoraID=@bill AND p.DocumentType=@type AND p.IsPublishing=1 AND p.SnapshotXml IS NOT NULL AND ISNULL(k.Del,0)=1", con)
            cmd.Parameters.Add("@bill", System.Data.SqlDbType.BigInt).Value = bill
            cmd.Parameters.Add("@type", System.Data.SqlDbType.BigInt).Value = CLng(DocumentType_Sheet)
            con.Open()
            ' A count of 0 gives False, and so does a count of 2 or more.
            Return Convert.ToInt64(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' The bill is a Long formatted with the invariant culture, so only digits and an optional
    ''' minus sign go into the SQL. With deletionRecovery only deleted rows load, otherwise only
    ''' rows that are not deleted. The COALESCE prefers the invoice's ChPrivate and ChCompany flags
    ''' over the patient's.
    ''' </summary>
    Private Sub LoadMedicalInvoiceHeader(bill As Long, Optional deletionRecovery As Boolean = False)
        Dim sql = "SELECT COALESCE(f.ChPrivate,s.ChPrivate) AS ChPrivate, COALESCE(f.ChCompany,s.ChCompany) AS ChCompany, " &
                  "f.*, s.SickName,s.SickBarcode,s.TreeID,c.EiadaTypeNo,c.EiadaName,t.EiadaTypeName,d.DocName,company.ComName " &
                  "FROM dbo.TblKhedma f LEFT JOIN dbo.TblSick s ON s.SickNo=f.SickNo LEFT JOIN dbo.TblEiada c ON c.EiadaNo=f.EiadaNo " &
                  "LEFT JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=c.EiadaTypeNo LEFT JOIN dbo.TblDoctor d ON d.DocNo=f.DocNo " &
                  "LEFT JOIN dbo.TblCompany company ON company.ComNo=f.ComNo " &
                  "WHERE f.FatoraID=" & bill.ToString(Globalization.CultureInfo.InvariantCulture) &
                  If(deletionRecovery, " AND ISNULL(f.Del,0)=1", " AND ISNULL(f.Del,0)<>1")
        ' Skip_Checked stays True while the row is loaded into the form. The Finally restores the
        ' earlier value even if the query throws.
        Dim previousSkip = Skip_Checked
        Skip_Checked = True
        Try
            OBJ.GetDataRowByQuery(sql, Me)
        Finally
            Skip_Checked = previousSkip
        End Try
        ' Mirrors the loaded company checkbox, because setting it during the load happened while
        ' Skip_Checked was True.
        Group_2.Enabled = ch_company.Checked
    End Sub

    ''' <summary>
    ''' Returns a select-list fragment that ends in a comma and a space. When TblFatoraHaraka has no
    ''' MedicalServiceID column, a typed NULL still gives the result a MedicalServiceID column.
    ''' </summary>
    Private Function MedicalIdentityProjection() As String
        Dim serviceColumn As String =
            If(MedicalClinicalSql.ColumnExists("TblFatoraHaraka", "MedicalServiceID"),
               "a.MedicalServiceID",
               "CAST(NULL AS uniqueidentifier) AS MedicalServiceID")
        Return "a.IDNumber AS MedicalSourceLineID, " & serviceColumn & ", "
    End Function

    ''' <summary>
    ''' Throws when the detail table is not loaded. Adds the two id columns if they are missing and
    ''' makes MedicalServiceID writable, because the save writes ids back into existing rows.
    ''' </summary>
    Private Sub EnsureMedicalLineColumns()
        If khedmaDt Is Nothing Then Throw New InvalidOperationException("لم يتم تحميل تفاصيل الفاتورة.")
        If Not khedmaDt.Columns.Contains("MedicalServiceID") Then _
            khedmaDt.Columns.Add("MedicalServiceID", GetType(Guid))
        If Not khedmaDt.Columns.Contains("MedicalSourceLineID") Then _
            khedmaDt.Columns.Add("MedicalSourceLineID", GetType(Long))
        khedmaDt.Columns("MedicalServiceID").ReadOnly = False
    End Sub

    ''' <summary>
    ''' Builds drafts only from grid data rows, collapsed groups included, whose item has ItemType 1. Group rows return
    ''' Nothing and are skipped. A missing, unparsable or empty id is replaced and written back
    ''' to the row, so a second call returns the same ids. Each row runs its own ItemType query.
    ''' </summary>
    Private Function MedicalDrafts() As List(Of MedicalServiceLineDraft)
        Dim result As New List(Of MedicalServiceLineDraft)()
        For rowIndex As Integer = 0 To GridView1.DataRowCount - 1
            Dim row = GridView1.GetDataRow(rowIndex)
            If row Is Nothing Then Continue For
            Dim itemNo = CLng(OBJ.ToDec(row("ItemID"), Nothing))
            If itemNo <= 0 Then Continue For
            Dim itemType = OBJ.GetValue("SELECT ItemType FROM TblItem WHERE ItemID=" & itemNo.ToString(Globalization.CultureInfo.InvariantCulture), "ItemType")
            If Convert.IsDBNull(itemType) OrElse OBJ.ToDec(itemType, Nothing) <> 1 Then Continue For
            Dim medicalId As Guid
            If row.IsNull("MedicalServiceID") OrElse Not Guid.TryParse(Convert.ToString(row("MedicalServiceID"), Globalization.CultureInfo.InvariantCulture), medicalId) OrElse medicalId = Guid.Empty Then
                medicalId = Guid.NewGuid()
                row("MedicalServiceID") = medicalId
            End If
            result.Add(New MedicalServiceLineDraft(
                medicalId, itemNo, CLng(OBJ.ToDec(row("EiadaNo"), Nothing)), CLng(OBJ.ToDec(row("DocNo"), Nothing)),
                CDec(OBJ.ToDec(row("Kmia"), Nothing))))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns True once the scope has prepared the invoice's medical lines, and False if the user
    ''' declines to give a cancellation reason. On False or on any exception, every surviving row
    ''' gets back the MedicalServiceID it had on entry.
    ''' </summary>
    Private Function BeginMedicalInvoiceSave() As Boolean
        MedicalServicePermissions.Configure()
        ' Commits the editor and the current row into the DataTable so the drafts read the values
        ' on screen.
        GridView1.CloseEditor()
        GridView1.UpdateCurrentRow()
        EnsureMedicalLineColumns()
        MedicalSaveScope = MedicalServiceExecutionService.AcquireInvoiceSave(
            MedicalClinicalSql.ConnectionString(), CLng(OBJ.ToDec(FatoraID.Text, Nothing)),
            CLng(DocumentType_Sheet), CLng(OBJ.ToDec(SickNo.Text, Nothing)), MedicalClinicalSql.UserNo())
        ' Snapshot of the ids for the restore in Finally. Deleted rows are left out because their
        ' values cannot be read.
        Dim assignedServices As New Dictionary(Of DataRow, Object)()
        For Each row As DataRow In khedmaDt.Rows
            If row.RowState <> DataRowState.Deleted Then assignedServices.Add(row, row("MedicalServiceID"))
        Next
        Dim publicationInitialized = False
        Try
            Dim oldLines = MedicalSaveScope.OldLines
            For Each row As DataRow In khedmaDt.Rows
                If row.RowState <> DataRowState.Deleted AndAlso row.IsNull("MedicalServiceID") Then
                    Dim sourceIndex = CLng(OBJ.ToDec(row("MedicalSourceLineID"), Nothing))
                    Dim preNumberedOldRow = oldLines.AsEnumerable().SingleOrDefault(
                        Function(old) CLng(old("IDNumber")) = sourceIndex)
                    If preNumberedOldRow IsNot Nothing Then _
                        row("MedicalServiceID") = preNumberedOldRow("MedicalServiceID")
                End If
            Next
            Dim drafts = MedicalDrafts()
            Dim replacementRows = MedicalSaveScope.ValidateInvoiceChanges(drafts)
            ' Every row that carries an id reported as "Changed" gets a fresh Guid. The edited
            ' line is then sent as a new service instead of an edit of the old one.
            For Each replacement As DataRow In replacementRows.Rows
                If CStr(replacement("ChangeType")) = "Changed" Then
                    Dim serviceId = CType(replacement("MedicalServiceID"), Guid)
                    For Each current As DataRow In khedmaDt.Rows
                        If current.RowState <> DataRowState.Deleted AndAlso Not current.IsNull("MedicalServiceID") AndAlso
                           CType(current("MedicalServiceID"), Guid) = serviceId Then _
                            current("MedicalServiceID") = Guid.NewGuid()
                    Next
                End If
            Next
            ' The drafts are rebuilt and validated again with the fresh ids. Only this second
            ' result drives the cancellation prompts.
            drafts = MedicalDrafts()
            replacementRows = MedicalSaveScope.ValidateInvoiceChanges(drafts)
            Dim replacementReasons As New Dictionary(Of Guid, String)()
            For Each replacement As DataRow In replacementRows.Rows
                If CBool(replacement("RequiresCancellation")) Then
                    Dim replacementServiceId = CType(replacement("MedicalServiceID"), Guid)
                    ' Single throws unless exactly one old line carries the id that needs
                    ' cancellation.
                    Dim operational = oldLines.AsEnumerable().Single(
                        Function(old) CType(old("MedicalServiceID"), Guid) = replacementServiceId)
                    Dim reason = DevExpress.XtraEditors.XtraInputBox.Show(
                        "هذه الخدمة لها تنفيذ أو توثيق محفوظ: " & Convert.ToString(operational("ItemName")) & vbCrLf &
                        "لن يُحذف توثيقها. أدخل سبب إلغائها وحفظ البديل:", "إلغاء خدمة موثقة", "")
                    ' A blank or cancelled reason returns False. publicationInitialized is still
                    ' False at this point, so the Finally restores the original ids.
                    If String.IsNullOrWhiteSpace(reason) Then Return False
                    replacementReasons.Add(replacementServiceId, reason)
                End If
            Next
            MedicalSaveScope.PrepareInvoiceChanges(drafts, replacementReasons)
            ' Set only after PrepareInvoiceChanges returns, which keeps the newly assigned ids
            ' from being rolled back.
            publicationInitialized = True
            PreparedMedicalIds = New HashSet(Of Guid)(drafts.Select(Function(line) line.MedicalServiceID))
            ' Rows whose id was not in the drafts, such as items whose ItemType is not 1, lose
            ' that id so it does not go into the save.
            For Each row As DataRow In khedmaDt.Rows
                If row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull("MedicalServiceID") AndAlso
                   Not PreparedMedicalIds.Contains(CType(row("MedicalServiceID"), Guid)) Then
                    row("MedicalServiceID") = DBNull.Value
                End If
            Next
            Return True
        Finally
            ' Deleted and detached rows are skipped because their fields cannot be written.
            If Not publicationInitialized Then
                For Each assignment In assignedServices
                    If assignment.Key.RowState <> DataRowState.Deleted AndAlso assignment.Key.RowState <> DataRowState.Detached Then _
                        assignment.Key("MedicalServiceID") = assignment.Value
                Next
            End If
        End Try
    End Function

    ''' <summary>
    ''' Binds the saved line index of one grid row to its medical id within the current save scope.
    ''' Rows without an id, and ids outside PreparedMedicalIds, are ignored. Throws when no save has
    ''' been prepared.
    ''' </summary>
    Private Sub BindMedicalSavedLine(gridIndex As Integer, lineIndex As Long)
        If MedicalSaveScope Is Nothing Then Throw New InvalidOperationException("لم يتم تحضير حفظ خدمات الفاتورة.")
        Dim row = GridView1.GetDataRow(gridIndex)
        If row Is Nothing OrElse row.IsNull("MedicalServiceID") Then Return
        Dim medicalId = CType(row("MedicalServiceID"), Guid)
        If PreparedMedicalIds.Contains(medicalId) Then MedicalSaveScope.BindPersistedLine(lineIndex, medicalId)
    End Sub

    ''' <summary>
    ''' OBJ.SqlCommand returns message text. Any text that is not blank is treated as a failure and
    ''' thrown, so a normal return is only blank or null.
    ''' </summary>
    Private Function HospitalSqlCommand(sql As String) As String
        Dim result As String = OBJ.SqlCommand(sql, False)
        If Not String.IsNullOrWhiteSpace(result) Then Throw New InvalidOperationException(result)
        Return result
    End Function
    ''' <summary>
    ''' Applies only in order mode or for a doctor user. The flag blocks re-entry from the grid
    ''' events that MedicalPrivacyChanged handles, since they can fire while prices are being
    ''' hidden.
    ''' </summary>
    Private Sub ApplyMedicalFinancialPrivacy()
        If ApplyingMedicalPrivacy Then Return
        If Not MedicalOrderMode AndAlso Not MedicalFinancialVisibility.IsDoctorUser() Then Return
        ApplyingMedicalPrivacy = True
        Try
            MedicalFinancialVisibility.HidePrices(GridView1, MedicalOrderMode)
            GroupControl1.Visible = False
            melsavel.Visible = False
            ch_hide_melsavel.Visible = False
            LabelControl69.Visible = False
            BtnPrint.Visible = False
            btn_esal_qabd.Visible = False
            QaidID.Visible = False
            esal_no.Visible = False
            LabelControl38.Visible = False
            LabelControl48.Visible = False
            Bar_item_card.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            Bar_item_haraka.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            Bar_makhzon_haraka.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Finally
            ApplyingMedicalPrivacy = False
        End Try
        ' Runs after the flag is cleared. It is skipped when either early return above is taken.
        ApplyMedicalOrderPresentation()
    End Sub
    ''' <summary>
    ''' Reapplies the hiding when the form is first shown, when a column moves and when the grid is
    ''' bound to new data, so restored columns become hidden again.
    ''' </summary>
    Private Sub MedicalPrivacyChanged(sender As Object, e As EventArgs) _
            Handles Me.Shown, GridView1.ColumnPositionChanged, GridControl1.DataSourceChanged
        ApplyMedicalFinancialPrivacy()
    End Sub
    Public Property SelectedSourceInvoiceNo As Long
    Public Property OpenServicesOnShow As Boolean
    ''' <summary>
    ''' Always True outside order mode. A user number of 0 has no group restriction on sheets, while
    ''' other users see only their group's sheets, and the branch condition applies in both cases. A
    ''' preset sheet must be among the allowed sheets. With no preset, exactly one allowed sheet is
    ''' adopted. Any other case, such as two allowed sheets and no preset, shows the warning and
    ''' returns False.
    ''' </summary>
    Private Function PrepareMedicalOrderBook() As Boolean
        If Not MedicalOrderMode Then Return True
        Dim sheetFilter = If(CLng(OBJ.ToDec(User, Nothing)) = 0, "", " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" &
                                                              CLng(OBJ.ToDec(User, Nothing)).ToString() & "))") & VelratoBranchScope.BookCondition("BranchID")
        Using sheets = OBJ.GetDataTable("SELECT SheetID FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number.ToString() & sheetFilter)
            If DocumentType_Sheet > 0 Then
                If sheets.Select("SheetID=" & DocumentType_Sheet.ToString()).Length = 1 Then Return True
            ElseIf sheets.Rows.Count = 1 Then
                DocumentType_Sheet = CLng(OBJ.ToDec(sheets.Rows(0)("SheetID"), Nothing))
                Return True
            End If
        End Using
        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "إعداد طلبات الخدمات غير مكتمل. اطلب من الإدارة تحديد دفتر خدمات واحد مخوّل لهذا المستخدم.",
                                                  "طلب خدمات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' An encounter must match the selected doctor, clinic and entry number. Its FatoraID becomes
    ''' the source invoice, and an explicit source that differs is rejected. The source invoice's
    ''' VisitFatra becomes the order period, and the default period is kept when it is blank or
    ''' there is no source. The form's loaded doctor and clinic must also match the selection.
    ''' </summary>
    Private Sub PrepareMedicalOrderContext()
        Dim requestedSource = SelectedSourceInvoiceNo
        If SelectedSourceEncounterID > 0 Then
            Dim encounter = GeneralHistoryPhysicalService.LoadContext(MedicalClinicalSql.ConnectionString(), SelectedSourceEncounterID, SelectedSickNo)
            If encounter.DocNo <> SelectedDocNo OrElse encounter.EiadaNo <> SelectedEiadaNo OrElse encounter.EnterNo <> SelectedEnterNo Then _
                Throw New InvalidOperationException("المقابلة لا تطابق المريض والطبيب والقسم والدخول في الطلب.")
            If requestedSource > 0 AndAlso requestedSource <> encounter.FatoraID Then _
                Throw New InvalidOperationException("المقابلة لا تطابق مصدر الطلب.")
            requestedSource = encounter.FatoraID
        End If
        orderPeriod = "مناوبة"
        If requestedSource > 0 Then
            Using con As New System.Data.SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString()),
                  cmd As New System.Data.SqlClient.SqlCommand(
                      "SELECT VisitFatra FROM dbo.TblKhedma WHERE FatoraID=@bill AND SickNo=@sick AND ISNULL(Del,0)<>1", con)
                cmd.Parameters.Add("@bill", System.Data.SqlDbType.BigInt).Value = requestedSource
                cmd.Parameters.Add("@sick", System.Data.SqlDbType.BigInt).Value = SelectedSickNo
                con.Open()
                Using r = cmd.ExecuteReader()
                    ' Throws when the source invoice is missing, deleted or belongs to another
                    ' patient.
                    If Not r.Read() Then Throw New InvalidOperationException("المقابلة الأصلية غير متاحة لهذا المريض.")
                    Dim period = Convert.ToString(r("VisitFatra")).Trim()
                    If period <> "" Then orderPeriod = period
                End Using
            End Using
        End If
        ' Exactly one of the private and company options must be checked. Both checked and neither
        ' checked are each rejected.
        If ch_private.Checked = ch_company.Checked Then _
            Throw New InvalidOperationException("نوع معاملة المريض غير مكتمل في بطاقة الحالة؛ يرجى تصحيحه لدى الاستقبال ثم إعادة فتح الطلب.")
        If CLng(OBJ.ToDec(DocNo.Text, Nothing)) <> SelectedDocNo OrElse CLng(OBJ.ToDec(EiadaNo.Text, Nothing)) <> SelectedEiadaNo Then _
            Throw New InvalidOperationException("تعذر تحميل الطبيب الطالب والقسم.")
        VisitFatra.Text = orderPeriod
        PayMethod.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Can change only before the window handle exists. Setting the same value again later is
    ''' allowed.
    ''' </summary>
    Public Property MedicalOrderMode As Boolean
        Get
            Return orderMode
        End Get
        Set(value As Boolean)
            If IsHandleCreated AndAlso value <> orderMode Then
                Throw New InvalidOperationException("لا يمكن تغيير وضع الفاتورة بعد فتحها.")
            End If
            orderMode = value
        End Set
    End Property

End Class
