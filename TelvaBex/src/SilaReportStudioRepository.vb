' Runs report-library actions for the report studio against SQL Server inside one serializable
' transaction. Execute checks the caller and, outside the web, prepares the native schema. It then
' rejects unknown actions, validates saves and limits sharing, template and mutation actions to
' administrators. Before calling the library stored procedure, it confirms that the source's
' permission generation and binding still match the context. Sharing is also refused when the
' report's current definition uses a query source.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaReportStudioRepository

    Private Sub New()
    End Sub

    Friend Shared Function IsAdministrator(context As VelratoReportStudioContext) As Boolean
        ' A context with Actor 0 counts as an administrator without any permission lookup, and a
        ' Nothing context never does.
        Return context IsNot Nothing AndAlso ((context.Actor = 0L) OrElse
                                              SilaPermissionEvaluator.EvaluateFor(context.Subject, "settings.security.access", False).ExecuteAllowed)
    End Function

    Friend Shared Function Execute(context As VelratoReportStudioContext, action As String, payload As JObject, Optional requestID As Guid = Nothing) As JObject
        Call SilaReportStudioService.Demand(context)
        If Not context.IsWeb Then
            Call SilaReportStudioSchema.EnsureNative(context.Source, context.Actor, context.Generation, context.SourceBinding)
        End If
        ' Only these action names reach the stored procedure, where the action travels as a
        ' VarChar(32) parameter.
        If New String() {"list", "get", "read", "save", "share", "sharing", "restore",
                         "template_get", "template_save", "mutation_get", "favorite"}.Contains(action) = False Then
            Throw New ArgumentException("عملية مكتبة غير معروفة.")
        End If
        If action = "save" Then Call SilaReportStudioService.Validate(context, TryCast(payload("definition"), JObject))
        ' Any action beginning with "template_", such as template_get or template_save, needs
        ' administrator rights, just like share, sharing and mutation_get.
        If action = "share" OrElse action = "sharing" OrElse action = "mutation_get" OrElse action.StartsWith("template_", StringComparison.Ordinal) Then
            If Not IsAdministrator(context) Then Throw New UnauthorizedAccessException("إدارة المشاركة والقوالب تحتاج صلاحية إدارة الصلاحيات.")
        End If
        Using connection As New SqlConnection(context.Source)
            Call connection.Open()
            Using transaction = connection.BeginTransaction(Data.IsolationLevel.Serializable)
                ' The lock and both comparisons run inside the same transaction as the stored
                ' procedure, so permissions cannot change between the check and the library call.
                Call SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse
                   SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then
                    Throw New UnauthorizedAccessException("تغيرت صلاحيات المصدر.")
                End If
                If action = "share" Then Call RefuseQueryReportShare(connection, transaction, payload)
                Using command As New SqlCommand("sila_web.report_studio_library", connection, transaction)
                    command.CommandType = Data.CommandType.StoredProcedure
                    command.CommandTimeout = 60
                    command.Parameters.Add("@UserNo", Data.SqlDbType.BigInt).Value = context.Actor
                    command.Parameters.Add("@CanAdmin", Data.SqlDbType.Bit).Value = IsAdministrator(context)
                    command.Parameters.Add("@Action", Data.SqlDbType.VarChar, 32).Value = action
                    command.Parameters.Add("@Payload", Data.SqlDbType.NVarChar, -1).Value = payload.ToString(Newtonsoft.Json.Formatting.None)
                    ' The optional Nothing default equals Guid.Empty, so a call without a request
                    ' ID gets a fresh one every time.
                    command.Parameters.Add("@RequestID", Data.SqlDbType.UniqueIdentifier).Value = If(requestID = Guid.Empty, Guid.NewGuid(), requestID)
                    ' The scalar result is parsed before the commit, so text that is not a JSON
                    ' object throws and the transaction is disposed uncommitted.
                    Dim result = JObject.Parse(Convert.ToString(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture))
                    Call transaction.Commit()
                    ' Demand runs again after the commit, so an exception here reaches the caller
                    ' even though the changes are already saved.
                    Call SilaReportStudioService.Demand(context)
                    Return result
                End Using
            End Using
        End Using
    End Function

    Private Shared Sub RefuseQueryReportShare(connection As SqlConnection, transaction As SqlTransaction, payload As JObject)
        Dim reportID As Long
        ' A report_id that is missing, not numeric, zero or negative is rejected before any query
        ' runs.
        If Not Long.TryParse(If(payload("report_id") Is Nothing, "", CStr(payload("report_id"))), reportID) OrElse reportID <= 0L Then
            Throw New ArgumentException("تقرير غير معروف.")
        End If
        ' The join keeps only the revision that equals the report's CurrentRevision, so older
        ' revisions are ignored.
        Using command As New SqlCommand("SELECT TOP(1) r.DefinitionJson FROM sila_web.StudioRevision r JOIN sila_web.StudioReport s ON s.ReportID=r.ReportID AND s.CurrentRevision=r.Revision WHERE r.ReportID=@report", connection, transaction)
            command.Parameters.Add("@report", Data.SqlDbType.BigInt).Value = reportID
            Dim definitionText = Convert.ToString(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            Dim kind As String = ""
            ' If there is no row, the JSON is malformed, or source or kind is absent, kind stays
            ' empty and the share is not refused here; only an exact "query" refuses it.
            Try
                kind = CType(JObject.Parse(definitionText)("source")("kind"), String)
            Catch
            End Try
            If String.Equals(kind, "query", StringComparison.Ordinal) Then Throw New UnauthorizedAccessException("التقارير المبنية على استعلام حر لا تُشارك.")
        End Using
    End Sub

End Class
