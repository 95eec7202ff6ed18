' Shows a read-only text summary of the local cashier agent. The summary is rebuilt from the
' host's current status, installed printers and default printer, first on load and then on each
' timer tick until the form closes.
Imports DevExpress.XtraEditors

Friend Class SilaCashierAgentStatusForm

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub SilaCashierAgentStatusForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ShowStatus()
        ' The first summary is drawn before the timer starts, so the text is filled without
        ' waiting for a tick.
        RefreshTimer.Start()

    End Sub

    Private Sub SilaCashierAgentStatusForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' Stopping the timer here keeps it from rebuilding the text after the form has gone.
        RefreshTimer.Stop()

    End Sub

    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick

        ' A tick that arrives after disposal is skipped, so nothing is written to a disposed
        ' control.
        If IsDisposed Then
            Return
        End If
        ShowStatus()

    End Sub

    Private Sub ShowStatus()

        Dim status As SilaCashierAgentHost.AgentStatus = SilaCashierAgentHost.CurrentStatus()
        Dim printers As List(Of String) = SilaCashierAgentHost.InstalledPrinterNames()
        Dim defaultPrinter As String = SilaCashierAgentHost.DefaultPrinterName()
        Dim lines As New List(Of String)()
        ' An empty port state means there is nothing to report, so the running-on-this-device
        ' message is shown instead.
        lines.Add("الحالة: " & If(status.PortState.Length > 0, status.PortState, "يعمل على هذا الجهاز"))
        If status.Paired Then
            lines.Add("الاقتران: مقترن بـ " & status.Origin & " (رمز الجهاز " & status.DeviceCode & ")")
        Else
            lines.Add("الاقتران: غير مقترن؛ افتح «إعدادات الطباعة» في سيلا ويب على هذا الجهاز.")
        End If
        lines.Add("الطابعات: " & printers.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            If(defaultPrinter.Length > 0, " · الافتراضية: " & defaultPrinter, " · لا طابعة افتراضية"))
        lines.Add("الطابور: بانتظار الإرسال " & status.Pending.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " · أُرسل " & status.Sent.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " · بانتظار الاعتماد " & status.Waiting.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " · اكتمل " & status.Done.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " · تعذر " & status.Failed.ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' The sync time is held in UTC and converted to local time for display. With no value, a
        ' not-yet message is shown.
        lines.Add("آخر مزامنة: " & If(status.LastSyncUtc.HasValue, status.LastSyncUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "لم تتم بعد"))
        lines.Add("بيانات الطباعة دون اتصال: " & If(status.HasSnapshot, "محفوظة", "غير موجودة بعد"))
        StatusText.Text = String.Join(Environment.NewLine & Environment.NewLine, lines)

    End Sub

End Class
