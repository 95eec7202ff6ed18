' Plain mutable settings holder with no validation; every property starts at its type default
' except VisitMatchMeters, which starts at 200.
Option Explicit On

Public NotInheritable Class VelratoCrmGeneralSettings
    Public Property Available As Boolean
    Public Property StaleDealDays As Integer
    Public Property VisitProofEnabled As Boolean
    Public Property VisitMatchMeters As Integer = 200
    Public Property DefaultCreditDays As Integer
End Class
