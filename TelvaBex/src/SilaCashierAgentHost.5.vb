' Declares plain data holders nested in the agent host: printer slips gathered into an offline
' kitchen plan, pending line names, and HTTP results carrying a parsed JSON body.
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    Partial Friend NotInheritable Class OfflineSlip
        Public SilaPrinter As String = ""
        Public Role As String = ""
    End Class

    Friend NotInheritable Class OfflineKitchenPlan
        ''' <summary>
        ''' The list reference is read-only, so callers add slips to it rather than replace it.
        ''' </summary>
        Public ReadOnly Slips As New List(Of OfflineSlip)()
        Public Skipped As String = ""
    End Class

    Private NotInheritable Class PendingLineName
        Public ItemName As String = ""
        Public UnitName As String = ""
        Public Kitchen As String = ""
        Public Bar As String = ""
        Public CategoryId As Long
    End Class

    Private NotInheritable Class HttpResult
        Public Failed As Boolean
        Public Status As Integer
        Public Body As JObject
    End Class

End Class
