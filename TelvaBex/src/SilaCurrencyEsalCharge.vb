''' <summary>
''' Holds plain data with no behavior: a charge line with its amount, two tree ids, a currency id
''' and CurrSarf, and a container holding debit/credit legs plus a loaded adjustment.
''' </summary>
Public Class SilaCurrencyEsalChargeLine
    Public Property SortOrder As Integer
    Public Property Amount As Decimal
    Public Property TreeID As Long
    Public Property PayTreeID As Long
    Public Property LoadOnCost As Boolean
    Public Property Note As String = ""
    Public Property CurrID As Long
    Public Property CurrSarf As Decimal
    Public Property TreeName As String = ""
    Public Property PayTreeName As String = ""
    Public Property CurrName As String = ""
End Class

Public Class SilaCurrencyEsalChargeLeg
    Public Property TreeID As Long
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property Note As String = ""
    Public Property CurrID As Long
    ''' <summary>
    ''' Starts at 1, unlike the line's CurrSarf, which stays zero until it is set.
    ''' </summary>
    Public Property CurrSarf As Decimal = 1D
    Public Property CurrDebit As Decimal
    Public Property CurrCredit As Decimal
End Class

Public Class SilaCurrencyEsalChargeLegs
    ''' <summary>
    ''' Read-only, so callers fill this list rather than replace it.
    ''' </summary>
    Public ReadOnly Property Legs As New List(Of SilaCurrencyEsalChargeLeg)
    Public Property LoadedAdjustment As Decimal
End Class
