' Handles the hotel and restaurant actions on the invoice form: restaurant final tables, note
' lookup, room selection, reservation day counts and the actual check-out. Picking a room can pull
' the reservation whose dates cover today into the form and lock its date fields, or unlock them
' for a new booking. Check-out validates a date against the booked range, saves it through the
' invoice draft tool, and only then updates the form. Small helpers build smart-device times from
' the document date and saved clock text, and read timer end times kept per entity.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnFinalTableFatora_Click(sender As Object, e As EventArgs) Handles BtnFinalTableFatora.Click
        ' Acts only when Sheet_Fatora_Resturant equals 1; any other value makes the button do
        ' nothing.
        If Sheet_Fatora_Resturant = 1 Then

            ' The form is reset first, so the document id is expected to be zero on the next
            ' check; if it is not, nothing else runs.
            BtnNewFatore_Click(Nothing, Nothing)

            If OBJ.ToDec(FatoraID.Text) = 0 Then
                If OBJ.ToDec(TreeID.Text) = 0 Then
                    TreeName_ButtonClick(Nothing, Nothing)
                End If
                ' Re-checked after the tree picker, because that picker may have been closed
                ' without a choice, leaving TreeID at zero.
                If OBJ.ToDec(FatoraID.Text) = 0 And OBJ.ToDec(TreeID.Text) <> 0 Then
                    SetTreeMelsavel(OBJ.ToDec(TreeID.Text))
                    With New FrmFinalTableFatora
                        .DocumentType_Sheet = DocumentType_Sheet
                        ' Inside this branch the id is always zero, so the dialog receives only
                        ' the sheet type and tree.
                        .FatoraID = OBJ.ToDec(FatoraID.Text)
                        .TreeID = OBJ.ToDec(TreeID.Text)
                        .ShowDialog()
                        .Dispose()
                    End With
                    ' Resets the form again after the dialog closes.
                    BtnNewFatore_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
#Region "FatoraDetailsNote"
    Private Sub FatoraDetailsNote_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles FatoraDetailsNote.ButtonClick
        With New FrmSearch
            ' Lists each distinct non-null note already stored on invoices; i and no are constant
            ' zero columns that the search form expects.
            .Query = "SELECT DISTINCT i=0, no=0, FatoraDetailsNote AS name FROM TblFatora WHERE FatoraDetailsNote IS NOT NULL "
            .GridView1.Columns.ColumnByName("colName").Caption = "التصنيـف"
            Try
                .ShowDialog()
                ' Exit Sub inside Try still runs Finally, so the dialog is disposed, but focus is
                ' not moved back to the note box.
                If .ReturnedName = "" Then Exit Sub
                FatoraDetailsNote.Text = .ReturnedName
            Finally
                .Dispose()
            End Try
            FatoraDetailsNote.Select()
        End With
    End Sub
    Private Sub FatoraDetailsNote_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraDetailsNote.KeyDown
        ' Return on empty text, Up and Down take no action here; only Back and Delete clear the
        ' note.
        If (e.KeyCode = Keys.Return And FatoraDetailsNote.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If FatoraDetailsNote.Properties.TextEditStyle <> False Then
                FatoraDetailsNote.Text = ""
            End If
        End If
    End Sub
    Private Sub FatoraDetailsNote_Click(sender As Object, e As EventArgs) Handles FatoraDetailsNote.Click
        If FatoraDetailsNote.Properties.TextEditStyle <> False Then
            FatoraDetailsNote_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "RoomName"
    Private Sub BtnRoomName_Click(sender As Object, e As EventArgs) Handles BtnRoomName.Click
        RoomName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Only users whose AllowCheckIn is 1 can clear the reservation fields and unlock the dates.
    ''' Status index 1 is the one accepted later by check-out and matched by the reservation query.
    ''' </summary>
    Private Sub BtnNewHajez_Click(sender As Object, e As EventArgs) Handles BtnNewHajez.Click
        If Not IsNothing(UserDr) Then
            If UserDr.Item("AllowCheckIn") = 1 Then
                HajezID.Text = ""
                RoomID.Text = ""
                RoomName.Text = ""
                HajezDocumentType.Text = ""
                CheckInDate.Text = ""
                CheckOutDate.Text = ""
                RealCheckOutDate.Text = ""
                RoomStatus.SelectedIndex = 1
                TreeName.Text = ""
                TreeID.Text = ""

                CheckInDate.ReadOnly = False
                CheckOutDate.ReadOnly = False
                HajezDay.Enabled = True

                RoomStatus.ReadOnly = False
            End If
        End If
    End Sub
    Private Sub RoomName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RoomName.ButtonClick
        ' The delete button is marked so RoomName_Click can consume it, then handled like a Delete
        ' key press instead of opening the room list.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            RoomName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If RoomName.ReadOnly <> True Then
            ' Filters, grouping and sorting are cleared so RowCount counts every line; a room can
            ' be chosen only while the invoice grid is empty.
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()

            If GridView1.RowCount <= 0 Then
                ' Kept before the dialog so the history entry can record the old and new room
                ' names.
                Dim OldRoomName As String = RoomName.Text.Trim
                With New FrmRoom
                    .SidePanelTop.Visible = False
                    .PanelControl1.Visible = False
                    .MinimizeBox = False
                    Try
                        .ShowDialog()
                        ' A zero id means no room was chosen. Finally still disposes the dialog,
                        ' and nothing else is changed.
                        If .ReturnedRoomID = 0 Then Exit Sub
                        RoomID.Text = .ReturnedRoomID
                        RoomName.Text = .ReturnedRoomName
                    Finally
                        .Dispose()
                    End Try
                    Dim NewRoomName As String = RoomName.Text.Trim

                    '===================AutoSaveFatoraUserHistory===================
                    If OBJ.ToDec(FatoraID.Text) <> 0 Then
                        ' History is written only for an invoice that already has an id.
                        Dim AutoSaveFatoraUserHistory As String
                        AutoSaveFatoraUserHistory = "تعديل اسم الغرفة في [ " & LblTitel.Text & " ] " &
                                                    "رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " &
                                                    " من: [ " & OldRoomName & " ]" &
                                                    " إلى: [ " & NewRoomName & " ] " &
                                                    " عند الساعة: " & Now & " "

                        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل اسم الغرفة", AutoSaveFatoraUserHistory)
                    End If
                    '===============================================================


                    If RoomStatus.SelectedIndex = -1 Then
                        ' The reservation lookup runs only when no room status is selected (index
                        ' -1).
                        Dim str As String
                        ' Finds live, non-waiting reservation heads for this room where FatoraID
                        ' equals HajezID and the types match. Each must have no actual check-out,
                        ' status 1, and today between check-in and check-out inclusive. For
                        ' example, a stay from the 1st to the 5th still matches on the 5th. The
                        ' earliest check-in comes first.
                        str = "SELECT FatoraID, HajezID, HajezDocumentType, CheckInDate, CheckOutDate, RealCheckOutDate, RoomStatus, TreeID, (SELECT TreeName FROM TblTree WHERE TreeID = a.TreeID) AS TreeName " &
                                $"FROM TblFatora AS a WHERE RoomID = {OBJ.ToDec(RoomID.Text)}  AND Del <> 1 AND DocumentWait <> 1 " &
                                "AND (FatoraID=HajezID AND DocumentType=HajezDocumentType) AND RealCheckOutDate IS NULL AND CONVERT(date, GETDATE()) >= CheckInDate AND CONVERT(date, GETDATE()) <= CheckOutDate AND RoomStatus=1 ORDER BY CheckInDate ASC"

                        Dim DT As DataTable = OBJ.GetDataTable(str)
                        If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 Then
                            ' Only the first matching row is used. Its dates and status are copied
                            ' in and then locked, so the existing reservation cannot be edited
                            ' from here.
                            HajezID.Text = OBJ.ToDec(DT.Rows(0)("HajezID"))
                            HajezDocumentType.Text = OBJ.ToDec(DT.Rows(0)("HajezDocumentType"))
                            CheckInDate.Text = DT.Rows(0)("CheckInDate")
                            CheckOutDate.Text = DT.Rows(0)("CheckOutDate")
                            If Not IsDBNull(DT.Rows(0)("RealCheckOutDate")) Then
                                RealCheckOutDate.Text = DT.Rows(0)("RealCheckOutDate").ToString
                            Else
                                RealCheckOutDate.Text = ""
                            End If
                            RoomStatus.SelectedIndex = OBJ.ToDec(DT.Rows(0)("RoomStatus"))
                            TreeName.Text = DT.Rows(0)("TreeName").ToString
                            TreeID.Text = DT.Rows(0)("TreeID")

                            CheckInDate.ReadOnly = True
                            CheckOutDate.ReadOnly = True
                            HajezDay.Enabled = False

                            RoomStatus.ReadOnly = True
                        Else
                            ' No active reservation was found, so the fields are unlocked for a
                            ' new booking.
                            CheckInDate.ReadOnly = False
                            CheckOutDate.ReadOnly = False
                            HajezDay.Enabled = True
                            RoomStatus.ReadOnly = False

                            If Not IsNothing(UserDr) Then
                                ' Users whose AllowCheckIn is 0 cannot start a booking: the room
                                ' is cleared and a warning is shown.
                                If UserDr.Item("AllowCheckIn") = 0 Then
                                    HajezID.Text = ""
                                    RoomID.Text = ""
                                    RoomName.Text = ""
                                    XtraMessageBox.Show("عذرأ... لايـوجد حجز ساري لهذه الغرفة!", "رسـالة",
                                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If
                            ' A new booking needs a tree, so the picker opens first, then focus
                            ' moves to the check-in date.
                            If OBJ.ToDec(TreeID.Text) = 0 Then
                                TreeName_ButtonClick(Nothing, Nothing)
                                CheckInDate.Select()
                            End If
                        End If
                    End If
                End With
            End If
        End If
    End Sub
    Private Sub RoomName_KeyDown(sender As Object, e As KeyEventArgs) Handles RoomName.KeyDown
        ' Unlike the note box, Return on empty text, Up and Down open the room lookup.
        If (e.KeyCode = Keys.Return And RoomName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            RoomName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If RoomName.ReadOnly <> True Then
                GridView1.ClearColumnsFilter()
                GridView1.ClearFindFilter()
                GridView1.ClearGrouping()
                GridView1.ClearSorting()

                ' As with picking a room, clearing it is allowed only while the invoice grid has
                ' no rows; both name and id are cleared together.
                If GridView1.RowCount <= 0 Then
                    If RoomName.Properties.TextEditStyle <> False Then
                        RoomName.Text = ""
                        RoomID.Text = ""
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub RoomName_Click(sender As Object, e As EventArgs) Handles RoomName.Click
        ' Swallows the click that follows a delete-button press, so the lookup does not open right
        ' after the room was cleared.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If RoomName.Properties.TextEditStyle <> False Then
            RoomName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub HajezDay_DoubleClick(sender As Object, e As EventArgs) Handles HajezDay.DoubleClick
        ' A saved invoice may change its stay length only while DocumentWait is 1 and neither the
        ' done label nor the deleted label is visible.
        If OBJ.ToDec(FatoraID.Text) > 0 Then
            If OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible Then
                NotifyLockedEditAttempt()
                Exit Sub
            End If
        End If

        Try
            Dim InputBox As Object
            InputBox = XtraInputBox.Show("الـرجـاء إدخـال عدد أيام الحجز...", "عدد أيام الإستحقاق", "")

            ' A cancelled or empty input leaves both dates as they are.
            If IsNothing(InputBox) OrElse InputBox.ToString.Trim = "" Then Exit Sub
            ' With no check-in date, the stay starts today. Otherwise check-out is check-in plus
            ' the entered days; for example, check-in on the 10th plus 3 gives the 13th.
            If CheckInDate.EditValue = Nothing Then
                CheckInDate.EditValue = Now.Date
                CheckOutDate.EditValue = Now.Date.AddDays(OBJ.ToDec(InputBox))
            Else
                CheckOutDate.EditValue = CDate(CheckInDate.EditValue).AddDays(OBJ.ToDec(InputBox))
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs whenever any of the three dates changes, so both day counts stay in step with the
    ''' dates.
    ''' </summary>
    Private Sub CheckInDate_CheckOutDate_EditValueChanged(sender As Object, e As EventArgs) Handles CheckInDate.EditValueChanged, CheckOutDate.EditValueChanged, RealCheckOutDate.EditValueChanged
        Try
            If CheckInDate.EditValue <> Nothing And CheckOutDate.EditValue <> Nothing Then
                ' DateDiff counts day boundaries, so 10th to 13th gives 3. A missing date blanks
                ' the count instead of showing zero.
                HajezDay.Text = DateDiff(DateInterval.Day, CDate(CheckInDate.EditValue), CDate(CheckOutDate.EditValue))
            Else
                HajezDay.Text = ""
            End If

            If CheckInDate.EditValue <> Nothing And RealCheckOutDate.EditValue <> Nothing Then
                RealHajezDay.Text = DateDiff(DateInterval.Day, CDate(CheckInDate.EditValue), CDate(RealCheckOutDate.EditValue))
            Else
                RealHajezDay.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub BtnCheckOut_Click(sender As Object, e As EventArgs) Handles BtnCheckOut.Click
        ' The draft tool is required; without it, or without a room, check-out does nothing.
        Dim invoiceDraftTool = OpenInvoiceDraftTool()
        If invoiceDraftTool Is Nothing Then
            Exit Sub
        End If

        If OBJ.ToDec(RoomID.Text) = 0 Then
            Exit Sub
        End If

        If Not IsNothing(UserDr) Then
            If UserDr.Item("AllowCheckOut") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim CheckOutText As String
        CheckOutText = ""

        ' The same button either records or cancels the actual check-out, depending on whether a
        ' real check-out date already exists. The text chosen here is reused in every message.
        If IsDBNull(RealCheckOutDate.EditValue) OrElse RealCheckOutDate.EditValue = Nothing Then
            CheckOutText = "تسجيل"
        Else
            CheckOutText = "إلغاء تسجيل"
        End If

        ' Only status index -1 or 1 may check out; any other selected status is refused.
        If RoomStatus.SelectedIndex <> -1 And RoomStatus.SelectedIndex <> 1 Then
            XtraMessageBox.Show("لا يمكن " & CheckOutText & " الخروج الفعلي إلا لـ [ حجز مـؤكـد (Reserved) ] فقـط, الرجاء التأكد",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If XtraMessageBox.Show("هل تريد " & CheckOutText & " الخروج الفعلي لهذه الغرفة ؟",
            "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
            Exit Sub
        End If

        ' Starts as the default DateTime. If the dialog is cancelled or returns a non-date, it
        ' stays at that minimum, which fails the earlier-than-check-in test below when a check-in
        ' date is set.
        Dim InputBox As DateTime = Nothing
        Dim checkOutDateForTool As DateTime? = Nothing
        If IsDBNull(RealCheckOutDate.EditValue) OrElse RealCheckOutDate.EditValue = Nothing Then
            Dim InputBoxArgs As New XtraInputBoxArgs
            InputBoxArgs.Caption = "الرجاء إدخال تاريخ الخروج" : InputBoxArgs.Prompt = "تاريخ الخروج"
            InputBoxArgs.DefaultButtonIndex = 0

            Dim DateEdit1 As New DateEdit
            DateEdit1.Properties.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.TouchUI
            DateEdit1.Properties.Mask.EditMask = SysDateFormat
            InputBoxArgs.Editor = DateEdit1 : InputBoxArgs.DefaultResponse = Now.Date
            Dim InputBoxValue As Object = XtraInputBox.Show(InputBoxArgs)

            If Not IsNothing(InputBoxValue) AndAlso IsDate(InputBoxValue) Then
                InputBox = InputBoxValue
            End If

            ' The actual date must fall within the booked range, with both ends inclusive.
            If InputBox > CDate(CheckOutDate.EditValue) Then
                XtraMessageBox.Show("تاريخ الخروج الفعلي أكبر من تاريخ الخروج المجدول, الرجاء التأكد",
                                    "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf InputBox < CDate(CheckInDate.EditValue) Then
                XtraMessageBox.Show("تاريخ الخروج الفعلي أصغر من تاريخ الدخول المجدول, الرجاء التأكد",
                                    "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Only the record path sets a date. On cancel it stays Nothing, so the tool receives
            ' Nothing and the form field is cleared.
            checkOutDateForTool = New DateTime?(InputBox)
        End If

        If Not ContinueInvoiceDraftTool(invoiceDraftTool, -1) Then
            Exit Sub
        End If

        ' The tool saves and its snapshot is accepted before the form field changes. If either
        ' step throws, RealCheckOutDate keeps its old value and the failure details are shown.
        Try
            invoiceDraftTool.SetReservationCheckout(checkOutDateForTool)
            AcceptInvoiceDraftToolSnapshot(invoiceDraftTool)
            RealCheckOutDate.EditValue = If(checkOutDateForTool.HasValue, CType(checkOutDateForTool.Value, Object), Nothing)
            XtraMessageBox.Show("تم " & CheckOutText & " الخروج بنجاح. المستند ما زال معلقاً.",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ تاريخ الخروج؛ لم تتغير مستندات الحجز.", ex, "Invoice.Checkout", Me, "", "")
        End Try

    End Sub
    Private Sub BtnPrintFatoraCode_Click(sender As Object, e As EventArgs) Handles BtnPrintFatoraCode.Click
        BtnPrintQRCode_MouseDown(Nothing, Nothing)
    End Sub
    Private Sub BtnReadFatoraCode_Click(sender As Object, e As EventArgs) Handles BtnReadFatoraCode.Click
        FatoraID_DoubleClick(Nothing, Nothing, "")
    End Sub

    Friend Shared Function SmartDeviceNextOccurrence(start As Date, clock As Date) As Date
        ' Takes the calendar day of start and the time of day of clock. If that moment is not
        ' strictly after start, it moves one day later. For example, start 5th 10:30 with clock
        ' 09:00 gives 6th 09:00, and a clock of exactly 10:30 also gives the 6th.
        Dim occurrence = New Date(start.Year, start.Month, start.Day, clock.Hour, clock.Minute, clock.Second)
        If occurrence <= start Then
            occurrence = occurrence.AddDays(1)
        End If
        Return occurrence
    End Function

    Public Function GetEndTime(ByVal entityId As String) As Date?
        ' Returns the second item of the stored tuple, or a null Date? when the id has no timer.
        If KeyTimers.ContainsKey(entityId) Then
            Return KeyTimers(entityId).Item2
        End If
        Return Nothing
    End Function
    Private Function SmartDeviceClockMoment() As DateTime
        Dim documentDay As Date
        ' The day comes from the DocumentDate value when it holds a DateTime, then from its text
        ' if that parses, and otherwise from SaveDate.
        If TypeOf DocumentDate.EditValue Is DateTime Then
            documentDay = DirectCast(DocumentDate.EditValue, DateTime).Date
        ElseIf IsDate(DocumentDate.Text.Trim) Then
            documentDay = CDate(DocumentDate.Text.Trim).Date
        Else
            documentDay = CDate(SaveDate.Text).Date
        End If
        Dim clockText As String = SaveTime.Text.Trim

        ' Empty clock text gives midnight of the document day.
        If clockText = "" Then Return documentDay
        If clockText.Contains(":") Then
            Dim durationClock As TimeSpan
            ' Text with a colon is read first as a time span in the invariant culture, such as
            ' 14:05. Spans below zero or of a whole day or more fall through to the date-time
            ' parsers.
            If TimeSpan.TryParse(clockText, CultureInfo.InvariantCulture, durationClock) AndAlso
               durationClock >= TimeSpan.Zero AndAlso durationClock < TimeSpan.FromDays(1) Then
                Return documentDay.Add(durationClock)
            End If
        End If

        Dim structuredClock As DateTime
        ' NoCurrentDateDefault keeps any date part of the clock text out of the result, since only
        ' TimeOfDay is added. For example, 2:05 PM gives 14:05.
        If DateTime.TryParse(clockText, CultureInfo.InvariantCulture,
                             DateTimeStyles.NoCurrentDateDefault, structuredClock) Then
            Return documentDay.Add(structuredClock.TimeOfDay)
        End If

        ' The last attempt uses the current culture, and DateTime.Parse throws if the text still
        ' cannot be read.
        Return documentDay.Add(DateTime.Parse(clockText).TimeOfDay)
    End Function

End Class
