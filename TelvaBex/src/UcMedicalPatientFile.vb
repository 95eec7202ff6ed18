' Shows one patient's file as a grid of visits, admissions, invoices, results and attachments,
' read page by page from MedicalPatientFileService and filtered by date range, clinic and search
' text. Each record kind has its own cached page in pages, and nextIds holds the id from which
' that kind's next older page starts; the all-kinds view merges the newest page of every kind and
' sorts it by date. LoadPatient must run first to set the connection and patient. After that,
' filter edits only drop the cache, and a read comes from refresh, Enter in the search box, a
' clinic pick, a kind change or the control becoming visible. Opening a row either previews an
' attachment in place or raises OpenRecord with a detached copy of the row.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class UcMedicalPatientFile
    Private connectionString As String = ""
    ''' <summary>
    ''' Zero or less means no patient is loaded; every load, open and dialog path checks for a
    ''' positive value.
    ''' </summary>
    Private patientNumber As Long
    Private invoiceType As Long
    ''' <summary>
    ''' Set while LoadPatient resets the filter editors, so their change events do not each
    ''' invalidate the cache; one InvalidatePages runs afterwards.
    ''' </summary>
    Private changingFilters As Boolean
    ''' <summary>
    ''' Re-entry guard: LoadSelectedPage returns and OpenSelected ignores input while a read is
    ''' running.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' One cached DataTable per record kind, indexed by the kind's integer value 0 to 4; Nothing
    ''' means not read since the last invalidation.
    ''' </summary>
    Private ReadOnly pages(4) As DataTable
    ''' <summary>
    ''' Per kind, the IDNumber of the last row of a full page, passed as beforeId to read the next
    ''' older page; 0 means no older page.
    ''' </summary>
    Private ReadOnly nextIds(4) As Long
    ''' <summary>
    ''' True when a kind's cached page is a continuation page rather than its newest, so the
    ''' all-kinds view re-reads that kind from the top.
    ''' </summary>
    Private ReadOnly olderPages(4) As Boolean
    ''' <summary>
    ''' Sentinel for the merged view; every indexed use of a kind checks for it first, so it never
    ''' reaches an array index.
    ''' </summary>
    Private Const AllKinds As Integer = -1
    ''' <summary>
    ''' Raised with a row from a one-row copy of the source table, so handlers hold no reference to
    ''' a table this control may later dispose.
    ''' </summary>
    Public Event OpenRecord(ByVal row As DataRow)
    Public Property SessionDoctorNo As Long = 0
    ''' <summary>
    ''' Captured from MedicalActor in LoadPatient and used both for the activity visibility check
    ''' and for the activity dialog.
    ''' </summary>
    Private ActivityUserNo As Long

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passed to every ReadPage call, so a new value drops all cached pages; setting the same value
    ''' keeps the cache, and negatives throw.
    ''' </summary>
    Public Property ServiceInvoiceDocumentType As Long
        Get
            Return invoiceType
        End Get
        Set(ByVal value As Long)
            If value < 0 Then Throw New ArgumentOutOfRangeException("value")
            If invoiceType = value Then Return
            invoiceType = value
            ' Pages read with the old type are discarded here, but no new read is started.
            InvalidatePages()
        End Set
    End Property

    Public ReadOnly Property SickNo As Long
        Get
            Return patientNumber
        End Get
    End Property

    ''' <summary>
    ''' eiadaNo 0 means no clinic filter; a positive value fills both the hidden clinic ID field
    ''' that CurrentFilter reads and the displayed clinic name, which is looked up through the
    ''' service.
    ''' </summary>
    Public Sub LoadPatient(ByVal cs As String, ByVal sickNo As Long, Optional ByVal eiadaNo As Long = 0)
        If sickNo < 0 OrElse eiadaNo < 0 Then Throw New ArgumentOutOfRangeException("Patient and clinic IDs must not be negative.")
        ' A Nothing connection string is stored as empty, which the attachment, activity and forms
        ' paths treat as not loaded.
        connectionString = If(cs, "")
        patientNumber = sickNo
        ActivityUserNo = MedicalActor.CurrentUserNo()
        ' The editor resets below raise FiltersChanged; the flag turns them into no-ops, and
        ' Finally clears it even if the clinic name lookup throws.
        changingFilters = True
        Try
            ClinicFilterID.Text = If(eiadaNo = 0, "", eiadaNo.ToString(CultureInfo.InvariantCulture))
            ClinicFilter.EditValue = Nothing
            If eiadaNo > 0 Then ClinicFilter.Text = MedicalPatientFileService.ReadClinicName(connectionString, eiadaNo)
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            SearchText.EditValue = Nothing
        Finally
            changingFilters = False
        End Try
        InvalidatePages()
        ' LoadSelectedPage returns early while the control is hidden; the first read then happens
        ' on VisibleChanged.
        LoadSelectedPage(0)
    End Sub

    Public Sub RefreshFile()
        InvalidatePages()
        LoadSelectedPage(0)
    End Sub

    ''' <summary>
    ''' The kind buttons form one exclusive group with one always checked, so the first of the five
    ''' specific buttons that is checked wins; otherwise KindAll is the checked one and AllKinds is
    ''' returned.
    ''' </summary>
    Private Function SelectedKind() As Integer
        If KindVisits.Checked Then Return CInt(MedicalPatientFileKind.Visits)
        If KindAdmissions.Checked Then Return CInt(MedicalPatientFileKind.Admissions)
        If KindInvoices.Checked Then Return CInt(MedicalPatientFileKind.Invoices)
        If KindResults.Checked Then Return CInt(MedicalPatientFileKind.Results)
        If KindAttachments.Checked Then Return CInt(MedicalPatientFileKind.Attachments)
        Return AllKinds
    End Function

    ''' <summary>
    ''' Written into each row's KindCaption column for the kind column of the merged view; unknown
    ''' kinds get an empty string.
    ''' </summary>
    Private Shared Function KindCaption(ByVal kind As Integer) As String
        Select Case kind
            Case MedicalPatientFileKind.Visits : Return "زيارة"
            Case MedicalPatientFileKind.Admissions : Return "دخول"
            Case MedicalPatientFileKind.Invoices : Return "فاتورة"
            Case MedicalPatientFileKind.Results : Return "نتيجة"
            Case MedicalPatientFileKind.Attachments : Return "مرفق"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Detaches the grid before disposing, so the grid never stays bound to a disposed table. It
    ''' then disposes every cached page and the bound table, which in the all-kinds view is a merged
    ''' copy held outside pages, and clears every continuation id. Nothing is read here; LoadPatient
    ''' and RefreshFile call LoadSelectedPage next, otherwise the status text asks for a refresh.
    ''' </summary>
    Private Sub InvalidatePages()
        If FileGrid Is Nothing Then Return
        Dim current As DataTable = TryCast(FileGrid.DataSource, DataTable)
        FileGrid.DataSource = Nothing
        For index = 0 To pages.Length - 1
            ' The bound table is skipped here and disposed once below.
            If pages(index) IsNot Nothing AndAlso pages(index) IsNot current Then pages(index).Dispose()
            pages(index) = Nothing
            nextIds(index) = 0
        Next
        current?.Dispose()
        BtnOlder.Enabled = False
        BtnOpen.Enabled = False
        UpdateActivityAvailability()
        BtnForms.Visible = patientNumber > 0
        StatusLabel.Text = If(patientNumber > 0, "اضغط تحديث لعرض السجلات", "لم يتم اختيار حالة")
    End Sub

    ''' <summary>
    ''' Built fresh for each read. Dates are cut to their date part, and a null or DBNull editor
    ''' leaves that bound unset. The clinic comes from the ClinicFilterID text, not from
    ''' ClinicFilter, so empty or non-numeric text gives no clinic filter.
    ''' </summary>
    Private Function CurrentFilter() As MedicalPatientFileFilter
        Dim filter As New MedicalPatientFileFilter With {.SearchText = SearchText.Text}
        If FromDate.EditValue IsNot Nothing AndAlso Not Convert.IsDBNull(FromDate.EditValue) Then
            filter.FromDate = Convert.ToDateTime(FromDate.EditValue, CultureInfo.CurrentCulture).Date
        End If
        If ToDate.EditValue IsNot Nothing AndAlso Not Convert.IsDBNull(ToDate.EditValue) Then
            filter.ToDate = Convert.ToDateTime(ToDate.EditValue, CultureInfo.CurrentCulture).Date
        End If
        Dim clinicNumber As Long
        If Long.TryParse(ClinicFilterID.Text, clinicNumber) Then filter.EiadaNo = clinicNumber
        Return filter
    End Function

    ''' <summary>
    ''' Reads one page of a kind, older than beforeId when it is positive, and tags every row with
    ''' the kind's caption. A page of exactly 200 rows is treated as full: 200 rows ending at
    ''' IDNumber 5120 give nextIds(kind) = 5120, which the Older button later passes as beforeId,
    ''' while 137 rows give 0 and end paging.
    ''' </summary>
    Private Function ReadKind(ByVal kind As Integer, ByVal beforeId As Long) As DataTable
        Dim result = MedicalPatientFileService.ReadPage(connectionString, patientNumber, CType(kind, MedicalPatientFileKind), CurrentFilter(), beforeId, invoiceType)
        ' The column is added only when missing, since the service table may already carry it.
        If Not result.Columns.Contains("KindCaption") Then result.Columns.Add("KindCaption", GetType(String))
        For Each row As DataRow In result.Rows
            row("KindCaption") = KindCaption(kind)
        Next
        nextIds(kind) = If(result.Rows.Count = 200, Convert.ToInt64(result.Rows(result.Rows.Count - 1)("IDNumber"), CultureInfo.InvariantCulture), 0)
        Return result
    End Function

    ''' <summary>
    ''' Reads or reuses the page for the selected kind and binds it to the grid. For one kind, a
    ''' positive beforeId replaces the cached page with the older one; beforeId 0 reuses whatever
    ''' page is cached, so switching back to a kind shows the page last viewed. For all kinds, every
    ''' missing or continuation page is re-read from the newest, then all five are merged and sorted
    ''' newest first by date, and by time when present.
    ''' </summary>
    Private Sub LoadSelectedPage(ByVal beforeId As Long)
        If loading OrElse changingFilters OrElse DesignMode OrElse Not Visible OrElse patientNumber <= 0 Then Return
        Dim kind = SelectedKind()
        loading = True
        UseWaitCursor = True
        ' Both buttons stay disabled during the read; UpdateFooter re-enables them from the
        ' result, and on failure they stay off.
        BtnOpen.Enabled = False
        BtnOlder.Enabled = False
        Try
            Dim shown As DataTable
            Dim oldTable As DataTable
            If kind = AllKinds Then
                For index = 0 To pages.Length - 1
                    ' Swapping continuation pages for newest pages keeps the merged view from
                    ' mixing an older page of one kind with the newest pages of the others.
                    If pages(index) Is Nothing OrElse olderPages(index) Then
                        Dim stale = pages(index)
                        pages(index) = ReadKind(index, 0)
                        olderPages(index) = False
                        ' A stale table the grid still shows is kept here and disposed after the
                        ' rebinding below.
                        If stale IsNot Nothing AndAlso stale IsNot FileGrid.DataSource Then stale.Dispose()
                    End If
                Next
                Dim mergedPages = MergePages(pages)
                ' The sort needs a Date column; Time joins it only when some page has one. ToTable
                ' copies the sorted rows into a new table, so the merged table can be disposed
                ' straight away.
                Dim sortedView As New DataView(mergedPages, "", "Date DESC" & If(mergedPages.Columns.Contains("Time"), ", Time DESC", ""), DataViewRowState.CurrentRows)
                shown = sortedView.ToTable()
                mergedPages.Dispose()
            Else
                If beforeId > 0 OrElse pages(kind) Is Nothing Then
                    Dim loaded = ReadKind(kind, beforeId)
                    If pages(kind) IsNot Nothing Then pages(kind).Dispose()
                    pages(kind) = loaded
                    ' Marks whether this cached page is a continuation page, for the all-kinds
                    ' loop above.
                    olderPages(kind) = beforeId > 0
                End If
                shown = pages(kind)
            End If
            oldTable = TryCast(FileGrid.DataSource, DataTable)
            FileGrid.DataSource = shown
            ' The previous bound table is disposed only when it is neither a cached page nor the
            ' new source, as with an earlier merged view.
            If oldTable IsNot Nothing AndAlso Array.IndexOf(pages, oldTable) < 0 AndAlso oldTable IsNot shown Then oldTable.Dispose()
            ' The kind column is shown only when kinds are mixed.
            colKind.Visible = kind = AllKinds
            If kind = AllKinds Then colKind.VisibleIndex = 0
            UpdateFooter()
        Catch ex As Exception
            ' On failure the grid is emptied and the status shows the message; pages already read
            ' stay cached for the next attempt.
            FileGrid.DataSource = Nothing
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "UcMedicalPatientFile.LoadSelectedPage", ex.Message)
        Finally
            loading = False
            UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds one table holding every row of every source, with the union of their columns; every
    ''' source must be non-null. When sources give one column name different types, the column
    ''' becomes String and non-string values are stored in invariant form, e.g. an Int64 42 becomes
    ''' "42". Columns a source lacks, and DBNull values, stay DBNull in its rows.
    ''' </summary>
    Private Shared Function MergePages(ByVal sources As DataTable()) As DataTable
        Dim result As New DataTable
        For Each source In sources
            For Each column As DataColumn In source.Columns
                Dim existingColumn = result.Columns(column.ColumnName)
                If existingColumn Is Nothing Then
                    result.Columns.Add(column.ColumnName, column.DataType)
                ElseIf existingColumn.DataType IsNot column.DataType AndAlso existingColumn.DataType IsNot GetType(String) Then
                    ' DataType can be changed here only because the result has no rows yet; the
                    ' rows are added in the second pass.
                    existingColumn.DataType = GetType(String)
                End If
            Next
        Next
        ' BeginLoadData suspends notifications, index maintenance and constraints during the bulk
        ' add, and EndLoadData restores them.
        result.BeginLoadData()
        For Each source In sources
            For Each sourceRow As DataRow In source.Rows
                Dim row = result.NewRow()
                For Each column As DataColumn In source.Columns
                    Dim value = sourceRow(column)
                    If Not Convert.IsDBNull(value) Then
                        Dim targetType = result.Columns(column.ColumnName).DataType
                        row(column.ColumnName) = If(targetType Is GetType(String) AndAlso column.DataType IsNot GetType(String),
                                                    Convert.ToString(value, CultureInfo.InvariantCulture), value)
                    End If
                Next
                result.Rows.Add(row)
            Next
        Next
        result.EndLoadData()
        Return result
    End Function

    ''' <summary>
    ''' Derives the status text, button states and activity visibility from the bound table and
    ''' nextIds. In the all-kinds view Older stays disabled even when some kind has older rows, and
    ''' the status tells the user to pick a kind instead.
    ''' </summary>
    Private Sub UpdateFooter()
        Dim kind = SelectedKind()
        Dim loaded = TryCast(FileGrid.DataSource, DataTable)
        Dim count = If(loaded Is Nothing, 0, loaded.Rows.Count)
        Dim canContinue = If(kind <> AllKinds, nextIds(kind) > 0, Array.Exists(nextIds, Function(id) id > 0))
        StatusLabel.Text = If(count = 0, "لا توجد سجلات ضمن عوامل التصفية", count.ToString(CultureInfo.CurrentCulture) & " سجل" & If(canContinue, If(kind = AllKinds, " - لعرض الأقدم اختر نوع السجل", " - توجد سجلات أقدم"), ""))
        BtnOlder.Enabled = kind <> AllKinds AndAlso nextIds(kind) > 0
        BtnOpen.Enabled = count > 0
        UpdateActivityAvailability()
    End Sub

    ''' <summary>
    ''' Opens only a focused row of the loaded patient; rows with a DBNull or different SickNo are
    ''' ignored. Rows with SourceType TblScanner open an attachment preview here, and all other rows
    ''' go to OpenRecord.
    ''' </summary>
    Private Sub OpenSelected()
        If loading Then Return
        Dim row As DataRow = FileView.GetFocusedDataRow()
        If row Is Nothing OrElse Convert.IsDBNull(row("SickNo")) OrElse Convert.ToInt64(row("SickNo"), CultureInfo.InvariantCulture) <> patientNumber Then Return
        If String.Equals(Convert.ToString(row("SourceType")), "TblScanner", StringComparison.Ordinal) Then
            PreviewAttachment(row)
            Return
        End If
        ' Clone copies only the schema and ImportRow adds a copy, so the raised row is independent
        ' of the grid's table.
        Dim navigation = row.Table.Clone()
        navigation.ImportRow(row)
        RaiseEvent OpenRecord(navigation.Rows(0))
    End Sub

    ''' <summary>
    ''' Rechecks the attachment before showing it: ResolveAttachmentPreview returns the current
    ''' document type for this patient, archive, document and visit, and a mismatch with the row's
    ''' DocumentType aborts. Any failure, including missing or DBNull columns in the row, ends in a
    ''' message box instead of propagating.
    ''' </summary>
    Private Sub PreviewAttachment(ByVal row As DataRow)
        Try
            If String.IsNullOrWhiteSpace(connectionString) OrElse patientNumber <= 0 Then Throw New InvalidOperationException("لم يتم تحميل ملف الحالة بعد.")
            Dim visitId = Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture)
            Dim archiveId = Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)
            Dim documentId = Convert.ToInt64(row("DocumentID"), CultureInfo.InvariantCulture)
            Dim recordedDocumentType = Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture)
            Dim activeDocumentType = MedicalPatientFileService.ResolveAttachmentPreview(connectionString, patientNumber, archiveId, documentId, visitId)
            If recordedDocumentType <> activeDocumentType Then Throw New InvalidOperationException("نوع مستند المرفق المعروض لا يطابق النوع الموثق بعد إعادة التحقق؛ رُفضت المعاينة.")
            Dim store = SilaArchiveCenterRuntime.CreateStore()
            Dim fileReference As New VelratoArchiveFileRef With {.Storage = SilaArchiveStorageKind.Document, .FileID = archiveId, .DocumentID = visitId, .DocumentType = activeDocumentType}
            ' The preview is modal and disposed when closed; the Title column is optional and
            ' defaults to empty.
            Using preview As New FrmAttachmentPreview()
                preview.AttachFile(store, fileReference, If(row.Table.Columns.Contains("Title"), Convert.ToString(row("Title"), CultureInfo.InvariantCulture), ""))
                VelratoFormPlacement.CenterOnOwner(preview, FindForm(), True)
                preview.ShowDialog(FindForm())
            End Using
        Catch exception As Exception
            XtraMessageBox.Show(FindForm(), "تعذر فتح معاينة المرفق." & vbCrLf & exception.Message, "معاينة المرفق", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the modal activity dialog for the loaded patient with the user captured in
    ''' LoadPatient; without a patient it shows a notice instead.
    ''' </summary>
    Private Sub ActivityClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnActivity.Click
        If patientNumber <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then
            XtraMessageBox.Show(FindForm(), "لم يتم تحميل ملف الحالة بعد.", "النشاط الطبي", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return
        End If
        Using activity As New FrmPatientClinicalActivity(connectionString, patientNumber, ActivityTitle, ActivityUserNo)
            activity.ShowDialog(FindForm())
        End Using
    End Sub

    ''' <summary>
    ''' Empty without a patient; otherwise built from the patient number in invariant digits.
    ''' </summary>
    Private ReadOnly Property ActivityTitle As String
        Get
            If patientNumber <= 0 Then Return ""
            Return "رقم " & patientNumber.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' The button shows only when a patient is loaded and the service allows the captured user to
    ''' view activity; the Nothing check covers calls before the button exists.
    ''' </summary>
    Private Sub UpdateActivityAvailability()
        If BtnActivity Is Nothing Then Return
        BtnActivity.Visible = patientNumber > 0 AndAlso MedicalPatientFileService.CanViewPatientActivity(ActivityUserNo)
    End Sub

    ''' <summary>
    ''' Opens the clinical form dialog for the loaded patient and SessionDoctorNo, centred on the
    ''' owning form; does nothing without a patient.
    ''' </summary>
    Private Sub FormsClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnForms.Click
        If String.IsNullOrWhiteSpace(connectionString) OrElse patientNumber <= 0 Then Return
        Using clinicalForm As New FrmPatientClinicalForm()
            clinicalForm.LoadPatient(connectionString, patientNumber, SessionDoctorNo)
            VelratoFormPlacement.CenterOnOwner(clinicalForm, FindForm(), True)
            clinicalForm.ShowDialog(FindForm())
        End Using
    End Sub

    ''' <summary>
    ''' A filter edit only drops the cache and asks for a refresh; nothing is read until refresh,
    ''' Enter in the search box or a kind change.
    ''' </summary>
    Private Sub FiltersChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FromDate.EditValueChanged, ToDate.EditValueChanged, ClinicFilter.EditValueChanged, SearchText.EditValueChanged
        If Not changingFilters Then InvalidatePages()
    End Sub

    Private Sub SearchKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SearchText.KeyDown
        ' Enter in the search box reloads at once and is suppressed so it does not reach the form.
        If e.KeyCode = Keys.Return Then
            RefreshFile()
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the previous button also raises CheckedChanged, so only the newly checked button
    ''' triggers a load, once per switch.
    ''' </summary>
    Private Sub KindChanged(ByVal sender As Object, ByVal e As EventArgs) Handles KindAll.CheckedChanged, KindVisits.CheckedChanged, KindAdmissions.CheckedChanged, KindInvoices.CheckedChanged, KindResults.CheckedChanged, KindAttachments.CheckedChanged
        If DirectCast(sender, CheckButton).Checked Then LoadSelectedPage(0)
    End Sub

    Private Sub FileVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' Becoming visible runs the deferred load; when the control is being hidden,
        ' LoadSelectedPage returns at once.
        If FileGrid IsNot Nothing Then LoadSelectedPage(0)
    End Sub

    ''' <summary>
    ''' Both buttons drop the cache and read the newest page again.
    ''' </summary>
    Private Sub RefreshClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRefresh.Click, BtnFirst.Click
        RefreshFile()
    End Sub

    ''' <summary>
    ''' Reads the page after the stored continuation id; ignored in the all-kinds view and when the
    ''' kind has no older page.
    ''' </summary>
    Private Sub OlderClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOlder.Click
        Dim kind = SelectedKind()
        If kind <> AllKinds AndAlso nextIds(kind) > 0 Then LoadSelectedPage(nextIds(kind))
    End Sub

    Private Sub OpenClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpen.Click
        OpenSelected()
    End Sub

    Private Sub GridDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles FileView.DoubleClick
        Dim view = DirectCast(sender, GridView)
        Dim hitInfo As GridHitInfo = view.CalcHitInfo(view.GridControl.PointToClient(Control.MousePosition))
        ' Opens only when the double click lands on a row, not on headers or empty space.
        If hitInfo.InRow OrElse hitInfo.InRowCell Then OpenSelected()
    End Sub

    Private Sub GridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles FileView.KeyDown
        If e.KeyCode = Keys.Return Then
            OpenSelected()
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Ignored when the editor is disabled or read-only. The delete button clears both the shown
    ''' name and the hidden ID that CurrentFilter reads, then reloads. Any other button opens a
    ''' modal search over non-deleted clinics; ReturnedNo 0 counts as no choice and changes nothing,
    ''' otherwise the ID and name are set and the file is reloaded.
    ''' </summary>
    Private Sub ClinicFilterButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ClinicFilter.ButtonClick
        If Not ClinicFilter.Enabled OrElse ClinicFilter.Properties.ReadOnly Then Return
        If e.Button.Kind = ButtonPredefines.Delete Then
            ClinicFilterID.Text = ""
            ClinicFilter.EditValue = Nothing
            RefreshFile()
            Return
        End If
        Try
            Using search As New FrmSearch()
                search.Query = "SELECT EiadaNo AS i,EiadaNo AS no,EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1"
                search.GridView1.Columns.ColumnByName("colName").Caption = "القسم"
                search.ShowDialog(Me)
                If search.ReturnedNo = 0 Then Return
                ClinicFilterID.Text = Convert.ToString(search.ReturnedNo, CultureInfo.InvariantCulture)
                ClinicFilter.Text = search.ReturnedName
            End Using
            RefreshFile()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "UcMedicalPatientFile.ClinicFilterButton", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Delete or Backspace clear the clinic filter. Enter, Up and Down reuse the button handler
    ''' with the editor's first button, which opens the search unless that button is of the delete
    ''' kind. Other keys pass through unhandled.
    ''' </summary>
    Private Sub ClinicFilterKey(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ClinicFilter.KeyDown
        If Not ClinicFilter.Enabled OrElse ClinicFilter.Properties.ReadOnly Then Return
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            ClinicFilterID.Text = ""
            ClinicFilter.EditValue = Nothing
            RefreshFile()
        ElseIf e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ClinicFilterButton(sender, New ButtonPressedEventArgs(ClinicFilter.Properties.Buttons(0)))
        Else
            Return
        End If
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Maps a row's raw Status value to a caption according to its SourceType. Encounter and
    ''' service-line values are trimmed and upper-cased first, so " signed " and "FINALIZED" give
    ''' the same caption. Admission and service values match "1" and "0" exactly, with Nothing or
    ''' empty counting as "0". Any other value or source type falls to the same undetermined
    ''' caption.
    ''' </summary>
    Friend Shared Function PatientFileStatus(ByVal sourceType As String, ByVal value As String) As String
        Select Case sourceType
            Case "TblDoctorEncounter"
                Select Case If(value, "").Trim().ToUpperInvariant()
                    Case "DRAFT" : Return "محفوظة"
                    Case "AMENDED" : Return "معدلة"
                    Case "INPROGRESS", "IN PROGRESS" : Return "قيد العمل"
                    Case "SIGNED", "FINALIZED" : Return "منتهية"
                    Case "CANCELLED", "CANCELED" : Return "ملغاة"
                    Case Else : Return "غير محدد"
                End Select
            Case "TblEwa"
                If value = "1" Then Return "خروج"
                If value = "0" OrElse String.IsNullOrEmpty(value) Then Return "دخول مفتوح"
            Case "TblKhedma"
                If value = "1" Then Return "تم التحصيل"
                If value = "0" OrElse String.IsNullOrEmpty(value) Then Return "لم يتم التحصيل"
            ' Any unrecognised or empty service-line status still counts as a recorded result.
            Case "TblFatoraHaraka"
                Dim serviceStatus = If(value, "").Trim().ToUpperInvariant()
                If serviceStatus = "CANCELLED" OrElse serviceStatus = "CANCELED" Then
                    Return "خدمة ملغاة"
                ElseIf serviceStatus = "COMPLETED" Then
                    Return "خدمة منجزة"
                ElseIf serviceStatus = "INPROGRESS" OrElse serviceStatus = "IN PROGRESS" Then
                    Return "قيد التنفيذ"
                ElseIf serviceStatus = "PENDING" Then
                    Return "بانتظار التنفيذ"
                Else
                    Return "نتيجة مسجلة"
                End If
            ' Attachments get one fixed caption whatever the value.
            Case "TblScanner"
                Return "مرفق محفوظ"
        End Select
        Return "غير محدد"
    End Function

    ''' <summary>
    ''' Changes only the shown text, never the stored value, for the Status and Date columns; a
    ''' negative list index has no data row and is skipped.
    ''' </summary>
    Private Sub FileDisplayText(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles FileView.CustomColumnDisplayText
        Dim view = DirectCast(sender, GridView)
        If e.ListSourceRowIndex < 0 Then Return
        Dim row As DataRow = view.GetDataRow(view.GetRowHandle(e.ListSourceRowIndex))
        If row Is Nothing Then Return
        If e.Column.FieldName = "Status" Then
            e.DisplayText = PatientFileStatus(Convert.ToString(row("SourceType")), Convert.ToString(e.Value))
            Return
        End If
        ' Date shows as yyyy-MM-dd. A Time that is a TimeSpan, or text TimeSpan can parse, adds
        ' hours and minutes, e.g. 09:30:15 appends " 09:30"; unparseable time leaves the date
        ' alone.
        If e.Column.FieldName = "Date" AndAlso Not Convert.IsDBNull(e.Value) Then
            Dim dateValue As DateTime = Convert.ToDateTime(e.Value, CultureInfo.InvariantCulture)
            e.DisplayText = dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            If row.Table.Columns.Contains("Time") AndAlso Not row.IsNull("Time") Then
                Dim timeValue As TimeSpan
                If TypeOf row("Time") Is TimeSpan Then
                    timeValue = DirectCast(row("Time"), TimeSpan)
                ElseIf Not TimeSpan.TryParse(Convert.ToString(row("Time")), CultureInfo.InvariantCulture, timeValue) Then
                    Return
                End If
                e.DisplayText &= " " & timeValue.ToString("hh\:mm", CultureInfo.InvariantCulture)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The resource entry holds SVG markup as text, which is encoded as UTF-8 and parsed from a
    ''' memory stream.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject(key)))))
    End Function

    ''' <summary>
    ''' Labels fill their cell with text on the far side and vertically centred; UseTextOptions must
    ''' be on for that alignment to apply.
    ''' </summary>
    Private Shared Sub ConfigureFilterLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' GroupIndex 2 with AllowAllUnchecked False makes the kind buttons one exclusive group that
    ''' always has one checked, which SelectedKind and KindChanged rely on.
    ''' </summary>
    Private Shared Sub ConfigureKindButton(button As DevExpress.XtraEditors.CheckButton, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.Text = caption
        button.AccessibleName = caption
        button.GroupIndex = 2
        button.AllowAllUnchecked = False
        button.Size = New System.Drawing.Size(112, 30)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Columns are shown, read-only, at least 80 wide, and passed to
    ''' SilaGridAlignment.CenterColumn.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = 80
        column.OptionsColumn.AllowEdit = False
        SilaGridAlignment.CenterColumn(column)
    End Sub

    ''' <summary>
    ''' Command buttons share one size, the light paint style and a 20-pixel SVG icon on the right;
    ''' with TabStop off, Tab skips them.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.Text = caption
        button.AccessibleName = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(110, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

End Class
