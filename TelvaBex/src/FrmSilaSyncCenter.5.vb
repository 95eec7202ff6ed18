' Feeds the queue view from the Shown event, the refresh button, a periodic timer and a one-shot
' filter timer, all through RefreshAllAsync. That method reads a filtered snapshot and the branch
' status table on background threads, then binds them; a _busy flag drops overlapping refreshes.
Partial Public Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private NotInheritable Class DocTarget
        Public Family As String = ""
        Public SheetID As Integer
        Public DocumentID As Integer
    End Class

    Private Async Sub FrmSilaSyncCenter_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Await RefreshAllAsync()
    End Sub

    Private Async Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        ' Guard: don't fire queries while the window is minimised or hidden,
        ' otherwise every Timer tick after minimise triggers a fresh SELECT.
        If Me.WindowState = FormWindowState.Minimized OrElse Not Me.Visible Then
            Return
        End If
        Await RefreshAllAsync()
    End Sub

    Private Async Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Await RefreshAllAsync()
    End Sub

    Private Async Sub FilterTimer_Tick(sender As Object, e As EventArgs) Handles FilterTimer.Tick
        ' Stopping first means each start of the timer yields a single refresh.
        FilterTimer.Stop()
        Await RefreshAllAsync()
    End Sub

    Private Async Function RefreshAllAsync() As Task
        ' A tick arriving during a slow read or a batch is dropped, not queued.
        If _busy OrElse _batchRunning OrElse IsDisposed OrElse _service Is Nothing Then Return
        _busy = True
        Try
            Dim filter = CurrentFilter()
            ' The background lambda captures this local rather than reading the field later.
            Dim inner = _service
            Dim snapshot = Await Task.Run(Function() inner.ReadSnapshot(filter))
            ' The form may close during the await, and binding to disposed controls would throw.
            If IsDisposed Then Return
            _branchStatus = Await ReadBranchesAsync()
            If IsDisposed Then Return
            Bind(snapshot)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmSilaSyncCenter.RefreshAllAsync",
                "تعذر قراءة الطابور: " & ex.Message)
        Finally
            ' Clearing in Finally keeps a failed read from blocking every later refresh.
            _busy = False
        End Try
    End Function

    Private Async Function ReadBranchesAsync() As Task(Of DataTable)
        Try
            ' When set, this delegate replaces the database read.
            If TestBranchStatus IsNot Nothing Then Return TestBranchStatus()
            Dim cs = OBJ.SQLconn.ConnectionString
            Return Await Task.Run(Function() SilaBranchStatus.Load(cs))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return SilaBranchStatus.EmptyTable()
        End Try
    End Function
End Class
