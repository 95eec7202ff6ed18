' Batches layout, and optionally painting, while a control's content is swapped. BeginTransition
' suspends on the outermost call and returns a scope whose disposal releases one nesting level.
' The last EndTransition resumes layout and, if painting was frozen, re-enables and repaints the
' window. PrepareTransition, CommitTransition and CancelTransition hold that same scope in a field
' for callers that start and finish in separate steps.
Imports System.Runtime.InteropServices

''' <summary>
''' Defers layout while module content is torn down and rebuilt.
''' </summary>
Public NotInheritable Class VelratoWorkspaceNavigationTransitionCoordinator

    ''' <summary>
    ''' WM_SETREDRAW with wParam 0 freezes painting of the window, and with 1 resumes it.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = &HB
    ''' <summary>
    ''' These flags combine to invalidate, erase the background, include child windows and repaint
    ''' the frame.
    ''' </summary>
    Private Const RDW_INVALIDATE As UInteger = &H1UI
    Private Const RDW_ERASE As UInteger = &H4UI
    Private Const RDW_ALLCHILDREN As UInteger = &H80UI
    Private Const RDW_FRAME As UInteger = &H400UI

    Public Sub New(ByVal owner As Control,
                   Optional ByVal suppressRedraw As Boolean = False)
        _owner = owner
        _suppressRedraw = suppressRedraw
    End Sub

    Public ReadOnly Property IsTransitioning As Boolean
        Get
            Return _depth > 0
        End Get
    End Property

    Public Function BeginTransition() As IDisposable
        ' Only the outermost call suspends. Nested calls just raise the depth, so three Begin
        ' calls need three disposals before layout resumes.
        If _depth = 0 AndAlso _owner IsNot Nothing AndAlso Not _owner.IsDisposed Then
            _owner.SuspendLayout()
            ' Freezing is attempted only when requested and when the window is actually on screen.
            If _suppressRedraw AndAlso
               _owner.IsHandleCreated AndAlso
               _owner.Visible AndAlso
               WindowOnScreen(_owner.Handle) Then
                Try
                    ' The handle is saved so the end step can confirm that the same window still
                    ' exists before unfreezing it.
                    _suppressedHandle = _owner.Handle
                    SendMessage(_suppressedHandle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
                    _redrawSuppressed = True
                Catch
                    ' If the native call fails, the flag stays False and the end step will not try
                    ' to unfreeze.
                    _redrawSuppressed = False
                End Try
            End If
        End If
        _depth += 1
        Return New TransitionScope(Me)
    End Function

    Public Sub PrepareTransition()
        ' Repeated Prepare calls share one scope, so at most one depth level is held through this
        ' path.
        If _preparedScope Is Nothing Then
            _preparedScope = BeginTransition()
        End If
    End Sub

    Public Sub CommitTransition()
        ' Commit and Cancel behave identically: both release the prepared scope, and both do
        ' nothing when no scope is prepared.
        EndPreparedTransition()
    End Sub

    Public Sub CancelTransition()
        EndPreparedTransition()
    End Sub

    Private Sub EndPreparedTransition()
        If _preparedScope IsNot Nothing Then
            Dim scope As IDisposable = _preparedScope
            ' The field is cleared before disposal so that a reentrant call cannot release the
            ' same scope twice.
            _preparedScope = Nothing
            scope.Dispose()
        End If
    End Sub

    Private Sub EndTransition()
        ' Unbalanced end calls are ignored, so the depth never goes below zero.
        If _depth <= 0 Then Return

        _depth -= 1
        If _depth <= 0 AndAlso _owner IsNot Nothing AndAlso Not _owner.IsDisposed Then
            Try
                ' Layout is performed immediately, so content changed during the transition is arranged.
                _owner.ResumeLayout(True)
            Finally
                If _redrawSuppressed Then
                    Try
                        ' If the handle was recreated during the transition, the new window was
                        ' never frozen, so it is left alone. The flags are reset in either case.
                        If Not _owner.IsDisposed AndAlso
                           _owner.IsHandleCreated AndAlso
                           _owner.Handle = _suppressedHandle Then
                            ' Re-enabling redraw can set the window's visible style, so a control
                            ' that became hidden is hidden again with command 0.
                            Dim hidden As Boolean = Not _owner.Visible
                            SendMessage(_suppressedHandle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
                            If hidden Then ShowWindow(_suppressedHandle, 0)
                            RedrawWindow(_suppressedHandle,
                                         IntPtr.Zero,
                                         IntPtr.Zero,
                                         RDW_INVALIDATE Or RDW_ERASE Or RDW_ALLCHILDREN Or RDW_FRAME)
                        End If
                    Finally
                        _redrawSuppressed = False
                        _suppressedHandle = IntPtr.Zero
                    End Try
                End If
            End Try
        End If
    End Sub

    Private ReadOnly _owner As Control
    Private ReadOnly _suppressRedraw As Boolean
    Private _depth As Integer
    Private _redrawSuppressed As Boolean
    Private _suppressedHandle As IntPtr
    Private _preparedScope As IDisposable

    Private NotInheritable Class TransitionScope
        Implements IDisposable

        Public Sub New(ByVal coordinator As VelratoWorkspaceNavigationTransitionCoordinator)
            _coordinator = coordinator
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _coordinator IsNot Nothing Then
                Dim current As VelratoWorkspaceNavigationTransitionCoordinator = _coordinator
                ' The reference is cleared first, so a second Dispose does nothing and each scope
                ' releases exactly one depth level.
                _coordinator = Nothing
                current.EndTransition()
            End If
        End Sub

        Private _coordinator As VelratoWorkspaceNavigationTransitionCoordinator

    End Class

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr,
                                        ByVal message As Integer,
                                        ByVal wParam As IntPtr,
                                        ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>IsWindowVisible; False where user32 is not there (Mono), so redraw is not frozen there.</summary>
    Private Shared Function WindowOnScreen(ByVal hWnd As IntPtr) As Boolean
        Try
            Return IsWindowVisible(hWnd)
        Catch ex As EntryPointNotFoundException
            Return False
        Catch ex As DllNotFoundException
            Return False
        End Try
    End Function

    <DllImport("user32.dll")>
    Private Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function RedrawWindow(ByVal hWnd As IntPtr,
                                         ByVal updateRectangle As IntPtr,
                                         ByVal updateRegion As IntPtr,
                                         ByVal flags As UInteger) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function ShowWindow(ByVal hWnd As IntPtr,
                                       ByVal command As Integer) As Boolean
    End Function

End Class
