''' <summary>
''' What a licence decision is taken under: the session epoch, the route and the grouped context
''' current when SilaLicenseSession.CaptureWork ran. The session compares them to tell stale work.
''' </summary>
Public NotInheritable Class SilaLicenseWork
    Public ReadOnly Epoch As Long
    Public ReadOnly Route As SilaLicenseRoute
    ''' <summary>Nothing when no grouped coordinator existed at capture.</summary>
    Public ReadOnly Context As VelratoGroupedContext

    Public Sub New(epoch As Long, route As SilaLicenseRoute, context As VelratoGroupedContext)
        Me.Epoch = epoch
        Me.Route = route
        Me.Context = context
    End Sub
End Class
