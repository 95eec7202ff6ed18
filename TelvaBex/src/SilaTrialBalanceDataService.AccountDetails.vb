Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaTrialBalanceDataService

    ''' <summary>
    ''' The period lines of one account behind a trial balance row: the same filters as the row's
    ''' ma and da (no opening entries, the request's dates, cost centre, project and branch), so
    ''' their sums match the row while nothing was posted in between.
    ''' </summary>
    Friend Shared Function LoadAccountDetails(accountID As Long, request As SilaTrialBalanceRequest, connectionString As String) As DataTable
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim sql = "SELECT n.DocumentDate, n.DocumentNo, q.QaidID, q.DocumentType, q.DocumentID, q.IDNumber, q.Note, ISNULL(q.ma,0) AS ma, ISNULL(q.da,0) AS da " &
            "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
            "WHERE q.TreeID=@AccountID AND q.DocumentWait<>1 AND q.Del<>1 AND ISNULL(n.IsQaidFirst,0)<>1 " &
            "AND n.DocumentDate>=@FromDate AND n.DocumentDate<DATEADD(day,1,@ToDate) AND (@TreeCostID=0 OR q.TreeCostID=@TreeCostID)" &
            DimensionFilter(request.ProjectID, request.BranchID, request.MainBranchID) &
            " ORDER BY n.DocumentDate, q.QaidID, q.IDNumber"
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim result As New DataTable("Details")
                Using classified = SilaClassifiedCostReadScope.Enter(connection, transaction, False),
                      command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 60}
                    command.Parameters.Add("@AccountID", SqlDbType.BigInt).Value = accountID
                    command.Parameters.Add("@FromDate", SqlDbType.Date).Value = request.FromDate.Date
                    command.Parameters.Add("@ToDate", SqlDbType.Date).Value = request.ToDate.Date
                    command.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = request.TreeCostID
                    AddDimensionParameters(command, request.ProjectID, request.BranchID)
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(result)
                    End Using
                End Using
                transaction.Commit()
                Return result
            End Using
        End Using
    End Function
End Class
