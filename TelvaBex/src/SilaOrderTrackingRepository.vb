Imports System.Data.SqlClient

''' <summary>
''' The order tracking screen's reads: the book and branch lists of its filters, and the order and
''' line tables, which come from the order workflow screen service.
''' </summary>
Friend NotInheritable Class SilaOrderTrackingRepository

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Item1: the order books (types 17 and 18 in the order workflow) the user's group may use,
    ''' narrowed by the branch condition; Item2: the visible branches, empty when there is no branch
    ''' table.
    ''' </summary>
    Public Shared Function GetLookups(connectionString As String, userNo As Long, sheetCondition As String) As Tuple(Of DataTable, DataTable)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim books As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing,
                "SELECT SheetID,ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet " &
                "WHERE ISNULL(Del,0)<>1 AND DocumentType IN (17,18) AND ISNULL(OrderWorkflow,0)=1" &
                If(userNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") &
                If(String.IsNullOrWhiteSpace(sheetCondition), "", " " & sheetCondition.Trim()) &
                " ORDER BY SheetID", "@user", userNo)
            Dim branches As DataTable = SilaOrderWorkflowSql.Query(cn, Nothing,
                "IF OBJECT_ID(N'dbo.TblBranch',N'U') IS NOT NULL " &
                "SELECT BranchID,ISNULL(BranchName,N'') AS BranchName FROM dbo.TblBranch WHERE Del=0 AND ISNULL(HideBranch,0)=0 ORDER BY BranchID " &
                "ELSE SELECT CONVERT(bigint,0) AS BranchID,N'' AS BranchName WHERE 1=0")
            Return Tuple.Create(books, branches)
        End Using
    End Function

    ''' <summary>One row per order document; the value columns are blanked unless showValues.</summary>
    Public Shared Function GetTrackingTable(connectionString As String, filter As SilaOrderTrackingFilter, showValues As Boolean) As DataTable
        Return VelratoOrderWorkflowScreenService.LoadTracking(connectionString, filter, showValues)
    End Function

    ''' <summary>One row per order line, with values only when includeValues.</summary>
    Public Shared Function GetLinesTable(connectionString As String, filter As SilaOrderTrackingFilter, includeValues As Boolean) As DataTable
        Return VelratoOrderWorkflowScreenService.LoadTrackingLines(connectionString, filter, includeValues)
    End Function

End Class
