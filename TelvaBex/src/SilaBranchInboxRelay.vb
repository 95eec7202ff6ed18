' Lets callers invoke Tick as often as they like while starting PumpOnce at most once per 60
' seconds, with only one run at a time, on a thread-pool task. _lastUtc throttles the calls.
' _busy, set and cleared through Interlocked, marks a relay in flight until Relay releases it in
' its Finally block.
Imports System.Threading

''' <summary>
''' مضخة صامتة تسحب صندوق الرفع الحال من سحابة الفرع كل دقيقة. طبقة نقل
''' فقط: لا تُفسر طلباً، والمعالجة تمر بمسار SilaBranchInboxHost.
''' </summary>
Public NotInheritable Class SilaBranchInboxRelay
    Private Const EverySeconds As Integer = 60
    Private Shared _busy As Integer
    ''' <summary>
    ''' MinValue lets the first Tick pass the throttle.
    ''' </summary>
    Private Shared _lastUtc As DateTime = DateTime.MinValue

    Private Sub New()
    End Sub

    Public Shared Sub Tick(companyConnectionString As String)
        Try

            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return
            If SilaBranchMode.IsBranchDatabase OrElse VelratoConnectionSettings.LocalCopyActive Then Return
            If (DateTime.UtcNow - _lastUtc).TotalSeconds < EverySeconds Then Return
            ' Claims the flag only if it was 0, so a second caller returns while a relay still
            ' runs.
            If Interlocked.CompareExchange(_busy, 1, 0) <> 0 Then Return
            ' Set only after the flag is claimed, so skipped calls never push the next allowed run
            ' later.
            _lastUtc = DateTime.UtcNow
            Dim cs = companyConnectionString
            Task.Run(Sub() Relay(cs))

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Releases the flag if starting the task failed, so later ticks can still run.
            Interlocked.Exchange(_busy, 0)
            Trace.WriteLine("SILA_BRANCH_INBOX_RELAY_TICK " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Sub Relay(cs As String)
        Try

            ' The pump result is discarded.
            SilaBranchInboxHost.PumpOnce(cs)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_INBOX_RELAY " & ex.GetType().Name)
        Finally
            Interlocked.Exchange(_busy, 0)
        End Try
    End Sub
End Class
