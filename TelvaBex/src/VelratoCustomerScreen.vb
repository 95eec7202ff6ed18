' The customer-facing screen's refresh signal: the invoice form triggers a tick when a document
' finishes loading, and whatever shows the customer screen listens to Tick.
Public NotInheritable Class VelratoCustomerScreen

    Public Shared ReadOnly Instance As New VelratoCustomerScreen()

    Public Event Tick As EventHandler

    Private Sub New()
    End Sub

    Public Sub TriggerTick()
        RaiseEvent Tick(Me, EventArgs.Empty)
    End Sub

End Class
