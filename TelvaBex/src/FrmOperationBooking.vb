' Lets the user create or edit one operating-room booking. On Shown the editors are filled from
' Booking, or from a default draft for today 08:00–09:00, and the patient, room and surgeon names
' are looked up by id. The picker buttons replace those ids through FrmSearch. Save builds a fresh
' draft from the editors and the held ids and passes it to SaveWithConfirmation, which checks for
' conflicts and asks before overbooking. A positive returned id is stored for SavedID and the form
' closes with OK.
Imports System.Data.SqlClient

Public Class FrmOperationBooking
    ''' <summary>
    ''' With the empty default, ResolveName returns blank names without querying.
    ''' </summary>
    Public Property ConnectionString As String = ""
    Public Property ActingUserNo As Long
    Public Property ActingDocNo As Long

    Private _Booking As OperationScheduleBooking
    Public Property Booking As OperationScheduleBooking
        Get
            Return _Booking
        End Get
        Set(value As OperationScheduleBooking)
            _Booking = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until a save returns a positive id, so callers should read SavedID only after an OK
    ''' result.
    ''' </summary>
    Private savedBookingID As Long
    Public ReadOnly Property SavedID As Long
        Get
            Return savedBookingID
        End Get
    End Property

    ''' <summary>
    ''' These ids are what gets saved. The editor texts only display the names, so typing in them
    ''' changes nothing that is stored.
    ''' </summary>
    Private patientNo As Long
    Private roomItemID As Long
    Private surgeonDocNo As Long

    Private Sub BookingShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If Booking Is Nothing Then Booking = New OperationScheduleBooking() With {
            .ScheduleDate = Date.Today,
            .TimeFrom = New TimeSpan(8, 0, 0),
            .TimeTo = New TimeSpan(9, 0, 0)}
        ' IDNumber above zero is treated as an existing booking, which selects the numbered title
        ' over the new-booking title.
        HeaderTitle.Text = If(Booking.IDNumber > 0,
            "حجز العمليات رقم " & Booking.IDNumber.ToString(Globalization.CultureInfo.CurrentCulture),
            "حجز جديد لغرفة العمليات")
        DateField.EditValue = Booking.ScheduleDate
        ' The times are placed on today's date only so the time editors can hold them. SaveClick
        ' keeps just TimeOfDay, so the date part is discarded.
        StartField.EditValue = Date.Today.Add(Booking.TimeFrom)
        EndField.EditValue = Date.Today.Add(Booking.TimeTo)
        patientNo = Booking.SickNo
        roomItemID = Booking.RoomItemID
        surgeonDocNo = Booking.SurgeonDocNo
        PatientField.Text = ResolveName("TblSick", "SickNo", "SickName", patientNo)
        RoomField.Text = ResolveName("TblItem", "ItemID", "ItemName", roomItemID)
        SurgeonField.Text = ResolveName("TblDoctor", "DocNo", "DocName", surgeonDocNo)
        ProcedureField.Text = Booking.ProcedureName
        TeamField.Text = Booking.TeamText
        ' The order of this array must match StatusField's items and the array in SaveClick. An
        ' unknown or Nothing status gives -1, which falls back to index 0, PLANNED.
        StatusField.SelectedIndex = Array.IndexOf({"PLANNED", "IN_PROGRESS", "DONE", "CANCELLED"}, Booking.Status)
        If StatusField.SelectedIndex < 0 Then StatusField.SelectedIndex = 0
    End Sub

    Private Function ResolveName(table As String, key As String, column As String, id As Long) As String
        ' Returns "" in three cases: a non-positive id, no connection string, or no matching row.
        ' Convert.ToString turns a Nothing or DBNull scalar into "". Each call opens its own
        ' connection, so Shown makes up to three round trips.
        If id <= 0 OrElse String.IsNullOrWhiteSpace(ConnectionString) Then Return ""
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP(1) " & column & " FROM dbo." & table & " WHERE " & key & "=@id", cn)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                Return If(Convert.ToString(cmd.ExecuteScalar(), Globalization.CultureInfo.CurrentCulture), "")
            End Using
        End Using
    End Function

    Private Sub PickPatient(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles PatientField.ButtonClick
        Using dlg As New FrmSearch()
            ' The query hands FrmSearch an id, a number and a name column, and only rows not
            ' marked deleted.
            dlg.Query = "SELECT SickNo AS i,SickNo AS no,SickName AS name FROM dbo.TblSick WHERE ISNULL(Del,0)<>1"
            dlg.ShowDialog(Me)
            ' A non-positive ReturnedNo, as when the search is dismissed, keeps the previous
            ' patient.
            If dlg.ReturnedNo > 0 Then
                patientNo = dlg.ReturnedNo
                PatientField.Text = dlg.ReturnedName
            End If
        End Using
    End Sub

    Private Sub PickRoom(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles RoomField.ButtonClick
        Using dlg As New FrmSearch()
            ' Only items flagged IsRoom and not deleted are offered as rooms.
            dlg.Query = "SELECT ItemID AS i,ItemID AS no,ItemName AS name FROM dbo.TblItem WHERE IsRoom=1 AND ISNULL(Del,0)<>1"
            dlg.ShowDialog(Me)
            If dlg.ReturnedNo > 0 Then
                roomItemID = dlg.ReturnedNo
                RoomField.Text = dlg.ReturnedName
            End If
        End Using
    End Sub

    Private Sub PickSurgeon(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles SurgeonField.ButtonClick
        Using dlg As New FrmSearch()
            dlg.Query = "SELECT DocNo AS i,DocNo AS no,DocName AS name FROM dbo.TblDoctor WHERE ISNULL(Del,0)<>1"
            dlg.ShowDialog(Me)
            If dlg.ReturnedNo > 0 Then
                surgeonDocNo = dlg.ReturnedNo
                SurgeonField.Text = dlg.ReturnedName
            End If
        End Using
    End Sub

    Private Sub SaveClick(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            If DateField.EditValue Is Nothing OrElse StartField.EditValue Is Nothing OrElse EndField.EditValue Is Nothing _
                Then Throw New ArgumentException("حدد التاريخ ووقت البداية والنهاية.")
            ' A new object is built instead of editing Booking, so Booking keeps its loaded values
            ' if the save is declined or fails.
            Dim draft As New OperationScheduleBooking() With {
                .IDNumber = Booking.IDNumber,
                .ScheduleDate = Convert.ToDateTime(DateField.EditValue, Globalization.CultureInfo.InvariantCulture).Date,
                .TimeFrom = Convert.ToDateTime(StartField.EditValue, Globalization.CultureInfo.InvariantCulture).TimeOfDay,
                .TimeTo = Convert.ToDateTime(EndField.EditValue, Globalization.CultureInfo.InvariantCulture).TimeOfDay,
                .SickNo = patientNo,
                .RoomItemID = roomItemID,
                .SurgeonDocNo = surgeonDocNo,
                .ProcedureName = ProcedureField.Text.Trim(),
                .TeamText = TeamField.Text.Trim(),
                .Status = {"PLANNED", "IN_PROGRESS", "DONE", "CANCELLED"}(StatusField.SelectedIndex)}
            Dim id As Long = SaveWithConfirmation(Me, ConnectionString, draft, ActingUserNo, ActingDocNo)
            ' Zero means the overbooking prompt was declined. The form stays open so the user can
            ' adjust the times.
            If id <= 0 Then Return
            savedBookingID = id
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' Any failure, including the missing-date ArgumentException above, is reported here
            ' and leaves the form open.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex, "FrmOperationBooking.SaveClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it needs no form instance; owner only parents the confirmation box. Returns 0
    ''' when the user declines, otherwise whatever the service's Save returns.
    ''' </summary>
    Friend Shared Function SaveWithConfirmation(owner As IWin32Window, cs As String, draft As OperationScheduleBooking,
        userNo As Long, actingDocNo As Long) As Long
        Dim conflicts As DataTable = OperationScheduleService.GetConflicts(cs, draft, userNo)
        Dim hasOverbook As Boolean = False
        ' Cancelled bookings skip the prompt even when conflicts exist, and hasOverbook stays
        ' False.
        If conflicts.Rows.Count > 0 AndAlso draft.Status <> "CANCELLED" Then
            Dim lines As New List(Of String)
            For Each r As DataRow In conflicts.Rows
                ' For a row with IDNumber 12, TimeFrom 09:00, TimeTo 10:30, RoomConflict 1 and
                ' DoctorConflict 0, the line is "#12  09:00–10:30" followed by the same-room tag
                ' only.
                lines.Add("#" & Convert.ToString(r("IDNumber"), Globalization.CultureInfo.InvariantCulture) & "  " & CType(r("TimeFrom"), TimeSpan).ToString("hh\:mm", Globalization.CultureInfo.InvariantCulture) & "–" & CType(r("TimeTo"), TimeSpan).ToString("hh\:mm", Globalization.CultureInfo.InvariantCulture) & If(Convert.ToInt32(r("RoomConflict"), Globalization.CultureInfo.InvariantCulture) = 1, "  نفس الغرفة", "") & If(Convert.ToInt32(r("DoctorConflict"), Globalization.CultureInfo.InvariantCulture) = 1, "  نفس الجراح", ""))
            Next
            ' Button2 (No) is the default, so pressing Enter declines. Any answer other than Yes
            ' returns 0 without saving.
            If DevExpress.XtraEditors.XtraMessageBox.Show(owner,
                "يتداخل هذا الموعد مع حجوزات أخرى:" & Environment.NewLine & String.Join(Environment.NewLine, lines) &
                Environment.NewLine & Environment.NewLine & "هل تريد الحفظ رغم التداخل؟", "تداخل في جدول العمليات",
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return 0
            hasOverbook = True
        End If
        ' hasOverbook is True only when conflicts were found and the user confirmed saving anyway.
        Return OperationScheduleService.Save(cs, draft, userNo, actingDocNo, hasOverbook)
    End Function

    Private Sub BookingKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape without modifiers closes only if VelratoEscClose.ShouldClose allows it, and the
        ' form closes with Cancel.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            e.SuppressKeyPress = True
            DialogResult = DialogResult.Cancel
            Close()
        ElseIf e.Control AndAlso e.KeyCode = Keys.Return Then
            e.Handled = True
            e.SuppressKeyPress = True
            ' Calling SaveClick directly gives Ctrl+Enter the same validation, conflict prompt and
            ' error reporting as the button.
            SaveClick(SaveButton, EventArgs.Empty)
        End If
    End Sub
End Class
