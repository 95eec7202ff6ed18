' Dialog that lists the client accounts saved on this machine and lets the user switch to one,
' bind a new one by code, release a trial claim, or forget a binding. While an action runs,
' SetBusy locks the controls and the shared _busy flag drops repeat clicks. The async actions
' share one cancellation token, which is cancelled on closing. On success, BindingChanged or
' TrialReleased is set and the dialog closes with DialogResult OK.
Option Strict On
Option Explicit On

Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid



Public Class FrmCloudAccounts
    Private ReadOnly _cancellation As New CancellationTokenSource()
    Private _busy As Boolean
    ''' <summary>
    ''' Set when the bound clients or the active client may have changed, for the caller to read
    ''' after closing.
    ''' </summary>
    Public Property BindingChanged As Boolean
    Public Property TrialReleased As Boolean

    Public Sub New()
        InitializeComponent()
        LoadClients()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid source on each call, so a removal shows by reloading rather than by
    ''' deleting a row. The row whose AccountId equals the active client id gets a distinct state
    ''' label.
    ''' </summary>
    Private Sub LoadClients()
        Dim snapshot As New DataTable()
        snapshot.Columns.Add("AccountId")
        snapshot.Columns.Add("CustomerName")
        snapshot.Columns.Add("State")

        For Each client As SilaCloudSavedAccount In SilaCloudRuntime.SavedClients()
            snapshot.Rows.Add(client.AccountId, client.CustomerName,
                              If(client.AccountId = SilaCloudRuntime.ActiveClientId, "الحالي", "مرتبط"))
        Next

        clientsGrid.DataSource = snapshot
        statusLabel.Text = If(snapshot.Rows.Count = 0, "اربط عميلًا برمزه لعرض شركاته على هذا الجهاز.",
                              "اختر العميل لعرض شركاته، ثم ادخل باسم المستخدم الخاص بالشركة.")
    End Sub

    Private Sub SetBusy(value As Boolean)
        _busy = value
        clientsGrid.Enabled = Not value
        openButton.Enabled = Not value
        addButton.Enabled = Not value
        removeButton.Enabled = Not value
        codeEditor.Enabled = Not value
        ' Status text is replaced only on entering the busy state. Leaving it keeps whatever
        ' message was shown last.
        If value Then statusLabel.Text = "جارٍ التحقق من ربط العميل…"
    End Sub

    ''' <summary>
    ''' Classifies input by whether normalization rejects it. Blank text gives False, text
    ''' NormalizeEnrollmentCode accepts gives False, and non-blank text it rejects with
    ''' ArgumentException gives True.
    ''' </summary>
    Private Shared Function IsSupportCode(text As String) As Boolean
        If String.IsNullOrWhiteSpace(text) Then
            Return False
        End If

        Try
            SilaCloudPolicy.NormalizeEnrollmentCode(text)
            Return False
        Catch ex As ArgumentException
            Return True
        End Try
    End Function

    Private Sub RemoveClient(sender As Object, e As EventArgs) Handles removeButton.Click
        ' An empty grid or a non-data focused row makes the click do nothing.
        If _busy OrElse Not clientsView.IsDataRow(clientsView.FocusedRowHandle) Then Return

        Dim customerName As String = Convert.ToString(clientsView.GetFocusedRowCellValue("CustomerName"))

        If XtraMessageBox.Show(Me, "إزالة ربط «" & customerName & "» من هذا الجهاز؟" & vbCrLf &
                           "تبقى شركاته وبياناته على السيرفر. ستحتاج رمز ربط جديدًا لإضافته مجددًا.",
                           "إزالة ربط العميل", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                SilaCloudRuntime.ForgetClient(Convert.ToString(clientsView.GetFocusedRowCellValue("AccountId")))
                BindingChanged = True
                LoadClients()
            Catch ex As Exception
                statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAccounts.RemoveClient", ex.Message)
            End Try
        End If
    End Sub

    Private Sub AccountsClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        _cancellation.Cancel()
    End Sub

    Private Async Sub OpenClient(sender As Object, e As EventArgs) Handles openButton.Click
        If _busy OrElse Not clientsView.IsDataRow(clientsView.FocusedRowHandle) Then Return

        SetBusy(True)
        Try
            ' The dialog closes only after the switch completes. Cancellation caused by closing is
            ' swallowed silently below.
            Await SilaCloudRuntime.SwitchClientAsync(Convert.ToString(clientsView.GetFocusedRowCellValue("AccountId")), _cancellation.Token)
            BindingChanged = True
            DialogResult = DialogResult.OK
        Catch ex As OperationCanceledException
        Catch ex As Exception
            statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAccounts.OpenClient", ex.Message)
        Finally
            ' When the await resumes after closing, the form may already be disposed, and SetBusy
            ' would then touch disposed controls.
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    Private Async Sub AddClient(sender As Object, e As EventArgs) Handles addButton.Click
        If _busy Then Return

        SetBusy(True)
        Try
            ' The interaction scope is disposed on every exit path, including the early Return and
            ' any exception.
            Using interaction = SilaCloudRuntime.BeginActivationInteraction(Me)
                ' Text that is not a valid enrollment code goes to trial-claim release instead of
                ' AddClient. A False result means no earlier claim existed, and the dialog stays
                ' open.
                If IsSupportCode(codeEditor.Text) Then
                    If Await SilaCloudRuntime.ReleaseTrialClaimAsync(codeEditor.Text, _cancellation.Token) Then
                        codeEditor.Text = ""
                        TrialReleased = True
                        DialogResult = DialogResult.OK
                    Else
                        statusLabel.Text = "لا يوجد حجز تجربة سابق لهذا الجهاز."
                    End If
                    Return
                End If

                Await SilaCloudRuntime.AddClientAsync(codeEditor.Text, _cancellation.Token)
                codeEditor.Text = ""
                BindingChanged = True
                DialogResult = DialogResult.OK
            End Using
        Catch ex As OperationCanceledException
        Catch ex As Exception
            statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAccounts.AddClient", ex.Message)
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub
End Class
