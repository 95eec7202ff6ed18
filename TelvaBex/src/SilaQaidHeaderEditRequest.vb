''' <summary>
''' Holds the values for editing a qaid header, including an optional reminder date and note, and
''' pairs them with a result type that reports either success or a failure with an error code.
''' </summary>
Friend NotInheritable Class SilaQaidHeaderEditRequest
    Public Property QaidID As Long
    Public Property DocumentID As Long
    Public Property DocumentDate As Date
    Public Property QaidNote As String = ""
    Public Property DocumentNo As String = ""
    Public Property IsQaidFirst As Long
    Public Property IsQaidLast As Long
    Public Property ShiftID As Long

    Public Property ReminderDate As Nullable(Of Date)
    Public Property ReminderNote As String = ""
End Class

Friend NotInheritable Class SilaQaidHeaderEditResult
    Public Property Succeeded As Boolean
    Public Property ErrorCode As String = ""

    Public Shared Function SuccessResult() As SilaQaidHeaderEditResult
        Return New SilaQaidHeaderEditResult With {.Succeeded = True}
    End Function

    Public Shared Function Failure(errorCode As String) As SilaQaidHeaderEditResult
        ' A Nothing code becomes an empty string, so a failure built here never has a Nothing
        ' ErrorCode.
        Return New SilaQaidHeaderEditResult With {.Succeeded = False, .ErrorCode = If(errorCode, "")}
    End Function
End Class
