''' <summary>
''' Reports how closing a shift ended. The shared Success and Failure builders set the outcome,
''' message and shift ID together, and IsSuccess reads back the outcome.
''' </summary>
Public NotInheritable Class SilaShiftCloseResult
    Public Property Outcome As SilaShiftCloseOutcome

    ''' <summary>
    ''' Empty by default, and Success leaves it empty when no message is passed.
    ''' </summary>
    Public Property Message As String = ""

    Public Property ShiftID As Long

    Public ReadOnly Property IsSuccess As Boolean
        Get
            ' Any outcome other than Succeeded, Failed included, reads as False.
            Return Me.Outcome = SilaShiftCloseOutcome.Succeeded
        End Get
    End Property

    Public Shared Function Success(shiftID As Long, Optional message As String = "") As SilaShiftCloseResult
        Return New SilaShiftCloseResult() With {
            .Outcome = SilaShiftCloseOutcome.Succeeded,
            .Message = message,
            .ShiftID = shiftID
        }
    End Function

    Public Shared Function Failure(shiftID As Long, message As String) As SilaShiftCloseResult
        Return New SilaShiftCloseResult() With {
            .Outcome = SilaShiftCloseOutcome.Failed,
            .Message = message,
            .ShiftID = shiftID
        }
    End Function
End Class
