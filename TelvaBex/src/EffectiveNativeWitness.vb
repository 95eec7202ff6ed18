''' <summary>
''' One row an invoice posting wrote: its table, key column, key value and the values written,
''' so the posting can read the row back and compare.
''' </summary>
Friend NotInheritable Class EffectiveNativeWitness
    Public Property Table As String
    Public Property Identity As String
    Public Property ID As Long
    Public Property Values As Dictionary(Of String, Object)
End Class
