' Turns the system markdown files, the generated atlas and the illustrated guide topics into a
' shared in-memory list of chunks, then answers free-text queries by scoring those chunks and
' returning the best ones as one text block. Tool exposes Search to the agent. Chunks builds the
' list once and caches it, rebuilding only when the guide's index.json timestamp changes.
' AddMarkdown and AddAtlas split the source text into chunks, and MakeChunk stores a normalized
' key for each title and text. Search scores chunks by matching the output of Tokens (which goes
' through Normalize) against those keys.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' معرفة سيلا — طبقة {@link SilaAiEngine.Knowledge} ناضجة (44_v2): بحث بوزن وقص
''' ذكي وتغطية عميقة — يحول ملفات المعرفة والأدلة المصوّرة والأطلس الشامل (المولّد
''' من قواعد السجلات) إلى «فهرس بحث» داخلي. مصدر الحقائق نفسه الذي يقرأه «سيلا AI»
''' (توجيه المطور، بناء 599)، فلا يكون لهما مصدران.
''' </summary>
Public NotInheritable Class SilaAiKnowledge

    ''' <summary>
    ''' Limit per chunk enforced by SplitLong; only paragraphs longer than this are truncated, so a
    ''' packed chunk can run a few line breaks over it.
    ''' </summary>
    Private Const MaxChunkChars As Integer = 2400
    ''' <summary>
    ''' Budget for the whole Search answer, header included.
    ''' </summary>
    Private Const MaxAnswerChars As Integer = 7000

    ''' <summary>
    ''' TitleKey and TextKey hold the Normalize output that Search matches tokens against. An empty
    ''' Surfaces array means the chunk is never penalized for any surface.
    ''' </summary>
    Friend NotInheritable Class Chunk
        Public Property Source As String = ""
        Public Property Title As String = ""
        Public Property Text As String = ""
        Public Property TitleKey As String = ""
        Public Property TextKey As String = ""
        Public Property Surfaces As String() = Array.Empty(Of String)()
    End Class

    ''' <summary>
    ''' Null until the first Chunks call, and written only inside the lock.
    ''' </summary>
    Private Shared _chunks As List(Of Chunk)
    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Guide index timestamp that the cached list was built against.
    ''' </summary>
    Private Shared _guideStamp As Date = Date.MinValue

    Private Shared ReadOnly StopWords As New HashSet(Of String)(StringComparer.Ordinal) From {
        "في", "من", "على", "الى", "عن", "او", "و", "ثم", "هل", "ما", "ماذا", "كيف", "اين", "وين",
        "لماذا", "ليش", "متي", "اجد", "الاقي", "اريد", "ابي", "ابغي", "عندي", "لي", "هذا", "هذه",
        "ذلك", "التي", "الذي", "مع", "كل", "سيلا", "النظام", "البرنامج", "ممكن", "يمكن", "اعمل", "عمل"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The handler runs Search synchronously and wraps the result in a completed task. Only "query"
    ''' is required; a missing surface gives no surface weighting.
    ''' </summary>
    Public Shared Function Tool() As SilaAgentTool
        Return New SilaAgentTool With {
            .Name = "sila_knowledge",
            .Description =
                "معرفتك بنظام سيلا نفسه: ابحث هنا قبل أن تجيب عن أي سؤال «كيف أعمل…؟ أين أجد…؟ لماذا…؟ ما معنى…؟ هل يوجد في سيلا ويب…؟»" &
                " أو عن إعداد أو حقل أو تقرير أو شاشة أو ترخيص أو صلاحية. تبحث في دليل المستخدم المصوّر (خطوات الشاشات بأسماء" &
                " أزرارها وأسئلته الشائعة)، وأطلس سيلا (التطبيقات، كل وظيفة ومقابلها على الويب، كل إعداد باسمه وعموده، قاموس أسماء" &
                " الحقول ومعانيها، تقارير الطباعة)، وطريقة عمل النظام. اكتب الاستعلام بكلمات المستخدم أو اسم الشاشة/الحقل (مثل:" &
                " «طباعة الفاتورة على ورق 80»، «FatoraAlbaqy»، «إقفال الوردية»). يمكنك البحث مرتين بكلمات مختلفة.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("query", "string", "ما تبحث عنه بالعربية أو اسم الحقل/الشاشة.", Nothing),
                SilaAgentText.Prop("surface", "string",
                    "S-C460: desktop = سيلا على الكمبيوتر (الافتراضي)، web = سيلا على المتصفح.", New String() {"desktop", "web"})},
                New String() {"query"}),
            .Handler = Function(ctx, args) Task.FromResult(Search(SilaAgentText.Str(args, "query"), SilaAgentText.Str(args, "surface")))
        }
    End Function

    Friend Shared Function Search(query As String) As SilaAgentToolResult
        Return Search(query, "")
    End Function

    ''' <summary>
    ''' Per token, a title hit adds 3 and a text hit adds 1 plus min(2, occurrences/4). The sum is
    ''' scaled by query coverage, then bonuses and penalties are applied. Chunks matching no token
    ''' are dropped before sorting.
    ''' </summary>
    Friend Shared Function Search(query As String, surface As String) As SilaAgentToolResult
        Dim surf = (If(surface, "")).Trim().ToLowerInvariant()
        Dim queryTokens = Tokens(query)
        If queryTokens.Count = 0 Then Return SilaAgentToolResult.Fail("اكتب ما تبحث عنه.")
        Dim fullNorm = Normalize(query)

        Dim scored As New List(Of Tuple(Of Double, Chunk))()
        For Each c In Chunks()
            Dim score As Double = 0
            Dim matches As Integer = 0
            For Each t In queryTokens
                Dim inTitle = c.TitleKey.Contains(t)
                Dim inText = c.TextKey.Contains(t)
                If inTitle OrElse inText Then matches += 1
                If inTitle Then score += 3.0
                ' Occurrences caps at 20, so the bonus saturates at 8 hits. Example: 6 hits give 1
                ' + 1.5 = 2.5.
                If inText Then score += 1.0 + Math.Min(2.0, Occurrences(c.TextKey, t) / 4.0)
            Next
            If matches = 0 Then Continue For
            ' Coverage factor: 2 of 4 tokens matched gives 0.4 + 0.6·0.5 = 0.7, so a partial match
            ' keeps at least 40% of its raw score.
            score *= (0.4 + 0.6 * matches / queryTokens.Count)
            ' The whole normalized query must be at least 4 characters long to earn the phrase
            ' bonus.
            If fullNorm.Length >= 4 AndAlso (c.TextKey.Contains(fullNorm) OrElse c.TitleKey.Contains(fullNorm)) Then score += 6.0
            If c.Source = "atlas" Then score *= 0.8
            ' Only guide chunks carry surfaces, so system and atlas chunks are never multiplied by
            ' 0.3.
            If surf <> "" AndAlso c.Surfaces.Length > 0 AndAlso Not c.Surfaces.Contains(surf, StringComparer.OrdinalIgnoreCase) Then score *= 0.3
            scored.Add(Tuple.Create(score, c))
        Next
        If scored.Count = 0 Then
            Return SilaAgentToolResult.Text(
                "لا يوجد في معرفة سيلا شيء بهذه الكلمات. جرّب كلمات أخرى (اسم الشاشة كما يظهر، أو الفعل الذي يريده المستخدم)." &
                " إن لم تجد فقل للمستخدم بصدق إنك لا تعرف واقترح دعم سيلا؛ لا تخترع شاشة أو زرًا أو إعدادًا.", 0)
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine("نتائج من معرفة سيلا (الأعلى تطابقًا أولًا). اعتمد عليها وأجب بأسماء الشاشات والأزرار كما هي بين «»:" &
            If(surf = "web", " (المستخدم على سيلا المتصفح: أجب بمسار الويب من الأطلس؛ ما ليس على الويب قل «موجود في البرنامج على الكمبيوتر فقط»)",
            If(surf = "desktop", " (المستخدم على سيلا الكمبيوتر)", "")))
        ' atlasKept is counted before the budget check, but an over-budget atlas entry ends the
        ' loop, so kept − atlasKept is the number of non-atlas blocks kept. This caps non-atlas
        ' results at 4 and atlas results at 18.
        Dim kept = 0, atlasKept = 0
        For Each entry In scored.OrderByDescending(Function(x) x.Item1)
            Dim c = entry.Item2
            If c.Source = "atlas" Then
                If atlasKept >= 18 Then Continue For
                atlasKept += 1
            Else
                If kept - atlasKept >= 4 Then Continue For
            End If
            Dim block = vbLf & "[" & SourceName(c.Source) & " — " & c.Title & "]" & vbLf & c.Text.Trim() & vbLf
            ' An over-budget non-atlas block is skipped so smaller later blocks can still fit. An
            ' over-budget atlas block stops the output entirely.
            If sb.Length + block.Length > MaxAnswerChars Then
                If c.Source = "atlas" Then Exit For
                Continue For
            End If
            sb.Append(block)
            kept += 1
        Next
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), kept)
    End Function

    Private Shared Function SourceName(source As String) As String
        Select Case source
            Case "guide" : Return "دليل المستخدم"
            Case "atlas" : Return "أطلس سيلا"
            Case Else : Return "طريقة عمل سيلا"
        End Select
    End Function

    ''' <summary>
    ''' The stamp is read outside the lock. A build runs under the lock, so concurrent callers wait
    ''' and then receive the same list.
    ''' </summary>
    Friend Shared Function Chunks() As List(Of Chunk)
        Dim stamp = GuideStamp()
        SyncLock _syncRoot
            ' When the guide has no index.json, the stamp stays MinValue and the first list built
            ' is reused until ResetForTests.
            If _chunks IsNot Nothing AndAlso stamp = _guideStamp Then Return _chunks
            Dim list As New List(Of Chunk)()

            AddMarkdown(list, "system", "كيف يعمل نظام سيلا", VelratoAiEngine.Knowledge("SILA_AI_SYSTEM.md"))
            AddMarkdown(list, "system", "دورات العمل في سيلا", VelratoAiEngine.Knowledge("SILA_AI_WORKFLOWS.md"))
            AddMarkdown(list, "system", "مزايا سيلا AI", VelratoAiEngine.Knowledge("SILA_AI_CAPABILITIES.md"))
            ' These four knowledge files are reread only when the guide timestamp changes or after
            ' a reset.
            AddAtlas(list, VelratoAiEngine.Knowledge("SILA_AI_ATLAS.generated.md"))

            ' Any exception while loading the guide stops guide loading. Chunks already added,
            ' including the system and atlas ones, are still cached.
            Try
                Dim guideRoot = VelratoGuideCatalog.DefaultRoot()
                For Each topic In VelratoGuideCatalog.Load(guideRoot)
                    If String.IsNullOrWhiteSpace(topic.RelativeFile) Then Continue For
                    Dim path = IO.Path.Combine(guideRoot, topic.RelativeFile.Replace("/"c, IO.Path.DirectorySeparatorChar))
                    If IO.File.Exists(path) Then
                        Dim startAt = list.Count
                        AddMarkdown(list, "guide", topic.Title, CleanGuide(IO.File.ReadAllText(path, Encoding.UTF8)))
                        ' Every chunk produced from this topic, possibly several after heading and
                        ' length splits, gets the topic's surfaces.
                        For i = startAt To list.Count - 1 : list(i).Surfaces = If(topic.Surfaces, Array.Empty(Of String)()) : Next
                    End If
                Next
            Catch
            End Try

            _chunks = list
            _guideStamp = stamp
            Return _chunks
        End SyncLock
    End Function

    ''' <summary>
    ''' A missing file or any error yields MinValue.
    ''' </summary>
    Private Shared Function GuideStamp() As Date
        Try
            Dim idx = IO.Path.Combine(VelratoGuideCatalog.DefaultRoot(), "index.json")
            If IO.File.Exists(idx) Then Return IO.File.GetLastWriteTimeUtc(idx)
        Catch
        End Try
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' A "# " line sets the document title only when none was passed in. "## " and "### " lines
    ''' close the current section. "#### " and other lines go into the body. Each section becomes
    ''' chunks titled "document ← heading".
    ''' </summary>
    Friend Shared Sub AddMarkdown(list As List(Of Chunk), source As String, documentTitle As String, markdown As String)
        If String.IsNullOrWhiteSpace(markdown) Then Return
        Dim docTitle = documentTitle
        Dim currentHead = ""
        Dim buffer As New System.Text.StringBuilder()
        Dim flush As Action =
            Sub()
                Dim text = buffer.ToString().Trim()
                buffer.Clear()
                If text = "" Then Return
                Dim title = If(currentHead = "", docTitle, docTitle & " ← " & currentHead)
                For Each part In SplitLong(text)
                    list.Add(MakeChunk(source, title, part))
                Next
            End Sub
        For Each raw In markdown.Replace(vbCrLf, vbLf).Split(ChrW(10))
            Dim line = raw.TrimEnd()
            ' The "# " line itself is never added to the body.
            If line.StartsWith("# ", StringComparison.Ordinal) Then
                If docTitle = "" Then docTitle = line.Substring(2).Trim()
            ElseIf line.StartsWith("## ", StringComparison.Ordinal) OrElse line.StartsWith("### ", StringComparison.Ordinal) Then
                flush()
                currentHead = line.TrimStart("#"c).Trim()
            Else
                buffer.AppendLine(line)
            End If
        Next
        flush()
    End Sub

    ''' <summary>
    ''' Each bullet becomes its own chunk, titled by the area ("##") and app ("###") above it. A
    ''' bullet is also titled by its section when it is indented under an unindented "- Name:"
    ''' bullet. Example: "## A", "### B", "- C:", "  - x" gives the title "A ← B ← C". Lines that
    ''' are not bullets are ignored.
    ''' </summary>
    Friend Shared Sub AddAtlas(list As List(Of Chunk), markdown As String)
        If String.IsNullOrWhiteSpace(markdown) Then Return
        Dim area = "", app = "", sect = ""
        For Each raw In markdown.Replace(vbCrLf, vbLf).Split(ChrW(10))
            Dim line = raw.TrimEnd()
            If line.StartsWith("## ", StringComparison.Ordinal) Then
                area = line.Substring(3).Trim()
                app = ""
                sect = ""
            ElseIf line.StartsWith("### ", StringComparison.Ordinal) Then
                app = line.Substring(4).Trim()
                sect = ""
            Else
                Dim t = line.Trim()
                If t.StartsWith("- ", StringComparison.Ordinal) Then
                    If Not line.StartsWith(" ", StringComparison.Ordinal) AndAlso t.EndsWith(":", StringComparison.Ordinal) Then
                        sect = t.Substring(2).TrimEnd(":"c).Trim()
                    Else
                        ' An unindented bullet that does not end in ":" leaves out the current
                        ' section, even if one is still set.
                        Dim path = area & If(app = "", "", " ← " & app) & If(sect = "" OrElse Not line.StartsWith(" ", StringComparison.Ordinal), "", " ← " & sect)
                        list.Add(MakeChunk("atlas", path, t))
                    End If
                End If
            End If
        Next
    End Sub

    Private Shared Function MakeChunk(source As String, title As String, text As String) As Chunk
        Return New Chunk With {
            .Source = source, .Title = title, .Text = text,
            .TitleKey = Normalize(title), .TextKey = Normalize(text)
        }
    End Function

    ''' <summary>
    ''' Removes image embeds, keeps only the visible text of tour/open/show/topic links, and strips
    ''' HTML tags.
    ''' </summary>
    Friend Shared Function CleanGuide(markdown As String) As String
        Dim t = Regex.Replace(If(markdown, ""), "!\[[^\]]*\]\([^)]*\)", "")
        t = Regex.Replace(t, "\[([^\]]+)\]\((tour|open|show|topic):[^)]*\)", "$1")
        Return Regex.Replace(t, "<[^>]+>", "")
    End Function

    ''' <summary>
    ''' The prefix strip needs more than 4 characters, so a 5-character word starting with "ال"
    ''' becomes 3. Stop words are checked after stripping, and duplicates are removed so one
    ''' repeated word is not scored twice.
    ''' </summary>
    Friend Shared Function Tokens(query As String) As List(Of String)
        Dim parts = Normalize(query).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return parts.
            Select(Function(t) If(t.StartsWith("ال", StringComparison.Ordinal) AndAlso t.Length > 4, t.Substring(2), t)).
            Select(Function(t) If(t.StartsWith("وال", StringComparison.Ordinal) AndAlso t.Length > 5, t.Substring(3), t)).
            Where(Function(t) t.Length >= 2 AndAlso Not StopWords.Contains(t)).
            Distinct().ToList()
    End Function

    ''' <summary>
    ''' The "←" and guillemets used in titles become spaces, so a query can match across them.
    ''' </summary>
    Friend Shared Function Normalize(value As String) As String
        Return SilaAgentKnowledgeTools.NormalizeArabic(
            (If(value, "")).Replace("ـ", "").Replace("«", " ").Replace("»", " ").Replace("←", " "))
    End Function

    ''' <summary>
    ''' Counts non-overlapping ordinal matches, stopping at 20.
    ''' </summary>
    Private Shared Function Occurrences(text As String, token As String) As Integer
        Dim n = 0, idx = text.IndexOf(token, StringComparison.Ordinal)
        Do While idx >= 0 AndAlso n < 20
            n += 1 : idx = text.IndexOf(token, idx + token.Length, StringComparison.Ordinal)
        Loop
        Return n
    End Function

    ''' <summary>
    ''' Text over the limit is split at blank lines, and paragraphs are packed together until the
    ''' next one would overflow. Example: paragraphs of 1500 and 1200 characters give two chunks.
    ''' </summary>
    Private Shared Iterator Function SplitLong(text As String) As IEnumerable(Of String)
        If text.Length <= MaxChunkChars Then
            Yield text
            Return
        End If
        Dim current As New System.Text.StringBuilder()
        For Each para In Regex.Split(text, "\n\s*\n")
            If current.Length > 0 AndAlso current.Length + para.Length > MaxChunkChars Then
                Yield current.ToString().Trim()
                current.Clear()
            End If
            current.AppendLine(If(para.Length > MaxChunkChars, para.Substring(0, MaxChunkChars), para))
            current.AppendLine()
        Next
        If current.ToString().Trim() <> "" Then Yield current.ToString().Trim()
    End Function

    ''' <summary>للاختبارات فقط: إعادة بناء الفهرس.</summary>
    Friend Shared Sub ResetForTests()
        ' Takes the same lock as Chunks so a reset cannot interleave with a build.
        SyncLock _syncRoot
            _chunks = Nothing
            _guideStamp = Date.MinValue
        End SyncLock
    End Sub

End Class
