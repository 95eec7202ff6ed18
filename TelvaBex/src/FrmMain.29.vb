' Two background timer handlers on the main form poll the database, and both skip a tick while an
' earlier one is still running. Each handler records the session key before its await and throws
' the result away if the key changed while it waited. The logout tick reads the user's end-session
' flag, the program settings and, optionally, the active-session row in one query. From that row
' it either exits the process, shows an admin note or does nothing, and then calls
' ApplyAdaptiveSessionPoll. The reminder tick stops its timer and runs a reminder round off the UI
' thread. It then shows delivered reminders and restarts the timer with an interval taken from the
' round's result.
Imports System.Drawing.Text
Imports System.Media
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Data
Imports DevExpress.Export
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraSplashScreen
Imports ExcelDataReader
Imports Microsoft.SqlServer.Management.Smo.Agent
Imports Newtonsoft.Json
Imports Npgsql
Imports PrivaFen
Imports Renci.SshNet
Imports System.Diagnostics
Imports System.Net.Mail
Imports System.Net.WebRequestMethods
Imports System.Threading.Thread
Imports Telegram.Bot
Imports DevExpress.XtraBars.ToolbarForm
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList


Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Because this is an Async Sub, Tick can fire again during the await, so LogoutCheckRunning
    ''' stops a second poll from overlapping the first.
    ''' </summary>
    Private Async Sub LogoutTimer_Tick(sender As Object, e As EventArgs) Handles LogoutTimer.Tick
        If LogoutCheckRunning OrElse SilaCompanyLinkState.IsLost Then
            Exit Sub
        End If

        ' A cancellation source exists only on the online path; it is stored in
        ' _sessionPollCancellation so the Finally block can tell whether it is still the current
        ' one.
        Dim pollCancellation As CancellationTokenSource = Nothing
        Dim cacheKeyAtPoll As String
        Dim userAtPoll As Object
        Dim pollVersion As Long
        Dim forceSettingsOnly As Boolean
        Dim watchingLocked As Boolean
        Dim lockedSessionId As Guid
        Dim data As DataTable
        Try
            LogoutCheckRunning = True
            ' Poll version, cache key and user are captured before the await and compared again
            ' afterwards to detect a session switch mid-query.
            pollVersion = _sessionPollVersion
            cacheKeyAtPoll = VelratoSessionContext.Current.CacheKey
            userAtPoll = OBJ.ToDec(User, Nothing)
            ' The online query has no SecrecyEngaged column, so the secrecy-gated checks below are
            ' skipped through Not forceSettingsOnly and Columns.Contains.
            forceSettingsOnly = SilaCloudRuntime.IsOnline
            ' The session id is captured now and compared again at the replacement check, so an id
            ' that changed during the query is not read as a replaced session.
            lockedSessionId = SilaUserSingleSession.CurrentSessionId
            watchingLocked = SilaUserSingleSession.IsWatching(userAtPoll)
            If forceSettingsOnly Then
                pollCancellation = New CancellationTokenSource()
                _sessionPollCancellation = pollCancellation
                ' The one-row seed with OUTER APPLY always yields a single row. A missing user or
                ' settings row just leaves DBNull columns, and SettingsPresent, a constant 1, is
                ' DBNull exactly when TblProgSetting has no row.
                Dim logoutTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                    "SELECT u.EndSession,p.ProgLogOut,p.AdminNote,p.SettingsPresent" & If(watchingLocked, ",us.ActiveSessionID,us.ActiveSource,us.ActiveComputer", "") & " FROM (SELECT 1 AS Seed) AS s " &
                    "OUTER APPLY (SELECT TOP (1) EndSession FROM TblUser WHERE UserNo=@UserNo) AS u " &
                    "OUTER APPLY (SELECT TOP (1) ProgLogOut,AdminNote,1 AS SettingsPresent FROM TblProgSetting) AS p" &
                    If(watchingLocked, " OUTER APPLY (SELECT TOP (1) SessionID AS ActiveSessionID, Source AS ActiveSource, ComputerName AS ActiveComputer FROM dbo.TblUserActiveSession WHERE UserNo=@UserNo) AS us", ""),
                    New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@UserNo", userAtPoll)}, 30, pollCancellation.Token)
                data = logoutTable
            Else
                ' The offline queries differ only in the active-session columns and pass no
                ' cancellation token.
                If watchingLocked Then
                    Dim userAndSessionTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                        "SELECT p.ProgLogOut,p.AdminNote,p.SettingsPresent,p.SecrecyEngaged,u.EndSession,us.ActiveSessionID,us.ActiveSource,us.ActiveComputer FROM (SELECT 1 AS Seed) AS s " &
                        "OUTER APPLY (SELECT TOP (1) ProgLogOut,AdminNote,1 AS SettingsPresent,ISNULL(DocumentClassificationEnabled,0) AS SecrecyEngaged FROM TblProgSetting) AS p " &
                        "OUTER APPLY (SELECT TOP (1) EndSession FROM TblUser WHERE UserNo=@UserNo) AS u " &
                        "OUTER APPLY (SELECT TOP (1) SessionID AS ActiveSessionID, Source AS ActiveSource, ComputerName AS ActiveComputer FROM dbo.TblUserActiveSession WHERE UserNo=@UserNo) AS us",
                        New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@UserNo", userAtPoll)}, 30, Nothing)
                    data = userAndSessionTable
                Else
                    Dim settingsTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                        "SELECT p.ProgLogOut,p.AdminNote,p.SettingsPresent,p.SecrecyEngaged,u.EndSession FROM (SELECT 1 AS Seed) AS s " &
                        "OUTER APPLY (SELECT TOP (1) ProgLogOut,AdminNote,1 AS SettingsPresent,ISNULL(DocumentClassificationEnabled,0) AS SecrecyEngaged FROM TblProgSetting) AS p " &
                        "OUTER APPLY (SELECT TOP (1) EndSession FROM TblUser WHERE UserNo=@UserNo) AS u",
                        New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@UserNo", userAtPoll)}, 30, Nothing)
                    data = settingsTable
                End If
            End If

            ' A result is stale if the form closed, the poll version was bumped, the cache key
            ' changed or the user changed while awaiting; it is then dropped unused.
            If Me.IsDisposed OrElse Me.Disposing OrElse pollVersion <> _sessionPollVersion OrElse Not cacheKeyAtPoll = VelratoSessionContext.Current.CacheKey OrElse userAtPoll <> OBJ.ToDec(User, Nothing) Then
                Exit Sub
            End If

            ' Guards against a null or empty table from the loader.
            If IsNothing(data) OrElse data.Rows.Count = 0 Then
                Exit Sub
            End If

            ' Session replacement is checked first and ends the tick. It needs the session
            ' columns, a nonzero user and an unchanged local session id, and IsReplaced compares
            ' that id with the database's ActiveSessionID.
            If watchingLocked AndAlso
               userAtPoll <> 0 AndAlso
               data.Columns.Contains("ActiveSessionID") AndAlso
               lockedSessionId = SilaUserSingleSession.CurrentSessionId AndAlso
               SilaUserSingleSession.IsReplaced(data.Rows(0)("ActiveSessionID"), lockedSessionId) Then
                HandleSingleSessionReplaced(SilaUserSingleSession.DescribePlace(data.Rows(0)("ActiveSource"), data.Rows(0)("ActiveComputer")))
                Exit Sub
            End If
            ' Offline, a missing settings row stops here, before the secrecy check. Online, this
            ' test is deferred so EndSession is still enforced without settings.
            If Not forceSettingsOnly AndAlso IsDBNull(data.Rows(0)("SettingsPresent")) Then
                Exit Sub
            End If

            ' Offline, an ended session exits the process only when SecrecyEngaged is 1. For
            ' example, SecrecyEngaged 0 with EndSession 1 lets the tick continue.
            If Not forceSettingsOnly AndAlso
               userAtPoll <> 0 AndAlso
               data.Columns.Contains("SecrecyEngaged") AndAlso
               OBJ.ToDec(data.Rows(0)("SecrecyEngaged"), Nothing) = 1 AndAlso
               (Not IsDBNull(data.Rows(0)("EndSession")) AndAlso OBJ.ToDec(data.Rows(0)("EndSession"), Nothing) = 1) Then
                Dim sessionExpiryMessage As String = "انـتـهـت صـلاحيـة الجـلسـة يـرجي تـسـجـيـل الـدخـول مـرة أخري"
                XtraMessageBox.Show(sessionExpiryMessage, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Process.GetCurrentProcess.Kill()
                Exit Sub
            End If

            ' Online, EndSession = 1 exits the process for any nonzero user, whatever the secrecy
            ' setting.
            If forceSettingsOnly Then
                If userAtPoll <> 0 Then
                    If Not IsDBNull(data.Rows(0)("EndSession")) Then
                        If OBJ.ToDec(data.Rows(0)("EndSession"), Nothing) = 1 Then
                            Dim sessionExpiryMessage As String = "انـتـهـت صـلاحيـة الجـلسـة يـرجي تـسـجـيـل الـدخـول مـرة أخري"
                            XtraMessageBox.Show(sessionExpiryMessage, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Process.GetCurrentProcess.Kill()
                            Exit Sub
                        End If
                    End If
                End If
                If IsDBNull(data.Rows(0)("SettingsPresent")) Then
                    Exit Sub
                End If
            End If

            ' With ProgLogOut = 1 and a non-empty AdminNote, the note is shown once while Show_Msg
            ' stays True and auto-closes after 5000 ms. The shutdown block below still runs for
            ' value 1.
            If Not IsDBNull(data.Rows(0)("ProgLogOut")) Then
                If OBJ.ToDec(data.Rows(0)("ProgLogOut"), Nothing) = 1 Then
                    If Not IsDBNull(data.Rows(0)("AdminNote")) Then
                        If data.Rows(0)("AdminNote") <> "" Then
                            If Not Show_Msg = True Then
                                Show_Msg = True
                                _lastSessionSignalUtc = DateTime.UtcNow

                                Dim adminNotice As New XtraMessageBoxArgs
                                adminNotice.AutoCloseOptions.Delay = 5000
                                adminNotice.AutoCloseOptions.ShowTimerOnDefaultButton = True
                                adminNotice.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(SystemIcons.Warning)
                                adminNotice.Caption = "الأمـان"
                                adminNotice.Text = data.Rows(0)("AdminNote")
                                Dim result As String = XtraMessageBox.Show(adminNotice).ToString
                            End If
                        End If
                    End If
                End If
            End If
            ' When User converts to 0, nobody is signed in and the shutdown check is skipped.
            If OBJ.ToDec(User, Nothing) = "0" Then
                Exit Sub
            End If

            ' A DBNull ProgLogOut, 1 or 2 ends the process after a 5-second auto-closing box. Any
            ' other value, such as 0, lets polling continue. For DBNull neither branch below sets
            ' Text.
            If IsDBNull(data.Rows(0)("ProgLogOut")) OrElse OBJ.ToDec(data.Rows(0)("ProgLogOut"), Nothing) = 1 OrElse OBJ.ToDec(data.Rows(0)("ProgLogOut"), Nothing) = 2 Then

                Dim msgDefault As New XtraMessageBoxArgs
                msgDefault.AutoCloseOptions.Delay = 5000
                msgDefault.AutoCloseOptions.ShowTimerOnDefaultButton = True
                msgDefault.Caption = "الأمـان"
                msgDefault.Buttons = {DialogResult.OK}
                msgDefault.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(SystemIcons.Error)

                If OBJ.ToDec(data.Rows(0)("ProgLogOut"), Nothing) = 1 Then
                    msgDefault.Text = "تـم إيـقـاف الـمـنـظومـة لـغرض الـصـيـانـة مـن قـبـل مـشـرف الـنـظام"
                ElseIf OBJ.ToDec(data.Rows(0)("ProgLogOut"), Nothing) = 2 Then
                    msgDefault.Text = "يوجد خطأ في إتصال المنظومة بقاعدة بيانات النشاط, الرجاء التأكد من إتصال الإنترنت لديك." & vbCrLf & "Error Code: SI-2025"
                End If

                ' The timer is turned off before the modal box so no further ticks are raised
                ' while it waits to close.
                LogoutTimer.Enabled = False
                Dim result As String = XtraMessageBox.Show(msgDefault).ToString
                Process.GetCurrentProcess.Kill()
            End If

            If OBJ.ToDec(User, Nothing) = "0" Then
                Exit Sub
            End If

        Catch
        Finally
            ' The shared cancellation field is cleared only if it still holds this tick's source,
            ' so a newer poll's source is left alone. The source is then disposed and the poll
            ' interval re-applied on every exit path.
            LogoutCheckRunning = False
            If pollCancellation Is _sessionPollCancellation Then
                _sessionPollCancellation = Nothing
            End If
            If pollCancellation IsNot Nothing Then pollCancellation.Dispose()
            ApplyAdaptiveSessionPoll()
        End Try
    End Sub

    ' ===================================================================
    '                 REMINDER TIMER - LOAD DUE ALERTS
    ' ===================================================================
    Private Async Sub ReminderTimerTick(sender As Object, e As EventArgs)
        ' Skips the tick while a round is running, the form is disposed or the company link is
        ' lost.
        If _reminderRunning OrElse Me.IsDisposed OrElse SilaCompanyLinkState.IsLost Then
            Exit Sub
        End If

        ' The timer is stopped for the whole round, so rounds never overlap, and the next interval
        ' can be set before restarting.
        _reminderTimer.Stop()
        _reminderRunning = True
        ' The 300-second default is what gets scheduled after an early exit or an exception.
        Dim nextSeconds As Integer = 300
        Try
            Dim connectionString As String = ReminderConnectionString()
            Dim sessionKey As String = VelratoSessionContext.Current.CacheKey
            ' If the connection string is empty but the key still matches, Finally restarts the
            ' timer at 300 s. If the key differs, the timer stays stopped.
            If connectionString = "" OrElse sessionKey <> _reminderSessionKey Then
                Exit Sub
            End If

            ' A non-numeric User gives Val = 0, so userNo is 0.
            Dim userNo As Long = CLng(Val(Convert.ToString(User)))
            Dim machineName As String = Environment.MachineName
            ' The round runs on the thread pool and receives only captured plain values, not form
            ' state.
            Dim roundResult As ReminderRoundResult = Await Task.Run(Function() ReminderRound(connectionString, userNo, machineName))

            ' The same freshness checks as the Finally block; a stale result is not applied to the
            ' form.
            If Me.IsDisposed OrElse SilaCompanyLinkState.IsLost OrElse sessionKey <> VelratoSessionContext.Current.CacheKey Then
                Exit Sub
            End If

            _storeOrderBackgroundActive = roundResult.StoreOrdersActive
            EnableResidentTray()
            If roundResult.Delivered.Count > 0 Then
                ShowReminders(connectionString, roundResult)
            End If
            ' A negative NextSeconds keeps the default. Otherwise one second is added and the
            ' result is clamped to 15..300: 4 gives 15, 100 gives 101 and 500 gives 300.
            If roundResult.NextSeconds >= 0 Then
                nextSeconds = Math.Max(15, Math.Min(300, roundResult.NextSeconds + 1))
            End If
            ' Active store orders cap the wait at 15 seconds so they are polled more often.
            If roundResult.StoreOrdersActive Then
                nextSeconds = Math.Min(nextSeconds, 15)
            End If
        Catch ex As Exception
            ' Failures are only traced; the timer is still rescheduled with the current
            ' nextSeconds.
            Trace.WriteLine("Reminder round failed: " & ex.GetType().Name & ": " & ex.Message)
        Finally
            _reminderRunning = False
            ' The timer restarts only while the form is alive, the link holds and the session key
            ' matches the one the reminders were started for; otherwise it stays stopped.
            If Not Me.IsDisposed AndAlso Not SilaCompanyLinkState.IsLost AndAlso _reminderTimer IsNot Nothing AndAlso VelratoSessionContext.Current.CacheKey = _reminderSessionKey Then
                _reminderTimer.Interval = nextSeconds * 1000
                _reminderTimer.Start()
            End If
        End Try
    End Sub

End Class
