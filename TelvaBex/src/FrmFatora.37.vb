Imports Microsoft.Web.WebView2.WinForms
Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports ZaldaTor
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports System.Security.Claims
Imports System.Drawing.Design
Imports DevExpress.XtraEditors.Filtering.Templates
Imports Microsoft.SqlServer
Imports TelvaBex.ZaldaTor.VelratoGeneral
Imports TelvaBex.ZaldaTor.VelratoDesign
Imports DevExpress.Utils
Imports DevExpress.Utils.Win
Imports DevExpress.Utils.Drawing
Imports System.Security.Cryptography

Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' When the form closes during an outage, lease renewals must not touch
    ' the dropped link.

    ' When set, the document belongs to a branch window and its lease is
    ' renewed and released through this object instead of the main database.

    ' Once set, layout changes reflow the expiry entry; before then the
    ' layout event is ignored.

    ' ---------------- INVOICE OPEN-LEASE HEARTBEAT ----------------
    ' Advisory cross-machine record of who is opening a document: stamped
    ' when the form shows it, renewed once a minute, released on switch or
    ' close. Never a lock.
    ' Handed in by TrackInvoiceOpening so the opening pipeline can report
    ' how long this load took.

    ' Stamps the open-lease for the invoice now on screen and (re)starts the
    ' 60-second renew timer. Safe to call repeatedly; releases the previous
    ' invoice's stamp when the sheet switches.
    Private Sub TouchOpenLease(Optional renew As Boolean = True)
        ' A closing window or a lost company link stamps nothing.
        If _closingForOutage OrElse SilaCompanyLinkState.IsLost OrElse IsDisposed OrElse Disposing Then Return

        Dim fid As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sheet As Long = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))
        Dim hasInvoice As Boolean = (Not DonDocumentLable.Visible)
        ' The connection string is compared as plain text, so any change in it counts as a new
        ' target.
        Dim target As String = OBJ.SQLconn.ConnectionString

        ' Switching invoice, sheet or target releases the old stamp in its
        ' own target.
        If _openLeaseFatoraId <> 0 Then
            ' Any change of invoice, sheet or connection string, or a cleared screen, drops
            ' the old stamp. This must run before the fields below are overwritten, because
            ' the release reads the stored id, sheet and source.
            If _openLeaseFatoraId <> fid OrElse _openLeaseSheet <> sheet OrElse
               (Not hasInvoice) OrElse _openLeaseSource <> target Then
                ReleaseOpenLease(_openLeaseFatoraId)
            End If
        End If

        ' A blank or unsaved form returns here holding no stamp, after any old stamp was
        ' released above.
        If fid <= 0 OrElse sheet <= 0 OrElse Not hasInvoice Then Return

        _openLeaseFatoraId = fid
        _openLeaseSheet = sheet
        _openLeaseSource = target

        If _branchLease IsNot Nothing Then
            ' Branch window — renew through the branch lease.
            If renew Then _branchLease.Renew(SilaCompanyLinkState.TokenFor(OBJ.SQLconn))
        Else
            VelratoDocumentOpenLease.Claim(target, fid, sheet, CLng(OBJ.ToDec(User, Nothing)))
        End If

        ' The timer and its handlers are created once, so repeated touches never stack
        ' duplicate handlers.
        If _openLeaseTimer Is Nothing Then
            _openLeaseTimer = New Timer With {.Interval = 60000}
            AddHandler _openLeaseTimer.Tick, AddressOf _OpenLeaseTimer_Tick
            AddHandler FormClosed, AddressOf _OpenLeaseTimer_FormClosed
        End If
        _openLeaseTimer.Start()
    End Sub

    ' Releases our open-stamp for the given invoice, if we hold it, against
    ' the target where the stamp was written.
    Private Sub ReleaseOpenLease(fatoraId As Long)
        ' Zero means no stamp is held. A stale id from a caller is ignored rather than
        ' releasing the current invoice.
        If _openLeaseFatoraId = 0 OrElse fatoraId <> _openLeaseFatoraId Then Return
        If _branchLease IsNot Nothing Then
            _branchLease.Release()
            ' Once dropped, later touches claim through the main database instead of the
            ' branch lease.
            _branchLease = Nothing
        Else
            VelratoDocumentOpenLease.Release(_openLeaseSource, _openLeaseFatoraId,
                                          _openLeaseSheet, CLng(OBJ.ToDec(User, Nothing)))
        End If
        _openLeaseFatoraId = 0
        _openLeaseSheet = 0
        If _openLeaseTimer IsNot Nothing Then _openLeaseTimer.Stop()
    End Sub

    ' Resolves True after the form has been shown and one timer tick has
    ' passed through its message queue, or False if the form closes first.
    Private Function WaitForInvoiceWindowMessageTurnAsync() As Task
        ' Continuations run asynchronously so awaiting code never runs inside the Tick or
        ' FormClosed handler that completes the task.
        Dim tcs As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        ' A 1 ms WinForms timer still waits for its WM_TIMER message, which Windows delivers
        ' only once no other messages are pending, so the task completes after the queue has
        ' drained once.
        Dim turnTimer As New Timer With {.Interval = 1}
        Dim onShown As EventHandler = Nothing
        Dim onClosed As FormClosedEventHandler = Nothing
        AddHandler turnTimer.Tick, Sub()
                                       turnTimer.Stop()
                                       turnTimer.Dispose()
                                       tcs.TrySetResult(True)
                                   End Sub
        onShown = Sub()
                      ' This handler is one-shot. It removes itself before starting the timer.
                      RemoveHandler Shown, onShown
                      turnTimer.Start()
                  End Sub
        ' Whichever of tick or close comes first wins. TrySetResult makes the later call a
        ' no-op.
        onClosed = Sub()
                       turnTimer.Stop()
                       turnTimer.Dispose()
                       tcs.TrySetResult(False)
                   End Sub
        AddHandler Shown, onShown
        AddHandler FormClosed, onClosed
        Return tcs.Task
    End Function

    Private Sub ArrangeInvoiceExpiryEntry()
    End Sub

    Private Sub InvoiceExpiryEntryLayoutChanged(sender As Object, e As EventArgs) Handles GroupPrices.SizeChanged, Me.Shown
        If _expiryEntryLayoutReady Then
            ArrangeInvoiceExpiryEntry()
        End If
    End Sub

    Friend Sub TrackInvoiceOpening(watch As System.Diagnostics.Stopwatch, fromSpare As Boolean)
        _invoiceOpeningWatch = watch
        _invoiceOpenedFromSpare = fromSpare
    End Sub
End Class
