''' <summary>
''' What SilaLicenseSession.Discover found for an activation code: the work it ran under, the
''' server's answer and the password kept for Activate.
''' </summary>
Public NotInheritable Class SilaLicenseDiscovery
    Public ReadOnly Work As SilaLicenseWork
    Public ReadOnly Response As VelratoGroupedResponse
    Public ReadOnly Password As String

    Public Sub New(work As SilaLicenseWork, response As VelratoGroupedResponse, password As String)
        Me.Work = work
        Me.Response = response
        Me.Password = password
    End Sub
End Class
