' Connects to a source database and a target engine session, applies the source schema to the
' target through ApplyCore, and reports the outcome on a SilaReferenceSchemaResult instead of
' throwing. Apply owns both connections and disposes them in its outer Finally, while ApplyCore
' works on sessions that are already open.
Imports System.Data.SqlClient

Partial Public NotInheritable Class VelratoReferenceSchemaCloner

    Private Sub New()
    End Sub

    Public Shared Function Apply(sourceConnectionString As String, targetConnectionString As String, options As SilaReferenceOptions) As SilaReferenceSchemaResult
        Dim res As New SilaReferenceSchemaResult()
        Dim opt As SilaReferenceOptions = If(options, New SilaReferenceOptions())
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim src As VelratoReferenceDb = Nothing
        Dim tgt As VelratoReferenceDb = Nothing
        Try
            Try
                ' The source opens first; if it fails, the target is never contacted.
                src = VelratoReferenceDb.Open(sourceConnectionString, opt.ApplicationName, opt.Token, opt.CommandTimeoutSeconds, opt.SourceObserver, False)
            Catch ex As OperationCanceledException
                ' Cancellation is caught before the general handler, so a token cancelled while
                ' connecting reports Cancelled rather than an unreachable server.
                res.Status = VelratoReferenceStatus.Cancelled
                Return res
            Catch ex As Exception
                res.Status = VelratoReferenceStatus.SourceUnreachable
                res.Message = VelratoReferenceSql.FirstLine(ex.Message)
                Return res
            End Try
            Try
                ' If this fails, the open source is still disposed, because Finally also runs on
                ' these early Returns.
                tgt = VelratoReferenceCatalog.OpenEngineSession(targetConnectionString, opt.ApplicationName, opt.Token, opt.CommandTimeoutSeconds)
            Catch ex As OperationCanceledException
                res.Status = VelratoReferenceStatus.Cancelled
                Return res
            Catch ex As Exception
                res.Status = VelratoReferenceStatus.TargetUnreachable
                res.Message = VelratoReferenceSql.FirstLine(ex.Message)
                Return res
            End Try
            ApplyCore(src, tgt, opt, res)
        Finally
            If src IsNot Nothing Then src.Dispose()
            If tgt IsNot Nothing Then tgt.Dispose()
            ' This overwrites the Seconds that ApplyCore set, so the caller sees the total time
            ' including both connection attempts.
            res.Seconds = sw.Elapsed.TotalSeconds
        End Try
        Return res
    End Function

    ''' <summary>
    ''' StoreFingerprint runs after the critical check, so a run downgraded to SchemaFailed never
    ''' writes a fingerprint.
    ''' </summary>
    Friend Shared Sub ApplyCore(src As VelratoReferenceDb, tgt As VelratoReferenceDb, opt As SilaReferenceOptions, res As SilaReferenceSchemaResult)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' Only trips made in this call are added, e.g. a counter of 40 before and 55 after adds
        ' 15.
        Dim trips0 As Integer = src.RoundTrips
        Try
            Dim pol As VelratoReferencePolicy = If(opt.Policy, VelratoReferencePolicy.Load())
            Dim sm As VelratoReferenceModel = ReadModel(src, opt)
            Dim tm As VelratoReferenceModel
            Dim critical As Boolean
            res.SourceCollation = sm.Collation
            res.SourceVersion = sm.ServerVersion
            res.QuickSignature = sm.QuickSignature
            tm = ReadModel(tgt, opt)
            Dim scope As HashSet(Of String)
            res.TargetCollation = tm.Collation
            If Not String.Equals(sm.Collation, tm.Collation, StringComparison.OrdinalIgnoreCase) Then res.Warnings.Add("Default collation differs (source " & sm.Collation & ", target " & tm.Collation & "); string columns carry their collation explicitly.")
            scope = ComputeScope(sm, pol, res)
            critical = False
            ApplyDifference(sm, tm, scope, tgt, opt, res, critical)
            sm.Scope = scope
            res.SchemaFingerprint = Fingerprint(sm, scope)
            res.Model = sm
            ' Statements grows only for statements that ran without error, so Unchanged is true
            ' whenever nothing was applied.
            res.Unchanged = (res.Statements = 0)
            If critical Then
                res.Status = VelratoReferenceStatus.SchemaFailed
                If res.Message.Length = 0 Then res.Message = "A table or column could not be created in the target."
            End If
            StoreFingerprint(tgt, res)
        Catch ex As OperationCanceledException
            res.Status = VelratoReferenceStatus.Cancelled
        Catch ex As SqlException When opt.Token.IsCancellationRequested
            res.Status = VelratoReferenceStatus.Cancelled
        Catch ex As Exception
            res.Status = If(VelratoReferenceSql.IsConnectionLost(ex, src) OrElse VelratoReferenceSql.IsConnectionLost(ex, tgt), VelratoReferenceStatus.ConnectionLost, VelratoReferenceStatus.SchemaFailed)
            res.Message = VelratoReferenceSql.FirstLine(ex.Message)
        Finally
            res.SourceRoundTrips += src.RoundTrips - trips0
            res.Seconds = sw.Elapsed.TotalSeconds
        End Try
    End Sub

End Class
