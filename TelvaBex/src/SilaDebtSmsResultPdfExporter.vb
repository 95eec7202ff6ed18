' Builds a PDF summary of a debt SMS send run. Export checks the input, has BuildReport turn the
' counts and per-message log rows into a generic table report, and passes it to
' SilaPdfResultExporter. It then confirms that the document really exists on disk. Every outcome
' is logged through SilaAiRuntimeLogger. Callers get Nothing for a null input, a missing file or
' any exception, so they must treat Nothing as "no PDF".
Imports System.Globalization

''' <summary>
''' مصدّر PDF توحيدي لنتائج إرسال رسائل المديونين.
''' </summary>
Public NotInheritable Class SilaDebtSmsResultPdfExporter
    ''' <summary>
    ''' The private constructor blocks instantiation, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' ينشئ PDF توحيدي لنتيجة إرسال المديونين عبر SilaPdfResultExporter.
    ''' </summary>
    Public Shared Function Export(
        sendResult As VelratoSmsSendResult,
        Optional logContext As SilaAiLogContext = Nothing
    ) As SilaPdfExportResult

        ' A null input returns Nothing without logging anything, unlike the other failure paths.
        If sendResult Is Nothing Then
            Return Nothing
        End If

        Try
            Dim report As SilaGenericTableReport = BuildReport(sendResult)
            Dim result As SilaPdfExportResult = SilaPdfResultExporter.Export(report, logContext)

            ' A result only counts as success when a path was returned and a file exists at that
            ' path. Otherwise a failure event is logged with the four counts, and the same Nothing
            ' is returned as for an exception.
            If result Is Nothing OrElse
               String.IsNullOrWhiteSpace(result.DocumentPath) OrElse
               Not IO.File.Exists(result.DocumentPath) Then

                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "DEBT_SMS_RESULT_PDF_FAILED",
                    B("2KrYudiw2LEg2KrZiNmE2YrYryDZhdmE2YEg2KrZgtix2YrYsSDZhtiq2YrYrNipINil2LHYs9in2YQg2YXYt9in2YTYqNin2Kog2KfZhNiv2YrZiNmGIFNNUy4="),
                    New Generic.Dictionary(Of String, Object) From {
                        {"total_count", sendResult.TotalCount},
                        {"sent_count", sendResult.SentCount},
                        {"skip_count", sendResult.SkipCount},
                        {"error_count", sendResult.ErrorCount}
                    })

                Return Nothing
            End If

            ' The ready event repeats the four counts and also records the document path.
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "DEBT_SMS_RESULT_PDF_READY",
                B(""),
                New Generic.Dictionary(Of String, Object) From {
                    {"document_path", result.DocumentPath},
                    {"total_count", sendResult.TotalCount},
                    {"sent_count", sendResult.SentCount},
                    {"skip_count", sendResult.SkipCount},
                    {"error_count", sendResult.ErrorCount}
                })

            Return result

        Catch ex As Exception
            ' Any exception from building or exporting is swallowed here. It is logged with its
            ' message, and the method returns Nothing.
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "DEBT_SMS_RESULT_PDF_FAILED",
                B("2KrYudiw2LEg2KrZiNmE2YrYryDZhdmE2YEg2KrZgtix2YrYsSDZhtiq2YrYrNipINil2LHYs9in2YQg2YXYt9in2YTYqNin2Kog2KfZhNiv2YrZiNmGIFNNUy4="),
                New Generic.Dictionary(Of String, Object) From {
                    {"total_count", sendResult.TotalCount},
                    {"sent_count", sendResult.SentCount},
                    {"skip_count", sendResult.SkipCount},
                    {"error_count", sendResult.ErrorCount},
                    {"exception_message", If(ex Is Nothing, "", ex.Message)}
                })

            Return Nothing
        End Try
    End Function

    ' ══════════════════════════════════════════════════════════════════
    '  بناء التقرير
    ' ══════════════════════════════════════════════════════════════════

    Private Shared Function BuildReport(sendResult As VelratoSmsSendResult) As SilaGenericTableReport
        ' The file name carries a timestamp down to the second in invariant culture, so two
        ' exports in the same second produce the same name. ExecutedAt reads the clock separately
        ' from the file name.
        Dim report As New SilaGenericTableReport() With {
            .Title = B("2KrZgtix2YrYsSDYpdix2LPYp9mEINmF2LfYp9mE2KjYp9iqINin2YTYr9mK2YjZhiBTTVM="),
            .Caption = B("2KrZgtix2YrYsSDZhtiq2YrYrNipINil2LHYs9in2YQg2YXYt9in2YTYqNin2Kog2KfZhNiv2YrZiNmGIFNNUw=="),
            .FileName = "debt_sms_result_" & DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = DateTime.Now,
            .UseGrayHeader = True,
            .FooterTitle = B("2YXZhNiu2LUg2YbYqtmK2KzYqSDYpdix2LPYp9mEINmF2LfYp9mE2KjYp9iqINin2YTYr9mK2YjZhiBTTVM=")
        }

        ' The summary lines come in a fixed order: sent, skipped, errors, total. Counts use
        ' invariant culture, so digits and formatting do not change with the user's locale.
        report.MetadataLines.Add(B("") & ": " & sendResult.SentCount.ToString(CultureInfo.InvariantCulture))
        report.MetadataLines.Add(B("2KPYsdmC2KfZhSDYutmK2LEg2LXYp9mE2K3YqQ==") & ": " & sendResult.SkipCount.ToString(CultureInfo.InvariantCulture))
        report.MetadataLines.Add(B("2KPYrti32KfYoSDYpdix2LPYp9mE") & ": " & sendResult.ErrorCount.ToString(CultureInfo.InvariantCulture))
        report.MetadataLines.Add(B("") & ": " & sendResult.TotalCount.ToString(CultureInfo.InvariantCulture))

        ' The four columns must stay in the same order as the cells built below: status, account,
        ' mobile, note. Their widths add up to 115 + 230 + 125 + 300 = 770.
        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = "status",
            .Caption = B(""),
            .Alignment = "center",
            .Width = 115
        })

        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = "account",
            .Caption = B("2KfZhNit2LPYp9io"),
            .Alignment = "right",
            .Width = 230
        })

        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = "mobile",
            .Caption = B(""),
            .Alignment = "center",
            .Width = 125
        })

        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = "note",
            .Caption = B(""),
            .Alignment = "right",
            .Width = 300
        })

        ' A null LogRows list adds no rows, and null entries inside it are skipped.
        If sendResult.LogRows IsNot Nothing Then
            For Each logRow As VelratoSmsSendLogRow In sendResult.LogRows
                If logRow Is Nothing Then Continue For

                ' The account column is filled from TreeName. Every cell is passed through Clean,
                ' so a null value becomes a trimmed empty string before formatting.
                report.Rows.Add(New SilaGenericTableRow With {
                    .Cells = New Generic.List(Of String) From {
                        Clean(logRow.StatusText),
                        Clean(logRow.TreeName),
                        Clean(logRow.MobileNo),
                        Clean(logRow.Note)
                    },
                    .RowKind = DetermineRowKind(logRow)
                })
            Next
        End If

        ' When no rows were added, a single placeholder row keeps the table from being empty.
        If report.Rows.Count = 0 Then
            report.Rows.Add(New SilaGenericTableRow With {
                .Cells = New Generic.List(Of String) From {"-", "-", "-", B("")},
                .RowKind = "item_detail"
            })
        End If

        ' The placeholder is counted here, so an empty run reports 1 rather than 0.
        report.SourceRowCount = report.Rows.Count

        ' The footer repeats the summary counts. Only the sent count is highlighted.
        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = B(""),
            .ValueText = sendResult.SentCount.ToString(CultureInfo.InvariantCulture),
            .ValueKind = "number",
            .Highlight = True
        })

        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = B("2KPYsdmC2KfZhSDYutmK2LEg2LXYp9mE2K3YqQ=="),
            .ValueText = sendResult.SkipCount.ToString(CultureInfo.InvariantCulture),
            .ValueKind = "number"
        })

        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = B("2KPYrti32KfYoSDYpdix2LPYp9mE"),
            .ValueText = sendResult.ErrorCount.ToString(CultureInfo.InvariantCulture),
            .ValueKind = "number"
        })

        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = B("2KXYrNmF2KfZhNmKINin2YTYs9is2YTYp9iq"),
            .ValueText = sendResult.TotalCount.ToString(CultureInfo.InvariantCulture),
            .ValueKind = "number"
        })

        Return report
    End Function

    ' ══════════════════════════════════════════════════════════════════
    '  تصنيف نوع الصف
    ' ══════════════════════════════════════════════════════════════════

    Private Shared Function DetermineRowKind(logRow As VelratoSmsSendLogRow) As String
        ' BuildReport already skips null rows, so this branch only guards direct calls.
        If logRow Is Nothing Then
            Return "normal"
        End If

        ' IsSuccess wins over the status text, so a successful row is "matched" whatever its text
        ' says.
        If logRow.IsSuccess Then
            Return "matched"
        End If

        ' The status is normalized as Arabic text and lowercased in invariant culture, with null
        ' treated as empty. The substring checks that follow run in order, and the first match
        ' decides the kind.
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(logRow.StatusText, "")).ToLowerInvariant()

        If normalized.Contains(B("2LHZgtmFINi62YrYsSDYtdin2YTYrQ==")) Then
            Return "balance_difference"
        End If

        ' This test only runs when the balance check above did not match.
        If normalized.Contains(B("")) Then
            Return "amount_difference"
        End If

        ' A row that is neither a success nor matched by either check falls back to "item_detail",
        ' the same kind the placeholder row uses.
        Return "item_detail"
    End Function

    ' ══════════════════════════════════════════════════════════════════
    '  أدوات مساعدة
    ' ══════════════════════════════════════════════════════════════════

    Private Shared Function Clean(value As String) As String
        ' The value is trimmed before it reaches the formatter, and Nothing is passed as the
        ' formatter's second argument.
        Return SilaResultFormatter.NormalizeOutgoingText(If(value, "").Trim(), Nothing)
    End Function

    ''' <summary>
    ''' Decodes a Base64 string as UTF-8 text for the captions and log messages.
    ''' </summary>
    Private Shared Function B(value As String) As String
        ' Blank input, or text that is not valid Base64, yields an empty string instead of
        ' throwing, so a bad caption never aborts the report.
        If String.IsNullOrWhiteSpace(value) Then Return ""
        Try
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(value))
        Catch
            Return ""
        End Try
    End Function
End Class
