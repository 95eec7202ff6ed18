' Closure state of the link steps (BranchLinkSteps): the form, the password the profile is saved with and the registry key.
Partial Public Class FrmBranchServerSetup

    Friend NotInheritable Class BranchLinkState
        Public Owner As FrmBranchServerSetup
        Public Password As String
        Public CompanyConnection As String
    End Class

    ' The company's visible branches for the picker, and the main branch as the company default
    ' (0 when none is marked main).
    Private Shared Function ReadBranchChoices(cs As String) As Tuple(Of List(Of Choice), Long)
        Dim choices As New List(Of Choice)()
        Dim main As Long = 0
        For Each row As DataRow In VelratoBranchService.ReadBranches(cs, False).Rows
            Dim id = Convert.ToInt64(row("BranchID"))
            choices.Add(New Choice With {.Id = id, .Key = CStr(row("BranchNo")), .Text = Convert.ToString(row("BranchName"))})
            If main = 0 AndAlso CBool(row("IsMainBranch")) Then main = id
        Next
        Return Tuple.Create(choices, main)
    End Function

    ' The cloud registration of this machine is revoked first; only when the cloud confirms is the
    ' branch's copy marked returned in the company (its link login disabled). An empty company
    ' connection leaves the company side as it is.
    Private Shared Function RemoveBranchCloudDevice(companyConnection As String, branchId As Integer,
                                                    removeCloudDevice As Func(Of String, Boolean)) As Boolean
        Dim companyDatabase = If(String.IsNullOrWhiteSpace(companyConnection), ReadOpenCompany(),
                                 New SqlClient.SqlConnectionStringBuilder(companyConnection).InitialCatalog)
        If Not removeCloudDevice(companyDatabase) Then Return False
        If Not String.IsNullOrWhiteSpace(companyConnection) Then SilaBranchSeedService.MarkBranchReturned(companyConnection, branchId)
        Return True
    End Function

End Class
