' Saves, removes and renders short remembered facts as rows in the user preference table, with
' each fact's key carrying the fact_ prefix. RememberTool and ForgetTool wrap Remember and Forget
' as agent tools. Both handlers pass the topic through TopicKey, so their keys match the fact[_]%
' filter that PromptSection queries. A session GroupNo of 1 selects company-wide storage instead
' of the caller's own rows. PromptSection merges user and company rows into one prompt block,
' letting user rows win, and returns an empty string on failure.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

''' <summary>
''' ذاكرة الشركة: حقائق ثابتة يحفظها المساعد عن الشركة وطريقة عملها، تُحقن في سياق كل
''' محادثة من TblTelegramUserPreference (UserNo=0 للشركة كلها، UserNo=userno لمستخدم واحد).
''' المدير فقط يحفظ للشركة، وغيره لنفسه، ولا تُحفظ كلمات مرور أو مفاتيح.
''' </summary>
Public NotInheritable Class VelratoAiCompanyMemory
    ''' <summary>
    ''' Must stay in step with the LIKE N'fact[_]%' pattern in PromptSection. It is also stripped
    ''' with Substring(FactPrefix.Length) when topics are shown, so changing it alone would hide
    ''' stored facts.
    ''' </summary>
    Friend Const FactPrefix As String = "fact_" ' تفضيلات الحقائق داخل الجدول

    ''' <summary>
    ''' Limits distinct facts, not rows. The query fetches up to 80 rows, so empty values and
    ''' company rows overridden by user rows can be skipped before the cap of 40 is reached.
    ''' </summary>
    Private Const MaxFacts As Integer = 40 ' سقف ما يُحقن من الذاكرة في كل سياق

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The handler runs synchronously and returns an already completed task.
    ''' </summary>
    Public Shared Function RememberTool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "remember_fact",
            .Description = "يحفظ حقيقة عن الشركة أو طريقة عملها في ذاكرة alronor AI داخل قاعدة بيانات الشركة، لتُستعمل في كل محادثة لاحقة: الحساب الذي يقصدونه بكلمة ما، الخزينة أو الدفتر المعتاد، اسم مختصر لعميل، قاعدة عمل داخلية. استعملها حين يقول المستخدم «تذكّر…» أو حين يؤكد لك معلومة ستتكرر (اسأله «أحفظها؟» أولًا). المدير يحفظ للشركة كلها، وغيره لنفسه فقط. لا تحفظ أرقامًا متغيرة (أرصدة، مبيعات) ولا أسرارًا.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("topic", "string", "موضوع قصير ثابت بالإنجليزية بلا مسافات، مثل electricity_account أو sales_cashbox (يحل محل الحقيقة السابقة بالموضوع نفسه).", Nothing),
                SilaAgentText.Prop("fact", "string", "الحقيقة بجملة عربية قصيرة واضحة (حتى 300 حرف)، مثل: حساب مصروف الكهرباء هو «كهرباء ومياه» رقم 5101.", Nothing)},
                New String() {"topic", "fact"}),
            .Handler = Function(ctx As SilaAgentToolContext, args As JObject) Task.FromResult(Remember(ctx, args))
        }
    End Function

    Public Shared Function ForgetTool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "forget_fact",
            .Description = "يحذف حقيقة محفوظة من ذاكرة alronor AI بموضوعها (حين يقول المستخدم إنها لم تعد صحيحة). حقائق الشركة يحذفها المدير فقط.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("topic", "string", "موضوع الحقيقة كما حُفظ.", Nothing)},
                New String() {"topic"}),
            .Handler = Function(ctx As SilaAgentToolContext, args As JObject) Task.FromResult(Forget(ctx, args))
        }
    End Function

    ''' <summary>
    ''' Example: " Electricity Account!" is trimmed and lowered, then every character outside a-z,
    ''' 0-9 and _ becomes _, giving "electricity_account_". Runs of _ are collapsed and the edges
    ''' trimmed, giving "fact_electricity_account". A topic with no Latin letters or digits reduces
    ''' to "" and is rejected by the callers. The part after the prefix is cut to 60 characters.
    ''' </summary>
    Private Shared Function TopicKey(topic As String) As String
        Dim key As String = Regex.Replace((If(topic, "")).Trim().ToLowerInvariant(), "[^a-z0-9_]", "_")
        key = Regex.Replace(key, "_+", "_").Trim("_"c)
        If key = "" Then Return ""
        Return FactPrefix & If(key.Length > 60, key.Substring(0, 60), key)
    End Function

    Private Shared Function Remember(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim key As String = TopicKey(SilaAgentText.Str(args, "topic"))
        Dim fact As String = Regex.Replace(SilaAgentText.Str(args, "fact"), "\s+", " ").Trim()
        If key = "" OrElse fact = "" Then Return SilaAgentToolResult.Fail("حدد topic وfact.")
        ' The cut happens before the secret check, so only the first 300 characters are inspected.
        If fact.Length > 300 Then fact = fact.Substring(0, 300)
        ' The check is case-insensitive and matches substrings anywhere, so a fact merely
        ' containing a word such as "token" is also refused.
        If Regex.IsMatch(fact, "(?i)(password|كلمة\s*(السر|المرور)|sk-|api[_ ]?key|token)") Then
            Return SilaAgentToolResult.Fail("لا تُحفظ كلمات مرور أو مفاتيح في ذاكرة المساعد.")
        End If
        ' GroupNo 1 is the only group that writes company-wide facts; every other group writes to
        ' the caller's own rows.
        Dim [shared] As Boolean = (ctx.Session.GroupNo = 1)
        Dim ok As Boolean = If([shared],
            SilaAgentConversationStore.SaveCompanyPreference(ctx.Session.UserNo, key, fact),
            SilaAgentConversationStore.SavePreference(ctx.Session.UserNo, key, fact))
        ' A false result from either store call is reported as the memory tables being absent.
        If Not ok Then Return SilaAgentToolResult.Fail("تعذر الحفظ الآن (جداول ذاكرة المساعد غير مثبتة في هذه القاعدة).")
        ' The bracketed tail is an instruction to the model, not text meant for the user.
        Return SilaAgentToolResult.Text("حُفظت في ذاكرة " & If([shared], "الشركة (يراها كل المستخدمين)", "المستخدم (له وحده)") &
            ": " & fact & " [قل للمستخدم بجملة قصيرة إنك ستتذكرها.]", 0)
    End Function

    Private Shared Function Forget(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim key As String = TopicKey(SilaAgentText.Str(args, "topic"))
        If key = "" Then Return SilaAgentToolResult.Fail("حدد topic.")
        ' The caller's own row is always tried. AndAlso makes the company row (owner 0) a target
        ' only for GroupNo 1, and one call can remove both rows.
        Dim removedMine As Boolean = SilaAgentConversationStore.RemovePreference(ctx.Session.UserNo, ctx.Session.UserNo, key)
        Dim removedShared As Boolean = (ctx.Session.GroupNo = 1) AndAlso
            SilaAgentConversationStore.RemovePreference(0, ctx.Session.UserNo, key)
        If removedMine OrElse removedShared Then
            ' The key is never shorter than the prefix here, because an empty topic already
            ' returned.
            Return SilaAgentToolResult.Text("حُذفت الحقيقة «" & key.Substring(FactPrefix.Length) & "» من الذاكرة.", 0)
        End If
        Return SilaAgentToolResult.Text("لا توجد حقيقة بهذا الموضوع.", 0)
    End Function

    ''' <summary>قسم الذاكرة الحيّة (يُحسب عند بناء كل سياق): حقائق المستخدم وحقائق الشركة.</summary>
    Friend Shared Function PromptSection(session As SilaTelegramAuthSession) As String
        ' A missing session yields no section, the same as having no facts.
        If session Is Nothing Then Return ""
        Try
            ' The OBJECT_ID guard returns an empty set with the same columns when the table is
            ' absent. ORDER BY UserNo DESC lists the caller's rows before company rows (UserNo 0)
            ' whenever the caller's number is above zero.
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "IF OBJECT_ID(N'dbo.TblTelegramUserPreference',N'U') IS NULL " &
                "SELECT CAST(0 AS int) AS UserNo, N'' AS PrefKey, N'' AS PrefValue WHERE 1=0 " &
                "ELSE SELECT TOP (" & 80.ToString(CultureInfo.InvariantCulture) &
                ") UserNo, PrefKey, ISNULL(PrefValue,N'') AS PrefValue FROM dbo.TblTelegramUserPreference " &
                "WHERE UserNo IN (0,@u) AND PrefKey LIKE N'fact[_]%' AND ISNULL(Del,0)=0 " &
                "ORDER BY UserNo DESC, PrefKey",
                New SqlParameter() {New SqlParameter("@u", SqlDbType.Int) With {.Value = session.UserNo}}, Nothing)
            ' حقائق المستخدم تأتي أولًا فتحل محل حقيقة الشركة بالموضوع نفسه
            Dim facts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In dt.Rows
                Dim key As String = Convert.ToString(r("PrefKey"), CultureInfo.InvariantCulture)
                Dim val As String = Convert.ToString(r("PrefValue"), CultureInfo.InvariantCulture).Trim()
                If val = "" Then Continue For
                ' The first row for a key wins and keys compare case-insensitively, so a user fact
                ' hides the company fact with the same topic. Only user facts get the "for you
                ' only" suffix.
                If Not facts.ContainsKey(key) Then
                    facts(key) = val & If(Convert.ToInt32(r("UserNo"), CultureInfo.InvariantCulture) = 0, "", " (لك وحدك)")
                    If facts.Count >= MaxFacts Then Exit For
                End If
            Next
            If facts.Count = 0 Then Return ""
            Dim sb As New StringBuilder()
            sb.AppendLine("## ذاكرة الشركة (حقائق حفظتموها؛ استعملها، وإن بدت قديمة أو تعارض البيانات فاسأل وصحّحها بـ remember_fact أو forget_fact)")
            For Each pair As KeyValuePair(Of String, String) In facts
                sb.AppendLine("- [" & pair.Key.Substring(FactPrefix.Length) & "] " & pair.Value)
            Next
            Return sb.ToString().TrimEnd()
        Catch
            Return "" ' جداول الذاكرة غير مثبتة
        End Try
    End Function
End Class
