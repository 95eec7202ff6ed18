' Decides whether an incoming chat message is a request for help and builds the replies sent back
' for one. IsHelpRequest first compares the trimmed, lowercased text with fixed commands, then
' normalizes it and checks it against a list of Base64-encoded phrases, both for equality and as
' substrings. BuildHelpResponses returns two responses: a short text, then either an exported PDF
' guide or a fallback text when the export gives nothing usable. NormalizeForMatch runs on both
' the input and every phrase, so the two sides of each comparison have the same form.
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoBotHelpService

    Private Sub New()
    End Sub

    Public Shared Function IsHelpRequest(ByVal text As String) As Boolean
        ' A Nothing input is treated as empty, so the method returns False instead of throwing.
        Dim source As String = If(text, "").Trim()
        If source = "" Then
            Return False
        End If

        Dim raw As String = source.ToLowerInvariant()

        Select Case raw
            ' These commands are matched on the raw lowercased text, before NormalizeForMatch is
            ' applied.
            Case "?", S("061F"), "/help", "help", "training", "instructions", "examples"
                Return True
        End Select

        Dim normalized As String = NormalizeForMatch(source)
        ' If normalization leaves nothing, no phrase comparison is attempted.
        If normalized = "" Then
            Return False
        End If

        For Each phrase As String In {
            T(""),
            T(""),
            T(""),
            T(""),
            T("2KrYudmE2YrZhdin2Ko="),
            T(""),
            T("2KPZhdir2YTYqQ=="),
            T("2YPZitmBINin2LPYqtiu2K/ZhSDYp9mE2KjZiNiq"),
            T("2YPZitmBINin2LPYqti52YXZhCDYp9mE2KjZiNiq")
        }
            ' Each phrase is normalized the same way as the input, so letter variants that
            ' NormalizeForMatch unifies still compare equal.
            If normalized = NormalizeForMatch(phrase) Then
                Return True
            End If
        Next

        ' These substring checks let a longer message that contains one of these phrases still
        ' count as a help request.
        If normalized.Contains(NormalizeForMatch(T(""))) Then Return True
        If normalized.Contains(NormalizeForMatch(T(""))) Then Return True
        If normalized.Contains(NormalizeForMatch(T("2YPZitmBINin2LPYqtiu2K/ZhSDYp9mE2KjZiNiq"))) Then Return True
        If normalized.Contains(NormalizeForMatch(T("2YPZitmBINin2LPYqti52YXZhCDYp9mE2KjZiNiq"))) Then Return True

        Return False
    End Function

    Public Shared Function BuildHelpResponses(
        ByVal isAuthenticated As Boolean,
        Optional ByVal sessionUserName As String = "",
        Optional ByVal logContext As SilaAiLogContext = Nothing
    ) As List(Of TelegramResponse)

        Dim result As New List(Of TelegramResponse)()

        result.Add(New TelegramResponse() With {
            .Text = VelratoBotUsageGuideCatalog.BuildShortMessage(isAuthenticated, sessionUserName),
            .ParseMode = Telegram.Bot.Types.Enums.ParseMode.None
        })

        Dim guidePdf As TelegramResponse =
            BuildFullGuidePdfResponse(isAuthenticated, sessionUserName, logContext)

        ' A response without a document path counts as a failed export, so the user still gets the
        ' guide content as plain text.
        If guidePdf IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(guidePdf.DocumentPath) Then
            result.Add(guidePdf)
        Else
            result.Add(New TelegramResponse() With {
                .Text = VelratoBotUsageGuideCatalog.BuildFallbackText(isAuthenticated, sessionUserName),
                .ParseMode = Telegram.Bot.Types.Enums.ParseMode.None
            })
        End If

        Return result
    End Function

    Private Shared Function BuildFullGuidePdfResponse(
        ByVal isAuthenticated As Boolean,
        ByVal sessionUserName As String,
        ByVal logContext As SilaAiLogContext
    ) As TelegramResponse

        ' An exception from building or exporting the report is logged and turned into Nothing, so
        ' BuildHelpResponses falls back to the text reply.
        Try
            Dim pdfResult As SilaPdfExportResult =
                SilaPdfResultExporter.Export(
                    VelratoBotUsageGuideCatalog.BuildReport(isAuthenticated, sessionUserName),
                    logContext
                )

            If pdfResult Is Nothing OrElse String.IsNullOrWhiteSpace(pdfResult.DocumentPath) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent(
                    "HELP_PDF_NOT_GENERATED",
                    "تعذر توليد ملف دليل استخدام بوت سيلا.",
                    Nothing
                )
                Return Nothing
            End If

            ' The reply is sent as a document with the guide title as its caption, so its text is
            ' left empty.
            Return New TelegramResponse() With {
                .Text = "",
                .DocumentPath = pdfResult.DocumentPath,
                .DocumentCaption = VelratoBotUsageGuideCatalog.GuideTitle,
                .DocumentFileName = VelratoBotUsageGuideCatalog.GuideFileName,
                .DocumentMimeType = "application/pdf"
            }

        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "HELP_PDF_FAILED",
                "حدث خطأ أثناء توليد دليل استخدام بوت سيلا.",
                New Dictionary(Of String, Object) From {
                    {"exception_message", ex.Message},
                    {"stacktrace", ex.ToString()}
                }
            )
            Return Nothing
        End Try

    End Function

    Private Shared Function NormalizeForMatch(ByVal value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return ""

        Dim result As String = value.Trim().ToLowerInvariant()
        result = VelratoCanonicalTerms.NormalizeArabic(result)

        ' Three different code points all become one target code point, so spelling variants of
        ' the same word compare equal.
        result = result.Replace(S("0623"), S("0627")).Replace(S("0625"), S("0627")).Replace(S("0622"), S("0627"))

        result = result.Replace(S("0629"), S("0647"))
        result = result.Replace(S("0649"), S("064A"))
        result = result.Replace(S("061F"), "?")

        ' The capacity is the input length because collapsing whitespace can only shorten the
        ' text.
        Dim sb As New StringBuilder(result.Length)
        Dim previousSpace As Boolean = False

        ' Each run of whitespace becomes one space; for example "a \t b" gives a, one space for
        ' the space, the tab skipped, then b, so "a b".
        For Each ch As Char In result
            If Char.IsWhiteSpace(ch) Then
                If Not previousSpace Then
                    sb.Append(" "c)
                    previousSpace = True
                End If
            Else
                sb.Append(ch)
                previousSpace = False
            End If
        Next

        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Splits on spaces, commas or semicolons and turns each hex piece into its character, so "41
    ''' 42" gives "AB"; invalid hex throws from Integer.Parse.
    ''' </summary>
    Private Shared Function S(ByVal hexText As String) As String
        If String.IsNullOrWhiteSpace(hexText) Then Return ""

        Dim result As New StringBuilder()
        For Each part As String In hexText.Split(New Char() {" "c, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim codePoint As Integer = Integer.Parse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            result.Append(Char.ConvertFromUtf32(codePoint))
        Next

        Return result.ToString()
    End Function

    Private Shared Function T(ByVal value As String) As String
        ' Malformed Base64 throws FormatException, and nothing in IsHelpRequest catches it.
        Return Encoding.UTF8.GetString(Convert.FromBase64String(value))
    End Function

End Class
