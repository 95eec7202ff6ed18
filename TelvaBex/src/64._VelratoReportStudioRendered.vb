''' <summary>
''' Field-only holder with no logic, grouping a run Guid and definition hash with Pdf, Xlsx and Json
''' outputs.
''' </summary>
Friend NotInheritable Class VelratoReportStudioRendered
    Friend RunID As Guid
    Friend DefinitionHash As String
    Friend Pdf As Byte()
    Friend Xlsx As Byte()
    Friend Json As Newtonsoft.Json.Linq.JObject
End Class
