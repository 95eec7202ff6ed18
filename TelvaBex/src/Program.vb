Imports System.Data.SqlClient

' Program-level steps the branch setup calls on a company database.
Friend NotInheritable Class Program

    Private Sub New()
    End Sub

    ' Seeds the main branch, described by the company (database) name, when the company has
    ' none, and tells whether a live main branch exists afterwards.
    Friend Shared Function EnsureMainBranchFromName(cs As String) As Boolean
        VelratoBranchService.EnsureMainBranch(cs, New SqlConnectionStringBuilder(cs).InitialCatalog)
        Using connection As New SqlConnection(cs),
            command As New SqlCommand("IF OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL SELECT 0 ELSE SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.TblBranch WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0) THEN 1 ELSE 0 END", connection)
            connection.Open()
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function

End Class
