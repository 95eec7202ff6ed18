''' <summary>نتيجة سكربت صلاحية المسؤول: الخطوات التي اكتملت بالترتيب، وأول خطوة فشلت.</summary>
Friend NotInheritable Class VelratoWebElevatedResult

    ''' <summary>
    ''' Steps appear in the order the script reported them; an empty FailedStep means no failure
    ''' line was seen.
    ''' </summary>
    Public Property OkSteps() As List(Of String) = New List(Of String)
    Public Property FailedStep() As String = ""

End Class
