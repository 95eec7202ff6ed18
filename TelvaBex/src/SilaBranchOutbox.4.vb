' Manages the branch outbox ledger in SQL Server and generates SQL for document-edit entries in
' it. RejudgeHeld re-queues held or failed rows by bumping their change number. Release writes a
' release note through the offline store first, then marks the held row done and frozen. Edit
' entries use family 'U' with a KeyId that packs a header-table index and the header key;
' EditKeyOf and the generated trigger and query SQL all use the same offset arithmetic. Once a row
' is frozen, the guard SQL from EditAnsweredGuardSql blocks deleting or editing that header.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaBranchOutbox

    Public Const ReleaseNoteKind As String = "desktop.note"

    ''' <summary>
    ''' Bumps ChangeNo on rows whose BuiltChangeNo still equals ChangeNo and that are Held, or
    ''' Pending with a failed send. Afterwards BuiltChangeNo differs, so a repeat call skips those
    ''' rows until a build catches up. Returns the affected count. Returns 0 when capture is not
    ''' installed or any exception other than OutOfMemoryException occurs.
    ''' </summary>
    Public Shared Function RejudgeHeld(branchConnectionString As String, Optional family As String = Nothing, Optional keyId As Long = 0) As Integer
        Try
            Using conn As New SqlConnection(branchConnectionString)
                conn.Open()
                If Not CaptureInstalled(conn, Nothing) Then Return 0
                ' ExecuteScalar returns the trailing @@ROWCOUNT, which counts the rows the UPDATE
                ' touched.
                Dim sql =
                    "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "FROM dbo.TblSilaBranchOutbox o " &
                    "WHERE o.Family <> '#' AND o.BuiltChangeNo = o.ChangeNo AND (o.State = " & CInt(LedgerState.Held).ToString(Inv) &
                    " OR (o.State = " & CInt(LedgerState.Pending).ToString(Inv) & " AND o.SendState = 'failed')) " &
                    "AND (@f IS NULL OR (o.Family = @f AND o.KeyId = @k)); SELECT @@ROWCOUNT;"
                Using cmd As New SqlCommand(sql, conn) With {.CommandTimeout = 60}
                    ' @k is always bound. When @f is NULL the whole key filter is true, so every
                    ' eligible row except family '#' is bumped.
                    If family Is Nothing Then
                        cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = DBNull.Value
                    Else
                        cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                    End If
                    cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                    Dim v = cmd.ExecuteScalar()
                    Return If(v Is Nothing OrElse IsDBNull(v), 0, Convert.ToInt32(v, Inv))
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch rejudge: " & ex.GetType().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds a deterministic GUID-shaped id by hashing the prefix, seed stamp, family and key,
    ''' then cutting the first 32 hex digits into 8-4-4-4-12 groups. Retrying the same key on the
    ''' same branch therefore yields the same request id. A null seed stamp hashes as empty.
    ''' </summary>
    Friend Shared Function ReleaseRequestIdFor(seedStamp As String, family As String, keyId As Long) As String
        Dim text = "SILA-BRANCH-RELEASE-V1|" & If(seedStamp, String.Empty) & "|" & family & "|" & keyId.ToString(Inv)
        Dim hex = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(text))).ToLowerInvariant()
        Return hex.Substring(0, 8) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4) & "-" & hex.Substring(16, 4) & "-" & hex.Substring(20, 12)
    End Function

    Public Shared Function Release(branchConnectionString As String, store As VelratoOfflineStore, family As String, keyId As Long,
                            userNo As Long) As String
        ' Returns released, not_held, never_reached or note_failed. The checks below run in order,
        ' and the first failing one decides the result.
        If store Is Nothing OrElse Not store.IsProvisioned Then Return "note_failed"
        Using conn As New SqlConnection(branchConnectionString)
            conn.Open()
            If Not CaptureInstalled(conn, Nothing) Then Return "not_held"
            Dim identity As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(conn, Nothing)
            If identity Is Nothing Then Return "not_held"
            Dim dt As DataTable = Nothing
            Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(o.Seq,0) Seq, ISNULL(o.Ref,'') Ref, ISNULL(o.RequestId, CAST(CAST(0 AS binary(16)) AS uniqueidentifier)) RequestId, " &
                                       "ISNULL(o.SendState,'') SendState, o.ChangeNo, ISNULL(o.Reason,'') Reason, " &
                                       "CASE WHEN o.State = " & CInt(LedgerState.Held).ToString(Inv) & " THEN 1 ELSE 0 END IsHeld " &
                                       "FROM dbo.TblSilaBranchOutbox o WHERE o.Family = @f AND o.KeyId = @k", conn)
                cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                dt = New DataTable()
                Using rd = cmd.ExecuteReader()
                    dt.Load(rd)
                End Using
            End Using
            ' A row parked as not at company is reported as not_held even when its other columns
            ' would pass.
            If dt.Rows.Count > 0 AndAlso String.Equals(CStr(dt.Rows(0)("Reason")), ReasonNotAtCompany, StringComparison.Ordinal) Then
                Return "not_held"
            End If
            ' A missing row is not_held. A row without a positive Seq was never sent, so it is
            ' never_reached.
            If dt.Rows.Count = 0 OrElse Convert.ToInt64(dt.Rows(0)("Seq"), Inv) <= 0 Then Return If(dt.Rows.Count = 0, "not_held", "never_reached")
            ' A send still pending has not been answered yet, so it cannot be released.
            If String.Equals(CStr(dt.Rows(0)("SendState")), "pending", StringComparison.Ordinal) Then Return "never_reached"
            If Convert.ToInt32(dt.Rows(0)("IsHeld"), Inv) <> 1 Then Return "not_held"
            Dim seq As Long = Convert.ToInt64(dt.Rows(0)("Seq"), Inv)
            Dim ref As String = CStr(dt.Rows(0)("Ref"))
            ' This new id names the release note itself. The row's own RequestId, read below, is
            ' what the note points at.
            Dim requestId As String = ReleaseRequestIdFor(identity.SeedStamp, family, keyId)
            ' Both values are clamped into 0..Integer.MaxValue before the Integer conversion. For
            ' example, a BranchID of 3000000000 becomes 2147483647, and a userNo of -5 becomes 0.
            Dim branchId As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), identity.BranchID)))
            Dim custodianNo As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), Math.Max(0L, userNo))))
            Dim releasedRequestId As String = CType(dt.Rows(0)("RequestId"), Guid).ToString("D")
            ' The note is captured before any ledger change. If capture throws, note_failed is
            ' returned and the outbox row is left as it was.
            Try
                Dim note As New ReleaseNote With {.TargetRef = ref, .TargetRequestId = releasedRequestId, .ReleasedBy = custodianNo, .Target = New ReleaseTarget With {.Store = store, .Family = family}}
                store.CaptureWith(ReleaseNoteKind,
                                  AddressOf note.Body,
                                  requestId,
                                  custodianNo, branchId,
                                  DateTime.Now.ToString("yyyy-MM-dd", Inv), AppVersionText.Value)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.WriteLine("Branch release note: " & ex.GetType().Name)
                Return "note_failed"
            End Try
            Using tx = conn.BeginTransaction()
                ' The UPDATE repeats the Held, Seq and not-pending checks inside the transaction.
                ' If the row changed after it was read, nothing matches. The IF NOT EXISTS keeps
                ' at most one released record per Family/KeyId.
                Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchReleased x WHERE x.Family = @f AND x.KeyId = @k) " &
                                            "INSERT dbo.TblSilaBranchReleased (Family, KeyId, UserNo, Seq, Ref, RequestId) " &
                                            "VALUES (@f, @k, @u, @q, @r, @i); " &
                                            "UPDATE o SET State = " & CInt(LedgerState.Done).ToString(Inv) &
                                            ", Reason = NULL, BuiltChangeNo = o.ChangeNo, Frozen = 1 FROM dbo.TblSilaBranchOutbox o " &
                                            "WHERE o.Family = @f AND o.KeyId = @k AND o.State = " & CInt(LedgerState.Held).ToString(Inv) &
                                            " AND ISNULL(o.Seq,0) = @q AND ISNULL(o.SendState,'') <> 'pending'; SELECT @@ROWCOUNT;", conn, tx) With {.CommandTimeout = 60}
                    cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                    cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                    cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = Math.Max(0L, userNo)
                    cmd.Parameters.Add("@q", SqlDbType.BigInt).Value = seq
                    cmd.Parameters.Add("@r", SqlDbType.NVarChar, 24).Value = ref
                    cmd.Parameters.Add("@i", SqlDbType.UniqueIdentifier).Value = Guid.Parse(releasedRequestId)
                    Dim v = cmd.ExecuteScalar()
                    ' @@ROWCOUNT here reflects the UPDATE, not the INSERT. Anything other than
                    ' exactly one row rolls back the insert too.
                    If v Is Nothing OrElse IsDBNull(v) OrElse Convert.ToInt32(v, Inv) <> 1 Then
                        tx.Rollback()
                        Return "not_held"
                    End If
                End Using
                tx.Commit()
            End Using
            Return "released"
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the outbox table does not exist. Otherwise returns every row not yet
    ''' done, ordered by Family then KeyId.
    ''' </summary>
    Friend Shared Function UnsentRowsForExport(connection As SqlConnection) As DataTable
        Using probe As New SqlCommand("SELECT OBJECT_ID(N'dbo.TblSilaBranchOutbox',N'U')", connection)
            Dim obj = probe.ExecuteScalar()
            If obj Is Nothing OrElse Convert.IsDBNull(obj) Then Return Nothing
        End Using
        ' ISNULL makes rows with a NULL SendState count as unsent.
        Using cmd As New SqlCommand("SELECT Family,KeyId,ChangeNo,FirstUtc,LastUtc,ReadyUtc,State,Reason,Seq,RequestId,Ref,SendState,ResultCode,Frozen " &
                                    "FROM dbo.TblSilaBranchOutbox WHERE ISNULL(SendState,'')<>'done' ORDER BY Family,KeyId", connection) With {.CommandTimeout = 120}
            Dim dt As New DataTable()
            Using reader As SqlDataReader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
            Return dt
        End Using
    End Function

#Region "Document-edit capture family"

    ''' <summary>
    ''' Release treats this Reason value as not held, whatever the row's State.
    ''' </summary>
    Public Const ReasonNotAtCompany As String = "NOT_AT_COMPANY"

    ''' <summary>
    ''' Packs family and header key into one ledger key. For example, 'E' with header 42 gives
    ''' 2*EditKeyBase+42. The inverse holds only while headerKey stays below EditKeyBase.
    ''' </summary>
    Friend Shared Function EditKeyOf(family As Char, headerKey As Long) As Long
        Return EditIndexOf(family) * EditKeyBase + headerKey
    End Function

    ''' <summary>
    ''' Any character other than F, E or Q maps to 4, which EditKeyParts decodes as 'T'.
    ''' </summary>
    Friend Shared Function EditIndexOf(family As Char) As Integer
        Select Case family
            Case "F"c : Return 1
            Case "E"c : Return 2
            Case "Q"c : Return 3
            Case Else : Return 4
        End Select
    End Function

    ''' <summary>
    ''' Inverse of EditKeyOf by integer division and remainder. A quotient of 0, or 4 and above,
    ''' decodes as 'T'.
    ''' </summary>
    Friend Shared Sub EditKeyParts(keyId As Long, ByRef family As Char, ByRef headerKey As Long)
        Dim idx = keyId \ EditKeyBase
        headerKey = keyId Mod EditKeyBase
        Select Case idx
            Case 1 : family = "F"c
            Case 2 : family = "E"c
            Case 3 : family = "Q"c
            Case Else : family = "T"c
        End Select
    End Sub

    ''' <summary>Edit-capture trigger action; the key filter is rebased to 0.</summary>
    Private Shared Function EditCaptureSql(spec As CaptureSpec) As String
        ' This index must match the EditIndexOf factor, so trigger-written keys equal EditKeyOf
        ' results.
        Dim idx = EditIndexOf(spec.Family(0)).ToString(Inv)
        ' Replacing the @w lower bound with 0 makes the key query cover every header key, not only
        ' keys above a watermark.
        Dim editKeysSql = spec.KeysSql.Replace("> @w", "> 0")
        Dim tbl = "dbo." & TableName
        ' Collects affected header keys, keeps those with a seed-touch row for this family whose
        ' Action is not 'G', and drops those keys from @k. It then records them as 'U' entries.
        ' Existing entries get ChangeNo bumped before missing ones are inserted, so new rows are
        ' not bumped in the same pass.
        Return $"  IF OBJECT_ID(N'dbo.TblSilaBranchSeedTouch', N'U') IS NOT NULL" & vbLf &
               $"  BEGIN" & vbLf &
               $"    DECLARE @a TABLE (K bigint NOT NULL PRIMARY KEY);" & vbLf &
               $"    INSERT @a (K) {editKeysSql};" & vbLf &
               $"    DECLARE @u TABLE (K bigint NOT NULL PRIMARY KEY);" & vbLf &
               $"    INSERT @u (K) SELECT a.K FROM @a a WHERE EXISTS (SELECT 1 FROM dbo.TblSilaBranchSeedTouch t WHERE t.Family = '{spec.Family}' AND t.HeaderKey = a.K AND t.Action <> 'G');" & vbLf &
               $"    IF EXISTS (SELECT 1 FROM @u)" & vbLf &
               $"    BEGIN" & vbLf &
               $"      DELETE k FROM @k k JOIN @u u ON u.K = k.K;" & vbLf &
               $"      UPDATE x SET ChangeNo = x.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM {tbl} x JOIN @u u ON x.Family = 'U' AND x.KeyId = u.K + {idx}*{EditKeyBase.ToString(Inv)};" & vbLf &
               $"      INSERT {tbl} (Family, KeyId) SELECT 'U', u.K + {idx}*{EditKeyBase.ToString(Inv)} FROM @u u" & vbLf &
               $"        WHERE NOT EXISTS (SELECT 1 FROM {tbl} x WHERE x.Family = 'U' AND x.KeyId = u.K + {idx}*{EditKeyBase.ToString(Inv)});" & vbLf &
               $"    END" & vbLf &
               $"  END" & vbLf
    End Function

    ''' <summary>Rejects deleting a header, or changing its content columns, once its edit entry
    ''' in the outbox is frozen.</summary>
    Private Shared Function EditAnsweredGuardSql(spec As CaptureSpec, key As String, content As List(Of String)) As String
        ' Joins deleted rows to the frozen 'U' entry at the same packed key that EditCaptureSql
        ' writes. A LEFT JOIN to inserted finds deleted headers by their NULL key.
        Dim sb As New StringBuilder()
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append("U").Append("' AND o.KeyId = d.").Append(key)
        sb.Append(" + ").Append(EditIndexOf(spec.Family(0)).ToString(Inv)).Append("*").Append(EditKeyBase.ToString(Inv)).Append(" AND o.Frozen = 1").Append(vbLf)
        sb.Append("             LEFT JOIN inserted i ON i.").Append(key).Append(" = d.").Append(key).Append(vbLf)
        sb.Append("             WHERE i.").Append(key).Append(" IS NULL")
        ' NOT EXISTS over an INTERSECT is true when any content column differs, and it treats two
        ' NULLs as equal. With no content columns, only deletions are rejected.
        If content.Count > 0 Then
            sb.Append(" OR NOT EXISTS (SELECT ").Append(String.Join(", ", content.Select(Function(c) "i." & c)))
            sb.Append(" INTERSECT SELECT ").Append(String.Join(", ", content.Select(Function(c) "d." & c))).Append(")")
        End If
        sb.Append(")").Append(vbLf)
        ' Error 50741 carries AnsweredLine. Single quotes are doubled so the text stays a valid
        ' N'' literal.
        sb.Append("    THROW ").Append((50741).ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        Return sb.ToString()
    End Function

    ''' <summary>The held header edits, one branch per header table, each named by its sheet.</summary>
    Private Shared Function EditHeldUnion(connection As SqlConnection) As String
        ' Each branch starts with UNION ALL, so the result must follow an existing SELECT with the
        ' same column list.
        Dim editBase = EditKeyBase.ToString(Inv)
        ' The computed flag is 1 only when Seq > 0 and SendState is not pending. Release applies
        ' the same test before it answers never_reached.
        Dim prefix = " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), ISNULL(o.SendState,''), ISNULL(o.Seq,0), CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END,"
        Dim where = " WHERE o.State = " & CInt(LedgerState.Held).ToString(Inv)
        ' Each branch adds a title built from the trimmed sheet name, with a fallback label.
        ' DocumentNo is used, falling back to the header id when it is blank. The Qaid branch
        ' offsets by QaidID rather than IDNumber, and defaults its sheet type to 11.
        Dim sql = prefix & " N'تعديل مستند — ' + ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), f.DocumentNo), N''))), N''), CONVERT(nvarchar(60), f.FatoraID)), f.DocumentDate, ISNULL(s.DocumentType, 0), f.DocumentType, f.FatoraID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora f ON o.Family = 'U' AND o.KeyId = " & editBase & " + f.IDNumber " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = f.DocumentType" & where &
                prefix & " N'تعديل مستند — ' + ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), e.DocumentNo), N''))), N''), CONVERT(nvarchar(60), e.EsalID)), e.DocumentDate, ISNULL(s.DocumentType, 0), e.DocumentType, e.EsalID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal e ON o.Family = 'U' AND o.KeyId = 2*" & editBase & " + e.IDNumber " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = e.DocumentType" & where &
                prefix & " N'تعديل مستند — ' + ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'قيد'), ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), q.DocumentNo), N''))), N''), CONVERT(nvarchar(60), q.QaidID)), q.DocumentDate, ISNULL(s.DocumentType, 11), q.DocumentType, q.QaidID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblQaidNo q ON o.Family = 'U' AND o.KeyId = 3*" & editBase & " + q.QaidID " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = q.DocumentType" & where
        If TableExists(connection, Nothing, "TblFinancialTxn") Then
            ' Added only when TblFinancialTxn exists, using index 4 and a fixed sheet type of 25.
            sql = sql & prefix & " N'تعديل مستند — ' + ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), h.DocumentNo), N''))), N''), CONVERT(nvarchar(60), h.FinancialTxnID)), h.DocumentDate, 25, h.DocumentType, h.FinancialTxnID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFinancialTxn h ON o.Family = 'U' AND o.KeyId = 4*" & editBase & " + h.IDNumber " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType" & where
        End If
        Return sql
    End Function

#End Region

End Class
