''' <summary>
''' Carries the outcome of a license refresh: a status, a message, whether the module changed, and
''' the licensing authority's verdict (kind, result code, stop scope, decision time). FromStatus
''' fills these from its arguments and an optional VelratoLicenseAuthorityDecision. It never sets
''' LicenseWork, which stays Nothing unless a caller assigns it afterward.
''' </summary>
Public Class SilaLicenseRefreshResult
    Public Property LicenseWork As SilaLicenseWork
    Public Property Status As SilaLicenseRefreshStatus
    Public Property Message As String = ""
    Public Property ModuleChanged As Boolean = False
    Public Property AuthorityKind As SilaLicenseAuthorityKind = SilaLicenseAuthorityKind.Inconclusive
    Public Property ResultCode As String = ""
    Public Property StopScope As SilaLicenseStopScope = SilaLicenseStopScope.None
    Public Property AuthorityDecisionUtc As DateTime?

    Public Shared Function FromStatus(status As SilaLicenseRefreshStatus, Optional message As String = "", Optional moduleChanged As Boolean = False, Optional authorityDecision As VelratoLicenseAuthorityDecision = Nothing) As SilaLicenseRefreshResult
        ' Without a decision, a fallback with Inconclusive kind, an empty result code and no stop
        ' scope is used, so those fields match the property defaults instead of failing on
        ' Nothing.
        Dim safeDecision = If(authorityDecision, New VelratoLicenseAuthorityDecision() With {.Kind = SilaLicenseAuthorityKind.Inconclusive, .ResultCode = String.Empty, .StopScope = SilaLicenseStopScope.None})
        Return New SilaLicenseRefreshResult() With {
            .Status = status,
            .Message = message,
            .ModuleChanged = moduleChanged,
            .AuthorityKind = safeDecision.Kind,
            .ResultCode = safeDecision.ResultCode,
            .StopScope = safeDecision.StopScope,
            .AuthorityDecisionUtc = safeDecision.ConfirmedAtUtc
        }
    End Function
End Class
