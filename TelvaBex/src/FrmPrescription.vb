' Edits the medicine lines of one prescription in a DevExpress grid bound to a DataTable read from
' TblPresVisit, scoped either to a bill (FatNo > 0) or, when there is no bill, to a prescription
' header of an inpatient encounter. Load reads the lines and an XML "version" of the stored rows
' in one transaction. save_pres re-reads that version under update locks, throws if another window
' changed it, then soft-deletes every stored line of the scope and inserts the grid rows. Two
' snapshots drive this: savedPrescriptionText (grid content at the last load or save) detects
' unsaved edits, and databasePrescriptionText (stored rows at the last load or save) detects
' concurrent changes. In structured mode lines also carry pharmacy item ids, computed frequency
' and duration numbers and start times, and each save regenerates the treatment chart in the same
' transaction. Closing the form saves, and printing saves before it reads anything back.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports System.Data.SqlClient

''' <summary>
''' The caller sets the public id properties before showing the form; Load reads them once to pick
''' bill or encounter scope and to find the prescription to show.
''' </summary>
Public Class FrmPrescription

    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' A value of zero or less, together with EncounterID &gt; 0, switches the form to encounter
    ''' mode.
    ''' </summary>
    Public Property FatNo As Long = 0 ' The bill ID (Factura Number)
    Public Property EncounterID As Long = 0
    Public Property EnterNo As Long = 0
    Public Property SickNo As Long = 0
    Public Property DocNo As Long = 0   ' 0-> All
    Public Property EiadaNo As Long = 0
    ''' <summary>The prescription (TblMedicalPrescription.PrescriptionID) whose lines the form edits;
    ''' 0 = none yet (Save creates it). StartNewPrescription keeps Save from reusing an existing
    ''' prescription before the first save has assigned an id.</summary>
    Public Property PrescriptionID As Long = 0
    ''' <summary>
    ''' BtnNewPrescription sets this, and a successful save or an applied list choice clears it;
    ''' while it is set, BuildKey asks the service for a new header and the list shows no selection.
    ''' </summary>
    Public Property StartNewPrescription As Boolean = False
    ''' <summary>
    ''' Replaced as a whole on load, prescription switch, new prescription and clear; each
    ''' replacement rebinds GridControl1, so code must re-read this field rather than hold an older
    ''' reference.
    ''' </summary>
    Private GridDt As New DataTable
    ''' <summary>
    ''' Set only at the end of a successful Load; until then save, add, delete and print all return
    ''' early, so a form whose load failed never writes its empty grid over the stored lines.
    ''' </summary>
    Dim prescriptionLoaded As Boolean
    ''' <summary>
    ''' Re-entrancy guard for save_pres; closing or printing while a save is already running gets
    ''' False back instead of starting a second transaction.
    ''' </summary>
    Dim savingPrescription As Boolean
    ''' <summary>
    ''' Grid content as a serialized snapshot taken at the last load, switch or save; save_pres and
    ''' HasUnsavedEdits compare the current snapshot with it.
    ''' </summary>
    Dim savedPrescriptionText As String = ""
    ''' <summary>
    ''' Stored-row XML read at the last load or save; save_pres compares it with a fresh locked read
    ''' and refuses to save if they differ.
    ''' </summary>
    Dim databasePrescriptionText As String = ""
    Public Property PrescriptionSaved As Boolean = False
    ''' <summary>
    ''' Decided once in Load from StructuredPrescriptionAvailable and never changed afterwards; it
    ''' chooses which columns show, which lookups load and whether saving creates headers and
    ''' charts.
    ''' </summary>
    Dim structuredMode As Boolean
    ' The prescription whose lines are on the screen; 0 = a fresh, unsaved one.
    Dim chosenPrescriptionNo As Long
    ''' <summary>
    ''' Filled only in structured mode; while it is Nothing, FindFrequency returns Nothing, so every
    ''' frequency counts as unknown.
    ''' </summary>
    Dim frequencyLookup As DataTable
    Dim durationLookup As DataTable
    ''' <summary>
    ''' Collects the PresLineKey values generated since the last save or load; it is cleared
    ''' whenever the grid is saved or replaced.
    ''' </summary>
    Private ReadOnly unsavedLines As New HashSet(Of Guid)
    ''' <summary>
    ''' Raised by SetListSelectionSilently so that selections set from code do not run the list's
    ''' change handler.
    ''' </summary>
    Dim suppressListEvents As Boolean
    Private ReadOnly Property EncounterMode() As Boolean
        Get
            ' Example: FatNo = 0 and EncounterID = 15 gives True; FatNo = 7 gives False whatever
            ' EncounterID holds, so a bill always wins over an encounter.
            Return FatNo <= 0 AndAlso EncounterID > 0
        End Get
    End Property
    ''' <summary>
    ''' Requires both the hospital setting and a ready medication schema; any exception from either
    ''' check yields False, so the form falls back to the plain prescription layout.
    ''' </summary>
    Public Shared Function StructuredPrescriptionAvailable() As Boolean
        Try
            Return HospitalInpatientSettings.StructuredPrescriptionEnabled() AndAlso
                HospitalInpatientSchema.InspectMedicationCached(MedicalClinicalSql.ConnectionString()).IsReady
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Uses the public PrescriptionID, which save_pres and ApplyChosenPrescription keep equal to
    ''' chosenPrescriptionNo, together with the StartNewPrescription flag.
    ''' </summary>
    Private Function BuildKey() As MedicalPrescriptionKey
        Return KeyForPrescription(PrescriptionID, StartNewPrescription)
    End Function

    ''' <summary>Key for a particular prescription of this bill; chosenNo 0 means unsaved.</summary>
    Private Function KeyForPrescription(chosenNo As Long, forceNew As Boolean) As MedicalPrescriptionKey
        ' Negative ids are clamped to zero, e.g. FatNo = -1 is sent as FatoraID 0 and chosenNo =
        ' -5 as PrescriptionID 0.
        Return New MedicalPrescriptionKey With {
            .FatoraID = Math.Max(0L, FatNo),
            .EncounterID = EncounterID,
            .EnterNo = EnterNo,
            .SickNo = SickNo,
            .DocNo = DocNo,
            .EiadaNo = EiadaNo,
            .PrescriptionID = Math.Max(0L, chosenNo),
            .ForceNew = forceNew}
    End Function
    ''' <summary>Snapshot of the grid for the unsaved-changes comparison: serialized, with
    ''' IDNumber masked (DB-assigned identities, not content) so a row inserted under a
    ''' temporary identity after Save matches the population read back from the database.</summary>
    Private Function PrescriptionTextSnapshot() As String
        ' AcceptChanges on the copy drops rows marked Deleted and keeps only current values, so
        ' the text depends on what the grid holds and not on its edit history.
        Using copy = GridDt.Copy()
            copy.AcceptChanges()
            If copy.Columns.Contains("IDNumber") Then copy.Columns.Remove("IDNumber")
            ' WriteXml needs a table name; a fixed one also keeps snapshots of tables loaded or
            ' cloned from different sources comparable.
            copy.TableName = "Prescription"

            ' Invariant culture keeps numbers and dates in the same text form whatever the
            ' workstation's regional settings.
            Using writer As New IO.StringWriter(Globalization.CultureInfo.InvariantCulture)
                copy.WriteXml(writer, XmlWriteMode.IgnoreSchema)
                Return writer.ToString
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Serializes every live row of the bill, ordered by IDNumber, into one XML text. UPDLOCK and
    ''' HOLDLOCK keep those rows and their key range locked until the transaction ends, so no other
    ''' save can slip in between this read and the writes that follow. ELEMENTS XSINIL writes NULL
    ''' columns explicitly, so a change to or from NULL changes the text. With no live rows the
    ''' scalar is NULL and Convert.ToString turns it into the same text a freshly started
    ''' prescription holds.
    ''' </summary>
    Private Function ReadPrescriptionVersion(connection As SqlConnection,
                                             transaction As SqlTransaction) As String
        Using cmd As New SqlCommand("SELECT CONVERT(nvarchar(max),(SELECT * FROM dbo.TblPresVisit " &
            "WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@bill AND ISNULL(Del,0)=0 ORDER BY IDNumber " &
            "FOR XML RAW('row'),BINARY BASE64,ELEMENTS XSINIL,TYPE))",
                                     connection, transaction)
            cmd.Parameters.Add("@bill", SqlDbType.BigInt).Value = FatNo
            Return Convert.ToString(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>
    ''' Bill mode ignores headerId and reads by bill. In encounter mode the lines are read by
    ''' prescription header with no bill, and a header id of zero or less means nothing is stored
    ''' yet, so the text is empty.
    ''' </summary>
    Private Function ReadScopeVersion(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      headerId As Long) As String
        If Not EncounterMode Then Return ReadPrescriptionVersion(connection, transaction)
        If headerId <= 0 Then Return ""
        Using cmd As New SqlCommand("SELECT CONVERT(nvarchar(max),(SELECT * FROM dbo.TblPresVisit " &
            "WITH (UPDLOCK,HOLDLOCK) WHERE PrescriptionID=@pres AND FatoraID IS NULL AND ISNULL(Del,0)=0 " &
            "ORDER BY IDNumber FOR XML RAW('row'),BINARY BASE64,ELEMENTS XSINIL,TYPE))",
                                     connection, transaction)
            cmd.Parameters.Add("@pres", SqlDbType.BigInt).Value = headerId
            Return Convert.ToString(cmd.ExecuteScalar)
        End Using
    End Function
    ''' <summary>
    ''' Uses the same WHERE clause as the version readers, so the rows loaded into the grid and the
    ''' version text describe the same set of lines.
    ''' </summary>
    Private Function ScopeSelectSql() As String
        If Not EncounterMode Then _
            Return "SELECT * FROM dbo.TblPresVisit WHERE FatoraID=@bill AND ISNULL(Del,0)=0"
        Return "SELECT * FROM dbo.TblPresVisit WHERE PrescriptionID=@pres AND FatoraID IS NULL " &
            "AND ISNULL(Del,0)=0"
    End Function

    ''' <summary>
    ''' Soft delete: rows get Del=1 with the user and the server's current date and time, and are
    ''' never removed physically here. The WHERE clause matches the scope of ScopeSelectSql, so only
    ''' this bill's or this header's live lines are marked.
    ''' </summary>
    Private Function ScopeDeleteSql() As String
        Return "UPDATE dbo.TblPresVisit SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,SYSDATETIME())," &
               "DeleteTime=CONVERT(time(7),SYSDATETIME()) WHERE ISNULL(Del,0)=0 AND " &
               If(EncounterMode, "PrescriptionID=@pres AND FatoraID IS NULL", "FatoraID=@bill")
    End Function

    ''' <summary>
    ''' Adds exactly the one scope parameter that ScopeSelectSql, ScopeDeleteSql and
    ''' ReadScopeVersion name for the current mode.
    ''' </summary>
    Private Sub AddScopeParameters(command As SqlCommand, headerId As Long)
        If EncounterMode Then
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = headerId
        Else
            command.Parameters.Add("@bill", SqlDbType.BigInt).Value = FatNo
        End If
    End Sub

    ''' <summary>
    ''' Writes the whole grid as the new content of the scope: returns True when there is nothing to
    ''' write or the write committed, and False when the user lacks permission, another save is
    ''' running, or any step failed and was reported.
    ''' </summary>
    Private Function save_pres() As Boolean
        ' Example: not loaded and not saving returns True (nothing to protect, so the form may
        ' close); already saving returns False.
        If Not prescriptionLoaded OrElse savingPrescription Then Return Not savingPrescription
        savingPrescription = True
        Try
            ' Pushes the value in the open cell editor into GridDt; without these two calls the
            ' last typed value would be missing from the snapshot and from the save.
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            ' Unchanged content writes nothing, so closing or printing an untouched prescription
            ' causes no database work.
            If PrescriptionTextSnapshot() = savedPrescriptionText Then Return True
            ' Permission is checked only when a user row exists; the last argument passes whether
            ' the user's doctor-card flag is non-zero.
            If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteResource(
                   "hospital.prescription", "Create",
                   OBJ.ToDec(UserDr("BarHospitalDoctorCard")) <> 0) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا المستند.", "الصلاحيات",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' Bill mode cannot save without a saved bill to attach the lines to.
            If FatNo <= 0 AndAlso Not EncounterMode Then _
                Throw New InvalidOperationException("اختر زيارة محفوظة قبل حفظ الوصفة.")
            ' Trims in place, before both the insert and the closing snapshot, so the snapshot
            ' taken after the save matches what was written.
            For i = 0 To GridDt.Rows.Count - 1
                GridDt.Rows(i)("Dose") = GridDt.Rows(i)("Dose").ToString.Trim
                GridDt.Rows(i)("Route") = GridDt.Rows(i)("Route").ToString.Trim
                GridDt.Rows(i)("Frquency") = GridDt.Rows(i)("Frquency").ToString.Trim
                GridDt.Rows(i)("Duration") = GridDt.Rows(i)("Duration").ToString.Trim
                GridDt.Rows(i)("DocNote") = GridDt.Rows(i)("DocNote").ToString.Trim
            Next
            Dim userId = MedicalClinicalSql.UserNo()
            ' Runs before the transaction opens so that line keys, computed numbers and start
            ' times are already in GridDt when the rows are copied below.
            If structuredMode Then PrepareStructuredRows()
            Dim headerId = chosenPrescriptionNo
            Dim chart As MedicalChartGenerationResult = Nothing
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString())
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    ' In encounter mode the version check reads by header id, so the header has to
                    ' be resolved inside this transaction before the comparison.
                    If EncounterMode Then _
                        headerId = MedicalPrescriptionService.EnsureHeader(
                            connection, transaction, BuildKey(), userId)
                    ' Example: this window loaded version A, another window saved version B; the
                    ' locked read returns B, the exception propagates to the Catch, and the Using
                    ' disposes the uncommitted transaction, which rolls back anything already
                    ' written (such as a header).
                    If ReadScopeVersion(connection, transaction, headerId) <> databasePrescriptionText Then _
                        Throw New DBConcurrencyException(
                            "تغيرت الوصفة في نافذة أخرى. أغلق هذه النافذة بعد الاحتفاظ بتعديلاتك وأعد فتح الوصفة.")
                    ' In structured bill mode the header is ensured only after the concurrency
                    ' check, because the bill-scoped version does not depend on it.
                    If structuredMode AndAlso Not EncounterMode Then _
                        headerId = MedicalPrescriptionService.EnsureHeader(
                            connection, transaction, BuildKey(), userId)

                    Dim databaseVersion As String
                    ' This adapter only supplies the table schema and, through the command
                    ' builder, the INSERT command; existing rows are never filled into it.
                    Using adapter As New SqlDataAdapter(ScopeSelectSql(), connection)
                        adapter.SelectCommand.Transaction = transaction
                        AddScopeParameters(adapter.SelectCommand, headerId)
                        Using builder As New SqlCommandBuilder(adapter),
                              schema As New DataTable
                            ' Brackets quote column names in the generated INSERT.
                            builder.QuotePrefix = "[" : builder.QuoteSuffix = "]"
                            ' Loads column metadata such as AutoIncrement and ReadOnly with no
                            ' rows, so every row added below is in the Added state and Update
                            ' inserts them all.
                            adapter.FillSchema(schema, SchemaType.Source)
                            For Each sourceRow As DataRow In GridDt.Rows
                                If sourceRow.RowState <> DataRowState.Deleted Then
                                    Dim insertedRow = schema.NewRow
                                    For Each column As DataColumn In schema.Columns
                                        ' Identity and read-only columns are left for the
                                        ' database, and columns the grid lacks keep their
                                        ' defaults.
                                        If Not column.AutoIncrement AndAlso
                                            Not column.ReadOnly AndAlso
                                            GridDt.Columns.Contains(column.ColumnName) Then _
                                            insertedRow(column.ColumnName) = sourceRow(column.ColumnName)
                                    Next
                                    ' Scope columns are set from the form and not taken from the
                                    ' grid row, so a row loaded under another scope cannot keep a
                                    ' stale bill id.
                                    If EncounterMode Then insertedRow("FatoraID") = DBNull.Value _
                                    Else insertedRow("FatoraID") = FatNo
                                    If structuredMode AndAlso headerId > 0 _
                                        AndAlso schema.Columns.Contains("PrescriptionID") _
                                    Then insertedRow("PrescriptionID") = headerId
                                    ' New rows are written as live, even when the source row
                                    ' carried a Del value.
                                    If schema.Columns.Contains("Del") Then _
                                        insertedRow("Del") = 0
                                    schema.Rows.Add(insertedRow)
                                End If
                            Next
                            ' The old rows are marked deleted after the new rows are built but
                            ' before they are inserted; doing the inserts first would let this
                            ' UPDATE mark the new lines deleted as well.
                            Using deleteCommand As New SqlCommand(ScopeDeleteSql(), connection, transaction)
                                AddScopeParameters(deleteCommand, headerId)
                                deleteCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = userId
                                deleteCommand.ExecuteNonQuery()
                            End Using
                            ' A command inside a transaction must carry that transaction
                            ' explicitly, or ADO.NET refuses to run it.
                            adapter.InsertCommand = builder.GetInsertCommand()
                            adapter.InsertCommand.Transaction = transaction
                            adapter.Update(schema)
                        End Using
                    End Using

                    ' Chart generation shares the transaction, so a chart failure rolls back the
                    ' new lines too and the stored prescription stays as it was.
                    If structuredMode AndAlso headerId > 0 Then _
                    chart = MedicalTreatmentChartService.Generate(
                        connection, transaction, headerId, userId, Date.Now)
                    ' Re-read after the writes, while the locks are still held; the field is set
                    ' only after Commit so that a failed commit keeps the previous version.
                    databaseVersion = ReadScopeVersion(connection, transaction, headerId)
                    transaction.Commit()
                    databasePrescriptionText = databaseVersion
                End Using
            End Using

            ' Saved state is updated only after the commit: the header created or found becomes
            ' the on-screen prescription and later saves reuse it.
            chosenPrescriptionNo = headerId
            PrescriptionID = headerId
            StartNewPrescription = False
            unsavedLines.Clear()
            ' Taken after the trims, so the next comparison at the top of save_pres finds no
            ' change.
            savedPrescriptionText = PrescriptionTextSnapshot()
            PrescriptionSaved = True
            ' History logging failures are swallowed because the prescription itself is already
            ' committed.
            Try
                If EncounterMode Then
                    SetUserHistory(0, OBJ.ToDec(EncounterID), "حفظ وصفة طبية",
                                   "حفظ وصفة طبية للمتابعة رقم [ " & OBJ.ToDec(EncounterID) &
                                   " ] دخول رقم [ " & OBJ.ToDec(EnterNo) & " ]  عند الساعة: " & Now & " ")
                Else
                    SetUserHistory(0, OBJ.ToDec(FatNo), "حفظ وصفة طبية",
                                   "حفظ وصفة طبية للفاتورة رقم [ " & OBJ.ToDec(FatNo) & " ]  عند الساعة: " & Now & " ")
                End If
            Catch

            End Try

            If structuredMode AndAlso headerId > 0 Then
                ShowSaveResult(chart)
            Else
                StatusLabel.Text = "حُفظت الوصفة."
            End If
            ' A save may have created a new header, so the list is reloaded and the selection
            ' pinned to it.
            RefreshEncounterPrescriptionList()
            GridView1.RefreshData()
            Return True
        Catch ex As Exception
            ' The grid keeps the user's edits, and returning False lets FormClosing ask whether to
            ' discard them.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم حفظ الوصفة؛ بقيت البيانات السابقة والتعديلات المدخلة.", ex, "FrmPrescription.save_pres", Me, "لم يتم حفظ الوصفة؛ بقيت البيانات السابقة والتعديلات المدخلة. " & ex.Message, MessageBoxIcon.Warning)
            Return False
        Finally
            ' Runs on every exit path, including the early returns above, so the guard can never
            ' stay raised.
            savingPrescription = False
        End Try
    End Function

    ''' <summary>One confirmation that says it all: the prescription is saved, what the
    ''' treatment chart is now, and that the pharmacy received the request.</summary>
    Private Sub ShowSaveResult(chart As MedicalChartGenerationResult)
        ' Collects the status pieces in order: the save itself, then chart counts (inpatient
        ' results only), then any medicines without a schedule, then the pharmacy note.
        Dim parts As New List(Of String) From {"حُفظت الوصفة."}
        If chart IsNot Nothing AndAlso chart.IsInpatient Then
            ' Example: Inserted = 6 and Voided = 2 gives one sentence with six new doses and two
            ' voided ones; both zero gives the unchanged-chart sentence.
            If chart.Inserted > 0 OrElse chart.Voided > 0 Then
                parts.Add("جدول العلاج: " & chart.Inserted.ToString(Globalization.CultureInfo.CurrentCulture) & " جرعة جديدة" &
                    If(chart.Voided > 0,
                       "، وأُلغيت " & chart.Voided.ToString(Globalization.CultureInfo.CurrentCulture) & " جرعة لم تعد في الوصفة",
                       "") & ".")
            Else
                parts.Add("جدول العلاج بلا تغيير.")
            End If
            ' Distinct because the service may report the same medicine more than once.
            If chart.Unscheduled.Count > 0 Then
                parts.Add("بلا مواعيد حتى تحديد التكرار والمدة: " &
                    String.Join("، ", chart.Unscheduled.Distinct()) & ".")
            End If
        End If
        ' A pharmacy sheet id of zero or less in the hospital settings means no pharmacy book is
        ' configured, and the message says so instead of claiming the request was sent.
        If HospitalInpatientSettings.PharmacySheetID() <= 0 Then
            parts.Add("لم يُحدَّد دفتر الصيدلية في إعدادات المستشفى؛ لا تصرف من الصيدلية بعد.")
        Else
            parts.Add("أُرسلت للصيدلية؛ تصرفها الصيدلية من «أدوية الإيواء» في فاتورة المبيعات.")
        End If
        StatusLabel.Text = String.Join("  ", parts)
    End Sub

    ''' <summary>Prescriptions of this encounter, newest first. On failure the list is empty
    ''' and the status line carries the error.</summary>
    Private Function LoadEncounterPrescriptionList() As DataTable
        ' Two columns: PrescriptionID is the lookup's value, DisplayText what the user sees.
        Dim list As New DataTable("EncounterPrescriptions")
        list.Columns.Add("PrescriptionID", GetType(Long))
        list.Columns.Add("DisplayText", GetType(String))
        Try
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString())
                connection.Open()
                ' Lists this encounter's bill-less, undeleted headers, newest first by id; a
                ' missing SaveDate shows as the server's current date, and LineCount counts only
                ' live bill-less lines.
                Using command As New SqlCommand(
                    "SELECT p.PrescriptionID,ISNULL(p.SaveDate,CONVERT(date,GETDATE())) AS SaveDate," &
                    "(SELECT COUNT(*) FROM dbo.TblPresVisit v WHERE v.PrescriptionID=p.PrescriptionID " &
                    "AND v.FatoraID IS NULL AND ISNULL(v.Del,0)=0) AS LineCount " &
                    "FROM dbo.TblMedicalPrescription p WHERE p.EncounterID=@encounter AND p.FatoraID IS NULL " &
                    "AND p.Del=0 ORDER BY p.PrescriptionID DESC", connection)
                    command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = EncounterID
                    Using reader = command.ExecuteReader
                        While reader.Read
                            Dim prescriptionNo = AdmissionRoomChargeService.ToLong(reader("PrescriptionID"))
                            Dim saveDate = Convert.ToDateTime(reader("SaveDate"), Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                            Dim lineCount = AdmissionRoomChargeService.ToLong(reader("LineCount"))
                            ' Display text joins the prescription number, its save date in
                            ' yyyy-MM-dd and its medicine count, e.g. prescription 12 with 3
                            ' medicines.
                            list.Rows.Add(prescriptionNo,
                                          "وصفة رقم " & prescriptionNo.ToString(Globalization.CultureInfo.InvariantCulture) &
                                          " — " & saveDate &
                                          " — عدد الأدوية: " & lineCount.ToString(Globalization.CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Rows read before the failure are removed, so a partial list never shows.
            list.Rows.Clear()
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmPrescription.LoadEncounterPrescriptionList", "تعذر تحميل قائمة الوصفات: " & ex.Message)
        End Try
        Return list
    End Function

    ''' <summary>Refreshes the prescription list (a save may have created a new prescription)
    ''' and re-pins the selection silently, so the refresh does not switch prescriptions.</summary>
    Private Sub RefreshEncounterPrescriptionList()
        ' The bar is visible only for structured encounters; in every other mode there is no list
        ' to refresh.
        If IsDisposed OrElse Not PrescriptionBar.Visible Then Return
        PrescriptionListLookup.Properties.DataSource = LoadEncounterPrescriptionList()
        RestoreListSelection()
    End Sub
    ''' <summary>
    ''' The flag is reset in Finally, so an exception while setting the value cannot leave list
    ''' events switched off.
    ''' </summary>
    Private Sub SetListSelectionSilently(selection As Object)
        suppressListEvents = True
        Try
            PrescriptionListLookup.EditValue = selection
        Finally
            suppressListEvents = False
        End Try
    End Sub

    Private Sub RestoreListSelection()
        ' A new or never-saved prescription has no list entry, so the selection is cleared.
        If StartNewPrescription OrElse chosenPrescriptionNo <= 0 Then
            SetListSelectionSilently(Nothing)
        Else
            SetListSelectionSilently(chosenPrescriptionNo)
        End If
    End Sub

    ''' <summary>
    ''' Posts the open editor so a value still being typed counts as an edit.
    ''' </summary>
    Private Function HasUnsavedEdits() As Boolean
        GridView1.PostEditor()
        Return PrescriptionTextSnapshot() <> savedPrescriptionText
    End Function

    ''' <summary>
    ''' Returns True without asking when nothing is unsaved; the dialog's default button is No, so
    ''' pressing Enter keeps the edits.
    ''' </summary>
    Private Function ConfirmDiscardUnsaved(actionText As String) As Boolean
        If Not HasUnsavedEdits() Then Return True
        Return XtraMessageBox.Show(Me, "هناك تعديلات غير محفوظة في الوصفة الحالية. هل تريد تجاهلها و" & actionText & "؟",
                                   "الوصفات", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                                   MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    Private Sub PrescriptionListLookup_EditValueChanged(sender As Object, e As EventArgs) Handles PrescriptionListLookup.EditValueChanged
        ' Ignores changes set from code, changes made before Load finished and a cleared
        ' selection.
        If suppressListEvents OrElse Not prescriptionLoaded OrElse PrescriptionListLookup.EditValue Is Nothing _
            OrElse Convert.IsDBNull(PrescriptionListLookup.EditValue) Then Return

        Dim chosenNo = Convert.ToInt64(PrescriptionListLookup.EditValue, Globalization.CultureInfo.InvariantCulture)
        ' Choosing the prescription already shown does nothing, unless a new one was started, in
        ' which case choosing it reloads it from the database.
        If chosenNo = chosenPrescriptionNo AndAlso Not StartNewPrescription Then Return

        If Not ConfirmDiscardUnsaved("الانتقال إلى الوصفة رقم " & chosenNo.ToString(Globalization.CultureInfo.InvariantCulture)) Then
            ' When the user keeps the edits, the list silently goes back to the prescription on
            ' screen.
            RestoreListSelection()
            Return
        End If
        ApplyChosenPrescription(chosenNo)
    End Sub

    ''' <summary>Shows the chosen prescription's lines on the grid.</summary>
    Private Sub ApplyChosenPrescription(chosenNo As Long)
        Try
            Dim loadedLines As New DataTable
            Dim databaseVersion As String = ""
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString())
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    ' forceNew False: only an existing header of this encounter is accepted, never
                    ' a new one.
                    Dim resolvedHeader = MedicalPrescriptionService.FindHeader(
                        connection, transaction, KeyForPrescription(chosenNo, False))
                    ' The header is gone (for example deleted elsewhere); nothing on screen
                    ' changes and the list goes back to the previous choice.
                    If resolvedHeader <= 0 Then
                        transaction.Rollback()
                        StatusLabel.Text = "هذه الوصفة لم تعد متاحة في هذه المتابعة؛ حدّث القائمة."
                        RestoreListSelection()
                        Return
                    End If
                    databaseVersion = ReadScopeVersion(connection, transaction, resolvedHeader)
                    Using adapter As New SqlDataAdapter(ScopeSelectSql() & " ORDER BY IDNumber", connection)
                        adapter.SelectCommand.Transaction = transaction
                        AddScopeParameters(adapter.SelectCommand, resolvedHeader)
                        adapter.Fill(loadedLines)
                    End Using
                    transaction.Commit()
                    ' Set only after the commit, so a failure leaves the previous prescription as
                    ' the one on screen.
                    chosenPrescriptionNo = resolvedHeader
                End Using
            End Using

            GridDt = loadedLines
            GridControl1.DataSource = GridDt
            If GridDt.Rows.Count > 0 Then
                ' All lines share one note, which is taken from the first line; a NULL note
                ' becomes blank text before it reaches the text box.
                If IsDBNull(GridDt.Rows(0)("DocNote")) Then GridDt.Rows(0)("DocNote") = ""
                doc_note.Text = GridDt.Rows(0)("DocNote")
            Else
                doc_note.Text = ""
            End If
            PrescriptionID = chosenPrescriptionNo
            StartNewPrescription = False
            databasePrescriptionText = databaseVersion
            ' The baseline is taken after the note box is filled, so note values that the box's
            ' change handler writes into the rows are already part of it and do not count as
            ' edits.
            savedPrescriptionText = PrescriptionTextSnapshot()
            unsavedLines.Clear()
            ShowGuidance()
            StatusLabel.Text = "تُعرض الوصفة رقم " & chosenPrescriptionNo.ToString(Globalization.CultureInfo.InvariantCulture) & " من هذه المتابعة."
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر عرض الوصفة المطلوبة؛ لم تتغير البيانات المحفوظة.", ex, "FrmPrescription.ApplyChosenPrescription", Me, "تعذر عرض الوصفة المطلوبة. " & ex.Message, MessageBoxIcon.Warning)
            RestoreListSelection()
        End Try
    End Sub

    ''' <summary>
    ''' Starts an empty prescription for the same encounter without touching stored ones; the first
    ''' save creates its header.
    ''' </summary>
    Private Sub BtnNewPrescription_Click(sender As Object, e As EventArgs) Handles BtnNewPrescription.Click
        If Not prescriptionLoaded Then Return
        If Not ConfirmDiscardUnsaved("بدء وصفة جديدة") Then Return

        ' A fresh, empty grid; PrescriptionID stays 0 so the next Save creates a new
        ' prescription instead of overwriting an existing one.
        Dim oldDataTable As DataTable = GridDt

        ' Clone copies the columns without rows; the old table is disposed only after the grid is
        ' bound to the new one.
        GridDt = oldDataTable.Clone
        GridControl1.DataSource = GridDt
        oldDataTable.Dispose()
        chosenPrescriptionNo = 0
        PrescriptionID = 0
        StartNewPrescription = True
        ' No stored rows belong to the new prescription yet, so the version is empty, matching
        ' what ReadScopeVersion returns for header id 0.
        databasePrescriptionText = ""
        unsavedLines.Clear()
        doc_note.Text = ""
        ' The empty grid becomes the baseline, so an untouched new prescription is not saved on
        ' close.
        savedPrescriptionText = PrescriptionTextSnapshot

        RestoreListSelection()
        ShowGuidance()
        StatusLabel.Text = "بدأت وصفة جديدة لهذه المتابعة؛ تُحفظ أدويتها عند أول «حفظ» (F10) ويبقى ما سبق كما هو."
    End Sub
    ''' <summary>
    ''' Order matters: mode first, then the header and rows in one transaction, then context,
    ''' lookups and the baseline snapshot, and prescriptionLoaded only last.
    ''' </summary>
    Private Sub FrmPrescription_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            structuredMode = StructuredPrescriptionAvailable()
            ' Needs a saved bill, or a structured encounter. Example: FatNo = 0, EncounterID = 9
            ' with structured mode off stops here.
            If FatNo <= 0 AndAlso (Not structuredMode OrElse EncounterID <= 0) Then _
                Throw New InvalidOperationException("اختر زيارة محفوظة أو متابعة داخلية قبل كتابة الوصفة.")
            ApplyMode()
            ' Used only in bill mode; encounter mode takes its query from ScopeSelectSql.
            Dim query As String = "SELECT * FROM TblPresVisit WHERE ISNULL(Del,0)=0 AND FatoraID=" & FatNo
            ' Data-adapter helps with editing data
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString())
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    ' In structured bill mode the header is also looked up, so a save reuses it,
                    ' while the rows still come by bill.
                    If EncounterMode OrElse structuredMode Then
                        If StartNewPrescription Then
                            chosenPrescriptionNo = 0
                        Else
                            chosenPrescriptionNo = MedicalPrescriptionService.FindHeader(
                                connection, transaction, BuildKey())
                        End If
                    End If
                    ' Read in the same transaction as the rows, so the concurrency baseline
                    ' matches what is loaded.
                    databasePrescriptionText = ReadScopeVersion(connection, transaction, chosenPrescriptionNo)
                    Using dataAdapter As New SqlDataAdapter(
                        If(EncounterMode, ScopeSelectSql() & " ORDER BY IDNumber", query), connection)
                        dataAdapter.SelectCommand.Transaction = transaction
                        ' The bill query carries its id in the text, so only encounter mode needs
                        ' a parameter.
                        If EncounterMode Then AddScopeParameters(dataAdapter.SelectCommand, chosenPrescriptionNo)
                        GridDt = New DataTable
                        dataAdapter.Fill(GridDt)
                    End Using
                    transaction.Commit()
                End Using
            End Using
            GridControl1.DataSource = GridDt
            If GridDt.Rows.Count > 0 Then
                If IsDBNull(GridDt.Rows(0)("DocNote")) Then
                    GridDt.Rows(0)("DocNote") = ""   ' Replace NULL value with a blank string
                End If
                doc_note.Text = GridDt.Rows(0)("DocNote")
            End If
            ' LoadContext and LoadLookups handle their own failures; an error from the calls
            ' before them ends in the Catch with prescriptionLoaded False.
            LoadContext()
            LoadLookups()
            ' Taken after the note box is filled, for the same reason as in
            ' ApplyChosenPrescription.
            savedPrescriptionText = PrescriptionTextSnapshot
            prescriptionLoaded = True
            ShowGuidance()
            SetupQuickMedicineLine()
            RefreshEncounterPrescriptionList()
        Catch ex As Exception
            ' Disables every editing and output control, so nothing can write or print from a
            ' prescription that was never read.
            prescriptionLoaded = False
            GridControl1.Enabled = False
            For Each control As SimpleButton In {BtnAddMedicines, BtnAddOther, BtnDeleteLine, BtnSave, BtnPrint, btn_clear}
                control.Enabled = False
            Next
            QuickMedicinePanel.Enabled = False
            PrescriptionBar.Enabled = False
            StatusLabel.Text = "تعذر تحميل الوصفة؛ لم تتغير البيانات المحفوظة."
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل الوصفة. لم تتغير البيانات المحفوظة.", ex, "FrmPrescription.FrmPrescription_Load", Me, "تعذر تحميل الوصفة. لم تتغير البيانات المحفوظة. " & ex.Message, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub FrmPrescription_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' An empty prescription gets focus on the add button, otherwise the grid.
        If prescriptionLoaded AndAlso GridDt.Rows.Count = 0 Then
            BtnAddMedicines.Select()
        Else
            GridControl1.Select()
        End If
    End Sub
    ''' <summary>
    ''' Switches the layout between structured mode (start time, out-of-stock button, extra columns,
    ''' save with F10) and the plain layout, which saves on closing.
    ''' </summary>
    Private Sub ApplyMode()
        ' The treatment start, out-of-stock button, quantity, status and start columns
        ' and the prescription list only apply to structured prescriptions.
        StartLabel.Visible = structuredMode
        TreatmentStart.Visible = structuredMode
        BtnAddOther.Visible = structuredMode
        G_Quantity.Visible = structuredMode
        G_LineStatus.Visible = structuredMode
        G_StartAt.Visible = structuredMode
        ' The prescription list exists only for structured encounters, because only they can hold
        ' several headers.
        PrescriptionBar.Visible = structuredMode AndAlso EncounterMode
        If structuredMode Then
            ' The default treatment start is the current minute with seconds dropped, matching how
            ' line start times are stored.
            TreatmentStart.EditValue = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute, 0)
            BtnAddMedicines.ToolTip = "اختيار عدة أدوية من الصيدلية دفعة واحدة (Insert)"
        Else
            ' VisibleIndex -1 also removes the hidden columns from the column order, so they
            ' cannot be brought back by customization.
            G_Quantity.VisibleIndex = -1
            G_LineStatus.VisibleIndex = -1
            G_StartAt.VisibleIndex = -1
            DescriptionLabel.Text = "أضف الأدوية ثم اختر الجرعة والطريق والتكرار والمدة لكل دواء؛ تُحفظ الوصفة عند الإغلاق وتُطبع على A5."
            BtnAddMedicines.ToolTip = "إضافة دواء من قائمة أسماء الأدوية (Insert)"
        End If
    End Sub
    Private Sub LoadContext()
        ' Shows the patient, the admission number and the doctor above the grid.
        Try
            ' Encounter mode has no bill row, so names come from the patient and doctor ids; bill
            ' mode joins them through the bill. All four parameters are added whichever statement
            ' runs.
            Dim stmt = If(EncounterMode,
                "SELECT (SELECT TOP(1) SickName FROM dbo.TblSick WHERE SickNo=@sick) AS SickName," &
                "(SELECT TOP(1) DocName FROM dbo.TblDoctor WHERE DocNo=@doc) AS DocName,@enter AS EnterNo",
                "SELECT s.SickName,d.DocName,ISNULL(k.EnterNo,0) AS EnterNo FROM dbo.TblKhedma k " &
                "LEFT JOIN dbo.TblSick s ON s.SickNo=k.SickNo LEFT JOIN dbo.TblDoctor d ON d.DocNo=k.DocNo WHERE k.FatoraID=@bill")
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString()),
                command As New SqlCommand(stmt, connection)
                command.Parameters.Add("@sick", SqlDbType.BigInt).Value = SickNo
                command.Parameters.Add("@doc", SqlDbType.BigInt).Value = DocNo
                command.Parameters.Add("@enter", SqlDbType.BigInt).Value = EnterNo
                command.Parameters.Add("@bill", SqlDbType.BigInt).Value = FatNo
                connection.Open()
                Using reader = command.ExecuteReader()
                    If reader.Read() Then
                        ' The admission number is appended to the patient name only when greater
                        ' than zero.
                        Dim enter = CLng(OBJ.ToDec(reader("EnterNo")))
                        PatientText.Text = Convert.ToString(reader("SickName")).Trim &
                            If(enter > 0, "   |   دخول رقم " & enter.ToString(Globalization.CultureInfo.InvariantCulture), "")
                        DoctorText.Text = Convert.ToString(reader("DocName")).Trim
                    End If
                End Using
            End Using
        Catch
            ' Context is decoration; the form still works without it.
        End Try
    End Sub

    Private Sub LoadLookups()
        ' Dose/Route are written freely, so their pickers only offer past values;
        ' a never-seen value can still be typed.
        FillCombo(DoseCombo, "SELECT DISTINCT TOP(300) LTRIM(RTRIM(CONVERT(nvarchar(200),Dose))) AS V FROM dbo.TblPresDose WHERE Dose IS NOT NULL ORDER BY V")
        FillCombo(RouteCombo, "SELECT DISTINCT TOP(300) LTRIM(RTRIM(CONVERT(nvarchar(200),Route))) AS V FROM dbo.TblPresRoute WHERE Route IS NOT NULL ORDER BY V")

        If structuredMode Then
            ' In structured mode the pickers list every frequency and duration option;
            ' the lookup tables give each one its numbers for the schedule math.
            Try
                ' Each lookup row pairs the text shown with its numbers (frequency code, times per
                ' day, duration days), which ApplyFrequencyAndDuration and LineStatusText read.
                frequencyLookup = MedicalPrescriptionService.ReadFrequencies(MedicalClinicalSql.ConnectionString())
                durationLookup = MedicalPrescriptionService.ReadDurations(MedicalClinicalSql.ConnectionString())
                FrequencyCombo.Items.Clear()
                For Each row As DataRow In frequencyLookup.Rows
                    Dim text = Convert.ToString(row("Frquency")).Trim
                    ' Blank and duplicate texts are skipped, so each option appears once.
                    If text <> "" AndAlso Not FrequencyCombo.Items.Contains(text) Then FrequencyCombo.Items.Add(text)
                Next
                DurationCombo.Items.Clear()
                For Each row As DataRow In durationLookup.Rows
                    Dim text = Convert.ToString(row("Duration")).Trim
                    If text <> "" AndAlso Not DurationCombo.Items.Contains(text) Then DurationCombo.Items.Add(text)
                Next
            Catch ex As Exception
                ' On failure the lookups may stay Nothing; frequencies then count as unknown and
                ' durations are read only from their text in ResolveDays.
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmPrescription.LoadLookups", "تعذر تحميل قوائم التكرار والمدة: " & ex.Message)
            End Try
        Else
            FillCombo(FrequencyCombo, "SELECT DISTINCT TOP(300) LTRIM(RTRIM(CONVERT(nvarchar(200),Frquency))) AS V FROM dbo.TblPresFrquency WHERE Frquency IS NOT NULL ORDER BY V")
            FillCombo(DurationCombo, "SELECT DISTINCT TOP(300) LTRIM(RTRIM(CONVERT(nvarchar(200),Duration))) AS V FROM dbo.TblPresDuration WHERE Duration IS NOT NULL ORDER BY V")
        End If
    End Sub

    Private Shared Sub FillCombo(combo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox, sql As String)
        ' Cleared before the query, so a failure leaves an empty list instead of stale items.
        combo.Items.Clear()
        Try
            Using connection As New SqlConnection(MedicalClinicalSql.ConnectionString()),
                command As New SqlCommand(sql, connection)
                connection.Open()
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim value = Convert.ToString(reader(0)).Trim
                        If value <> "" Then combo.Items.Add(value)
                    End While
                End Using
            End Using
        Catch
            ' Lists are a convenience; an empty list still permits typing.
        End Try
    End Sub
    Private Sub ShowGuidance()
        ' Three cases: empty grid, structured mode with a count of lines that still need input,
        ' and plain mode with a blank status line.
        If GridDt.Rows.Count = 0 Then
            StatusLabel.Text = If(structuredMode,
                "ابدأ بـ «إضافة أدوية» (Insert) لاختيار عدة أدوية، ثم حدد لكل دواء الجرعة والطريق والتكرار والمدة، ثم «حفظ» (F10).",
                "ابدأ بـ «إضافة أدوية» (Insert)، ثم حدد الجرعة والطريق والتكرار والمدة؛ تُحفظ الوصفة عند الإغلاق.")
            Return
        End If
        If structuredMode Then
            Dim pending = CountIncompleteLines()
            StatusLabel.Text = If(pending > 0,
                pending.ToString(Globalization.CultureInfo.CurrentCulture) & " دواء يحتاج تحديد التكرار أو المدة ليدخل جدول العلاج.",
                "الوصفة مكتملة؛ أي تعديل يُحفظ بـ «حفظ» (F10) فيتحدث جدول العلاج وطلب الصيدلية.")
            Return
        End If
        StatusLabel.Text = ""
    End Sub
    Private Sub FrmPrescription_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' save_pres returns True when there is nothing to save or the form never loaded, so such
        ' forms close without a prompt. On failure the form stays open unless the user chooses to
        ' discard.
        If Not save_pres() Then
            e.Cancel = XtraMessageBox.Show(Me, "تعذر الحفظ. هل تريد تجاهل التعديلات غير المحفوظة وإغلاق الوصفة؟",
                                           "إغلاق الوصفة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                                           MessageBoxDefaultButton.Button2) <> DialogResult.Yes
        End If

    End Sub
    Private Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        ' Only a right-button press or a call with no mouse arguments (Click, F12) gets past this
        ' test; a left press prints through the Click event instead.
        If e Is Nothing OrElse e.Button = MouseButtons.Right Then
            Try
                If Not IsNothing(UserDr) Then
                    If Not SilaPermissionEvaluator.CanExecuteResource(
                        "hospital.prescription", "Print",
                        OBJ.ToDec(UserDr("BarHospitalDoctorCard")) <> 0) Then
                        XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                ' Print only what is saved: an unsaved grid may be missing lines.
                If Not prescriptionLoaded OrElse Not save_pres() Then Exit Sub

                ' Bill query: joins each live line to the bill, patient, clinic and doctor,
                ' excluding deleted ones.
                Dim prescription_query As String =
                    "SELECT b.SaveDate AS PrescriptionDate,a.*,b.*,c.*,d.*,e.* " &
                    "FROM TblPresVisit a " &
                    "JOIN TblKhedma b ON a.FatoraID=b.FatoraID " &
                    "JOIN TblSick c ON b.SickNo =c.SickNo " &
                    "JOIN TblEiada d ON b.EiadaNo =d.EiadaNo " &
                    "JOIN TblDoctor e ON b.DocNo =e.DocNo " &
                    "WHERE ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND ISNULL(e.Del,0)<>1 " &
                    "AND ISNULL(a.Del,0)=0 AND a.FatoraID=" & FatNo

                ' Encounter lines have no bill row, so the header supplies patient, clinic, doctor
                ' and date, and clinic and doctor are LEFT JOINs so a missing one still prints.
                If EncounterMode Then
                    ' Empty Examination/UltraSound columns stand in for the visit fields the report binds.
                    prescription_query = "SELECT p.SaveDate AS PrescriptionDate,a.*," &
                        "CONVERT(nvarchar(max),N'') AS Examination,CONVERT(nvarchar(max),N'') AS UltraSound,c.*," &
                        "d.EiadaName,e.DocName FROM TblPresVisit a " &
                        "JOIN TblMedicalPrescription p ON p.PrescriptionID=a.PrescriptionID " &
                        "JOIN TblSick c ON p.SickNo=c.SickNo " &
                        "LEFT JOIN TblEiada d ON d.EiadaNo=p.EiadaNo AND ISNULL(d.Del,0)<>1 " &
                        "LEFT JOIN TblDoctor e ON e.DocNo=p.DocNo AND ISNULL(e.Del,0)<>1 " &
                        "WHERE p.Del=0 AND ISNULL(c.Del,0)<>1 AND a.FatoraID IS NULL AND ISNULL(a.Del,0)=0 " &
                        "AND a.PrescriptionID=" & chosenPrescriptionNo.ToString(Globalization.CultureInfo.InvariantCulture) &
                        " ORDER BY a.IDNumber"
                End If

                Dim prescription_datalist As DataTable = OBJ.GetDataTable(prescription_query)

                ' Nothing saved to print, so it returns without a message.
                If prescription_datalist.Rows.Count = 0 Then Exit Sub

                Dim Settings As New System.Drawing.Printing.PrinterSettings
                Dim DefaultPrinter As String = Settings.PrinterName

                Dim Report As New Rpt_prescription_A5

                VelratoReportBranding.ApplyFooter(Report)
                Report.DataSource = prescription_datalist
                Report.PrinterName = DefaultPrinter

                ' Age is computed from the patient's birth date and stored months as of today,
                ' through VelratoPatientAge.
                Dim age_query = "SELECT BirthDate FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(prescription_datalist.Rows(0)("SickNo"))
                Dim AgeMonths = OBJ.GetValue("SELECT AgeMonths FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(prescription_datalist.Rows(0)("SickNo")), "AgeMonths")
                Report.Parameters("age").Value = VelratoPatientAge.PrintParameter(OBJ.GetValue(age_query, "BirthDate"), AgeMonths, Now.Date)

                ' Builds the Rx text one medicine per line, fields separated by four spaces, e.g.
                ' name, dose, route, frequency and duration of each row in query order.
                Dim prescription As String = "Rx:" & vbNewLine

                For i = 0 To prescription_datalist.Rows.Count - 1
                    Dim line = prescription_datalist.Rows(i)("MedicationName") & "    " & prescription_datalist.Rows(i)("Dose") & "    " & prescription_datalist.Rows(i)("Route") & "    " & prescription_datalist.Rows(i)("Frquency") & "    " & prescription_datalist.Rows(i)("Duration")
                    prescription = prescription & line & vbNewLine
                Next
                ' One medicine per line
                Report.Parameters("Prescription").Value = prescription
                Report.Parameters("UserName").Value = User
                Report.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
                Report.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
                Report.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
                Report.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")


                ' History is keyed by the encounter in encounter mode and by the bill otherwise.
                Dim PRIMARYKEY = If(EncounterMode, OBJ.ToDec(EncounterID), OBJ.ToDec(FatNo))
                Dim CaptionText = If(EncounterMode, "للمتابعة رقم [ ", "للفاتورة رقم [ ")
                ' No mouse arguments means Click or F12, which print directly to the default
                ' printer; a right press opens a preview.
                If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                    '  Printing directly to printer
                    Report.PrinterName = DefaultPrinter

                    Dim Tool As New DevExpress.XtraReports.UI.ReportPrintTool(Report, False)
                    Tool.Print(DefaultPrinter)

                    ' To create a history row 

                    SetUserHistory(0, PRIMARYKEY, "طباعة وصفة طبية", "طباعة وصفة طبية " & CaptionText & PRIMARYKEY & " ]  عند الساعة: " & Now & " ")
                ElseIf e.Button = MouseButtons.Right Then

                    ' Open the report and decide whether to print it or not
                    Report.CreateDocument()
                    FrmReport.docViewer.DocumentSource = Report
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()

                    ' To create a history row 

                    SetUserHistory(0, PRIMARYKEY, "عرض وصفة طبية", "عرض وصفة طبية " & CaptionText & PRIMARYKEY & " ]  عند الساعة: " & Now & " ")
                End If

            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmPrescription.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Passing Nothing makes the handler print directly.
        BtnPrint_MouseDown(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Clears by saving an empty grid; if the save fails, the previous table goes back on the grid
    ''' so nothing on screen is lost.
    ''' </summary>
    Private Sub btn_clear_Click(sender As Object, e As EventArgs) Handles btn_clear.Click
        If prescriptionLoaded AndAlso XtraMessageBox.Show(Me, "هل تريد مسح أدوية هذه الوصفة؟", "مسح الوصفة",
                                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim oldTable = GridDt
            GridDt = oldTable.Clone
            GridControl1.DataSource = GridDt
            If save_pres() Then
                oldTable.Dispose()
                doc_note.Text = ""
                ShowGuidance()
            Else
                ' The clear was rolled back; put the previous content back on the grid.
                GridDt.Dispose()
                GridDt = oldTable
                GridControl1.DataSource = GridDt
            End If
        End If
    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If prescriptionLoaded Then
            Dim before = savedPrescriptionText
            ' An unchanged snapshot after a successful save means save_pres found nothing to
            ' write, so the status says no new changes instead of the save message.
            If save_pres() AndAlso before = savedPrescriptionText Then _
                StatusLabel.Text = "لا تعديلات جديدة؛ الوصفة محفوظة."
        End If
    End Sub
    ''' <summary>
    ''' Plain mode adds from the medication name list; structured mode uses the pharmacy picker,
    ''' skipping items already on the prescription and naming them in the status.
    ''' </summary>
    Private Sub BtnAddMedicines_Click(sender As Object, e As EventArgs) Handles BtnAddMedicines.Click
        If Not prescriptionLoaded Then Return
        If Not structuredMode Then
            AddFromMedicationNames()
            Return
        End If

        GridView1.CloseEditor()
        Using picker As New FrmMedicinePicker
            ' The doctor is passed to the picker, from the bill when the form has none.
            picker.DocNo = ResolveDocNo()
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim added = 0
            Dim already As New List(Of String)
            For Each medicine In picker.SelectedMedicines
                If LineHasItem(medicine.ItemID) Then
                    already.Add(medicine.ItemName)
                Else
                    AddLine(medicine.ItemName, "", medicine.ItemID)
                    added += 1
                End If
            Next
            FocusFirstIncompleteLine()
            StatusLabel.Text = "أُضيف " & added.ToString(Globalization.CultureInfo.CurrentCulture) & " دواء؛ حدد لكل دواء الجرعة والطريق والتكرار والمدة ثم «حفظ» (F10)." &
                If(already.Count > 0, "  موجود مسبقًا: " & String.Join("، ", already) & ".", "")
        End Using
    End Sub

    Private Sub BtnAddOther_Click(sender As Object, e As EventArgs) Handles BtnAddOther.Click
        If Not prescriptionLoaded Then Return
        AddFromMedicationNames()
    End Sub

    ''' <summary>Adds a medicine from the TblPresName list (outside the pharmacy stock).</summary>
    Private Sub AddFromMedicationNames()
        GridView1.CloseEditor()
        Using otherMedicine As New FrmSearchListEditor
            otherMedicine.Frm_load = 1
            otherMedicine.ItemCaption = "دواء خارج المخزون"
            otherMedicine.View.Columns.ColumnByName("colName").Caption = "Medication Name"
            otherMedicine.Query = "SELECT i=0, MedicationId AS no, MedicationName AS name, ISNULL(Del,0) AS Del FROM TblPresName WHERE ISNULL(Del,0)<>1"
            otherMedicine.Tbl_Name = "TblPresName"
            otherMedicine.Col_Id = "MedicationId"
            otherMedicine.Col_Name = "MedicationName"
            otherMedicine.InUseQuery = "SELECT TOP(1) FatoraID FROM TblPresVisit WHERE MedicationId={0}"
            otherMedicine.ShowDialog(Me)

            ' A blank returned name means the dialog was closed without a choice.
            If String.IsNullOrWhiteSpace(otherMedicine.ReturnedName) Then Return
            AddLine(otherMedicine.ReturnedName.Trim,
                    If(otherMedicine.ReturnedNo > 0, otherMedicine.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture), ""),
                    0)
        End Using
        FocusFirstIncompleteLine()
    End Sub

    Private Function ResolveDocNo() As Long
        If DocNo > 0 Then Return DocNo
        ' Zero when neither the form nor the bill gives a doctor.
        If FatNo > 0 Then Return OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(DocNo,0) AS DocNo FROM TblKhedma WHERE FatoraID=" & FatNo, "DocNo"))
        Return 0
    End Function
    Private Function LineHasItem(itemId As Long) As Boolean
        ' Item ids of zero or less never count as duplicates, so out-of-stock lines can repeat.
        If itemId <= 0 OrElse Not GridDt.Columns.Contains("PresItemID") Then Return False
        For Each row As DataRow In GridDt.Rows
            If row.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(row("PresItemID")) AndAlso CLng(row("PresItemID")) = itemId Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Adds one blank-field line scoped like the form, with the shared note and save stamps for the
    ''' columns the table has.
    ''' </summary>
    Private Sub AddLine(name As String, medicationId As String, itemId As Long)
        Dim row As DataRow = GridDt.NewRow
        If EncounterMode Then
            row("FatoraID") = DBNull.Value
        Else
            row("FatoraID") = FatNo
        End If
        ' An empty id is stored as NULL, e.g. the structured picker passes "" because those lines
        ' are identified by PresItemID.
        row("MedicationId") = If(medicationId = "", CObj(DBNull.Value), medicationId)
        row("MedicationName") = name
        row("Dose") = ""
        row("Route") = ""
        row("Frquency") = ""
        row("Duration") = ""
        row("DocNote") = doc_note.Text.Trim
        If GridDt.Columns.Contains("SaveUser") Then row("SaveUser") = MedicalClinicalSql.UserNo()
        If GridDt.Columns.Contains("SaveDate") Then row("SaveDate") = Today
        If GridDt.Columns.Contains("SaveTime") Then row("SaveTime") = Now.TimeOfDay

        ' Structured lines get a new key, and stock lines get their item id with quantity 1.
        If structuredMode Then
            ' The start date belongs to the line (it can differ per medicine), so the line
            ' itself is stamped here, starting at the form's treatment start time.
            Dim lineKey = Guid.NewGuid()
            row("PresLineKey") = lineKey
            unsavedLines.Add(lineKey)
            If itemId > 0 Then
                row("PresItemID") = itemId
                row("PresQuantity") = 1D
            End If

            ' Example: a treatment start of 08:30:45 stores the date and 08:30, seconds dropped;
            ' with no start set, the current time is used.
            Dim lineStart = Now
            If Not TreatmentStart.EditValue Is Nothing AndAlso Not IsDBNull(TreatmentStart.EditValue) Then
                lineStart = CDate(TreatmentStart.EditValue)
            End If
            If GridDt.Columns.Contains("PresStartDate") AndAlso GridDt.Columns.Contains("PresStartTime") Then
                row("PresStartDate") = lineStart.Date
                row("PresStartTime") = New TimeSpan(lineStart.Hour, lineStart.Minute, 0)
            End If
        End If

        GridDt.Rows.Add(row)
        GridControl1.RefreshDataSource()
    End Sub

    ''' <summary>Opens the editor on the first line still missing a dose, frequency or
    ''' duration; otherwise focus lands on the last line.</summary>
    Private Sub FocusFirstIncompleteLine()
        ' Checks dose, then frequency, then duration on each line in view order; route is not
        ' checked, and as-needed or one-time frequencies need no duration.
        For handle As Integer = 0 To GridView1.RowCount - 1
            Dim row = GridView1.GetDataRow(handle)
            If row Is Nothing Then Continue For
            Dim target As GridColumn = Nothing
            If row("Dose").ToString.Trim = "" Then
                target = G_Dose
            ElseIf row("Frquency").ToString.Trim = "" Then
                target = G_Frquency
            ElseIf row("Duration").ToString.Trim = "" AndAlso Not IsAsNeededOrStat(row) Then
                target = G_Duration
            End If
            If target IsNot Nothing Then
                GridControl1.Select()
                GridView1.FocusedRowHandle = handle
                GridView1.FocusedColumn = target
                GridView1.ShowEditor()
                Return
            End If
        Next
        ' Every line is complete, so focus goes to the last line.
        GridControl1.Select()
        GridView1.MoveLast()
    End Sub
    ''' <summary>
    ''' Matches the typed text against either the frequency text or its code, ignoring case; the
    ''' first matching lookup row wins.
    ''' </summary>
    Private Function FindFrequency(text As String) As DataRow
        If frequencyLookup Is Nothing OrElse String.IsNullOrWhiteSpace(text) Then Return Nothing
        Dim wanted = text.Trim
        For Each row As DataRow In frequencyLookup.Rows
            If String.Equals(Convert.ToString(row("Frquency")).Trim, wanted, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(Convert.ToString(row("FrequencyCode")).Trim, wanted, StringComparison.OrdinalIgnoreCase) Then Return row
        Next
        Return Nothing
    End Function
    Private Function IsAsNeededOrStat(line As DataRow) As Boolean
        Dim freqRow = FindFrequency(line("Frquency").ToString)
        ' True only for a known frequency flagged as as-needed or one-time; unknown text gives
        ' False.
        Return freqRow IsNot Nothing AndAlso (CInt(freqRow("IsAsNeeded")) = 1 OrElse CInt(freqRow("IsStat")) = 1)
    End Function
    ''' <summary>
    ''' A duration lookup row with positive DurationDays wins; otherwise 1 to 3 digits with an
    ''' optional unit are parsed from the text. Examples: "5" gives 5, "2 weeks" 14, "3 months" 90,
    ''' "1000" 0 because four digits fail the pattern.
    ''' </summary>
    Private Function ResolveDays(text As String) As Integer
        If String.IsNullOrWhiteSpace(text) Then Return 0
        Dim wanted = text.Trim
        If durationLookup IsNot Nothing Then
            For Each row As DataRow In durationLookup.Rows
                If String.Equals(Convert.ToString(row("Duration")).Trim, wanted, StringComparison.OrdinalIgnoreCase) _
                    AndAlso CInt(row("DurationDays")) > 0 Then Return CInt(row("DurationDays"))
            Next
        End If
        Dim match = System.Text.RegularExpressions.Regex.Match(wanted, "^\s*(\d{1,3})\s*([^\d\s].*)?$")
        If Not match.Success Then Return 0
        Dim count = Integer.Parse(match.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
        Dim unit = match.Groups(2).Value.Trim.ToLowerInvariant
        ' The unit is tested by its first Latin letter or Arabic words: d or day words give days,
        ' w or week words times 7, m or month words times 30, anything else 0.
        If unit = "" OrElse unit.StartsWith("d") OrElse unit.Contains("يوم") OrElse unit.Contains("أيام") OrElse unit.Contains("ايام") Then Return count
        If unit.StartsWith("w") OrElse unit.Contains("أسبوع") OrElse unit.Contains("اسبوع") OrElse unit.Contains("أسابيع") OrElse unit.Contains("اسابيع") Then Return count * 7
        If unit.StartsWith("m") OrElse unit.Contains("شهر") OrElse unit.Contains("أشهر") OrElse unit.Contains("اشهر") Then Return count * 30
        Return 0
    End Function

    ''' <summary>
    ''' Runs before each save: gives keyless lines a key, recomputes frequency and duration numbers
    ''' from the current texts, and stamps a missing start with the treatment start.
    ''' </summary>
    Private Sub PrepareStructuredRows()
        Dim lineStart = Now
        If Not TreatmentStart.EditValue Is Nothing AndAlso Not IsDBNull(TreatmentStart.EditValue) Then
            lineStart = CDate(TreatmentStart.EditValue)
        End If
        For Each row As DataRow In GridDt.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            If IsDBNull(row("PresLineKey")) Then
                Dim lineKey = Guid.NewGuid()
                row("PresLineKey") = lineKey
                unsavedLines.Add(lineKey)
            End If
            ApplyFrequencyAndDuration(row)
            If IsDBNull(row("PresStartDate")) Then
                row("PresStartDate") = lineStart.Date
                row("PresStartTime") = New TimeSpan(lineStart.Hour, lineStart.Minute, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' An unknown frequency clears the code and times per day; zero times per day or zero days are
    ''' stored as NULL instead of 0.
    ''' </summary>
    Private Sub ApplyFrequencyAndDuration(row As DataRow)
        Dim freqRow = FindFrequency(row("Frquency").ToString)
        If freqRow Is Nothing Then
            row("PresFrequencyCode") = DBNull.Value
            row("PresTimesPerDay") = DBNull.Value
        Else
            Dim code = Convert.ToString(freqRow("FrequencyCode")).Trim
            row("PresFrequencyCode") = If(code <> "", CType(code, Object), DBNull.Value)
            Dim timesPerDay = CInt(freqRow("TimesPerDay"))
            row("PresTimesPerDay") = If(timesPerDay > 0, CType(timesPerDay, Object), DBNull.Value)
        End If
        Dim days = ResolveDays(row("Duration").ToString)
        row("PresDurationDays") = If(days > 0, CType(days, Object), DBNull.Value)
    End Sub
    ''' <summary>Wording of the line state shown in the status column.</summary>
    Private Function LineStatusText(row As DataRow) As String
        If row Is Nothing Then Return ""
        If Not structuredMode Then Return ""
        Dim fromStock As String = If(Not GridDt.Columns.Contains("PresItemID") OrElse IsDBNull(row("PresItemID")) OrElse CLng(row("PresItemID")) <= 0, " • خارج المخزون", "")

        Dim freqText = row("Frquency").ToString.Trim
        If freqText = "" Then Return "حدد التكرار" & fromStock

        Dim freqRow = FindFrequency(freqText)
        If freqRow Is Nothing Then Return "تكرار غير معروف: اختر من القائمة" & fromStock
        If CInt(freqRow("IsAsNeeded")) = 1 Then Return "عند الحاجة (بلا مواعيد)" & fromStock
        If CInt(freqRow("IsStat")) = 1 Then Return "جرعة واحدة فورًا" & fromStock


        Dim days = ResolveDays(row("Duration").ToString)
        If days <= 0 Then Return "حدد المدة" & fromStock
        Return (CInt(freqRow("TimesPerDay")) * days).ToString(Globalization.CultureInfo.CurrentCulture) & " جرعة" & fromStock
    End Function
    Private Function LineNeedsInput(row As DataRow) As Boolean
        ' Relies on the status wording: the two prefixes tested here must stay identical to the
        ' first words of the messages in LineStatusText.
        Dim status = LineStatusText(row)
        Return status.StartsWith("حدد", StringComparison.Ordinal) OrElse status.StartsWith("تكرار غير معروف", StringComparison.Ordinal)
    End Function

    Private Function CountIncompleteLines() As Integer
        Dim count = 0
        For Each row As DataRow In GridDt.Rows
            If row.RowState <> DataRowState.Deleted AndAlso LineNeedsInput(row) Then count += 1
        Next
        Return count
    End Function
    Private Sub GridView1_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        If e.Column Is G_StartAt Then
            HandleStartAtData(e)
            Return
        End If
        If e.IsGetData Then
            If e.Column Is G_LineNo Then
                ' Numbers follow the row handle, so they match the view's current order and start
                ' at 1.
                e.Value = GridView1.GetRowHandle(e.ListSourceRowIndex) + 1
            ElseIf e.Column Is G_LineStatus Then
                ' Resolve the line from the list source row index.
                Dim dataView = TryCast(GridView1.DataSource, DataView)
                Dim line As DataRow = Nothing
                If dataView IsNot Nothing AndAlso e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < dataView.Count Then
                    line = dataView(e.ListSourceRowIndex).Row
                End If
                If line Is Nothing AndAlso e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < GridDt.Rows.Count Then _
                    line = GridDt.Rows(e.ListSourceRowIndex)
                e.Value = LineStatusText(line)
            End If
        End If
    End Sub

    ''' <summary>The dose start is two columns (PresStartDate/Time); this unbound column
    ''' edits them as one date and time.</summary>
    Private Sub HandleStartAtData(e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
        If Not structuredMode OrElse Not GridDt.Columns.Contains("PresStartDate") OrElse Not GridDt.Columns.Contains("PresStartTime") Then Return
        Dim dataView = TryCast(GridView1.DataSource, DataView)
        Dim line As DataRow = Nothing
        If dataView IsNot Nothing AndAlso e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < dataView.Count Then
            line = dataView(e.ListSourceRowIndex).Row
        End If
        If line Is Nothing AndAlso e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < GridDt.Rows.Count Then _
            line = GridDt.Rows(e.ListSourceRowIndex)
        If line Is Nothing Then Return
        If e.IsGetData Then
            If IsDBNull(line("PresStartDate")) Then
                e.Value = DBNull.Value
            Else
                Dim startAt = Convert.ToDateTime(line("PresStartDate"), Globalization.CultureInfo.InvariantCulture).Date
                If Not IsDBNull(line("PresStartTime")) Then startAt = startAt.Add(DirectCast(line("PresStartTime"), TimeSpan))
                e.Value = startAt
            End If
        ElseIf e.IsSetData Then
            If e.Value Is Nothing OrElse IsDBNull(e.Value) Then
                line("PresStartDate") = DBNull.Value
                line("PresStartTime") = DBNull.Value
            Else
                Dim startAt = CDate(e.Value)
                line("PresStartDate") = startAt.Date
                line("PresStartTime") = New TimeSpan(startAt.Hour, startAt.Minute, 0)
            End If
        End If
    End Sub
    Private Sub GridView1_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        If e.Column Is G_Dose OrElse e.Column Is G_Route OrElse e.Column Is G_Frquency OrElse e.Column Is G_Duration OrElse e.Column Is G_MedicationName Then
            ' U+200E is the Unicode left-to-right mark; prefixing it keeps Latin medicine text in
            ' left-to-right order inside this right-to-left form, and the check stops it being
            ' added twice.
            If Not String.IsNullOrEmpty(e.DisplayText) AndAlso e.DisplayText(0) <> ChrW(&H200E) Then
                e.DisplayText = ChrW(&H200E) & e.DisplayText
            End If
        End If
    End Sub
    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Lines that still need input show their status in the skin's warning color.
        If e.Column Is G_LineStatus AndAlso structuredMode AndAlso LineNeedsInput(GridView1.GetDataRow(e.RowHandle)) Then _
            e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
    End Sub
    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' Recomputes the numbers as soon as frequency or duration changes, so the status and dose
        ' count refresh before any save.
        If structuredMode AndAlso e.Column IsNot Nothing AndAlso (e.Column Is G_Frquency OrElse e.Column Is G_Duration) Then
            Dim row = GridView1.GetDataRow(e.RowHandle)
            If row IsNot Nothing Then ApplyFrequencyAndDuration(row)
            GridView1.RefreshRow(e.RowHandle)
        End If
    End Sub
    Private Sub GridView1_CustomDrawEmptyForeground(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles GridView1.CustomDrawEmptyForeground
        ' The hint is drawn only on an empty grid of a loaded prescription, centered
        ' right-to-left.
        If GridView1.RowCount > 0 OrElse Not prescriptionLoaded Then Return
        Dim text = "لا أدوية في الوصفة بعد؛ اضغط «إضافة أدوية» (Insert)."
        Using format As New Drawing.StringFormat() With {.Alignment = Drawing.StringAlignment.Center, .LineAlignment = Drawing.StringAlignment.Center, .FormatFlags = Drawing.StringFormatFlags.DirectionRightToLeft}
            e.Cache.DrawString(text, GridControl1.Font, e.Cache.GetSolidBrush(DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText), e.Bounds, format)
        End Using
        e.Handled = True
    End Sub

    ''' <summary>Delete removes the focused line when no cell is being edited;
    ''' Insert opens the medicine picker.</summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' Delete while a cell is open stays with the editor, so removing text does not remove the
        ' line.
        If e.KeyCode = Keys.Delete AndAlso Not GridView1.IsEditing Then
            DeleteFocusedLine()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Insert Then
            BtnAddMedicines.PerformClick()
            e.Handled = True
        End If
    End Sub


    Private Sub BtnDeleteLine_Click(sender As Object, e As EventArgs) Handles BtnDeleteLine.Click
        DeleteFocusedLine()
    End Sub
    ''' <summary>
    ''' Deletes the row and accepts at once, so it leaves GridDt entirely; the stored line
    ''' disappears at the next save, which rewrites the scope from the remaining rows.
    ''' </summary>
    Private Sub DeleteFocusedLine()
        If Not prescriptionLoaded OrElse GridView1.FocusedRowHandle < 0 Then Return
        Dim row = GridView1.GetFocusedDataRow
        If row Is Nothing Then Return
        Dim name = row("MedicationName").ToString.Trim
        GridView1.CloseEditor()
        row.Delete()
        GridDt.AcceptChanges()
        GridView1.RefreshData()
        StatusLabel.Text = "حُذف «" & name & "» من الوصفة؛ يثبت الحذف عند «حفظ» أو الإغلاق."

    End Sub
    Private Sub doc_note_EditValueChanged(sender As Object, e As EventArgs) Handles doc_note.EditValueChanged
        ' Copies the note into every line, so all lines carry one note; AddLine gives later lines
        ' the same text.
        For i = 0 To GridDt.Rows.Count - 1
            GridDt.Rows(i)("DocNote") = doc_note.Text.Trim
        Next
    End Sub

    Private Sub SetupQuickMedicineLine()
        ' Type-ahead lookup over the medicine catalogue; Enter adds the matched medicine.
        VelratoQuickEntry.ConfigureSuggestLookup(QuickMedicineLookup,
            "اكتب جزءًا من اسم الدواء (عربي أو إنجليزي) أو كوده...",
            New LookUpColumnInfo("DisplayName", "الدواء", 320),
            New LookUpColumnInfo("OtherName", "الاسم الآخر", 200),
            New LookUpColumnInfo("ItemCode", "الكود", 80))
        ' Suggest lookup over the medicines; Enter adds the match or opens the medicines window,
        ' and Enter on the last grid column moves on to the next entry.
        AddHandler QuickMedicineWindow.Click, Sub() OpenMedicinesWindow()
        ' Enter adds the matched medicine; otherwise the medicines window opens.
        VelratoQuickEntry.AttachEnter(QuickMedicineLookup,
                  AddressOf AddQuickMedicineFromEditor,
                  AddressOf OpenMedicinesWindow,
                  AddressOf OpenMedicinesWindow)

        ' Dose, route, frequency and duration cells open their pickers automatically.
        VelratoQuickEntry.AttachAutoPopup(GridView1, G_Dose, G_Route, G_Frquency, G_Duration)
        ' Empty grid: Enter in the grid opens the medicines window.
        VelratoQuickEntry.AttachEmptyEnterOpensSearch(GridControl1, GridView1, G_MedicationName, AddressOf OpenMedicinesWindow)

        ' Enter on the last column: on the last line opens the medicines window, otherwise returns to the quick entry.
        VelratoQuickEntry.AttachLastColumnEnterReturnsToEntry(GridControl1, GridView1, Sub()
                                                                                        ' On the last line Enter opens the medicines window;
                                                                                        ' on earlier lines it goes back to the quick entry
                                                                                        ' box.
                                                                                        If GridView1.FocusedRowHandle = GridView1.RowCount - 1 Then
                                                                                            OpenMedicinesWindow()
                                                                                        ElseIf QuickMedicinePanel.Visible AndAlso QuickMedicinePanel.Enabled Then
                                                                                            QuickMedicineLookup.Focus()
                                                                                        End If
                                                                                    End Sub)
        ' Loaded last, after the handlers are attached.
        QuickMedicineLookup.Properties.DataSource = LoadQuickMedicines()
    End Sub

    ''' <summary>
    ''' Both modes return the same columns: ItemID, ItemName, ItemSecondName, ItemCode and
    ''' UsedCount, plus the display and search columns added below.
    ''' </summary>
    Private Function LoadQuickMedicines() As DataTable
        Dim table As New DataTable("QuickMedicines")
        Try
            Using conn As New SqlConnection(MedicalClinicalSql.ConnectionString())
                conn.Open()
                Dim query As String
                Dim rootCategoryId As Long
                If structuredMode Then
                    ' Pharmacy catalogue, most-prescribed first.
                    rootCategoryId = MedicalPrescriptionService.PharmacyRootCategoryID(MedicalClinicalSql.ConnectionString())
                    ' Structured mode lists active, payable, non-room pharmacy items, ranked by
                    ' how often this doctor (or, with doctor 0, anyone) prescribed them; a root
                    ' category limits items to its descendant categories, otherwise ItemType 1 is
                    ' excluded.
                    query = "SELECT i.ItemID,ISNULL(i.ItemName,N'') AS ItemName,ISNULL(i.ItemSecondName,N'') AS ItemSecondName," &
                        "ISNULL(i.ItemCode,N'') AS ItemCode," &
                        "ISNULL((SELECT COUNT(*) FROM dbo.TblPresVisit v JOIN dbo.TblMedicalPrescription p " &
                        "ON p.PrescriptionID=v.PrescriptionID WHERE v.PresItemID=i.ItemID AND " &
                        "ISNULL(v.Del,0)=0 AND p.Del=0 AND (@doc=0 OR p.DocNo=@doc)),0) AS UsedCount " &
                        "FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopPay,0)=0 AND " &
                        "ISNULL(i.IsRoom,0)<>1" &
                        If(rootCategoryId > 0,
                           " AND i.ItemCategoryID IN (SELECT DescendantCategoryID FROM dbo.ViewItemCategoryClosure " &
                           "WHERE AncestorCategoryID=@root)",
                           " AND ISNULL(CONVERT(nvarchar(10),i.ItemType),N'0')<>N'1'") &
                        " ORDER BY UsedCount DESC,i.ItemName"
                Else
                    ' Other/free-text medicine catalogue.
                    query = "SELECT MedicationId AS ItemID,MedicationName AS ItemName," &
                        "CONVERT(nvarchar(200),N'') AS ItemSecondName,CONVERT(nvarchar(200),N'') AS ItemCode,0 AS UsedCount " &
                        "FROM dbo.TblPresName WHERE ISNULL(Del,0)<>1 ORDER BY MedicationName"
                End If
                Using cmd As New SqlCommand(query, conn), adapter As New SqlDataAdapter(cmd)
                    cmd.CommandTimeout = 30
                    ' Both parameters are always added; the plain query simply does not use them.
                    cmd.Parameters.Add("@root", SqlDbType.BigInt).Value = rootCategoryId
                    cmd.Parameters.Add("@doc", SqlDbType.BigInt).Value = ResolveDocNo()
                    adapter.Fill(table)
                End Using
            End Using
            table.Columns.Add("DisplayName", GetType(String))
            table.Columns.Add("OtherName", GetType(String))
            table.Columns.Add("SearchText", GetType(String))
            For Each row As DataRow In table.Rows
                Dim itemName = Convert.ToString(row("ItemName"), Globalization.CultureInfo.CurrentCulture).Trim
                Dim itemSecondName = Convert.ToString(row("ItemSecondName"), Globalization.CultureInfo.CurrentCulture).Trim
                ' Example: a blank ItemName with a second name "B" shows "B" and leaves OtherName
                ' blank; with both names present the first is shown and the second is the other
                ' name.
                Dim displayName = If(itemName.Length > 0, itemName, itemSecondName)
                row("DisplayName") = displayName
                row("OtherName") = If(String.Equals(displayName, itemName, StringComparison.CurrentCulture), itemSecondName, itemName)
                row("SearchText") = MedicalServiceSearchText.Build(itemName, itemSecondName, row("ItemCode"))
            Next
            table.AcceptChanges()
        Catch ex As Exception
            ' On failure the quick entry panel is hidden, so the user falls back to the add
            ' buttons.
            table.Clear()
            QuickMedicinePanel.Visible = False
            Trace.TraceWarning("Quick medicine list: " & ex.GetType().Name)
        End Try
        Return table
    End Function

    ''' <summary>
    ''' Adds the medicine matched in the quick lookup: a pharmacy item in structured mode, a
    ''' medication name id otherwise.
    ''' </summary>
    Private Sub AddQuickMedicineFromEditor()
        If IsDisposed OrElse Not prescriptionLoaded Then Return
        Dim medicineId = QuickMedicineLookup.EditValue
        If medicineId Is Nothing OrElse Convert.IsDBNull(medicineId) Then Return

        ' In structured mode the picked id is the pharmacy item; otherwise it is the medication name id.
        Dim itemId = Convert.ToInt64(medicineId, Globalization.CultureInfo.InvariantCulture)
        Dim source = TryCast(QuickMedicineLookup.Properties.DataSource, DataTable)
        ' The name is taken from the lookup's own rows; an id with no matching row adds nothing.
        Dim matchingRow = If(source Is Nothing, Nothing, source.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) Convert.ToInt64(row("ItemID"), Globalization.CultureInfo.InvariantCulture) = itemId))
        If matchingRow Is Nothing Then Return
        Dim medicineName = Convert.ToString(matchingRow("ItemName"), Globalization.CultureInfo.CurrentCulture).Trim
        If medicineName.Length = 0 Then Return

        Try
            ' Duplicates are refused only for stock items in structured mode.
            If structuredMode AndAlso LineHasItem(itemId) Then
                StatusLabel.Text = "«" & medicineName & "» موجود في الوصفة."
                Return
            End If
            If structuredMode Then
                AddLine(medicineName, "", itemId)
            Else
                AddLine(medicineName, itemId.ToString(Globalization.CultureInfo.InvariantCulture), 0)
            End If
            StatusLabel.Text = "أُضيف «" & medicineName & "»؛ حدد الجرعة والطريق والتكرار والمدة ثم «حفظ» (F10)."
        Finally
            QuickMedicineLookup.EditValue = Nothing
            If QuickMedicinePanel.Visible Then QuickMedicineLookup.Focus()
        End Try

        FocusFirstIncompleteLine()
    End Sub

    ''' <summary>
    ''' Reuses the add-button path, so mode and loaded checks apply, then returns focus to the quick
    ''' entry.
    ''' </summary>
    Private Sub OpenMedicinesWindow()
        If Not prescriptionLoaded Then Return
        BtnAddMedicines.PerformClick()
        If QuickMedicinePanel.Visible AndAlso QuickMedicinePanel.Enabled Then
            QuickMedicineLookup.Focus()
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Returning True stops the key here; Escape goes through Close, so FormClosing still
        ' saves.
        Select Case keyData
            Case Keys.F10
                BtnSave.PerformClick()
                Return True
            Case Keys.F12
                If BtnPrint.Enabled Then BtnPrint_MouseDown(BtnPrint, Nothing)
                Return True
            Case Keys.Insert
                ' Insert and Escape are left to an open cell editor.
                If Not GridView1.IsEditing Then
                    BtnAddMedicines.PerformClick()
                    Return True
                End If
            Case Keys.Escape
                ' Escape closes the form only when no cell is being edited.
                If Not GridView1.IsEditing Then
                    Close()
                    Return True
                End If
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
