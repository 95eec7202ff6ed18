' Manages per-sheet report templates: each active sheet is mapped to one of four report designs,
' and its stored layout can be listed, read, saved, restored or applied to a preview. FromBook
' turns a sheet row into a Target after checking print permission and branch scope, and Resolve
' repeats that check for one sheet. Read, Save, SaveBytes and Restore send JSON requests through
' SilaReportStudioRepository.Execute. When no layout has been stored, Read falls back to the
' report class's own default layout. Save and Restore use a request Guid to avoid applying the
' same change twice, and a stored revision number to reject edits made against a stale copy.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class VelratoReportStudioTemplates

    ''' <summary>
    ''' The result of FromBook: the sheet, its document kind, which report class lays it out, and
    ''' the permission resource and print scope that allowed the current actor to print it.
    ''' </summary>
    Friend NotInheritable Class Target
        Friend Sheet As Long
        Friend Kind As Long
        Friend ReportName As String
        Friend Title As String
        Friend Family As String
        Friend Resource As String
        Friend PrintScope As SilaResourceScopePredicate
    End Class

    ''' <summary>
    ''' The class only has shared members, so it is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns an empty array to non-administrators, where Resolve throws instead. Sheets the
    ''' caller may not print are skipped silently.
    ''' </summary>
    Friend Shared Function Catalog(context As VelratoReportStudioContext) As JArray
        Dim templates As New JArray()
        If Not SilaReportStudioRepository.IsAdministrator(context) Then Return templates
        SilaReportStudioService.Demand(context)
        Using sql = New SqlClient.SqlConnection(context.Source)
            sql.Open()
            Dim sheets = VelratoStoreRepository.Table(sql, Nothing,
                "SELECT * FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 ORDER BY SheetID")
            For Each sheetRow As DataRow In sheets.Rows
                Dim target = FromBook(context, sheetRow)
                If target Is Nothing Then Continue For
                Dim detail As JObject
                Try
                    detail = Read(context, target)
                Catch ex As ArgumentException
                    Continue For
                Catch ex As Xml.XmlException
                    Continue For
                End Try
                ' Builds the same shape as PublicTemplate: fields and revisions are copied up, and
                ' the raw XML and its hash are dropped from the listed item.
                Dim item = CType(detail("template"), JObject)
                item("title") = target.Title
                Dim layout = CType(item("layout"), JObject)
                item("fields") = layout("fields").DeepClone()
                item("revisions") = detail("revisions").DeepClone()
                item.Remove("layout_xml")
                item.Remove("layout_hash")
                templates.Add(item)
            Next
        End Using
        Return templates
    End Function

    ''' <summary>
    ''' Authorization gate used by every read and write path. It throws UnauthorizedAccessException
    ''' if the caller is not an administrator, if the sheet is missing or deleted, if FromBook
    ''' rejects it, or if the sheet maps to a different report name than the one requested.
    ''' </summary>
    Friend Shared Function Resolve _
            (context As VelratoReportStudioContext, reportName As String, sheet As Long) As Target
        SilaReportStudioService.Demand(context)
        If Not SilaReportStudioRepository.IsAdministrator(context) Then
            Throw New UnauthorizedAccessException("إدارة القوالب تحتاج صلاحية إدارة الصلاحيات.")
        End If
        Using sql = New SqlClient.SqlConnection(context.Source)
            sql.Open()
            Dim rows = VelratoStoreRepository.Table(sql, Nothing,
                "SELECT * FROM dbo.TblSheet WHERE SheetID=@sheet AND ISNULL(Del,0)=0", "@sheet", sheet)
            If rows.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("الدفتر غير متاح.")
            Dim target = FromBook(context, rows.Rows(0))
            If target Is Nothing OrElse target.ReportName <> reportName Then _
                Throw New UnauthorizedAccessException("قالب الدفتر غير متاح بصلاحياتك الحالية.")
            Return target
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 for a missing row, a missing column or a DBNull value, so absent settings behave
    ''' like zero in FromBook's choices.
    ''' </summary>
    Private Shared Function Number(row As DataRow, name As String) As Long
        Return If(row Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse IsDBNull(row(name)), 0L,
            Convert.ToInt64(row(name), Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Returns Nothing for any sheet the actor may not print. Document kinds outside both lists,
    ''' such as 7, are also rejected.
    ''' </summary>
    Private Shared Function FromBook(context As VelratoReportStudioContext, row As DataRow) As Target
        Dim document = Number(row, "DocumentType")
        Dim sheet = Number(row, "SheetID")
        Dim family As String
        Dim report As String
        Dim permissionKey As String
        If New Long() {8, 9, 19, 20}.Contains(document) Then
            family = "receipt"
            report = "RptEsal"
            permissionKey=SilaPermissionCatalog.ReceiptPermissionKey(document,"Print")
        ElseIf New Long() {1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18}.Contains(document) Then
            family = "invoice"
            permissionKey=SilaPermissionCatalog.DocumentPermissionKey(document,"Print")
            Dim settings = context.ProgramSnapshot.Rows(0)
            Dim paper = If(Number(settings, "PaperType") > 0, Number(settings, "PaperType") - 1,
                                   Number(row, "PaperType"))
            ' A global ShowAlbaad of 1 forces the Cysarex layout for every book; otherwise the
            ' book decides.
            Dim page = If(Number(settings, "ShowAlbaad") = 1, 1, Number(row, "ShowAlbaad"))
            report = If(paper = 2, "RptFatoraReceipt",
                            If(page = 1, "RptFatora_Cysarex", "RptFatora"))
        Else
            Return Nothing
        End If
        ' Requires a non-empty permission key that grants execute to the subject.
        If String.IsNullOrWhiteSpace(permissionKey) OrElse
           Not SilaPermissionEvaluator.EvaluateFor(context.Subject, permissionKey, False).ExecuteAllowed Then Return Nothing
        Dim definition = SilaPermissionCatalog.Find(permissionKey)
        If definition Is Nothing Then Return Nothing
        Dim printScope = SilaPermissionEvaluator.ResourceScopePredicateFor(context.Subject,definition.ResourceKey, "Print")
        ' The print scope must be computed for this same actor. Otherwise the sheet is treated as
        ' unavailable.
        If printScope.Failed OrElse printScope.BoundUserNo <> context.Actor Then 
            Return Nothing
        End If
        ' A restricted scope admits the sheet only if at least one of its branches lists this
        ' SheetID among its assigned books.
        If Not printScope.Unrestricted AndAlso
           Not printScope.Branches.Any(Function(branch) branch.AssignedBooks.Contains(sheet)) Then
            Return Nothing
        End If
        Return New Target With {
            .Sheet = sheet,
            .Kind = document,
            .Family = family,
            .ReportName = report,
            .Title = Convert.ToString(row("SheetName"), Globalization.CultureInfo.InvariantCulture),
            .Resource = definition.ResourceKey,
            .PrintScope = printScope
        }
    End Function

    ''' <summary>
    ''' Returns the whole template_get response, which includes the revisions, with
    ''' template.layout_xml normalized to Base64 and a layout projection added. Pass a historical
    ''' value to load that revision instead of the current one.
    ''' </summary>
    Friend Shared Function Read _
            (context As VelratoReportStudioContext, target As Target,
             Optional historical As Long? = Nothing) As JObject
        Dim request = New JObject From {
            {"report_name", target.ReportName},
            {"sheet_id", target.Sheet}
        }
        If historical.HasValue Then request("revision") = historical.Value
        Dim response = SilaReportStudioRepository.Execute(context, "template_get", request, Guid.Empty)
        Dim template = CType(response("template"), JObject)
        Dim encoded = CStr(template("layout_xml"))
        Dim bytes As Byte()
        ' An empty stored layout means the report class's default design is used, serialized with
        ' its default parameter values.
        If String.IsNullOrEmpty(encoded) Then
            Using report = Factory(target.ReportName)
                bytes = SerializeClean(report)
            End Using
        Else
            bytes = Convert.FromBase64String(encoded)
        End If
        ' The bytes are passed to SilaReportStudioTemplateXml.Read before being returned. Any
        ' exception it raises propagates, which Catalog partly catches.
        SilaReportStudioTemplateXml.Read(bytes)
        template("layout_xml") = Convert.ToBase64String(bytes)
        template("layout") = SilaReportStudioTemplateXml.Projection(bytes)
        Return response
    End Function

    ''' <summary>
    ''' Optimistic concurrency: the payload must carry the revision it was edited from. Any other
    ''' value throws DBConcurrencyException before anything is written.
    ''' </summary>
    Friend Shared Function Save _
            (context As VelratoReportStudioContext, payload As JObject, request As Guid) As JObject
        Dim target = Resolve(context, CStr(payload("report_name")), payload.Value(Of Long)("sheet_id"))
        ' A repeated request Guid returns the current template without patching again.
        If MutationAlreadyApplied(context, target, request) Then Return PublicResult(context,target)
        Dim template = CType(Read(context, target)("template"), JObject)
        If template.Value(Of Long)("revision") <> payload.Value(Of Long)("revision") Then
            Throw New DBConcurrencyException("تغير القالب؛ افتح الإصدار الحالي أولًا.")
        End If
        Dim layout = TryCast(payload("layout"), JObject)
        ' The layout edits are patched onto the currently stored bytes, not onto a copy sent by
        ' the client.
        Dim patched = SilaReportStudioTemplateXml.Patch(Convert.FromBase64String(CStr(template("layout_xml"))), layout)
        Return SaveBytes(context, target, patched, template.Value(Of Long)("revision"), CStr(template("layout_hash")), request)
    End Function

    ''' <summary>
    ''' Also called by Restore, so it re-runs Resolve to authorize the caller itself. It sends the
    ''' expected revision and hash so the repository can detect a concurrent write.
    ''' </summary>
    Friend Shared Function SaveBytes _
            (context As VelratoReportStudioContext, target As Target, bytes() As Byte, expectedRevision As Long,
             expectedHash As String, request As Guid) As JObject
        Resolve(context, target.ReportName, target.Sheet)
        SilaReportStudioTemplateXml.Read(bytes)
        Dim envelope = New JObject From {
            {"report_name", target.ReportName},
            {"sheet_id", target.Sheet},
            {"revision", expectedRevision},
            {"expected_layout_hash", expectedHash},
            {"layout_xml", Convert.ToBase64String(bytes)},
            {"layout", SilaReportStudioTemplateXml.Projection(bytes)}
        }
        ' An expectation of revision 0 with an empty hash sends the factory default layout along
        ' as original_layout_xml.
        If expectedRevision = 0 AndAlso String.IsNullOrEmpty(expectedHash) Then
            Using report = Factory(target.ReportName)
                envelope("original_layout_xml") = Convert.ToBase64String(SerializeClean(report))
            End Using
        End If
        SilaReportStudioRepository.Execute(context, "template_save", envelope, request)
        ' Cached layouts in the designer form are cleared after a save so the next load uses the
        ' new layout.
        FrmReportsDesigner.ClearLayoutCache()
        Return PublicResult(context, target)
    End Function

    ''' <summary>
    ''' Strict input check: only report_name, sheet_id and revision keys are allowed. Any other key
    ''' throws ArgumentException.
    ''' </summary>
    Friend Shared Function PublicRead _
            (context As VelratoReportStudioContext, payload As JObject) As JObject
        If payload Is Nothing OrElse
           payload.Properties().Any(Function(prop) _
               Not {"report_name", "sheet_id", "revision"}.Contains(prop.Name)) Then
            Throw New ArgumentException("طلب القالب غير صالح.")
        End If
        Dim sheetValue = payload("sheet_id")
        Dim sheet As Long
        ' sheet_id may be a JSON integer or a string of plain digits. NumberStyles.None rejects
        ' signs and spaces, so "12" passes, while "-3", " 12" and "0" all throw.
        If payload("report_name") Is Nothing OrElse
           payload("report_name").Type <> JTokenType.String OrElse
           sheetValue Is Nothing OrElse
           (sheetValue.Type <> JTokenType.Integer AndAlso sheetValue.Type <> JTokenType.String) OrElse
           Not Long.TryParse(CStr(sheetValue), Globalization.NumberStyles.None,
                             Globalization.CultureInfo.InvariantCulture, sheet) OrElse sheet <= 0 Then
            Throw New ArgumentException("دفتر القالب غير صالح.")
        End If
        Dim revision As Long? = New Long?()
        ' When revision is present it must be a non-negative JSON integer. When it is absent, the
        ' current revision is read.
        If payload("revision") IsNot Nothing Then
            If payload("revision").Type <> JTokenType.Integer OrElse payload.Value(Of Long)("revision") < 0 Then 
                Throw New ArgumentException("إصدار القالب غير صالح.")
            End If
            revision = payload.Value(Of Long)("revision")
        End If
        Dim target = Resolve(context, CStr(payload("report_name")), sheet)
        Dim stored = Read(context, target, revision)
        Dim template = PublicTemplate(target, stored)
        Return New JObject From {
            {"template", template}, {"revisions", stored("revisions").DeepClone()}
        }
    End Function

    ''' <summary>
    ''' Works on a deep clone, so the stored response keeps layout_xml and layout_hash for the
    ''' caller.
    ''' </summary>
    Private Shared Function PublicTemplate(target As Target, stored As JObject) As JObject
        Dim template = CType(stored("template").DeepClone(), JObject)
        template("title") = target.Title
        template("fields") = template("layout")("fields").DeepClone()
        template("revisions") = stored("revisions").DeepClone()
        template.Remove("layout_xml")
        template.Remove("layout_hash")
        Return template
    End Function

    ''' <summary>
    ''' Reads the template again after a change, so the result reflects what is now stored.
    ''' </summary>
    Friend Shared Function PublicResult(context As VelratoReportStudioContext, target As Target) As JObject
        Return New JObject From {
            {"report", PublicTemplate(target, Read(context, target))}
        }
    End Function

    ''' <summary>
    ''' Restoring saves an older revision's layout as a new save. The concurrency check uses
    ''' expected_revision, while revision names the historical version to copy.
    ''' </summary>
    Friend Shared Function Restore _
            (context As VelratoReportStudioContext, payload As JObject, request As Guid) As JObject
        Dim target = Resolve(context, CStr(payload("report_name")), payload.Value(Of Long)("sheet_id"))
        If MutationAlreadyApplied(context, target, request) Then Return PublicResult(context,target)
        Dim current = CType(Read(context, target)("template"), JObject)
        If current.Value(Of Long)("revision") <> payload.Value(Of Long)("expected_revision") Then
            Throw New DBConcurrencyException("تغير القالب؛ حدّث الإصدار قبل الاستعادة.")
        End If
        Dim historical = CType(Read(context, target, payload.Value(Of Long)("revision"))("template"), JObject)
        ' The current revision and hash are the expectation, so the restore fails if another save
        ' lands in between.
        Return SaveBytes(context, target, Convert.FromBase64String(CStr(historical("layout_xml"))),
                         current.Value(Of Long)("revision"), CStr(current("layout_hash")), request)
    End Function

    ''' <summary>
    ''' Guid.Empty means the caller supplied no idempotency key, so the change is always applied.
    ''' </summary>
    Private Shared Function MutationAlreadyApplied _
            (context As VelratoReportStudioContext, target As Target, request As Guid) As Boolean
        If request = Guid.Empty Then Return False
        Dim query = New JObject From
            {{"action", "template_save"}, {"report_name", target.ReportName}, {"sheet_id", target.Sheet}}
        ' Asks the repository whether a template_save with this request Guid was already recorded
        ' for this report and sheet.
        Return SilaReportStudioRepository.Execute(context, "mutation_get", query, request).Value(Of Boolean)("found")
    End Function

    ''' <summary>
    ''' Only these four report classes are registered. Any other name throws ArgumentException,
    ''' which also applies to SerializeClean through report.GetType().Name.
    ''' </summary>
    Friend Shared Function Factory(reportName As String) As DevExpress.XtraReports.UI.XtraReport
        Select Case reportName
            Case "RptFatora"
                Return New RptFatora()
            Case "RptFatora_Cysarex"
                Return New RptFatora_Cysarex()
            Case "RptFatoraReceipt"
                Return New RptFatoraReceipt()
            Case "RptEsal"
                Return New RptEsal()
            Case Else
                Throw New ArgumentException("مصمم القالب غير مسجل.")
        End Select
    End Function

    ''' <summary>
    ''' Serializes the layout with every parameter reset to the value a freshly constructed report
    ''' of the same type holds, so runtime values are not saved into the template. A parameter with
    ''' no match in the fresh report is saved as Nothing.
    ''' </summary>
    Friend Shared Function SerializeClean _
            (report As DevExpress.XtraReports.UI.XtraReport) As Byte()
        Dim values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
            values(parameter.Name) = parameter.Value
        Next
        Using clean = Factory(report.GetType().Name)
            Try
                For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
                    Dim match = clean.Parameters.Cast(Of DevExpress.XtraReports.Parameters.Parameter)() _
                        .FirstOrDefault(Function(value) value.Name = parameter.Name)
                    parameter.Value = If(match Is Nothing, Nothing, match.Value)
                Next
                Using stream As New IO.MemoryStream()
                    VelratoReportDesignDataSource.SaveLayoutWithoutDesignSource(report, stream)
                    Return stream.ToArray()
                End Using
            Finally
                For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
                    parameter.Value = values(parameter.Name)
                Next
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Loads a stored layout into a live report without losing its runtime state. The data source,
    ''' parameter values and the names of hidden named controls are captured first.
    ''' </summary>
    Friend Shared Sub ApplyForPreview(report As DevExpress.XtraReports.UI.XtraReport, xml() As Byte)
        SilaReportStudioTemplateXml.Read(xml)
        Dim dataSource = report.DataSource
        Dim parameters As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Dim designControls = ReportControls(report) _
            .Where(Function(control) Not control.Visible AndAlso control.Name <> "") _
            .Select(Function(control) control.Name).ToList()
        For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
            parameters(parameter.Name) = parameter.Value
        Next
        ' Applying the XML can replace controls and parameters, so the data source is reattached
        ' and previously hidden controls are looked up again by name and hidden.
        FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, xml)
        report.DataSource = dataSource
        For Each name In designControls
            Dim control = report.FindControl(name, True)
            If control IsNot Nothing Then control.Visible = False
        Next
        ' Only parameters whose names still exist after the layout change get their earlier values
        ' back.
        For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
            If parameters.ContainsKey(parameter.Name) Then parameter.Value = parameters(parameter.Name)
        Next
    End Sub

    ''' <summary>
    ''' Flattens every control depth-first, band by band. It descends into detail report bands so
    ''' that controls inside nested reports are included.
    ''' </summary>
    Private Shared Function ReportControls _
            (report As DevExpress.XtraReports.UI.XtraReportBase) As List(Of DevExpress.XtraReports.UI.XRControl)
        Dim result As New List(Of DevExpress.XtraReports.UI.XRControl)()
        For Each band As DevExpress.XtraReports.UI.Band In report.Bands
            For Each control As DevExpress.XtraReports.UI.XRControl In band.Controls
                AddControls(control, result)
            Next
            If TypeOf band Is DevExpress.XtraReports.UI.DetailReportBand Then
                result.AddRange(ReportControls(CType(band, DevExpress.XtraReports.UI.DetailReportBand)))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds the control before its children, so a parent always precedes its descendants in the
    ''' list.
    ''' </summary>
    Private Shared Sub AddControls _
            (control As DevExpress.XtraReports.UI.XRControl, result As List(Of DevExpress.XtraReports.UI.XRControl))
        result.Add(control)
        For Each child As DevExpress.XtraReports.UI.XRControl In control.Controls
            AddControls(child, result)
        Next
    End Sub

End Class
