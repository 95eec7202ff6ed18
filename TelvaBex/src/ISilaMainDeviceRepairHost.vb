''' <summary>
''' Host operations in three marked sections: the company database, with a connection check and a
''' repair that takes questions and reports text progress; the service, with state, outdated and
''' other-server checks, Integer-coded install and configure, and a start returning text; and the
''' web part, with a cancellable run, a read of its outcome, a tunnel kick and a wait in seconds.
''' </summary>
Public Interface ISilaMainDeviceRepairHost
    ' ▸ قاعدة الشركة
    Function CompanyConnected() As Boolean
    Function RepairCompany(ByVal questions As SilaMainDeviceRepairQuestions, ByVal progress As Action(Of String)) As VelratoWebRepairReport
    ' ▸ الخدمة
    Function ServiceState() As VelratoServiceInstaller.ServiceState
    Function ServiceOutdated() As Boolean
    Function ServiceOtherServer() As String
    Function InstallService() As Integer
    Function ConfigureService(ByVal startIt As Boolean) As Integer
    Function StartService() As String
    ' ▸ «سيلا ويب»
    Function WebApplicable() As Boolean
    Function RunWeb(ByVal progress As Action(Of String), ByVal token As Threading.CancellationToken) As SilaWebOneClickOutcome
    Function ReadWeb() As SilaWebOneClickOutcome
    Function KickTunnel() As String
    Function WaitSeconds() As Integer
End Interface
