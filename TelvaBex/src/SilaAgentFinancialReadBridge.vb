Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

''' <summary>
''' Lets the chat agent's tools read financial reports under the same authority envelope as the
''' report studio: the signed-in chat user's context is captured once, the native reports are
''' read through it, and the chat session is demanded again before results leave.
''' </summary>
Friend NotInheritable Class SilaAgentFinancialReadBridge

    Private Sub New()
    End Sub

    ''' <summary>Captures the studio context of the chat user; throws when the session or the capture is refused.</summary>
    Friend Shared Function CaptureContext(ByVal ctx As SilaAgentToolContext) As VelratoReportStudioContext
        DemandChat(ctx)
        Dim context = VelratoReportStudioContext.CaptureNative()
        If context Is Nothing OrElse Not context.CaptureValid Then
            Throw New UnauthorizedAccessException(If(context Is Nothing OrElse String.IsNullOrEmpty(context.DeniedReason), "تعذر تجهيز صلاحيات القراءة المالية.", context.DeniedReason))
        End If
        ' The captured actor must be the chat's own user, never the desktop's.
        If context.Actor <> ctx.Session.UserNo Then Throw New UnauthorizedAccessException("تغير مستخدم المحادثة أثناء التحضير.")
        Return context
    End Function

    ''' <summary>Throws unless the chat session and the captured authority are both still current.</summary>
    Friend Shared Sub DemandSession(ByVal ctx As SilaAgentToolContext, ByVal context As VelratoReportStudioContext)
        DemandChat(ctx)
        If context Is Nothing OrElse context.Actor <> ctx.Session.UserNo Then Throw New UnauthorizedAccessException("تغير مستخدم المحادثة.")
        SilaReportStudioService.DemandCurrentAuthority(context)
    End Sub

    ''' <summary>Reads one native financial report (trial balance or fixed assets) and returns its source rows.</summary>
    Friend Shared Function Read(ByVal ctx As SilaAgentToolContext, ByVal key As String, ByVal args As JObject) As DataTable
        Dim context = CaptureContext(ctx)
        Dim result = SilaWebPrints.LoadStudioNativeFinancialReport(context, key, args)
        DemandSession(ctx, context)
        Return result.NativeSourceRows
    End Function

    ''' <summary>
    ''' A refusal for tools that read documents or raw SQL, which cannot hold classified
    ''' documents back: while document classification is on, only a top-secret clearance may use
    ''' them. Nothing when the tool may run.
    ''' </summary>
    Friend Shared Function RestrictedDocumentRefusal(ByVal ctx As SilaAgentToolContext) As SilaAgentToolResult
        Try
            DemandChat(ctx)
            If SilaDocumentClassification.CurrentClearance() = SilaDocumentClassificationLevel.TopSecret Then Return Nothing
            Using connection As New SqlConnection(ctx.ConnectionString),
                  command As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)'", connection)
                connection.Open()
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return Nothing
            End Using
            Return SilaAgentToolResult.Fail("هذه الأداة لا تستطيع حجب المستندات السرية؛ استخدم التقارير المالية المعتمدة.")
        Catch ex As UnauthorizedAccessException
            Return SilaAgentToolResult.Fail(ex.Message)
        Catch ex As Exception
            ' When the check itself fails, the tool is refused rather than run unchecked.
            Return SilaAgentToolResult.Fail("تعذر التحقق من سرية المستندات الآن.")
        End Try
    End Function

    Private Shared Sub DemandChat(ByVal ctx As SilaAgentToolContext)
        Dim session As SilaTelegramAuthSession = Nothing
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse
           Not SilaTelegramAuthService.TryGetAuthenticatedSession(ctx.ChatId, session, ctx.LogContext) OrElse
           session.UserNo <> ctx.Session.UserNo Then
            Throw New UnauthorizedAccessException("انتهت جلسة المحادثة؛ سجّل الدخول من جديد.")
        End If
    End Sub
End Class
