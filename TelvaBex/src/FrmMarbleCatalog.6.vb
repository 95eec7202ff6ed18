' Part of the marble catalog form: it ties the form's lifetime, Escape handling and startup to a
' chooser that fills a new service row and to a queue that saves edits one at a time.
' ChooseNewService picks a service item, reads its card and hands it to ApplyServiceCard. Edits
' become SaveJob objects in _queue, which Pump drains in order through RunJobAsync. RunJobAsync
' calls the matching store delegate and routes the result to an On* handler. A failed job leaves
' its row with SaveState 2, and SaveAllAsync re-queues those rows. _lifetime's token, cancelled on
' close, stops every awaited read or save, and _lookupOpen and _pumping guard against re-entry.
Imports System.Globalization
Imports System.Threading

Partial Public Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Catalog Security"

    ' ----- State -----------------------------------------------------------
    ' True while the service item chooser is open; the Escape handler backs
    ' off meanwhile.
    ' Cancelled on close — stops async reads/saves.

#End Region

    ' ----- Init ------------------------------------------------------------
    Private Sub CatalogClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cancelling before disposing makes any store call awaiting the token throw
        ' OperationCanceledException, which ChooseNewService swallows and RunJobAsync turns into a
        ' failed-row mark.
        _lifetime.Cancel()
        _lifetime.Dispose()
    End Sub

    ' Escape: close the window. Backs off while the item chooser or the copy
    ' panel is open.
    Private Sub FormKeys(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' While _lookupOpen is set by ChooseNewService, or the copy panel is showing, the key is
        ' ignored here so the open chooser or panel can use Escape itself.
        If e.KeyCode <> Keys.Escape OrElse _lookupOpen OrElse GroupCopy.Visible Then Exit Sub
        ' Whether the window actually closes is left to VelratoEscClose.ShouldClose.
        If VelratoEscClose.ShouldClose(Me) Then Close()
    End Sub

    Private Sub CatalogLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The count status is shown at load only when both the grid's services table and the
        ' catalog's Services collection are empty.
        If _services.Rows.Count = 0 AndAlso _catalog.Services.Count = 0 Then
            ShowCountStatus()
        End If
        GridControlServices.Select()
    End Sub

    Private Sub CatalogShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs on Shown, after CatalogLoad has finished and the form has first been displayed.
        ApplyInitialService()
    End Sub

    ' ----- Save queue --------------------------------------------------------
    Private NotInheritable Class SaveJob
        ''' <summary>
        ''' Selects which store delegate RunJobAsync calls and which On* handler receives the
        ''' result.
        ''' </summary>
        Public Kind As JobKind
        ''' <summary>
        ''' Key for DeleteRate and RemoveService; for CopyRates it is the target group.
        ''' </summary>
        Public ServiceID As Long
        Public TechnicianID As Long
        Public Definition As VelratoMarbleServiceDefinition
        Public Tariff As VelratoMarbleTechnicianRate
        ''' <summary>
        ''' Passed unchanged to SaveServiceLightAsync together with Definition.
        ''' </summary>
        Public WritePrice As Boolean
        Public Seq As Integer
        ' The grid row this job came from.
        Public Row As DataRow
        ' Copy jobs: the group that receives the copied rates
        ' (ServiceID = target group, SourceServiceID = source group).
        Public SourceServiceID As Long
        ''' <summary>
        ''' Appears in the failure status message; it defaults to empty so that message always has a
        ''' value to join.
        ''' </summary>
        Public Label As String = ""
    End Class


#Region "Service Queries"

    ''' <summary>Chooser for a new service: picks a service item (from the
    ''' allowed list when one is supplied) and applies its card to the new
    ''' row.</summary>
    Friend Async Sub ChooseNewService()
        ' Stops re-entry while the chooser's awaits are pending; the Finally block clears the flag
        ' on every exit, including early ones.
        If _lookupOpen Then Exit Sub
        _lookupOpen = True
        Try
            If Not CommitEdits() Then Exit Sub          ' never drop pending edits
            ' Moves focus to the new-item row so that the applied card fills a new service instead
            ' of the focused existing one.
            If GridViewServices.FocusedRowHandle <> DevExpress.XtraGrid.GridControl.NewItemRowHandle Then
                FocusNewServiceRow()
            End If
            ' Offer only service items when the list is available; an empty
            ' list stops with a hint.
            Dim ids As Long() = Nothing
            If ListServiceItemsAsync IsNot Nothing Then
                ids = Await ListServiceItemsAsync(_lifetime.Token)
                ' The form may have closed during the await, so each await is followed by this
                ' check before any UI is touched.
                If Not IsCurrentContext() Then Exit Sub
                ' An allowed list is required only when a lister exists; with no lister, ids stays
                ' Nothing and the fallback dialog is unrestricted but remembers its state.
                If ids.Length = 0 Then
                    SetStatus("لا توجد أصناف خدمات؛ عرّف صنف خدمة في بطاقة الأصناف أولًا.")
                    Exit Sub
                End If
            End If
            Dim itemText As String = ""
            Dim isService As Boolean = True
            Dim itemID As Long
            If PickServiceItemAsync IsNot Nothing Then
                itemID = Await PickServiceItemAsync(ids)
                If Not IsCurrentContext() Then Exit Sub
                ' A returned ID of 0 means the chooser was cancelled.
                If itemID = 0 Then Exit Sub                ' cancelled
            Else
                Using dlg As New FrmSearchItem()
                    dlg.DocumentType_Sheet = DocumentTypeSheet
                    dlg.ItemID = 0
                    If ids IsNot Nothing Then dlg.AllowedItemIDs = ids Else dlg.RememberStateKey = "FrmMarbleCatalog"
                    dlg.ShowDialog(Me)
                    itemID = dlg.ItemID
                    If itemID = 0 Then Exit Sub            ' cancelled
                    Dim row As DataRow = dlg.GridView1.GetFocusedDataRow()
                    If row IsNot Nothing AndAlso row.Table.Columns.Contains("ItemName") Then itemText = Txt(row("ItemName"))
                    ' An ItemType other than 1 marks the pick as not a service; for example,
                    ' ItemType 2 sets isService to False and the chooser stops at the next check.
                    ' When the column is missing, the pick is still accepted.
                    If row IsNot Nothing AndAlso row.Table.Columns.Contains("ItemType") AndAlso Dec(row("ItemType")) <> 1D Then isService = False
                End Using
            End If
            ' Only the fallback dialog can clear isService; the delegate picker path always
            ' reaches this check with True.
            If Not isService Then
                SetStatus("اختر صنف خدمة. لا يمكن تعريف الخام كمصنعية.")
                Exit Sub
            End If
            Dim definition As VelratoMarbleServiceDefinition
            If ReadServiceItemCardAsync IsNot Nothing Then
                definition = Await ReadServiceItemCardAsync(itemID, _lifetime.Token)
                If Not IsCurrentContext() Then Exit Sub
            Else
                ' Without a card reader, a minimal enabled definition is built; its name is empty
                ' when the delegate picker was used, since only the dialog sets itemText.
                definition = New VelratoMarbleServiceDefinition() With {
                    .ServiceItemID = itemID, .ServiceName = itemText, .Enabled = True}
            End If
            ApplyServiceCard(definition)
        Catch ex As OperationCanceledException
            ' Cancellation means the token was cancelled on close, so no status is written.
            Exit Sub                                  ' screen closed
        Catch ex As Exception
            ReportError?.Invoke(ex)
            If IsCurrentContext() Then SetStatus("تعذر اختيار المصنعية: " & ex.Message)
        Finally
            _lookupOpen = False
        End Try
    End Sub

    ' Strict sequential save queue: runs the queued jobs one at a time, in
    ' order, until the queue is empty or the form is gone.
    Private Async Sub Pump()
        ' Only one pump runs at a time; jobs added while it runs are picked up by the same loop,
        ' because it checks _queue.Count on every pass.
        If _pumping Then Exit Sub
        _pumping = True
        Try
            ' Lets the caller that started the pump finish before the first job runs.
            Await Task.Yield()
            ' Stops when the form is disposed, leaving any unrun jobs in _queue.
            While _queue.Count > 0 AndAlso Not IsDisposed
                Dim job As SaveJob = _queue(0)
                _queue.RemoveAt(0)
                ' Each job is awaited before the next is taken, which keeps saves strictly
                ' ordered. RunJobAsync catches its own errors, so one failure does not stop the
                ' loop.
                Await RunJobAsync(job)
            End While
        Finally
            _pumping = False
        End Try
        ' Runs once the loop ends, whether the queue drained or the form was disposed.
        OnSavesIdle()
    End Sub

    ' Runs one queued job against the store and applies its result; a failure
    ' marks the row so F10 can retry it.
    Private Async Function RunJobAsync(job As SaveJob) As Task
        Try
            ' A stale context goes through the cancellation catch, so the row is marked as failed
            ' in the same way as when the token is cancelled.
            If Not IsCurrentContext() Then Throw New OperationCanceledException()
            Select Case job.Kind
                Case JobKind.SaveRate
                    ' A missing delegate raises an error that the general catch turns into a
                    ' failed row and a status message asking for F10.
                    If SaveTechnicianRateLightAsync Is Nothing Then
                        Throw New InvalidOperationException("الحفظ غير متاح في هذه النافذة.")
                    End If
                    Dim change = Await SaveTechnicianRateLightAsync(job.Tariff, _lifetime.Token)
                    OnRateSaved(job, change)
                Case JobKind.DeleteRate
                    If DeleteTechnicianRateAsync Is Nothing Then
                        Throw New InvalidOperationException("الحذف غير متاح في هذه النافذة.")
                    End If
                    Dim change = Await DeleteTechnicianRateAsync(job.ServiceID, job.TechnicianID, _lifetime.Token)
                    OnRateDeleted(job, change)
                Case JobKind.RemoveService
                    If RemoveServiceAsync Is Nothing Then
                        Throw New InvalidOperationException("الحذف غير متاح في هذه النافذة.")
                    End If
                    Dim change = Await RemoveServiceAsync(job.ServiceID, _lifetime.Token)
                    OnServiceRemoved(job, change)
                Case JobKind.CopyRates
                    If CopyTechnicianRatesAsync Is Nothing Then
                        Throw New InvalidOperationException("النسخ غير متاح في هذه النافذة.")
                    End If
                    ' Arguments are passed source first, then target.
                    Dim change = Await CopyTechnicianRatesAsync(job.SourceServiceID, job.ServiceID, _lifetime.Token)
                    OnRatesCopied(job, change)
                Case JobKind.SaveService
                    If SaveServiceLightAsync Is Nothing Then
                        Throw New InvalidOperationException("الحفظ غير متاح في هذه النافذة.")
                    End If
                    Dim change = Await SaveServiceLightAsync(job.Definition, job.WritePrice, _lifetime.Token)
                    OnServiceSaved(job, change)
            End Select
        Catch ex As OperationCanceledException
            ' SaveState 2 is the failed state that SaveAllAsync looks for.
            MarkRow(job, 2, "أُغلقت الشاشة قبل إتمام الحفظ.")
        Catch ex As Exception
            ReportError?.Invoke(ex)
            MarkRow(job, 2, ex.Message)
            If Not IsDisposed Then
                ' The label names a technician for SaveRate, a service for SaveService, and a
                ' generic operation for any other kind.
                Dim label As String = If(job.Kind = JobKind.SaveRate, "الفني",
                                         If(job.Kind = JobKind.SaveService, "المصنعية", "العملية"))
                SetStatus("تعذر حفظ " & label & " «" & job.Label & "»: " & ex.Message & " — F10 لإعادة المحاولة.")
            End If
        End Try
    End Function

    ''' <summary>F10: re-queues every failed row, waits for the queue to drain
    ''' and reports the result.</summary>
    Friend Async Function SaveAllAsync() As Task
        CommitEdits()
        Dim queued As Integer = 0
        ' The loop runs over a snapshot list, so changes to the table while jobs are queued cannot
        ' break it.
        For Each svc As DataRow In _services.Rows.Cast(Of DataRow).ToList()
            ' A service row that never got an item (ServiceItemID 0) is not retried.
            If Lng(svc("SaveState")) = 2 AndAlso Lng(svc("ServiceItemID")) > 0 Then
                Enqueue(ServiceJobFor(svc)) : queued += 1
            End If
        Next
        For Each rate As DataRow In _rates.Rows.Cast(Of DataRow).ToList()
            ' A rate row is retried only when it has a TechnicianTreeID.
            If Lng(rate("SaveState")) = 2 AndAlso Not rate.IsNull("TechnicianTreeID") Then
                Enqueue(RateJobFor(rate)) : queued += 1
            End If
        Next
        ' Waits until the queue has drained, so the counts below reflect every retried job.
        Await WaitForSavesAsync()
        If IsCurrentContext() Then
            If AnyFailedRows() Then
                ' Failed services and failed rates are added together; for example, 1 service and
                ' 2 rates still at state 2 give 3.
                Dim failed As Integer = _services.Rows.Cast(Of DataRow)().Count(
                                            Function(r) Lng(r("SaveState")) = 2) +
                                        _rates.Rows.Cast(Of DataRow)().Count(
                                            Function(r) Lng(r("SaveState")) = 2)
                SetStatus("تعذر حفظ " & failed.ToString(CultureInfo.InvariantCulture) &
                          " سطر؛ راجع السطور الملونة ثم F10.")
            Else
                SetStatus("تم الحفظ؛ كل السطور محفوظة.")
            End If
        End If
    End Function


#End Region

End Class
