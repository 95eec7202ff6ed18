' Provides a parameterless agent tool that reports the company's AI usage in Arabic. Run asks the
' client's ReadUsage for a JSON object. When that is missing, it tells an own-key route apart from
' a read failure. UsageText builds a tier line and one line per limit window through Line, then
' closes with an instruction to the model whose upgrade advice depends on the tier.
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

''' <summary>
''' يعرض للمستخدم استهلاك شركته من alronor AI بالعربية: المستوى والحدود ومتى تتجدد
''' (SilaAiClaudeClient.ReadUsage).
''' </summary>
Public NotInheritable Class VelratoAiUsage

    Private Sub New()
    End Sub

    Public Shared Function Tool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "my_ai_usage",
            .Description = "يعرض استهلاك شركة المستخدم من alronor AI: المستوى (أساسي/بلس/برو)، وما استُهلك من حد الساعات الخمس والأسبوع والشهر، ومتى يتجدد كل حد. استعملها حين يسأل «كم استهلكت؟» أو «كم بقي من alronor AI؟» أو «متى يتجدد الحد؟». لا تقدّر الاستهلاك من عندك.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {}, New String() {}),
            .Handler = Function(ctx As SilaAgentToolContext, args As JObject) Task.FromResult(Run())
        }
    End Function

    Private Shared Function Run() As SilaAgentToolResult
        Dim usage As JObject = SilaAiClaudeClient.ReadUsage()
        If usage Is Nothing Then
            ' A route whose ViaGateway is false means the company uses its own key. Missing usage
            ' is then reported as not applicable instead of as an error.
            If SilaAiClaudeClient.ResolveRoute() IsNot Nothing AndAlso Not SilaAiClaudeClient.ResolveRoute().ViaGateway Then
                Return SilaAgentToolResult.Text("هذه الشركة تستعمل مفتاح Claude خاصًا بها في إعدادات alronor AI، فلا حصة من alronor عليها؛ استهلاكها في حساب Claude الخاص بها.", 0)
            End If
            Return SilaAgentToolResult.Fail("تعذر قراءة الاستهلاك من خدمة alronor الآن. أعد السؤال بعد قليل.")
        End If
        Return SilaAgentToolResult.Text(UsageText(usage), 0)
    End Function

    ''' <summary>نص عربي مهذّب لاستهلاك الشركة، يُعاد إلى النموذج ليعرضه للمستخدم.</summary>
    Friend Shared Function UsageText(usage As JObject) As String
        ' A missing Tier falls back to basic, and any unrecognised value also gets the basic
        ' Arabic label.
        Dim tier As String = If(DirectCast(usage, JToken).Value(Of String)("Tier"), "basic").ToLowerInvariant()
        Dim tierAr As String = If(tier = "max", "ماكس", If(tier = "pro", "برو", If(tier = "plus", "بلس", "أساسي")))
        Dim sb As New StringBuilder()
        sb.AppendLine("مستوى «الذكاء الاصطناعي» للشركة: " & tierAr & ". الحصة للشركة كلها (كل المستخدمين معًا)، ولا ينقصها استهلاك أي شركة أخرى.")
        Line(sb, "آخر 5 ساعات", usage, "SpentFiveHourUsd", "FiveHourUsd", "FiveHourResetUtc")
        Line(sb, "آخر 7 أيام", usage, "SpentWeekUsd", "WeeklyUsd", "WeekResetUtc")
        Line(sb, "هذا الشهر", usage, "SpentMonthUsd", "MonthlyUsd", "MonthResetUtc")
        ' The closing advice mirrors the tier ladder: max mentions extra credit packs, and each
        ' lower tier lists the tiers above it.
        sb.Append("[اعرضها للمستخدم بإيجاز في جدول صغير. السؤال العادي يكلف بضعة سنتات." &
            If(tier = "max", " الشركة على أعلى مستوى (ماكس)؛ بعد انتهاء الحد تُستعمل باقات الرصيد الإضافية إن وُجدت.]",
            If(tier = "pro", " لرفع الحد: الترقية إلى ماكس أو شراء باقة رصيد إضافية عبر alronor.]",
            If(tier = "plus", " لرفع الحد: الترقية إلى برو أو ماكس عبر alronor.]",
               " لرفع الحد: الترقية إلى بلس أو برو أو ماكس عبر alronor.]"))))
        Return sb.ToString()
    End Function

    Private Shared Sub Line(sb As StringBuilder, label As String, usage As JObject,
                            spentKey As String, limitKey As String, resetKey As String)
        ' Missing or null spent and limit values count as 0.
        Dim spent As Decimal = DirectCast(usage, JToken).Value(Of Decimal?)(spentKey).GetValueOrDefault()
        Dim limit As Decimal = DirectCast(usage, JToken).Value(Of Decimal?)(limitKey).GetValueOrDefault()
        ' Example: spent 3.2 with limit 10 gives 32. Spent 12 with limit 10 gives 120, which is
        ' capped at 100. A limit of 0 gives 0 and avoids dividing by zero.
        Dim pct As Integer = If(limit > 0D, CInt(Math.Min(100D, Math.Round(spent * 100D / limit))), 0)
        Dim reset As String = ""
        Dim resetUtc As DateTime? = DirectCast(usage, JToken).Value(Of DateTime?)(resetKey)
        ' A reset time is shown only once something has been spent in that window.
        If resetUtc.HasValue AndAlso spent > 0D Then
            ' The value is forced to UTC whatever kind it was parsed as, then shown in server
            ' local time.
            reset = "، يتجدد " & DateTime.SpecifyKind(resetUtc.Value, DateTimeKind.Utc).ToLocalTime().ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        End If
        ' Spent always shows two decimals, while the limit drops trailing zeros, so 10 prints as
        ' "10" and 7.5 as "7.5".
        sb.AppendLine(label & ": " & spent.ToString("0.00", CultureInfo.InvariantCulture) & "$ من " &
            limit.ToString("0.##", CultureInfo.InvariantCulture) & "$ (" & pct.ToString(CultureInfo.InvariantCulture) & "٪)" & reset & ".")
    End Sub

End Class
