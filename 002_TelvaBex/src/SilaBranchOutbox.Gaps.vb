' Closure state of the release note (ecg): the branch's offline store and the released family.
Partial Public NotInheritable Class SilaBranchOutbox

    Friend NotInheritable Class ecf
        Public ansc As VelratoOfflineStore
        Public ansd As String
    End Class

End Class

' Outbox row states under the names the builder, the counts and the ledger use; the numbers are
' the State constants of SilaBranchOutbox.
Partial Public NotInheritable Class SilaBranchOutbox

    ' An order-state row whose invoice is gone, waiting or already at the sent state stays with this reason.
    Public Const ReasonOrderReady As String = "ORDER_READY"

    Friend Enum BranchOutboxState
        Unjudged = StateChanged
        Sent = StateSealed
        RetryExhausted = StateStays
        Deferred = StateStays
        Released = StateReleased
    End Enum

    Friend Enum LedgerState
        Pending = StateSealed
        Held = StateStays
        Done = StateReleased
    End Enum

    Friend NotInheritable Class SilaBranchOutboxState
        Public Const Unsent As Integer = StateSealed
        Public Const Blocked As Integer = StateStays
        Public Const Settled As Integer = StateReleased
    End Class

End Class

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ' The ref of a sealed entry: its number and this device's code, as the store writes it
        ' ("42-D1").
        Private Function Telegraming(ByVal seq As Long) As String
            Return seq.ToString(Inv) & "-" & _store.Device.DeviceCode
        End Function

    End Class

End Class
