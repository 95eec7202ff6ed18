Imports System.Globalization
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaReferenceCopyEngine

    Partial Private NotInheritable Class RefreshRun

#Region "Steps 5 to 11 probe, schema, plan and stage"

        ''' <summary>
        ''' The refresh itself: one probe of the source (information, t0, quick signature and the
        ''' fingerprints of the stored plans), the schema clone and a new plan when the source's
        ''' signature, the policy or the attachments setting changed (or the copy was never
        ''' usable), the write guard, the local state, then every table whose source differs from
        ''' what the copy holds is staged. Without a snapshot the changed tables are fingerprinted
        ''' again after the copy and staged again until the source holds still or MaxPasses runs
        ''' out. Staged tables are swapped in by Commit.
        ''' </summary>
        Private Sub Run()
            Progress("probe", String.Empty)
            Dim known As List(Of RefTablePlan) = _plans.Where(Function(p) p.Included).ToList()
            ' Result sets: the source information, the quick signature, then one per table.
            Dim probe As DataSet = _src.FillSet(ProbeSql(True, known, True), _opt.DataTimeoutSeconds, Nothing)
            Dim head As DataRow = probe.Tables(0).Rows(0)
            Dim t0 As DateTime = Floor(Convert.ToDateTime(head("t0"), CultureInfo.InvariantCulture))
            _snapshot = Convert.ToBoolean(head("snap"), CultureInfo.InvariantCulture)
            _sourceServer = Convert.ToString(head("srv"), CultureInfo.InvariantCulture)
            _sourceDb = Convert.ToString(head("db"), CultureInfo.InvariantCulture)
            Res.SnapshotUsed = _snapshot
            Dim quick As String = VelratoReferenceSchemaCloner.QuickSignatureText(probe.Tables(1).Rows(0))
            ParseFingerprints(probe, 2, known)

            Dim schemaChanged As Boolean = Not _info.IsUsable OrElse _plans.Count = 0 OrElse
                Not String.Equals(quick, _info.QuickSignature, StringComparison.Ordinal) OrElse
                Not String.Equals(_policy.Hash, _info.PolicyHash, StringComparison.Ordinal) OrElse
                _opt.AttachmentsEnabled <> _info.AttachmentsEnabled
            If schemaChanged Then
                Progress("schema", String.Empty)
                Dim sr As New SilaReferenceSchemaResult()
                VelratoReferenceSchemaCloner.ApplyCore(_src, _tgt, _opt, sr)
                Res.Schema = sr
                Res.SchemaCloneRan = True
                If sr.Status <> VelratoReferenceStatus.Ok Then Throw New VelratoReferenceStopException(sr.Status, sr.Message)
                _info.QuickSignature = sr.QuickSignature
                BuildAndStorePlan(sr)
            End If

            ApplyGuardNow()

            Dim fpTables As List(Of RefTablePlan) = _plans.Where(Function(p) p.Included).ToList()
            Res.TablesTotal = fpTables.Count
            Res.TablesSkipped = _plans.Count - fpTables.Count
            ' New plans have no fingerprint from the probe; they are read in the same session, so
            ' a snapshot still holds.
            If schemaChanged Then FetchFingerprints(fpTables, False)
            PrepareLocalState(fpTables)
            If Res.FirstCopy Then
                For Each p In fpTables : p.ForceReload = True : Next
            End If

            Dim pending As List(Of RefTablePlan) = fpTables.Where(Function(p) p.ForceReload OrElse Not String.Equals(p.SourceFp, p.EffectiveFp, StringComparison.Ordinal)).ToList()
            Res.TablesUnchanged = fpTables.Count - pending.Count
            _rowsTotal = pending.Sum(Function(p) p.SourceRows)
            Dim consistent As Boolean = _snapshot
            Dim passes As Integer = 0
            Do
                passes += 1
                For Each p In pending
                    _opt.Token.ThrowIfCancellationRequested()
                    StageOne(p, t0)
                Next
                If _snapshot OrElse pending.Count = 0 Then consistent = True : Exit Do
                ' A second look at the source: a table whose fingerprint moved since it was staged
                ' is staged again; when none moved the copy is consistent as of this look.
                Dim stamp As DateTime = FetchFingerprints(fpTables, True)
                pending = fpTables.Where(Function(p) p.StagedFp.Length > 0 AndAlso Not String.Equals(p.SourceFp, p.StagedFp, StringComparison.Ordinal)).ToList()
                If pending.Count = 0 Then consistent = True : Exit Do
                t0 = stamp
                If passes >= Math.Max(1, _opt.MaxPasses) Then Exit Do
            Loop
            ' The snapshot transaction the probe opened ends with the reads.
            If _snapshot Then _src.NonQuery("IF @@TRANCOUNT > 0 COMMIT TRANSACTION;")

            Res.Passes = passes
            Res.IsConsistent = consistent
            Res.ConsistencyMode = If(_snapshot, "snapshot", "two-pass")
            Res.AsOfRule = If(consistent, "as-of-t0", "per-table")
            Res.AsOfUtc = If(consistent, CType(t0, DateTime?), Nothing)
            Dim reloaded = fpTables.Where(Function(p) p.StagedFp.Length > 0).ToList()
            Res.TablesReloaded = reloaded.Count
            Res.ReloadedTables.AddRange(reloaded.Select(Function(p) p.Key))
            Res.TablesFailed = Res.Failures.Count
            Commit(fpTables, Res.AsOfUtc, Res.AsOfRule, Res.ConsistencyMode, consistent)
        End Sub

        ''' <summary>
        ''' Copies one table from the source into a fresh stage table and records the stage's own
        ''' fingerprint; a failure is recorded against the table and leaves it unstaged.
        ''' </summary>
        Private Sub StageOne(p As RefTablePlan, stamp As DateTime)
            Progress("copy", p.Key)
            Try
                _tgt.NonQuery("IF OBJECT_ID(@n) IS NOT NULL DROP TABLE " & p.StageQ, 0, New SqlParameter() {
                    New SqlParameter("@n", SqlDbType.NVarChar, 600) With {.Value = p.StageQ}})
                _tgt.NonQuery(p.StageDdl)
                Dim sql As String = "SELECT " & p.CopyColumns & " FROM " & p.LiveQ & If(p.OrderBy.Length > 0, " ORDER BY " & p.OrderBy, String.Empty)
                Dim counter As New StageProgress() With {.Run = Me, .Plan = p, .Base = _rowsDone}
                Using source As VelratoReferenceReader = _src.OpenReader(sql, _opt.DataTimeoutSeconds, CommandBehavior.SequentialAccess),
                      bulk As New SqlBulkCopy(_tgt.Connection, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.TableLock, Nothing)
                    bulk.DestinationTableName = p.StageQ
                    bulk.BulkCopyTimeout = _opt.DataTimeoutSeconds
                    bulk.BatchSize = Math.Max(0, _opt.BulkBatchSize)
                    bulk.NotifyAfter = Math.Max(1, _opt.NotifyRows)
                    AddHandler bulk.SqlRowsCopied, AddressOf counter.OnRows
                    bulk.WriteToServer(source.Reader)
                End Using
                _opt.Token.ThrowIfCancellationRequested()
                Dim rows As Long = 0
                p.StagedFp = p.FingerprintFrom(_tgt.FillTable(p.FingerprintSql(p.StageQ)).Rows(0), rows)
                p.StagedStamp = stamp
                p.RowsCopied = rows
                _tgt.NonQuery("UPDATE sila_ref.TableState SET StagedFp = @f, StagedStampUtc = @st, RowsCopied = @r, LastError = NULL " &
                              "WHERE SchemaName = @s AND TableName = @t", 0, New SqlParameter() {
                    New SqlParameter("@f", SqlDbType.NVarChar, 2000) With {.Value = p.StagedFp},
                    New SqlParameter("@st", SqlDbType.DateTime2) With {.Value = stamp},
                    New SqlParameter("@r", SqlDbType.BigInt) With {.Value = rows},
                    New SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = p.Schema},
                    New SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = p.Name}})
                _rowsDone = counter.Base + rows
                Res.RowsCopied += rows
                _tablesDone += 1
            Catch ex As Exception When Not _opt.Token.IsCancellationRequested AndAlso
                                       Not VelratoReferenceSql.IsConnectionLost(ex, _src) AndAlso
                                       Not VelratoReferenceSql.IsConnectionLost(ex, _tgt) AndAlso
                                       Not TypeOf ex Is VelratoReferenceStopException
                p.StagedFp = String.Empty : p.StagedStamp = Nothing
                Fail(p, ex.Message)
            End Try
        End Sub

#End Region

#Region "Step 12 swap"

        ''' <summary>
        ''' In one target transaction, every staged table replaces its live rows (identity values
        ''' kept, excluded columns filled with their typed empty values), its bookkeeping moves the
        ''' staged fingerprint to live, and the catalog records this run and marks the copy usable.
        ''' Any failure rolls the whole swap back.
        ''' </summary>
        Private Sub SwapTables(toSwap As List(Of RefTablePlan), update As CatalogUpdate)
            Progress("swap", String.Empty)
            _tgt.NonQuery("SET XACT_ABORT ON; BEGIN TRANSACTION;")
            Try
                For Each p In toSwap
                    _opt.Token.ThrowIfCancellationRequested()
                    Dim body As String = "DELETE FROM " & p.LiveQ & "; " &
                        "INSERT INTO " & p.LiveQ & " (" & p.InsertColumns & ") SELECT " & p.InsertSelect & " FROM " & p.StageQ & If(p.OrderBy.Length > 0, " ORDER BY " & p.OrderBy, String.Empty) & "; "
                    If p.HasIdentity Then body = "SET IDENTITY_INSERT " & p.LiveQ & " ON; " & body & "SET IDENTITY_INSERT " & p.LiveQ & " OFF; "
                    _tgt.NonQuery(body & "DROP TABLE " & p.StageQ & ";", _opt.DataTimeoutSeconds, Nothing)
                    _tgt.NonQuery("UPDATE sila_ref.TableState SET LiveFp = StagedFp, LiveStampUtc = StagedStampUtc, " &
                                  "StagedFp = NULL, StagedStampUtc = NULL, LastCopiedUtc = SYSUTCDATETIME(), LastError = NULL " &
                                  "WHERE SchemaName = @s AND TableName = @t", 0, New SqlParameter() {
                        New SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = p.Schema},
                        New SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = p.Name}})
                Next
                _tgt.NonQuery("UPDATE sila_ref.Catalog SET AsOfUtc = @asof, AsOfRule = @rule, ConsistencyMode = @mode, IsConsistent = @c, " &
                              "TablesCopied = @copied, TablesSkipped = @skipped, TablesFailed = @failed, QuickSignature = @q, " &
                              "LastRefreshStartedUtc = @started, LastRefreshEndedUtc = SYSUTCDATETIME(), " &
                              "LastVerifiedUtc = CASE WHEN @verified = 1 THEN SYSUTCDATETIME() ELSE LastVerifiedUtc END, " &
                              "LastError = NULL, IsUsable = 1 WHERE Id = 1", 0, New SqlParameter() {
                    New SqlParameter("@asof", SqlDbType.DateTime2) With {.Value = If(update.AsOf.HasValue, CObj(update.AsOf.Value), DBNull.Value)},
                    New SqlParameter("@rule", SqlDbType.NVarChar, 40) With {.Value = update.Rule},
                    New SqlParameter("@mode", SqlDbType.NVarChar, 40) With {.Value = update.Mode},
                    New SqlParameter("@c", SqlDbType.Bit) With {.Value = update.Consistent},
                    New SqlParameter("@copied", SqlDbType.Int) With {.Value = update.Copied},
                    New SqlParameter("@skipped", SqlDbType.Int) With {.Value = update.Skipped},
                    New SqlParameter("@failed", SqlDbType.Int) With {.Value = Res.Failures.Count},
                    New SqlParameter("@q", SqlDbType.NVarChar, 1000) With {.Value = _info.QuickSignature},
                    New SqlParameter("@started", SqlDbType.DateTime2) With {.Value = _started},
                    New SqlParameter("@verified", SqlDbType.Bit) With {.Value = update.Verified}})
                _tgt.NonQuery("COMMIT TRANSACTION;")
            Catch
                Try
                    _tgt.NonQuery("IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;")
                Catch
                End Try
                Throw
            End Try
            For Each p In toSwap
                p.LiveFp = p.StagedFp : p.LiveStamp = p.StagedStamp
                p.StagedFp = String.Empty : p.StagedStamp = Nothing
            Next
            _info.IsUsable = True
        End Sub

#End Region

    End Class

End Class
