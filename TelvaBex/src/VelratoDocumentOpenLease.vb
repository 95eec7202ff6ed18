''' <summary>
''' Cross-workstation liveness lease for TelvaBex open operations. A background
''' heartbeat is enough: if it stops, the lease naturally expires within minutes.
''' </summary>
Public NotInheritable Class VelratoDocumentOpenLease
    Public Const LeaseMinutes As Integer = 3
    Public Const HeartbeatMilliseconds As Integer = 60000

    ''' <summary>
    ''' Caches, per connection string (case-insensitive), whether all three lease columns exist; a
    ''' cached False makes every later Claim or Release return before opening a connection.
    ''' </summary>
    Private Shared ReadOnly SchemaReady As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs on the thread pool and refreshes the lease only if the row is marked FatoraBusy and its
    ''' lease is unset, already expired, or held by this same user on this same host; otherwise no
    ''' row is updated and the caller is not told.
    ''' </summary>
    Public Shared Function Claim(connectionString As String, fatoraId As Long, sheetId As Long, userNo As Long) As Task
        Return Task.Run(Sub()
                            Execute(connectionString, "UPDATE dbo.TblFatora SET FatoraBusyUntil=DATEADD(minute,@m,GETUTCDATE()),FatoraBusyUser=@u,FatoraBusyHost=@h WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(FatoraBusy,0)=1 AND (FatoraBusyUntil IS NULL OR FatoraBusyUntil<GETUTCDATE() OR (FatoraBusyUser=@u AND ISNULL(FatoraBusyHost,N'')=@h))", fatoraId, sheetId, userNo)
                        End Sub)
    End Function

    ''' <summary>
    ''' Ends the lease by moving its expiry one second into the past, so the next Claim from anyone
    ''' sees it as expired; only the owning user and host match.
    ''' </summary>
    Public Shared Function Release(connectionString As String, fatoraId As Long, sheetId As Long, userNo As Long) As Task
        Return Task.Run(Sub()
                            Execute(connectionString, "UPDATE dbo.TblFatora SET FatoraBusyUntil=DATEADD(second,-1,GETUTCDATE()) WHERE FatoraID=@f AND DocumentType=@s AND FatoraBusyUser=@u AND ISNULL(FatoraBusyHost,N'')=@h AND FatoraBusyUntil IS NOT NULL", fatoraId, sheetId, userNo)
                        End Sub)
    End Function

    Private Shared Sub Execute(connectionString As String, sql As String, fatoraId As Long, sheetId As Long, userNo As Long)
        If String.IsNullOrWhiteSpace(connectionString) OrElse fatoraId <= 0 OrElse sheetId <= 0 Then Exit Sub
        Dim schemaOk As Boolean
        ' A cached True or a missing entry falls through; only a known-missing schema skips here.
        If SchemaReady.TryGetValue(connectionString, schemaOk) AndAlso Not schemaOk Then Exit Sub
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                If Not SchemaReady.ContainsKey(connectionString) Then
                    Using checkCommand As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'FatoraBusyUntil') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'FatoraBusyHost') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'FatoraBusyUser') IS NULL THEN 0 ELSE 1 END", cn)
                        ' COL_LENGTH yields NULL for an absent column, so the result is 1 only
                        ' when all three columns exist.
                        schemaOk = Convert.ToInt32(checkCommand.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                    End Using
                    SchemaReady(connectionString) = schemaOk
                    If Not schemaOk Then Exit Sub
                End If
                Using cm As New SqlClient.SqlCommand(sql, cn)
                    cm.CommandTimeout = 10
                    cm.Parameters.Add("@m", SqlDbType.Int).Value = LeaseMinutes
                    ' Clamps to the Int32 range before CInt, so a userNo of 3000000000 becomes
                    ' 2147483647 instead of overflowing.
                    cm.Parameters.Add("@u", SqlDbType.Int).Value = CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, userNo)))
                    cm.Parameters.Add("@h", SqlDbType.NVarChar, 64).Value = HostName()
                    cm.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId
                    cm.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch
            ' Lease failures are ignored; if the lease columns are unavailable,
            ' the worst case is temporary access.
        End Try
    End Sub

    ''' <summary>
    ''' Trims the machine name to the 64-character parameter size, and a null name becomes an empty
    ''' string to match ISNULL(FatoraBusyHost,N'').
    ''' </summary>
    Private Shared Function HostName() As String
        Dim h As String = If(Environment.MachineName, "")
        Return If(h.Length <= 64, h, h.Substring(0, 64))
    End Function
End Class
