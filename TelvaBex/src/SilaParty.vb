' Carries a party's identifiers, tree links and contact text, plus a proposed offset between its
' customer and supplier balances.
Option Strict On
Option Explicit On
Option Infer Off

Public NotInheritable Class SilaPartyRecord
  Public Property PartyID() As Long
  Public Property PartyName() As String = ""
  Public Property CustomerTreeID() As Long
  Public Property SupplierTreeID() As Long
  Public Property Email() As String = ""
  Public Property TaxNo() As String = ""
  Public Property Phone2() As String = ""
  Public Property Note() As String = ""
End Class

Public NotInheritable Class SilaPartyOffsetProposal
  Public Property CustomerBalance() As Decimal
  Public Property SupplierBalance() As Decimal
  Public Property Amount() As Decimal
  Public Property Reason() As String = ""

  Public ReadOnly Property CanOffset() As Boolean
    Get
      ' Any non-empty Reason blocks the offset, so Amount 50 with the default empty Reason gives
      ' True, while Amount 0 gives False.
      Return Amount > 0D AndAlso Reason = ""
    End Get
  End Property
End Class
