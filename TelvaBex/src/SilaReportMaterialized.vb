' Pairs a JSON object with a DataTable, as two settable properties with no logic.
Imports Newtonsoft.Json.Linq
Imports System.Data

Public NotInheritable Class SilaReportMaterialized

    Public Property Json As JObject
    Public Property OutputTable As DataTable

End Class
