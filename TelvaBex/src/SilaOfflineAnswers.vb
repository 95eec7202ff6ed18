' Two plain result holders, one for a built offline-answers payload and one tallying an apply;
' Status starts as "ok", so code sets it only for other outcomes.
Option Strict On


Public NotInheritable Class SilaOfflineAnswersBuild
    Public Property Status As String = "ok"
    Public Property Bytes As Byte()
    Public Property Serial As Long
    Public Property SettledThroughSeq As Long
    Public Property Count As Integer
End Class

Public NotInheritable Class SilaOfflineAnswersApplyResult
    Public Property Status As String = "ok"
    Public Property Applied As Integer
    Public Property Done As Integer
    Public Property Waiting As Integer
    Public Property Failed As Integer
    Public Property Unchanged As Integer
    Public Property SettledThroughSeq As Long
    ''' <summary>
    ''' Created with the object and read-only, so it is never null; entries are added, not replaced.
    ''' </summary>
    Public ReadOnly Property Held As New List(Of Long())
    Public Property Serial As Long
End Class
