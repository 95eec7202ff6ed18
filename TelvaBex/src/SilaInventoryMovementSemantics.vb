' Plain data holders for inventory movement semantics. One describes a canonical document type's
' display name, direction and report inclusion, and the other carries resolved incoming and
' outgoing quantities with a direction label.
Option Strict On
Option Explicit On
Public Class SilaInventoryMovementSemanticsEntry
    Public Property CanonicalDocumentType As Integer = 0
    Public Property DisplayName As String = ""
    Public Property DirectionKind As SilaInventoryMovementDirectionKind = SilaInventoryMovementDirectionKind.Unknown
    Public Property IncludeInReport As Boolean = True
    Public Property Notes As String = ""
End Class

Public Class SilaInventoryMovementResolvedQuantities
    Public Property IncomingQuantity As Decimal = 0D
    Public Property OutgoingQuantity As Decimal = 0D
    Public Property DirectionLabel As String = ""
End Class
