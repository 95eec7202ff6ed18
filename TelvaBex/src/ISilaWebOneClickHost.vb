' Host steps for a one-click web setup, grouped by section markers into contract installation, web
' enabling with server preparation and secure links, and the tunnel. Most steps that act answer
' with a SilaWebOneClickAnswer, while checks return Boolean or text.
Imports System.Threading

Public Interface ISilaWebOneClickHost
    ' ▸ تثبيت العقد
    Function IsCloud() As Boolean
    Function ContractCurrent() As Boolean
    Sub InstallContract()
    ' ▸ إتاحة الويب
    Function IsEnabled() As Boolean
    Sub Enable()
    Function MainDeviceRefusal() As String
    Function MainDeviceName() As String
    Function ServerInstalled() As Boolean
    ''' <summary>
    ''' The only step here that reports text progress and takes a cancellation token.
    ''' </summary>
    Function PrepareServer(ByVal progress As Action(Of String), ByVal token As CancellationToken) As SilaWebOneClickAnswer
    Function ServerRunning() As Boolean
    Function ServerLinkState() As String
    Function SecureLink() As SilaWebOneClickLink
    Function RenewSecureLink() As String
    ''' <summary>
    ''' The slug is passed with a typed flag, while RegisterOnline takes the slug alone.
    ''' </summary>
    Function RegisterSecureLink(ByVal slug As String, ByVal typed As Boolean) As SilaWebOneClickAnswer
    Function RunElevated(ByVal plan As VelratoWebElevatedPlan) As SilaWebOneClickAnswer
    ' ▸ النفق
    Function PrepareTunnel() As SilaWebOneClickTunnel
    ''' <summary>
    ''' Both verify calls take a seconds budget and an Integer progress callback; the tunnel check
    ''' yields a Boolean, the secure-link check an answer object.
    ''' </summary>
    Function VerifyTunnel(ByVal budgetSeconds As Integer, ByVal progress As Action(Of Integer), ByVal token As CancellationToken) As Boolean
    Function VerifySecureLink(ByVal budgetSeconds As Integer, ByVal progress As Action(Of Integer), ByVal token As CancellationToken) As SilaWebOneClickAnswer
    Function LanUrl() As String
    Function OnlineUrl() As String
    Function RegisterOnline(ByVal slug As String) As SilaWebOneClickAnswer
    Function AutoSlug() As String
    Sub ReleasePrepared()
    Function RepairWebLogin() As SilaWebOneClickAnswer
End Interface
