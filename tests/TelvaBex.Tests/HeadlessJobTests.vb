Imports System.Collections.ObjectModel
Imports TelvaBex
Imports Xunit

' The headless company host (--sila-service-company) on a company made from the template, with the service's
' connection file written as the program writes it.
Public Class HeadlessJobTests
    <Fact>
    Public Sub ServiceCompany_EndsAtTheLicenceCheck()
        Dim database = SignedInCompany.Ensure()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "headless-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", root)
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Call New VelratoServiceConnectionConfig With {.ServerName = "127.0.0.1", .AccessPort = If(port, ""), .UserName = "sa", .Password = "Telva.Local1", .RegistryDatabase = "A_TelvaBex"}.Save()
        Dim host = GetType(FrmLogin).Assembly.GetType("TelvaBex.SilaHeadlessCompanyHost", True)
        Dim args As Object() = {New ReadOnlyCollection(Of String)({"--sila-service-company", database}), 0}
        Assert.True(CBool(host.GetMethod("TryHandle").Invoke(Nothing, args)))
        Dim log = IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.Combine(root, "logs"), "company-*").Single())
        Assert.True(3 = CInt(args(1)), log)
    End Sub
End Class
