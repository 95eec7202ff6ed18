' Defines the five lowercase state names as constants. IsValid matches a value exactly against
' them and returns False for any other string.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaOfflineStates
    Public Const Pending As String = "pending"
    Public Const Deposited As String = "deposited"
    Public Const Done As String = "done"
    Public Const Waiting As String = "waiting"
    Public Const Failed As String = "failed"

    Private Sub New()
    End Sub

    Public Shared Function IsValid(state As String) As Boolean
        Return state = Pending OrElse state = Deposited OrElse state = Done OrElse
               state = Waiting OrElse state = Failed
    End Function
End Class
