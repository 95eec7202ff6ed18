' Reloads the marble catalog and applies a preselected service card, each through async calls
' guarded against cancellation and a stale form. IsCurrentContext is checked again after every
' await before the form is touched. Cancellations are swallowed silently, while other failures go
' to ReportError and the status line.
Imports System.Globalization

Partial Public Class FrmMarbleCatalog

#Region "Reload"

    ''' <summary>
    ''' Edits are committed and pending saves awaited first, so the reload does not overwrite rows
    ''' still being written; if any row failed to save, the user must confirm before those changes
    ''' are discarded.
    ''' </summary>
    Friend Async Function RefreshCatalogAsync() As Task
        If LoadCatalogAsync Is Nothing Then Return
        CommitEdits()
        Await WaitForSavesAsync()
        If Not IsCurrentContext() Then Return
        If AnyFailedRows() AndAlso Not Confirm.Invoke("بعض السطور لم تُحفظ وستضيع بالتحديث. هل تتابع؟", "تحديث") Then Return
        Try
            Dim cat = Await LoadCatalogAsync(_lifetime.Token)
            If Not IsCurrentContext() Then Return
            ' A null result becomes an empty catalog, so BindCatalog always receives an object.
            _catalog = If(cat, New VelratoMarbleCatalog)
            BindCatalog()
            SetStatus("تم تحديث المصنعيات: " & _services.Rows.Count.ToString(CultureInfo.InvariantCulture))
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If ReportError IsNot Nothing Then ReportError.Invoke(ex)
            If IsCurrentContext() Then SetStatus("تعذر تحميل المصنعيات: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lets callers start a task without awaiting it while still reporting any failure other than
    ''' cancellation.
    ''' </summary>
    Private Async Sub FireAndReport(work As Task)
        Try
            Await work
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If ReportError IsNot Nothing Then ReportError.Invoke(ex)
            If Not IsDisposed Then SetStatus("تعذر إكمال العملية: " & ex.Message)
        End Try
    End Sub

    Private Async Sub ApplyInitialService()
        If _initialServiceApplied OrElse InitialServiceItemID <= 0 Then Return
        ' The flag is set before the await, so a second call made during the read returns at once.
        _initialServiceApplied = True
        Try
            Dim svc As VelratoMarbleServiceDefinition = Nothing
            If ReadServiceItemCardAsync IsNot Nothing Then
                svc = Await ReadServiceItemCardAsync(InitialServiceItemID, _lifetime.Token)
                If Not IsCurrentContext() Then Return
            End If
            ' When no reader delegate is set, ApplyServiceCard receives Nothing.
            ApplyServiceCard(svc)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If ReportError IsNot Nothing Then ReportError.Invoke(ex)
            If IsCurrentContext() Then SetStatus("تعذر اختيار المصنعية: " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The job kinds carry explicit integer values from 0 to 4.
    ''' </summary>
    Private Enum JobKind As Integer
        SaveService = 0
        SaveRate = 1
        DeleteRate = 2
        RemoveService = 3
        CopyRates = 4
    End Enum

End Class
