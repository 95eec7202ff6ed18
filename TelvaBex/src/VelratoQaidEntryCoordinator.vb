''' <summary>
''' Tracks which single operation the entry screen is running, under one lock. TryBegin starts an
''' operation only from Idle or Editing, so a second operation is refused until Complete returns the
''' state to Idle. MarkEditing moves only Idle to Editing and leaves a running operation untouched.
''' Each successful TryBegin needs a matching Complete.
''' </summary>
Public Enum VelratoQaidEntryState
    Idle
    Editing
    LoadingHeader
    AddingLine
    SavingLine
    DeletingLine
    Discarding
    Navigating
    Searching
    Posting
End Enum

Friend NotInheritable Class VelratoQaidEntryCoordinator
    Private ReadOnly _syncRoot As New Object
    Private _state As VelratoQaidEntryState = VelratoQaidEntryState.Idle

    Public ReadOnly Property State As VelratoQaidEntryState
        Get
            SyncLock _syncRoot
                Return _state
            End SyncLock
        End Get
    End Property

    Public Function TryBegin(nextState As VelratoQaidEntryState) As Boolean
        SyncLock _syncRoot
            If _state <> VelratoQaidEntryState.Idle AndAlso _state <> VelratoQaidEntryState.Editing Then Return False
            _state = nextState
            Return True
        End SyncLock
    End Function

    Public Sub MarkEditing()
        SyncLock _syncRoot
            If _state = VelratoQaidEntryState.Idle Then _state = VelratoQaidEntryState.Editing
        End SyncLock
    End Sub

    Public Sub Complete()
        SyncLock _syncRoot
            _state = VelratoQaidEntryState.Idle
        End SyncLock
    End Sub
End Class
