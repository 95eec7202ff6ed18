' Renders a preview of a report template by finding the newest saved document that the caller may
' see for the target's family and sheet, then rendering that document with the template applied.
' Render first calls Demand, Resolve and Read, and stops if no document is found. It then passes a
' callback to the web or native renderer, and calls Demand again before returning the bytes.
' LatestDocument does the lookup on its own connection inside a serializable transaction, and
' returns 0 when nothing matches.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraReports.UI

Friend NotInheritable Class SilaReportStudioTemplatePreview

    Private Sub New()
    End Sub

    Friend Shared Function Render(context As VelratoReportStudioContext, target As VelratoReportStudioTemplates.Target, xml As Byte(), Optional capture As Action(Of XtraReport) = Nothing) As Byte()
        SilaReportStudioService.Demand(context)
        VelratoReportStudioTemplates.Resolve(context, target.ReportName, target.Sheet)
        ' The result is not kept; the same bytes are handed unchanged to ApplyForPreview inside
        ' the callback below.
        SilaReportStudioTemplateXml.Read(xml)
        Dim documentID As Long = LatestDocument(context, target)
        ' LatestDocument returns 0 when no row matches, so an empty lookup ends here with an
        ' InvalidOperationException instead of rendering.
        If documentID <= 0L Then
            Throw New InvalidOperationException("لا يوجد مستند محفوظ ومصرح به لمعاينة هذا القالب. يمكن فتح المصمم الأصلي بأعمدة فارغة.")
        End If
        ' Steps run in this order: type check, captured header, template XML, then capture, so the
        ' capture callback sees the report with the template already applied.
        Dim apply As Action(Of XtraReport) = Sub(report As XtraReport)
                                                 ' A report class whose name differs from
                                                 ' target.ReportName raises DBConcurrencyException,
                                                 ' and that rendering is abandoned.
                                                 If report.GetType().Name <> target.ReportName Then
                                                     Throw New DBConcurrencyException("تغير قالب الدفتر النشط؛ حدّث القائمة.")
                                                 End If
                                                 SilaWebPrints.ApplyStudioCapturedHeader(report, context.Source, target.Sheet, target.Family)
                                                 VelratoReportStudioTemplates.ApplyForPreview(report, xml)
                                                 If capture IsNot Nothing Then
                                                     capture(report)
                                                 End If
                                             End Sub
        Dim rendered As Byte()
        ' The web path passes the web session id. The native path renders inside the scope
        ' returned by EnterActor, which is disposed once rendering ends.
        If context.IsWeb Then
            rendered = SilaWebPrints.RenderDocumentPreviewForMessage(context.Source, context.Actor, target.Family, target.Sheet, documentID, context.WebSessionID, apply)
        Else
            Using SilaReportStudioService.EnterActor(context)
                rendered = SilaWebPrints.RenderStudioNativeTemplate(context, target.Family, target.Sheet, documentID, apply)
            End Using
        End If
        ' Demand runs again after rendering, so the bytes are returned only if this second call
        ' also completes without throwing.
        SilaReportStudioService.Demand(context)
        Return rendered
    End Function

    Friend Shared Function LatestDocument(context As VelratoReportStudioContext, target As VelratoReportStudioTemplates.Target) As Long
        ' With pooling off, each lookup opens its own physical connection, so the session context
        ' set below does not pass to a later pooled use.
        Dim builder As New SqlConnectionStringBuilder(context.Source) With {.Pooling = False}
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            If context.IsWeb Then
                ' On web, the privacy session key is cleared and the web session key is set before
                ' any query in this lookup runs.
                VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_privacy_session',@value=NULL; EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session", New Object() {"@session", context.WebSessionID})
            End If
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                ' A generation mismatch throws before any document is read; the serializable
                ' transaction holds what LockCompanyForRead took until the commit.
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation Then
                    Throw New UnauthorizedAccessException()
                End If
                Dim scope As SilaResourceScopePredicate = target.PrintScope
                Dim ownRows As String = ""
                ' The own-rows filter is added unless the scope is unrestricted or some branch
                ' assigns this sheet without OwnRowsOnly. For example, a single branch with the
                ' sheet and OwnRowsOnly set adds the filter, so only rows saved by the actor
                ' qualify.
                If Not scope.Unrestricted AndAlso Not scope.Branches.Any(Function(branch As SilaResourceScopeBranch) branch.AssignedBooks.Contains(target.Sheet) AndAlso Not branch.OwnRowsOnly) Then
                    ownRows = " AND a.SaveUser=@actor"
                End If
                Dim resourceRows As String = SilaInventoryReportQueryPolicy.ResourceRowsPredicate(target.Resource, "a.DocumentType", "a.SaveUser", context.Subject)
                Dim branchFilter As String = SilaReportStudioScope.BranchFilter(context, "a.BranchID", 0L)
                ' Only the exact family "invoice" selects TblFatora/FatoraID; any other value
                ' selects TblEsal/EsalID.
                Dim table As String = If(target.Family = "invoice", "TblFatora", "TblEsal")
                Dim keyColumn As String = If(target.Family = "invoice", "FatoraID", "EsalID")
                ' NULL Del and DocumentWait count as 0. Sorting by IDNumber descending makes
                ' TOP(1) return the key of the row with the highest IDNumber.
                Dim value As Object = VelratoStoreRepository.Scalar(connection, transaction, "SELECT TOP(1) a." & keyColumn & " FROM dbo." & table & " a WHERE a.DocumentType=@sheet AND ISNULL(a.Del,0)=0 AND ISNULL(a.DocumentWait,0)=0 AND (" & resourceRows & ")" & ownRows & branchFilter & " ORDER BY a.IDNumber DESC", New Object() {"@sheet", target.Sheet, "@actor", context.Actor})
                transaction.Commit()
                Return If(value Is Nothing OrElse IsDBNull(value), 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
            End Using
        End Using
    End Function

End Class
