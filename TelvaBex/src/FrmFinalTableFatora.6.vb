' Reads one account's balance in one currency for a company settlement, but only while a scoped
' request is still current and the data can be trusted as complete for it. Read checks the
' request, then opens a serializable transaction and locks the company. It checks that the
' request's source binding and generation still match. It runs a three-part query and reads the
' balance with the same connection and transaction. On any failed check it returns without setting
' Amount, and it clears Amount if an exception occurs or the request goes stale by the end. The
' request check class re-tests the request that produced a read.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json

Partial Public Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

Partial Friend NotInheritable Class CompanySettlementReader
    ''' <summary>
    ''' All three fields must be set before Read runs, and Request is carried back as the result's
    ''' Context.
    ''' </summary>
    Public Request As SilaScopedAccountBalanceRequest
    Public ConnectionString As String
    Public AccountID, CurrencyID As Long

    Private Function Read() As CompanySettlementRead
        ' Context is set first so every exit, including the early returns, hands the originating
        ' request back to the caller.
        Dim result As New CompanySettlementRead() With {.Context = Request}
        Try
            If Not SilaScopedAccountBalance.IsCurrentRequest(Request) Then
                Return result
            End If
            Using conn As New SqlConnection(ConnectionString)
                conn.Open()
                ' Serializable isolation plus the HOLDLOCK hints keep every row checked below
                ' stable until commit, so the balance matches what was validated.
                Using tran As SqlTransaction = conn.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(conn, tran)
                    ' A changed source binding or permission generation means the request was
                    ' built against older state, so the read is abandoned.
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(conn, tran) <> Request.SourceBinding OrElse SilaPermissionEvaluator.GenerationForReader(ConnectionString, Request.Actor) <> Request.Generation Then
                        Return result
                    End If
                    Using cmd As New SqlCommand() With {.Connection = conn, .Transaction = tran}
                        Using ds As New DataSet()
                            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = AccountID
                            ' The returned fragment is spliced into the CASE after 1=1, so a
                            ' posting row gets BranchCovered 1 only when it passes the request's
                            ' branch filter; any parameters it needs are added to cmd.
                            Dim branchFilter As String = SilaScopedAccountBalance.AppendBranchFilter(Request, "q.BranchID", "@companyBranch", cmd)
                            ' The result sets are, in order, the account's posting rows, the
                            ' privacy flag from the first settings row, and the missing-opening
                            ' flag. The third one runs its dynamic query only when the rollover
                            ' tables and column exist, and otherwise stays 0.
                            cmd.CommandText = "SELECT DISTINCT n.SaveUser AS OwnerUser,n.DocumentType AS SheetID,CASE WHEN q.DocumentType=n.DocumentType AND q.DocumentID=n.DocumentID AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 THEN 1 ELSE 0 END AS IdentityMatches,CASE WHEN 1=1 " & branchFilter & " THEN 1 ELSE 0 END AS BranchCovered FROM dbo.TblQaid q WITH(HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID WHERE q.TreeID=@tree AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(q.Del,0)<>1;SELECT TOP(1) CASE WHEN ISNULL(DocumentClassificationEnabled,0)=1 AND (LEFT(APP_NAME(),13)=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL) THEN 1 ELSE 0 END AS PrivacyEnabled FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ProgGroupNo=0 ORDER BY IDNumber;DECLARE @missing bit=0;IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL EXEC sys.sp_executesql N'SELECT @missing=CONVERT(bit,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFiscalYearDatabaseState d WITH(HOLDLOCK) JOIN dbo.TblFiscalYearRollover r WITH(HOLDLOCK) ON r.RolloverID=d.RolloverID JOIN dbo.TblFiscalYearRolloverBalance b WITH(HOLDLOCK) ON b.RolloverID=r.RolloverID WHERE d.StateID=1 AND d.StateCode=1 AND r.ModeCode IN(1,3) AND r.StatusCode=7 AND r.OpeningModeCode=1 AND ISNULL(r.OpeningQaidID,0)=0 AND b.TreeID=@tree AND ISNULL(b.OpeningAmount,0)<>0) THEN 1 ELSE 0 END)',N'@tree bigint,@missing bit OUTPUT',@tree=@tree,@missing=@missing OUTPUT;SELECT @missing AS HasUnrepresentedOpening;"
                            Using adapter As New SqlDataAdapter(cmd)
                                adapter.Fill(ds)
                            End Using
                            ' Anything other than three tables with one row each in the last two
                            ' is treated as unreliable, like privacy being on or an opening amount
                            ' with no entry.
                            If ds.Tables.Count <> 3 OrElse ds.Tables(1).Rows.Count <> 1 OrElse ds.Tables(2).Rows.Count <> 1 OrElse CBool(ds.Tables(1).Rows(0)("PrivacyEnabled")) OrElse CBool(ds.Tables(2).Rows(0)("HasUnrepresentedOpening")) Then
                                Return result
                            End If
                            ' A single posting row outside the request's branch scope blocks the
                            ' whole balance rather than returning a partial one.
                            If ds.Tables(0).AsEnumerable().Any(Function(row) Not CInt(row("BranchCovered")) = 1) OrElse Not SilaScopedAccountBalance.ValidateCoverage(Request, ds.Tables(0)) Then
                                Return result
                            End If
                            result.Amount = SilaInventoryAtomicOperations.ReadAccountBalance(AccountID, CurrencyID, CurrencyID, conn, tran)
                        End Using
                    End Using
                    ' Commit is only reached after every check passes, and the early returns
                    ' dispose the transaction uncommitted.
                    tran.Commit()
                End Using
            End Using
            ' The request may have been superseded while the queries ran, so the amount is dropped
            ' after the fact.
            If Not SilaScopedAccountBalance.IsCurrentRequest(Request) Then
                result.Amount = Nothing
            End If
        Catch ex As Exception
            ' Failures are captured and Amount cleared, so callers see no amount rather than an
            ' exception.
            VelratoFailureDiagnostics.Capture(ex, "FinalInvoice.CompanySettlementRead", "", Nothing)
            result.Amount = Nothing
        End Try
        Return result
    End Function
End Class

Partial Friend NotInheritable Class CompanySettlementRequestCheck
    Private Settlement As CompanySettlementRead
    Friend Function IsCurrent() As Boolean
        ' Settlement must already hold a read, since its Context is the request tested here.
        Return SilaScopedAccountBalance.IsCurrentRequest(Settlement.Context)
    End Function
End Class
End Class
