' Holds a named system mutex for as long as the holder lives. The mutex is owned by a dedicated
' background thread rather than by the caller. TryAcquire starts that thread and blocks on _ready
' until Run reports whether the wait succeeded, then returns either a live holder or Nothing. Run
' keeps the mutex until Dispose signals _release, and then releases it on the same thread that
' acquired it, because mutex ownership belongs to a thread.
Option Strict On
Option Explicit On

Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Threading

Friend NotInheritable Class SilaOfflineMutexHolder
    Implements IDisposable

    Private ReadOnly _ready As New ManualResetEvent(False)
    Private ReadOnly _release As New ManualResetEvent(False)
    Private _thread As Thread
    Private _acquired As Boolean
    Private _shared As Boolean

    Public Sub New()
    End Sub

    Public Shared Function TryAcquire(name As String, waitMs As Integer, Optional sharedAcrossAccounts As Boolean = False) As SilaOfflineMutexHolder
        Dim holder As New SilaOfflineMutexHolder()
        holder._shared = sharedAcrossAccounts
        ' The lambda captures the name and timeout, and Run reads _shared, so _shared must be set
        ' before Start.
        holder._thread = New Thread(Sub() holder.Run(name, waitMs)) With {.IsBackground = True, .Name = "SilaOfflineStoreMutex"}
        holder._thread.Start()
        ' The extra 10000 ms covers thread startup and mutex creation. If this wait times out,
        ' _acquired is still False and the caller gets Nothing.
        holder._ready.WaitOne(waitMs + 10000)
        If holder._acquired Then Return holder
        holder.Dispose()
        Return Nothing
    End Function

    Private Sub Run(name As String, waitMs As Integer)
        Dim mutex As Mutex = Nothing
        Dim owned As Boolean = False
        Try
            Try
                If _shared Then
                    Dim security As New MutexSecurity()
                    ' In shared mode every account gets Modify and Synchronize rights, so
                    ' processes running under other users can open and wait on it.
                    security.AddAccessRule(New MutexAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), MutexRights.Modify Or MutexRights.Synchronize, AccessControlType.Allow))
                    Dim created As Boolean
                    mutex = New Mutex(False, "Global\" & name, created, security)
                Else
                    mutex = New Mutex(False, "Global\" & name)
                End If
            Catch ex As UnauthorizedAccessException
                ' If the Global\ mutex is refused, the code falls back to a Local\ mutex with the
                ' same name. That mutex is per session, so it excludes fewer processes.
                mutex = New Mutex(False, "Local\" & name)
            End Try
            Try
                owned = mutex.WaitOne(waitMs)
            Catch ex As AbandonedMutexException
                ' An abandoned mutex is still owned by this thread, so it counts as acquired.
                owned = True
            End Try
            _acquired = owned
            _ready.Set()
            ' The thread parks here for the holder's whole lifetime.
            If owned Then _release.WaitOne()
        Catch ex As Exception
            _acquired = False
        Finally
            If mutex IsNot Nothing Then
                If owned Then
                    Try
                        mutex.ReleaseMutex()
                    Catch ex As ApplicationException
                    End Try
                End If
                mutex.Dispose()
            End If
            ' _ready is set again here so that TryAcquire also wakes when creating or waiting on
            ' the mutex throws before the first Set.
            _ready.Set()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' _release is set before joining, so an owning thread leaves its wait and releases the
        ' mutex within the 10 s join.
        _release.Set()
        If _thread IsNot Nothing Then _thread.Join(10000)
        _release.Dispose()
        _ready.Dispose()
    End Sub
End Class
