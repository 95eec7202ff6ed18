''' <summary>
''' Describes a lab sample key through its kind, daily date and number, FatoraID, tube index and
''' Text, which starts empty.
''' </summary>
Public NotInheritable Class LabSampleKey
    Public Sub New()
        Text = ""
    End Sub

    Public Property Kind As LabSampleKeyKind
    Public Property DailyDate As Date
    Public Property DailyNo As Integer
    Public Property FatoraID As Long
    Public Property TubeIndex As Integer
    Public Property Text As String
End Class
