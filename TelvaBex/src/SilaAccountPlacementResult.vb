''' <summary>
''' Carries the outcome of placing an account: whether it was handled, the chosen parent, an
''' optional intermediate group, a path preview, a confidence value and the other candidate parents.
''' </summary>
Public Class SilaAccountPlacementResult
    Public Property IsHandled As Boolean
    Public Property AccountClass As String = ""
    Public Property TargetParent As SilaAccountParentInfo
    Public Property RequiresIntermediateGroup As Boolean
    Public Property IntermediateGroupName As String = ""
    Public Property PathPreview As String = ""
    Public Property Confidence As Decimal
    Public Property Candidates As New List(Of SilaAccountParentInfo)()
End Class
