' Starts and stops smart devices linked to invoice rows, either open-ended with the elapsed time
' written back as the row quantity on stop, or for a fixed number of minutes with a timer that
' turns the device off. Ids prefixed "switch." go through CallService and ids prefixed
' "media_player." go through CallMediaPlayerService; any other prefix sends no command. Pending
' auto-off timers are shared in TelvaBexModule.KeyTimers keyed by device id, so each start or stop
' cancels that id's entry first. EndGeamTime.Text holds the stop time and stays blank while an
' open-ended session runs.
Imports System.Runtime.InteropServices
Imports DevExpress.XlsxIO.Utils.Drawing.Geometry
Imports Newtonsoft.Json.Bson
Imports CalbeRo
Imports DevExpress.XtraEditors


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Turns the device on now and arms a one-shot timer that turns it off at the moment
    ''' SmartDeviceNextOccurrence returns for selectedTime. An empty or Nothing entityId makes the
    ''' whole call do nothing, with no message.
    ''' </summary>
    Public Async Function OnWithCustomSchedule(selectedTime As DateTime, Optional entityId As String = "") As Task

        Dim EntityIDV As String
        EntityIDV = entityId
        '' أغلق أي مؤقت سابق
        If EntityIDV IsNot Nothing AndAlso EntityIDV <> "" Then


            Dim vnow As DateTime = DateTime.Now
            Dim nextOccurrence As DateTime = SmartDeviceNextOccurrence(vnow, selectedTime)

            ' Refusing here happens before any device command, so an already-passed stop time
            ' never switches the device on.
            If vnow > nextOccurrence Then '' 5-4   >  4-4
                XtraMessageBox.Show("لا يمكن تشغيل هذا الجهاز, بسبب فوات وقت الإيقاف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim vEntityID = EntityIDV
            If vEntityID.StartsWith("switch.") Then
                Await CallService("switch", "turn_on", vEntityID) ' await new request
            ElseIf vEntityID.StartsWith("media_player.") Then
                Await CallMediaPlayerService(vEntityID, "turn_on", 4, 6500)  ' await new request
            End If
            ' ⏱️ أغلق أي مؤقت سابق للّمبة
            If TelvaBexModule.KeyTimers.ContainsKey(vEntityID) Then
                TelvaBexModule.KeyTimers(vEntityID).Item1.Stop()
                TelvaBexModule.KeyTimers.Remove(vEntityID)
            End If


            Dim timer As New Timer()
            ' The interval is the whole wait in milliseconds. For example, now 16:00 and
            ' nextOccurrence 16:30 give 1,800,000 ms.
            timer.Interval = CInt((nextOccurrence - vnow).TotalMilliseconds)

            ' The handler stops the timer on its first tick, so the timer fires once.
            AddHandler timer.Tick, Sub(sender, e)
                                       timer.Stop()
                                       If vEntityID.StartsWith("switch.") Then
                                           ' The turn_off call is started on the thread pool and
                                           ' not awaited, so its result and any failure are not
                                           ' observed here.
                                           Task.Run(Function() CallService("switch", "turn_off", vEntityID))
                                       ElseIf vEntityID.StartsWith("media_player.") Then
                                           Task.Run(Function() CallMediaPlayerService(vEntityID, "turn_off"))
                                       End If
                                       ' Removing the entry after firing lets a later stop or
                                       ' start find no stale timer for this id.
                                       TelvaBexModule.KeyTimers.Remove(vEntityID)
                                   End Sub

            timer.Start()
            ' The tuple keeps the timer, so later code can stop it, and keeps the planned stop
            ' time beside it.
            TelvaBexModule.KeyTimers(vEntityID) = (timer, nextOccurrence)

        End If
    End Function

    Private Async Sub BtnSmartDeviceON_Click(sender As Object, e As EventArgs) Handles BtnSmartDeviceON.Click
        ' When no draft object is returned, nothing is read or changed.
        Dim invObj = OpenInvoiceDraftTool()
        If invObj Is Nothing Then Exit Sub
        ' The version captured here is passed to ContinueInvoiceDraftTool before and after each
        ' await, so the sequence ends when that check fails.
        Dim curShortcutDocversion As Long = _shortcutDocumentVersion
        Dim vSmartDeviceID = ""
        Dim vSmartDeviceMinute As Long = 0
        Try
            ' A grid with a single row uses row 0 whatever the focus is, and otherwise the focused
            ' row is used. Any read error falls through to the empty-id message below.
            If GridView1.RowCount = 1 Then
                vSmartDeviceID = GridView1.GetRowCellDisplayText(0, colSmartDeviceID).ToString
                vSmartDeviceMinute = OBJ.ToDec(GridView1.GetRowCellValue(0, colKmia))
                Dim vSmartDeviceMinuteName = GridView1.GetRowCellDisplayText(0, colUnitName).ToString
            Else
                vSmartDeviceID = GridView1.GetFocusedRowCellDisplayText(colSmartDeviceID).ToString
                vSmartDeviceMinute = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia))
                Dim vSmartDeviceMinuteName = GridView1.GetFocusedRowCellDisplayText(colUnitName).ToString
            End If
        Catch ex As Exception
            vSmartDeviceID = ""
            vSmartDeviceMinute = 0
        End Try
        If vSmartDeviceID = "" Then
            vSmartDeviceMinute = 0
            XtraMessageBox.Show("خطأ في جلب بيانات معرف الجهاز", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim smartDeviceUpClock = SmartDeviceClockMoment()
        ' The stop time is the clock moment plus the row's minutes. For example, 17:00 plus 30
        ' gives 17:30, so pressing at 17:10 is allowed and pressing at 17:40 is refused.
        Dim smartDeviceDownClock = smartDeviceUpClock.AddMinutes(OBJ.ToDec(vSmartDeviceMinute))


        ' In open-ended mode the device is turned on with no auto-off timer. A row with minutes
        ' equal to 1 skips the expiry check.
        If SmartOpenGeam.IsOn = True Then
            '' 5.29> 5-4.

            If Now > smartDeviceDownClock AndAlso vSmartDeviceMinute <> 1 Then
                XtraMessageBox.Show("لا يمكن التشغيل لأن هذا القيم منتهى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A pending auto-off from an earlier timed start is cancelled so it cannot cut off the
            ' open-ended session.
            If TelvaBexModule.KeyTimers.ContainsKey(vSmartDeviceID) Then
                TelvaBexModule.KeyTimers(vSmartDeviceID).Item1.Stop()
                TelvaBexModule.KeyTimers.Remove(vSmartDeviceID)
            End If

            If vSmartDeviceID.StartsWith("switch.") Then
                If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
                Await CallService("switch", "turn_on", vSmartDeviceID) ' await new request
                If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            ElseIf vSmartDeviceID.StartsWith("media_player.") Then
                If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
                Await CallMediaPlayerService(vSmartDeviceID, "turn_on", 4, 6500)  ' await new request
                If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            End If

            ' A blank EndGeamTime is what lets the OFF button accept an open-ended stop.
            EndGeamTime.Text = ""

            SaveInvoiceDraftWithoutPosting()
        Else
            ' With 0 minutes the stop time equals the start moment, so once that moment has passed
            ' this message appears before the "choose a stop time" one.
            If Now > smartDeviceDownClock Then
                XtraMessageBox.Show("لا يمكن التشغيل لأن هذا القيم منتهى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If OBJ.ToDec(vSmartDeviceMinute) = 0 Then
                XtraMessageBox.Show("اختر وقت الإيقاف أولاً!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim selectedDownClock As DateTime
            Try
                selectedDownClock = smartDeviceUpClock.AddMinutes(OBJ.ToDec(vSmartDeviceMinute))
            Catch ex As Exception
                XtraMessageBox.Show("قيمة الوقت غير صحيحة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try

            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            ' Turning the device on and arming the timer are both left to OnWithCustomSchedule.
            Await OnWithCustomSchedule(selectedDownClock, vSmartDeviceID)
            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            ' The shown end time is selectedDownClock itself, which can differ from the time
            ' OnWithCustomSchedule derives from it.
            EndGeamTime.Text = selectedDownClock.ToShortTimeString
            SaveInvoiceDraftWithoutPosting()
        End If

    End Sub

    Private Async Sub BtnSmartDeviceOFF_Click(sender As Object, e As EventArgs) Handles BtnSmartDeviceOFF.Click
        ' 1) تحضير السند المسودة 
        Dim invObj = OpenInvoiceDraftTool()
        If invObj Is Nothing Then Exit Sub
        Dim curShortcutDocversion As Long = _shortcutDocumentVersion '* Each time we call the async, we must interrupt the sequence based on shortcutDocversion


        ' 1) جلب ID الجهاز
        Dim smartDeviceKey = ""
        ' In this handler the variable holds a grid row handle, not minutes: 0 when the grid has a
        ' single row, and otherwise the focused row.
        Dim vSmartDeviceMinute As Long = 0

        Dim ftr_kmia, f_itemID, f_idNumber As Integer
        Try
            If GridView1.RowCount = 1 Then
                vSmartDeviceMinute = 0
            Else
                vSmartDeviceMinute = OBJ.ToDec(GridView1.FocusedRowHandle)
            End If
        Catch ex As Exception
            smartDeviceKey = ""
        End Try
        smartDeviceKey = GridView1.GetRowCellDisplayText(vSmartDeviceMinute, colSmartDeviceID).ToString
        f_itemID = OBJ.ToDec(GridView1.GetRowCellDisplayText(vSmartDeviceMinute, colItemID))
        f_idNumber = OBJ.ToDec(GridView1.GetRowCellDisplayText(vSmartDeviceMinute, colIDNumber))
        ftr_kmia = OBJ.ToDec(GridView1.GetRowCellValue(vSmartDeviceMinute, colFatoraKmia))

        Dim smartDeviceMinutes As Integer
        smartDeviceMinutes = OBJ.ToDec(GridView1.GetRowCellValue(vSmartDeviceMinute, colKmia))

        If smartDeviceKey = "" Then
            XtraMessageBox.Show("خطأ في جلب بيانات معرف الجهاز", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Elapsed time in open-ended mode is measured from this moment.
        Dim CurrentDownClock = SmartDeviceClockMoment()


        If SmartOpenGeam.IsOn = True Then

            ' A filled EndGeamTime means the session was already stopped, so it is not billed a
            ' second time.
            If EndGeamTime.Text.Trim <> "" Then
                XtraMessageBox.Show("لا يمكن الإيقاف لأن هذا القيم منتهى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim vOff As Decimal
            Dim vFatoraKmia As Decimal
            Dim vCurrentKmia As Object
            Dim vxRemainder As Object '' remainder is the result of substraction

            Dim vsp As TimeSpan = Now - CurrentDownClock
            ' CInt rounds the elapsed time to whole minutes before it is billed.
            vOff = CInt(vsp.TotalMinutes)

            If f_itemID = 0 Then Exit Sub


            Dim dataType As String = GridView1.GetRowCellDisplayText(vSmartDeviceMinute, colUnitName).ToString
            ' For hour units the minutes are divided by 60 and passed to OBJ.ToDec with a "0.000"
            ' format. For example, 95 minutes becomes about 1.583 hours.
            If dataType = "ساعة" Then
                vOff = OBJ.ToDec(vOff / 60, "0.000")
            End If

            vFatoraKmia = vOff
            vCurrentKmia = OBJ.ToDec(GridView1.GetRowCellValue(vSmartDeviceMinute, colFatoraKmia))
            If vFatoraKmia > 0 Then
                ' The remainder is the new elapsed quantity minus the quantity already on the row.
                ' For example, 95 elapsed against 60 gives 35, and the row is set to 95.
                vxRemainder = vFatoraKmia - vCurrentKmia

                If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
                SetKmia(f_itemID,
                           f_idNumber,
                           vxRemainder,
                           vFatoraKmia,
                           False, "",
                           0
                           )
                ' The draft object is fetched again after SetKmia, and the handler stops if none
                ' comes back.
                invObj = OpenInvoiceDraftTool()
                If invObj Is Nothing Then Exit Sub
            End If
        Else


            Dim vDownNewClock As DateTime = CurrentDownClock.AddMinutes(OBJ.ToDec(smartDeviceMinutes))
            If Now > vDownNewClock Then
                XtraMessageBox.Show("لا يمكن الإيقاف لأن هذا القيم منتهى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' In timed mode the pending auto-off is cancelled because the device is being stopped
            ' by hand now.
            If TelvaBexModule.KeyTimers.ContainsKey(smartDeviceKey) Then
                TelvaBexModule.KeyTimers(smartDeviceKey).Item1.Stop()
                TelvaBexModule.KeyTimers.Remove(smartDeviceKey)
            End If

        End If
        If smartDeviceKey = "" Then
            XtraMessageBox.Show("خطأ في جلب بيانات معرف الجهاز", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        If smartDeviceKey.StartsWith("switch.") Then
            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            Await CallService("switch", "turn_off", smartDeviceKey) ' await new request
            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
        ElseIf smartDeviceKey.StartsWith("media_player.") Then
            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
            Await CallMediaPlayerService(smartDeviceKey, "turn_off", 4, 6500)  ' await new request
            If (Not ContinueInvoiceDraftTool(invObj, curShortcutDocversion)) Then Exit Sub
        End If

        ' Recording the stop time here is what blocks a repeat open-ended stop at the check above.
        EndGeamTime.Text = DateTime.Now.ToShortTimeString

        SaveInvoiceDraftWithoutPosting()

    End Sub


End Class
