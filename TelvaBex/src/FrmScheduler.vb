''' <summary>
''' Shows documents that have a delivery date as appointments in a full-week scheduler, and opens
''' the matching document form when one is double-clicked. The load handler sets up the view and
''' registers the FatoraID, DocumentType and DocumentWait custom field mappings before
''' LoadAppointments fills the storage. LoadAppointments clears and rebuilds every appointment from
''' the database, and it runs again after a form opened from the scheduler closes. The drawing
''' handler uses the DocumentWait field to colour appointments. The built-in edit dialog is
''' suppressed, so the double-click handler decides what opens, checks the user's permissions and
''' then reloads.
''' </summary>
Public Class FrmScheduler
    Public Sub LoadAppointments()
        ' Clearing first means each reload after an edit rebuilds the list rather than adding
        ' duplicates of the same documents.
        Me.SchedulerControl1.Storage.Appointments.Clear()

        ' Only rows whose sheet has DocumentType 1, that are not marked deleted and that have a
        ' delivery date are returned, so Convert.ToDateTime below never sees NULL. Each correlated
        ' subquery gives NULL when no tree, cost or garmetra row matches, and that NULL becomes an
        ' empty string in the subject.
        Dim I As Integer, Str As String = "SELECT a.FatoraID, a.DocumentType, DocumentWait, a.FatoraNote, a.TreeID" &
            ", (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName" &
            ", (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName" &
            ", (SELECT GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName" &
            ", DocumentDateTaslem FROM TblFatora a JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE s.DocumentType=1  " &
            " AND a.Del<>1 AND DocumentDateTaslem IS NOT NULL"
        Dim Dt As DataTable = OBJ.GetDataTable(Str)
        ' If the query returns Nothing or no rows, the scheduler stays empty because the storage
        ' was already cleared.
        If IsNothing(Dt) = False AndAlso Dt.Rows.Count > 0 Then
            For I = 0 To Dt.Rows.Count - 1
                Dim DrCar As DevExpress.XtraScheduler.Appointment = Me.SchedulerControl1.Storage.CreateAppointment(DevExpress.XtraScheduler.AppointmentType.Normal)
                ' The subject starts with the tree text and adds " | " plus the cost name, then
                ' the note, only when each is non-blank. For example, a blank cost and a note of
                ' "urgent" give "TreeText | urgent".
                DrCar.Subject = Dt.Rows(I).Item("TreeName").ToString
                If Dt.Rows(I).Item("TreeCostName").ToString.Trim <> "" Then
                    DrCar.Subject &= " | " & Dt.Rows(I).Item("TreeCostName").ToString
                End If
                If Dt.Rows(I).Item("FatoraNote").ToString.Trim <> "" Then
                    DrCar.Subject &= " | " & Dt.Rows(I).Item("FatoraNote").ToString
                End If
                ' The appointment starts at the delivery date-time. Its length is the EventTime
                ' setting in hours, so 10:00 with EventTime 2 ends at 12:00, and an EventTime of 0
                ' gives a zero-length appointment.
                DrCar.Start = Convert.ToDateTime(Dt.Rows(I).Item("DocumentDateTaslem"))
                DrCar.End = Convert.ToDateTime(Dt.Rows(I).Item("DocumentDateTaslem")).AddHours(OBJ.ToDec(ProgDr.Item("EventTime")))

                ' These fields carry the record keys that the double-click and drawing handlers
                ' read back. DocumentType here holds the sheet ID, not the category number.
                DrCar.CustomFields("FatoraID") = Dt.Rows(I).Item("FatoraID")
                DrCar.CustomFields("DocumentType") = Dt.Rows(I).Item("DocumentType")
                DrCar.CustomFields("DocumentWait") = Dt.Rows(I).Item("DocumentWait")
                Me.SchedulerControl1.Storage.Appointments.Add(DrCar)
            Next
        End If
    End Sub

    Private Sub FrmScheduler_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The view shows a full week, covers all 24 hours of each day and splits it into one-hour
        ' slots.
        Me.SchedulerControl1.ActiveViewType = DevExpress.XtraScheduler.SchedulerViewType.FullWeek
        Me.SchedulerControl1.Views.FullWeekView.VisibleTime.Start = TimeSpan.Zero 'Set the start time to midnight.
        Me.SchedulerControl1.Views.FullWeekView.VisibleTime.End = TimeSpan.FromHours(24.0)
        Me.SchedulerControl1.Views.FullWeekView.TimeScale = TimeSpan.FromMinutes(60.0)

        ' A new storage is created only when none is already attached, so the mapping and
        ' appointment calls below always have a target.
        If Me.SchedulerControl1.Storage Is Nothing Then
            Dim Storage As New DevExpress.XtraScheduler.SchedulerStorage()
            Me.SchedulerControl1.Storage = Storage
        End If
        ' The custom field mappings are registered before LoadAppointments assigns the custom
        ' fields.
        Me.SchedulerControl1.Storage.Appointments.CustomFieldMappings.Add(New DevExpress.XtraScheduler.AppointmentCustomFieldMapping("FatoraID", "FatoraID", DevExpress.XtraScheduler.FieldValueType.Integer))
        Me.SchedulerControl1.Storage.Appointments.CustomFieldMappings.Add(New DevExpress.XtraScheduler.AppointmentCustomFieldMapping("DocumentType", "DocumentType", DevExpress.XtraScheduler.FieldValueType.Integer))
        Me.SchedulerControl1.Storage.Appointments.CustomFieldMappings.Add(New DevExpress.XtraScheduler.AppointmentCustomFieldMapping("DocumentWait", "DocumentWait", DevExpress.XtraScheduler.FieldValueType.Integer))
        ' The visible range opens on the current date.
        Me.SchedulerControl1.Start = Date.Today
        Call LoadAppointments()
    End Sub

    Private Sub SchedulerControl1_AppointmentViewInfoCustomizing(sender As Object, e As DevExpress.XtraScheduler.AppointmentViewInfoCustomizingEventArgs) Handles SchedulerControl1.AppointmentViewInfoCustomizing
        Dim DrCar As DevExpress.XtraScheduler.Appointment = e.ViewInfo.Appointment
        ' Appointments without a DocumentWait value keep the default look. The waiting colour
        ' applies only when the converted value's text is "1".
        If Not DrCar.CustomFields("DocumentWait") Is Nothing Then
            If CStr(OBJ.ToDec(DrCar.CustomFields("DocumentWait"))) = "1" Then
                e.ViewInfo.Appearance.BackColor = Color.Orange
                e.ViewInfo.Appearance.ForeColor = Color.Black
                ' UseBackColor must be set for the orange back colour to take effect.
                e.ViewInfo.Appearance.Options.UseBackColor = True
            End If
        End If
    End Sub

    Private Sub SchedulerControl1_EditAppointmentFormShowing(sender As Object, e As DevExpress.XtraScheduler.AppointmentFormEventArgs) Handles SchedulerControl1.EditAppointmentFormShowing
        ' Marking the event handled stops the scheduler's own edit dialog, so a double-click only
        ' does what the mouse handler below does.
        e.Handled = True
    End Sub

    Private Sub SchedulerControl1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SchedulerControl1.MouseDoubleClick
        Try


            Dim hi As DevExpress.XtraScheduler.Drawing.SchedulerHitInfo
            ' Hit-testing at the click point tells an appointment apart from an empty time cell.
            hi = SchedulerControl1.ActiveView.ViewInfo.CalcHitInfo(e.Location, False)
            If hi.HitTest = DevExpress.XtraScheduler.Drawing.SchedulerHitTest.AppointmentContent Then
                ' TryCast with ?. yields Nothing when the hit info is not an appointment view,
                ' which ends the handler quietly.
                Dim _ap As DevExpress.XtraScheduler.Appointment = TryCast(hi.ViewInfo, DevExpress.XtraScheduler.Drawing.AppointmentViewInfo)?.Appointment
                If _ap Is Nothing Then
                    Exit Sub
                End If
                ' The custom fields are converted implicitly. A missing FatoraID becomes 0, and
                ' the check below treats that as no document to open.
                Dim FatoraID As Integer = _ap.CustomFields("FatoraID")
                Dim DocumentType As Integer = _ap.CustomFields("DocumentType")

                If FatoraID = 0 Then
                    Exit Sub
                End If
                ' The sheet ID is used to look up the sheet's category number, which picks the
                ' permission column and the form to open.
                Dim DocumentType_Number = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & DocumentType, "DocumentType"))
                ' Visibility starts as allowed, so with no UserDr loaded, or a category not listed
                ' below, access is not restricted by a column.
                Dim RecordUserVisible As Integer = 1 'All user can see other user transaction 
                If Not IsNothing(UserDr) Then
                    ' Each category number reads its own permission column from the user row, for
                    ' example 8 reads BarEsalQabd. Note that 24 is checked between 7 and 8.
                    If DocumentType_Number = 1 Then
                        RecordUserVisible = UserDr.Item("BarFatoraPay")
                    ElseIf DocumentType_Number = 2 Then
                        RecordUserVisible = UserDr.Item("BarFatoraShra")
                    ElseIf DocumentType_Number = 3 Then
                        RecordUserVisible = UserDr.Item("BarFatoraReturnPay")
                    ElseIf DocumentType_Number = 4 Then
                        RecordUserVisible = UserDr.Item("BarFatoraReturnShra")
                    ElseIf DocumentType_Number = 5 Then
                        RecordUserVisible = UserDr.Item("BarFatoraTempPay")
                    ElseIf DocumentType_Number = 6 Then
                        RecordUserVisible = UserDr.Item("BarFatoraFirst")
                    ElseIf DocumentType_Number = 7 Then
                        RecordUserVisible = UserDr.Item("BarItemJard")
                    ElseIf DocumentType_Number = 24 Then
                        RecordUserVisible = UserDr.Item("BarItemJardMemo")
                    ElseIf DocumentType_Number = 8 Then
                        RecordUserVisible = UserDr.Item("BarEsalQabd")
                    ElseIf DocumentType_Number = 9 Then
                        RecordUserVisible = UserDr.Item("BarEsalSarf")
                    ElseIf DocumentType_Number = 10 Then
                        RecordUserVisible = UserDr.Item("BarFatoraStore")
                    ElseIf DocumentType_Number = 11 Then
                        RecordUserVisible = UserDr.Item("BarQaidMaly")
                    ElseIf DocumentType_Number = 12 Then
                        RecordUserVisible = UserDr.Item("BarEsalTahweel")
                    ElseIf DocumentType_Number = 13 Then
                        RecordUserVisible = UserDr.Item("BarFatoraTempShra")
                    ElseIf DocumentType_Number = 14 Then
                        RecordUserVisible = UserDr.Item("BarFatoraEntaj")
                    ElseIf DocumentType_Number = 15 Then
                        RecordUserVisible = UserDr.Item("BarFatoraSarf")
                    ElseIf DocumentType_Number = 16 Then
                        RecordUserVisible = UserDr.Item("BarFatoraEstelam")
                    ElseIf DocumentType_Number = 17 Then
                        RecordUserVisible = UserDr.Item("BarFatoraGarmetraPayNo")
                    ElseIf DocumentType_Number = 18 Then
                        RecordUserVisible = UserDr.Item("BarFatoraGarmetraShraNo")
                    End If
                    ' Even when the column grants access, the sheet must also belong to the user's
                    ' group and not be marked deleted; if no such row exists, access is revoked.
                    If RecordUserVisible = 1 Then
                        Dim SqlStr = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType_Number & " AND SheetID=" & DocumentType & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                        If OBJ.CheckRecordExsist(SqlStr) = False Then
                            RecordUserVisible = 0
                        End If
                    End If
                End If
                ' A value of 0 shows a permission-denied warning and leaves without reloading.
                If RecordUserVisible = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' Categories 7 and 24 open their own forms, reload and exit. Every other category
                ' opens FrmFatora and falls through to the reload at the end.
                If DocumentType_Number = 7 Then 'Item Jard
                    Dim StF As New FrmItemJard
                    StF.FormType_Number = 7
                    StF.DocumentType_Sheet = DocumentType
                    StF.SelectedFatoraID = FatoraID
                    StF.MinimizeBox = False
                    StF.ShowDialog()
                    Call LoadAppointments()
                    Exit Sub
                ElseIf DocumentType_Number = 24 Then 'TblItemJardMemo
                    Dim StF As New FrmItemJardMemo
                    StF.FormType_Number = 24
                    StF.DocumentType_Sheet = DocumentType
                    StF.SelectedFatoraID = FatoraID
                    StF.MinimizeBox = False
                    StF.ShowDialog()
                    Call LoadAppointments()
                    Exit Sub
                Else
                    Dim StF As New FrmFatora
                    StF.DocumentType_Sheet = DocumentType
                    StF.SelectedFatoraID = FatoraID
                    StF.MinimizeBox = False
                    StF.ShowDialog()
                End If

            ElseIf hi.HitTest = DevExpress.XtraScheduler.Drawing.SchedulerHitTest.Cell Then
                ' For an empty cell, the clicked interval's start becomes the proposed delivery
                ' time, or the current time if the hit is not a selectable interval. It is passed
                ' as "yyyy-MM-dd HH:mm" text to a new type-1 document, the same type the query
                ' shows.
                Dim _VisibleDate As Date = If(TryCast(hi.ViewInfo, DevExpress.XtraScheduler.Drawing.SelectableIntervalViewInfo)?.Interval.Start, Date.Now)

                Dim StF As New FrmFatora
                StF.FormType_Number = 1
                StF.MinimizeBox = False
                StF.TempDocumentDateTaslem = _VisibleDate.ToString("yyyy-MM-dd HH:mm")
                StF.ShowDialog()
            End If

        Catch ex As Exception
            ' Any failure in the handler is reported with the method name as context instead of
            ' propagating to the form.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                NameOf(FrmScheduler) & "." & NameOf(SchedulerControl1_MouseDoubleClick),
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
        ' This reload runs after the FrmFatora paths, the new-document path and the catch, so new
        ' or changed delivery dates appear. The early Exit Sub paths skip it.
        Call LoadAppointments()
    End Sub
End Class
