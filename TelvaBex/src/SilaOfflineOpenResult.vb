' Carries the outcome of opening a store: its status, the store, repair counters and a detail text
' that defaults to empty.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaOfflineOpenResult
    Public Property Status As VelratoOfflineOpenStatus
    Public Property Store As VelratoOfflineStore
    Public Property CorruptMoved As Integer
    Public Property GapsFilled As Integer
    Public Property StatesRebuilt As Integer
    Public Property TempsCleaned As Integer
    Public Property Detail As String = String.Empty
End Class
