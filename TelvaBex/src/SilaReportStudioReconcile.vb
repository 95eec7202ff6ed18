' Assigns a badge to a report definition based on its source kind, and builds a short
' reconciliation note that compares an analysis run's plain sums with official totals for the same
' period. Line reads the provenance block written by SilaReportStudioAnalysis.Run and matches each
' plain sum against the References table by pack and measure. It then sums the matching output
' column and asks Official for the reference total, which Official gets by building and running a
' semantic draft. Sentence turns each pair of totals into a match, zero-official or
' percentage-coverage sentence. Failures other than cancellation are logged and give an empty
' note.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaReportStudioReconcile

    Friend Const BadgeOfficial As String = "تقرير سيلا رسمي"
    Friend Const BadgeVerified As String = "من بيانات سيلا الموثقة"
    Friend Const BadgeAnalysis As String = "تحليل حر"

    ' One declared line of truth: which measure of which pack must equal which
    ' official summary.
    Private NotInheritable Class Reference
        ''' <summary>
        ''' Kinds lists the document_type values that count toward the official total; Nothing means
        ''' every row counts.
        ''' </summary>
        Friend Pack, Measure, Dataset, Column, Label As String
        Friend Kinds() As Integer
    End Class

    ''' <summary>
    ''' Lookup takes the first entry whose pack and measure both match, so each pack and measure
    ''' pair needs to be unique. Journal lines therefore appear twice, once for debit and once for
    ''' credit.
    ''' </summary>
    Private Shared ReadOnly References() As Reference = {
        New Reference With {.Pack = "sales_invoices", .Measure = "net_base_signed",
                            .Dataset = "invoice_headers", .Column = "signed_base_net_total",
                            .Kinds = {1, 3}, .Label = "صافي المبيعات الرسمي"},
        New Reference With {.Pack = "purchase_invoices", .Measure = "net_base_signed",
                            .Dataset = "invoice_headers", .Column = "signed_base_net_total",
                            .Kinds = {2, 4}, .Label = "صافي المشتريات الرسمي"},
        New Reference With {.Pack = "receipts", .Measure = "amount_base",
                            .Dataset = "receipt_headers", .Column = "base_amount",
                            .Kinds = {8, 9}, .Label = "مجموع سندات القبض والدفع الرسمي"},
        New Reference With {.Pack = "journal_lines", .Measure = "debit",
                            .Dataset = "journal_lines", .Column = "debit",
                            .Kinds = Nothing, .Label = "مدين القيود الرسمي"},
        New Reference With {.Pack = "journal_lines", .Measure = "credit",
                            .Dataset = "journal_lines", .Column = "credit",
                            .Kinds = Nothing, .Label = "دائن القيود الرسمي"}}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A missing definition, a missing source.kind or any unknown kind all get the analysis badge.
    ''' </summary>
    Friend Shared Function Badge(definition As JObject) As String
        Select Case If(definition Is Nothing, "", If(definition.SelectToken("source.kind")?.ToString(), ""))
            Case "catalog" : Return BadgeOfficial
            Case "semantic" : Return BadgeVerified
            Case Else : Return BadgeAnalysis
        End Select
    End Function

    ' At most two sentences comparing the plain sums of an analysis result with
    ' an official run over the same period. Only pack measures declared in
    ' References are compared.
    Friend Shared Function Line(context As VelratoReportStudioContext,
                                run As VelratoReportRunResult,
                                token As System.Threading.CancellationToken) As String
        Try
            ' Each precondition failure returns an empty string, meaning no reconciliation note.
            If context Is Nothing OrElse run Is Nothing OrElse Not run.Ok OrElse
                    run.PreviewJson Is Nothing OrElse run.OutputTable Is Nothing Then Return ""
            Dim previewBody = TryCast(run.PreviewJson("preview"), JObject)
            Dim provenance = If(previewBody Is Nothing, Nothing,
                                TryCast(previewBody("provenance"), JObject))
            If provenance Is Nothing OrElse
                    Not provenance.Value(Of Boolean?)("analysis").GetValueOrDefault(False) Then Return ""
            ' A missing single_pack flag counts as false, while a missing complete flag counts as
            ' complete.
            If Not provenance.Value(Of Boolean?)("single_pack").GetValueOrDefault(False) OrElse
                    Not previewBody.Value(Of Boolean?)("complete").GetValueOrDefault(True) Then Return ""
            Dim plainSums = TryCast(provenance("plain_sums"), JArray)
            If plainSums Is Nothing Then Return ""
            ' A JSON null date reads as Nothing, and Official then leaves that bound out of its
            ' params.
            Dim fromText = provenance.Value(Of String)("date_from")
            Dim toText = provenance.Value(Of String)("date_to")
            Dim sentences As New List(Of String)
            For Each plain As JObject In plainSums.OfType(Of JObject)()
                Dim resultColumn = plain.Value(Of String)("column")
                ' Pack and measure are compared with case-sensitive string equality.
                Dim entry = References.FirstOrDefault(
                    Function(r) r.Pack = plain.Value(Of String)("pack") AndAlso
                                r.Measure = plain.Value(Of String)("measure"))
                If entry Is Nothing OrElse resultColumn Is Nothing OrElse
                        Not run.OutputTable.Columns.Contains(resultColumn) Then Continue For
                token.ThrowIfCancellationRequested()
                ' No official total, for example after a failed or incomplete run, skips the entry
                ' without producing a sentence.
                Dim officialTotal = Official(context, entry, fromText, toText, token)
                If officialTotal Is Nothing Then Continue For
                ' Null cells are skipped; a non-numeric cell makes Convert.ToDecimal throw, and
                ' the outer catch then drops the whole note.
                Dim shown = run.OutputTable.AsEnumerable().
                    Where(Function(row) Not row.IsNull(resultColumn)).
                    Sum(Function(row) Convert.ToDecimal(row(resultColumn),
                                                         System.Globalization.CultureInfo.InvariantCulture))
                sentences.Add(Sentence(entry.Label, shown, officialTotal.Value))
                ' Only produced sentences count toward the limit of two, so skipped entries do not
                ' use up a slot.
                If sentences.Count = 2 Then Exit For
            Next
            Return String.Join(vbLf, sentences)
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Reconcile", "", Nothing)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Equal totals give a match sentence. A zero official total avoids dividing by zero and uses a
    ''' shortened label. Otherwise the result is shown as a percentage of the official total.
    ''' </summary>
    Private Shared Function Sentence(label As String, shown As Decimal, officialTotal As Decimal) As String
        Dim period = "للفترة"
        If shown = officialTotal Then
            Return "يطابق " & label & " " & period & " (" &
                   SilaReportStudioNarrative.FormatNumber(officialTotal) & ")."
        ElseIf officialTotal = 0 Then
            Return "الرقم الرسمي " & label.Replace(" الرسمي", "") & " " & period &
                   " صفر، ومجموع هذه النتيجة " & SilaReportStudioNarrative.FormatNumber(shown) & "."
        End If
        ' Example: shown 1 against an official 3 gives 33.333…, rounded away from zero to 33.3.
        ' Signed measures can make the percentage negative.
        Dim percent = Math.Round(shown * 100D / officialTotal, 1, MidpointRounding.AwayFromZero)
        Return "يغطي " & SilaReportStudioNarrative.FormatNumber(percent) & "٪ من " &
               label & " " & period & " (" & SilaReportStudioNarrative.FormatNumber(officialTotal) & ")."
    End Function

    Private Shared Function Official(context As VelratoReportStudioContext,
                                     entry As Reference,
                                     fromText As String,
                                     toText As String,
                                     token As System.Threading.CancellationToken) As Decimal?
        Dim parameters = New JObject
        ' Blank date texts are left out of params entirely rather than sent as empty values.
        If Not String.IsNullOrWhiteSpace(fromText) Then parameters("date_from") = fromText
        If Not String.IsNullOrWhiteSpace(toText) Then parameters("date_to") = toText
        Dim columns = New JArray(New JObject(New JProperty("key", entry.Column)))
        ' The document_type column is requested only when a Kinds filter needs it for filtering
        ' the rows below.
        If entry.Kinds IsNot Nothing Then columns.Add(New JObject(New JProperty("key", "document_type")))
        Dim draft = New JObject(
            New JProperty("v", 1),
            New JProperty("title", "مطابقة"),
            New JProperty("source", New JObject(
                New JProperty("kind", "semantic"),
                New JProperty("dataset_id", entry.Dataset),
                New JProperty("params", parameters))),
            New JProperty("columns", columns))
        ' The reference total comes from a normal studio run of a semantic draft for the entry's
        ' dataset, with the entry's column as the only measured column.
        Dim totalRun = SilaReportStudio.Run(context, draft, token)
        If totalRun Is Nothing OrElse Not totalRun.Ok OrElse
                totalRun.RawTable Is Nothing OrElse
                Not totalRun.RawTable.Columns.Contains(entry.Column) Then Return Nothing
        Dim previewBody = TryCast(totalRun.PreviewJson("preview"), JObject)
        ' A preview flagged as not complete would give a partial sum, so no comparison is made.
        If previewBody IsNot Nothing AndAlso
                Not previewBody.Value(Of Boolean?)("complete").GetValueOrDefault(True) Then Return Nothing
        Dim rows = totalRun.RawTable.AsEnumerable()
        If entry.Kinds IsNot Nothing Then
            rows = rows.Where(Function(row) entry.Kinds.Contains(Convert.ToInt32(row("document_type"), System.Globalization.CultureInfo.InvariantCulture)))
        End If
        ' Null cells are skipped, and the total is the sum of the remaining rows after any
        ' document_type filter.
        Return rows.Where(Function(row) Not row.IsNull(entry.Column)).Sum(
            Function(row) Convert.ToDecimal(row(entry.Column), System.Globalization.CultureInfo.InvariantCulture))
    End Function

End Class
