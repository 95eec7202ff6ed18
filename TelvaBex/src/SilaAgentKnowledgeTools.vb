' Builds the assistant's knowledge tools: a glossary lookup, a database-structure describer that
' withholds protected objects, a screen finder over the permission catalog, and a listing of the
' tools available to the current user. Each tool pairs a JSON argument schema with a handler that
' does its work synchronously and returns an already completed task. FindScreen runs both the
' query and each catalog caption through NormalizeArabic, scores only the Access entries, and
' keeps the best eight. AccessText then labels each result with the session's permission, read
' from the entry's legacy security fields.
Option Strict On
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaAgentKnowledgeTools

    ''' <summary>
    ''' The private constructor prevents instances, so every member is reached through the class
    ''' itself.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each call builds new tool objects and returns them in a new list.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim tools As New List(Of SilaAgentTool)

        tools.Add(New SilaAgentTool With {
            .Name = "explain_term",
            .Description = "اشرح مصطلحًا محاسبيًا أو مصطلحًا من سيلا للمستخدم (المستند المعلق، الدفتر، الحساب التحليلي، أعمار الديون، ميزان المراجعة...).",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("term", "string", "المصطلح.", Nothing)
            }, New String() {"term"}),
            .Handler =
                Function(ctx, args)
                    Dim term = SilaAgentText.Str(args, "term")
                    ' The match is a case-insensitive substring test in both directions, so
                    ' "ميزان" finds "ميزان المراجعة" and the reverse also matches. The first
                    ' glossary entry that matches wins.
                    Dim hit = SilaAgentKnowledge.Glossary.FirstOrDefault(
                        Function(p) term.IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0 _
                        OrElse p.Key.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0)
                    ' When nothing matches, FirstOrDefault yields a default pair whose Key is
                    ' Nothing.
                    If hit.Key Is Nothing Then
                        Return Task.FromResult(SilaAgentToolResult.Text(
                            "لا يوجد تعريف محفوظ؛ اشرحه من معرفتك المحاسبية العامة واذكر أنه شرح عام.", 0))
                    End If
                    Return Task.FromResult(SilaAgentToolResult.Text(hit.Key & ": " & hit.Value, 0))
                End Function
        })

        tools.Add(New SilaAgentTool With {
            .Name = "describe_schema",
            .Description = "بنية قاعدة بيانات سيلا: ابحث عن جدول بموضوع أو اسم عمود (search)، أو صف جدولًا بعينه بأعمدته وعلاقاته (name). للمدير والمطور أو لفهم مصدر رقم. لا تعرض البنية لمستخدم عادي إلا إن سأل عنها.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("name", "string", "اسم الجدول أو العرض (مثل TblFatora).", Nothing),
                SilaAgentText.Prop("search", "string", "كلمة للبحث في أسماء الجداول والأعمدة وأغراضها.", Nothing),
                SilaAgentText.Prop("full", "boolean", "كل الأعمدة والعلاقات.", Nothing)
            }, New String() {}),
            .Handler =
                Function(ctx, args)
                    Dim name = SilaAgentText.Str(args, "name")
                    ' A name takes precedence over search. Protected objects are refused outright,
                    ' and HideProtectedLines also strips protected entries from the description
                    ' text.
                    If name <> "" Then
                        If SilaAgentReadonlySqlTool.IsProtectedObject(name) Then
                            Return Task.FromResult(SilaAgentToolResult.Text(
                                "هذا الجدول محمي ولا يُعرض عبر المساعد.", 0))
                        End If
                        Return Task.FromResult(SilaAgentToolResult.Text(
                            SilaAgentReadonlySqlTool.HideProtectedLines(SilaAgentKnowledge.DescribeObject(name, SilaAgentText.Bool(args, "full", False))), 0))
                    End If
                    Dim search = SilaAgentText.Str(args, "search")
                    ' The schema requires neither argument, so the case where both are empty is
                    ' rejected here.
                    If search = "" Then Return Task.FromResult(SilaAgentToolResult.Fail("حدد name أو search."))
                    Return Task.FromResult(SilaAgentToolResult.Text(
                        SilaAgentReadonlySqlTool.HideProtectedLines(SilaAgentKnowledge.SearchObjects(search)), 0))
                End Function
        })

        tools.Add(New SilaAgentTool With {
            .Name = "find_screen",
            .Description = "أين أجد شاشة أو تقريرًا أو إعدادًا في سيلا؟ يبحث في قائمة شاشات سيلا الرسمية ويعيد: التطبيق ← الوظيفة (واجهة سيلا الجديدة)، واسم الزر كما يظهر في الشريط الكلاسيكي، وهل يملك المستخدم صلاحيتها. استعملها قبل ذكر مكان أي شاشة، ولا تخمّن مكانًا لم تعده الأداة.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("query", "string", "اسم الشاشة أو ما يريد المستخدم فعله، مثل: أعمار الديون، فاتورة مبيعات، تحويل مخزون.", Nothing),
                SilaAgentText.Prop("surface", "string", "S-C460: desktop = سيلا على الكمبيوتر (الافتراضي)، web = سيلا على المتصفح.", New String() {"desktop", "web"})
            }, New String() {"query"}),
            .Handler =
                Function(ctx, args)
                    Dim result = FindScreen(ctx, SilaAgentText.Str(args, "query"))
                    ' The web notice is added only to a successful result, and it is prepended to
                    ' the existing model text.
                    If String.Equals(SilaAgentText.Str(args, "surface"), "web", StringComparison.OrdinalIgnoreCase) AndAlso result.Succeeded Then
                        result.TextForModel = "تنبيه: المستخدم على سيلا المتصفح. الأماكن التالية لبرنامج الكمبيوتر؛ ابحث بـ sila_knowledge (surface=web) عن مقابلها على الويب، وإن لم يكن لها مقابل فقل «هذه موجودة في البرنامج على الكمبيوتر فقط»." & vbLf & result.TextForModel
                    End If
                    Return Task.FromResult(result)
                End Function
        })

        tools.Add(New SilaAgentTool With {
            .Name = "bot_capabilities",
            .Description = "ما الذي يستطيع المساعد فعله لهذا المستخدم الآن (قائمة الأدوات المتاحة بعد الصلاحيات والمفاتيح). استعملها عند سؤال «ماذا تستطيع؟».",
            .Schema = SilaAgentText.ObjectSchema(Nothing, New String() {}),
            .Handler =
                Function(ctx, args)
                    Dim sb As New System.Text.StringBuilder()
                    For Each t In SilaAgentToolRegistry.ForContext(ctx)
                        ' Only the first line of each description is used, cut to 140 characters.
                        ' A 200-character line becomes its first 140 characters followed by "...".
                        Dim firstLine = t.Description.Split(New Char() {ChrW(10)})(0)
                        If firstLine.Length > 140 Then firstLine = firstLine.Substring(0, 140) & "..."
                        sb.AppendLine("- " & t.Name & ": " & firstLine)
                    Next
                    Return Task.FromResult(SilaAgentToolResult.Text(sb.ToString().Trim(), 0))
                End Function
        })

        Return tools
    End Function

    Friend Shared Function FindScreen(ByVal ctx As SilaAgentToolContext, ByVal query As String) As SilaAgentToolResult
        Dim q = NormalizeArabic(query)
        If q = "" Then Return SilaAgentToolResult.Fail("حدد ما تبحث عنه.")

        ' Each word loses a leading "ال" only if it is longer than four characters, so "الفاتوره"
        ' becomes "فاتوره". Words shorter than two characters and stop words are then dropped, and
        ' duplicates are removed.
        Dim words As New List(Of String)(q.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(w) If(w.StartsWith("ال") AndAlso w.Length > 4, w.Substring(2), w)).
            Where(Function(w) w.Length >= 2 AndAlso Not StopWords.Contains(w)).Distinct())
        ' If every word was filtered out, the whole normalized query is used as the single word.
        If words.Count = 0 Then words.Add(q)

        Dim scored As New List(Of Tuple(Of Integer, VelratoPermissionDefinition))()
        For Each p In SilaPermissionCatalog.All
            ' Container nodes and any action other than Access are skipped, so only openable
            ' screens are scored.
            If p Is Nothing OrElse p.IsContainer OrElse Not String.Equals(p.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then Continue For

            Dim full = NormalizeArabic(p.FullCaption & " " & p.Caption)
            Dim leaf = NormalizeArabic(p.Caption)
            Dim score = 0
            ' Points: the whole query found in the full caption gives 6, an exact leaf match gives
            ' 4, and each word found gives 2. For the query "فاتوره مبيعات" against the leaf
            ' "فاتوره مبيعات", the score is 6+4+2+2=14. An entry containing only "مبيعات" scores
            ' 2, which still meets the threshold.
            If full.Contains(q) Then score += 6
            If leaf = q Then score += 4
            For Each word In words
                If full.Contains(word) Then score += 2
            Next
            If score >= 2 Then scored.Add(Tuple.Create(score, p))
        Next

        If scored.Count = 0 Then
            Return SilaAgentToolResult.Text("لا توجد شاشة بهذا الاسم في قائمة شاشات سيلا. لا تخمّن مكانًا؛ اسأل المستخدم عن اسم آخر أو اقترح أقرب تقرير يقدّمه المساعد نفسه.", 0)
        End If

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("نتائج من قائمة شاشات سيلا الرسمية (الأعلى تطابقًا أولًا):")
        Dim shown = 0
        ' Higher scores come first, ties go to the lower ModuleOrder, and output stops after eight
        ' entries.
        For Each hit In scored.OrderByDescending(Function(x) x.Item1).ThenBy(Function(x) x.Item2.ModuleOrder)
            Dim p = hit.Item2
            ' Blank FullCaption falls back to Caption, and " › " separators become arrows to match
            ' the instruction line below.
            Dim navigation = If(String.IsNullOrWhiteSpace(p.FullCaption), p.Caption, p.FullCaption).Replace(" › ", " ← ")
            sb.AppendLine("- واجهة سيلا: " & navigation & " | زر الشريط الكلاسيكي: «" & p.Caption & "» | صلاحية المستخدم: " & AccessText(ctx, p))
            shown += 1
            If shown >= 8 Then Exit For
        Next
        sb.AppendLine("[اذكر المسار كما هو. «←» تعني: افتح التطبيق ثم اختر الوظيفة. إن لم تكن الصلاحية متاحة فاطلب من المدير منحها.]")
        ' The count passed along is the number of results listed, not the number that scored.
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), shown)
    End Function

    ''' <summary>
    ''' The entries are written in normalized spelling (for example "علي", "شاشه") because they are
    ''' compared ordinally against words that have already gone through NormalizeArabic.
    ''' </summary>
    Private Shared Readonly StopWords As New HashSet(Of String)(StringComparer.Ordinal) From {
        "في", "من", "علي", "الي", "عن", "او", "و", "وين", "اين", "كيف", "اجد", "اقي", "القي",
        "شاشه", "ابغي", "اريد", "ابي", "سيلا", "نظام", "لي", "ممكن"
    }

    Private Shared Function AccessText(ByVal ctx As SilaAgentToolContext, ByVal definition As VelratoPermissionDefinition) As String
        ' A missing session, or an entry without legacy fields, yields "unknown" rather than a
        ' guess. Group 1 is reported as available without checking the fields.
        If ctx Is Nothing OrElse ctx.Session Is Nothing Then Return "غير معروفة"
        If ctx.Session.GroupNo = 1 Then Return "متاحة (مدير)"
        If definition.LegacyFields Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return "غير معروفة"
        Try
            ' With LegacyAllRequired, the first zero field returns "not available". Otherwise, the
            ' first nonzero field returns "available". If the loop finishes, the result is the
            ' opposite verdict.
            For Each field In definition.LegacyFields
                If SilaTelegramAuthService.GetSecurityValue(ctx.Session, field, 0) <> 0 Then
                    If Not definition.LegacyAllRequired Then Return "متاحة"
                ElseIf definition.LegacyAllRequired Then
                    Return "غير متاحة"
                End If
            Next
            Return If(definition.LegacyAllRequired, "متاحة", "غير متاحة")
        Catch
            Return "غير معروفة"
        End Try
    End Function

    Friend Shared Function NormalizeArabic(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Nothing is treated as empty. Text is trimmed and lowercased, and code points 1611–1618
        ' (Arabic harakat) and 1600 (tatweel) are dropped.
        For Each c In (If(value, "").Trim().ToLowerInvariant())
            Select Case AscW(c)
                Case 1611 To 1618, 1600
                Case Else
                    Select Case c
                        ' Alef variants become bare alef, taa marbuta becomes haa, and alef
                        ' maksura becomes yaa, so different spellings of the same word compare
                        ' equal.
                        Case "آ"c, "أ"c, "إ"c : sb.Append("ا"c)
                        Case "ة"c : sb.Append("ه"c)
                        Case "ى"c : sb.Append("ي"c)
                        Case ","c, "-"c, "."c, "/"c, "?"c, "«"c, "»"c, "،"c, "؟"c : sb.Append(" "c)
                        Case Else : sb.Append(c)
                    End Select
            End Select
        Next
        ' Runs of spaces created by the punctuation replacement collapse to single spaces. Only
        ' the space character is split on.
        Return String.Join(" ", sb.ToString().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

End Class
