' Loads one page of session log entries from the runtime and applies it to the form on the UI
' thread, dropping results from requests that a newer request has replaced. Each call cancels the
' previous load's token source and increments a shared version counter. Only the call whose
' version is still current may report a failure or clear the loading indicator. The paging and
' refresh buttons all go through the same reload method, and a small row type holds the fields
' shown for one log entry.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Async Function ReloadLogPageAsync(pageNumber As Integer) As Task
        If _runtime Is Nothing Then Throw New InvalidOperationException("WA_SESSION_LOG_LOADER_REQUIRED")
        ' Only the lower bound is clamped here, so 0 or -3 becomes page 1.
        Dim targetPage As Integer = Math.Max(1, pageNumber)
        _logPageSize = ReadLogPageSize()
        Dim loadCancellation As New Threading.CancellationTokenSource()
        Dim loadToken As Threading.CancellationToken = loadCancellation.Token
        ' Swapping in the new source atomically lets the earlier load be cancelled, so its late
        ' result is discarded.
        Dim previous = Threading.Interlocked.Exchange(_logLoadCancellation, loadCancellation)
        If previous IsNot Nothing Then
            previous.Cancel()
            previous.Dispose()
        End If
        ' Later calls increment this counter, so comparing against it shows whether this request
        ' has been replaced.
        Dim loadVersion = Threading.Interlocked.Increment(_logLoadVersion)
        SetLogLoading(True)
        Dim loadedPage As SilaWhatsAppSessionLogPage = Nothing
        Dim completed = False
        Dim shouldShowFailure = False
        Try
            loadedPage = Await _runtime.ReadSessionLogsAsync(targetPage, _logPageSize, loadCancellation.Token).ConfigureAwait(False)
            completed = True
        Catch ex As OperationCanceledException
            ' A newer page request replaced this one.
        Catch
            ' A failure is reported only if this request was not cancelled, is still the newest,
            ' and the form is alive.
            shouldShowFailure = Not loadCancellation.IsCancellationRequested AndAlso loadVersion = Threading.Interlocked.Read(_logLoadVersion) AndAlso Not IsDisposed AndAlso Not Disposing
        End Try
        If completed AndAlso Not loadCancellation.IsCancellationRequested AndAlso Not IsDisposed AndAlso Not Disposing Then
            Await ApplyOnUiAsync(Sub() TryApplyLogPage(loadedPage, loadVersion, loadToken)).ConfigureAwait(False)
        ElseIf shouldShowFailure Then
            Await ApplyOnUiAsync(Sub()
                                     ' This is rechecked on the UI thread because a newer load may
                                     ' have started before this delegate runs.
                                     If Not loadCancellation.IsCancellationRequested AndAlso loadVersion = Threading.Interlocked.Read(_logLoadVersion) AndAlso Not IsDisposed AndAlso Not Disposing Then
                                         SetStatus("تعذر تحميل سجل الجلسة. حاول التحديث مرة أخرى.")
                                     End If
                                 End Sub).ConfigureAwait(False)
        End If
        ' Only the newest request clears the indicator, so an older load that finishes late cannot
        ' hide a newer load's spinner.
        If loadVersion = Threading.Interlocked.Read(_logLoadVersion) Then
            Await ApplyOnUiAsync(Sub() SetLogLoading(False)).ConfigureAwait(False)
        End If
    End Function

    Private Async Sub BtnPreviousPage_Click(sender As Object, e As EventArgs) Handles BtnPreviousPage.Click
        Await ReloadLogPageAsync(Math.Max(1, _logCurrentPage - 1))
    End Sub

    Private Async Sub BtnNextPage_Click(sender As Object, e As EventArgs) Handles BtnNextPage.Click
        ' Clamped to the last page, so with current 5 and last 5 it reloads page 5.
        Await ReloadLogPageAsync(Math.Min(_logLastPage, _logCurrentPage + 1))
    End Sub

    Private Async Sub BtnRefreshLogs_Click(sender As Object, e As EventArgs) Handles BtnRefreshLogs.Click
        Await ReloadLogPageAsync(_logCurrentPage)
    End Sub
End Class

Friend NotInheritable Class VelratoWhatsAppSessionLogDisplayRow
    Public Property Id As Long
    Public Property WhatsAppSessionId As Long
    Public Property EventType As String
    Public Property Status As String
    Public Property OccurredAt As DateTimeOffset
End Class
