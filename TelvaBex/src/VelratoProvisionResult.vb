''' <summary>
''' What switching on one feature set up after the settings were saved: what was created or
''' skipped, a status line for the save notice, and, when it failed, the error and the line that
''' tells where to finish by hand.
''' </summary>
Public NotInheritable Class VelratoProvisionResult
    Public Property SettingName As String = ""
    Public Property Created As New List(Of String)
    Public Property Skipped As New List(Of String)
    Public Property StatusLine As String = ""
    Public Property Failed As Boolean
    Public Property Failure As Exception
    Public Property FailureLine As String = ""
    ''' <summary>True when the feature needs its setup wizard instead.</summary>
    Public Property FallbackToWizard As Boolean
End Class
