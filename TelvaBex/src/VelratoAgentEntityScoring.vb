Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

' -----------------------------------------------------------------------------------------------------------------
' واحد الحزم المشترك لتحليل الكيانات — يحوّل «اضف مصروف صيانة» إلى اتخاذ كيان واحد بدقة بدلًا من تمرير نص مبهم.
'
' خط الأنابيب:  Normalize → Score (Levenshtein/سلسلة جزئية) → Decide (قرار: FOUND / AMBIGUOUS / NOT_FOUND).
'
' النتيجة نص مقاوم. السطر الأول "FOUND id=..." متفق عليه عبر الأدوات والوسيط للتعرف/الدردشة.
' -----------------------------------------------------------------------------------------------------------------
Public NotInheritable Class VelratoAgentEntityScoring

    Private Sub New()
    End Sub

    Public NotInheritable Class Candidate
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Detail As String = ""
        Public Property Score As Decimal
    End Class

    ''' <summary>تطبيع محايد: عربي، حروف صغيرة، بدون تشكيل، رموز إلى فراغ.</summary>
    Public Shared Function Normalize(text As String) As String
        ' A null input scores as empty. If NormalizeArabic throws, the raw text continues
        ' through the rest of the steps instead of failing the lookup.
        Dim s As String = If(text, "")
        Try
            s = VelratoCanonicalTerms.NormalizeArabic(s)
        Catch
        End Try
        ' Removes tatweel and the Arabic diacritic range, so the same word with or without
        ' harakat normalises to one form.
        s = Regex.Replace(s.ToLowerInvariant(), "[ـً-ْ]", "")
        ' Any run of non-letter, non-digit characters becomes one space. Punctuation and
        ' symbols therefore split words rather than glue them together.
        s = Regex.Replace(s, "[^\p{L}\p{Nd}]+", " ")
        Return Regex.Replace(s, "\s+", " ").Trim()
    End Function

    ''' <summary>درجة شبه (0..1). تقاطع كلمات ثم Levenshtein؛ والأولوية للمطابقة الكاملة.</summary>
    Public Shared Function Score(query As String, name As String) As Decimal
        Dim q As String = Normalize(query)
        Dim n As String = Normalize(name)
        If q = "" OrElse n = "" Then Return 0D
        ' Only exact equality after normalisation gives 1. The word-subset branch is capped at
        ' 0.99.
        If q = n Then Return 1D
        Dim qWords = q.Split(" "c)
        Dim nSet = New HashSet(Of String)(n.Split(" "c))
        ' Example: query "صيانه" (5 chars) against "مصاريف صيانه" (12 chars) scores 0.8 +
        ' 0.2*5/12 ≈ 0.88.
        If qWords.All(Function(t) nSet.Contains(t)) Then
            ' كل كلمات الاستعلام توجد في الاسم → شبه عالٍ. 85 تقابل العتبة متى زادت إحاطة الاسم.
            Return Math.Min(0.99D, 0.8D + (0.2D * q.Length / Math.Max(q.Length, n.Length)))
        End If
        Dim d As Integer = Levenshtein(q, n)
        ' Edit-distance similarity. Example: a distance of 2 between strings whose longer
        ' length is 10 gives 1 - 2/10 = 0.8.
        Dim m As Decimal = 1D - (CDec(d) / CDec(Math.Max(q.Length, n.Length)))
        Return Math.Max(0D, m)
    End Function

    ''' <summary>
    ''' Keeps only two rolling rows, so memory grows with b alone. An empty a returns b.Length.
    ''' </summary>
    Private Shared Function Levenshtein(a As String, b As String) As Integer
        Dim prev(b.Length) As Integer, curr(b.Length) As Integer
        For j = 0 To b.Length : prev(j) = j : Next
        For i = 1 To a.Length
            curr(0) = i
            For j = 1 To b.Length
                Dim cost As Integer = If(a(i - 1) = b(j - 1), 0, 1)
                curr(j) = Math.Min(Math.Min(curr(j - 1) + 1, prev(j) + 1), prev(j - 1) + cost)
            Next
            ' Swaps rows so prev always holds the last completed row. That is why the result
            ' is read from prev, not curr.
            Dim t() As Integer = prev : prev = curr : curr = t
        Next
        Return prev(b.Length)
    End Function

    ''' <summary>
    ''' FOUND needs both a best score of at least 0.85 and a lead of at least 0.10. Example:
    ''' 0.90 against 0.82 leads by 0.08, so it is AMBIGUOUS.
    ''' </summary>
    Public Const Threshold As Decimal = 0.85D
    Public Const Margin As Decimal = 0.1D

    ''' <summary>
    ''' قرار: FOUND / AMBIGUOUS / NOT_FOUND. إن وُجد كيان محلول بشبه تام يُستخدم مباشرة،
    ''' وإلا تُوزن الاقتراحات. where (إن أُعطي) يفك التعارض بمكان الكيان داخل الدليل.
    ''' </summary>
    Public Shared Function Decide(kind As String, query As String, resolution As SilaEntityResolutionResult, Optional [where] As IDictionary(Of Integer, String) = Nothing) As SilaAgentToolResult
        Dim cands As New List(Of Candidate)()
        ' The query is flattened to one line before the digit check, the scoring and the echo
        ' into result text.
        query = SilaTreeResolver.OneLine(query)

        If resolution IsNot Nothing AndAlso resolution.IsResolved Then
            Dim er = resolution.ResolvedEntity
            ' «FOUND» يجب ألا تكون مطابقة احتواء فقط: كلمة مفردة في اسم طويل (مثال: «مصاريف صيانه» كبرندامج
            ' خدمات) تبقى غامضة لأن الاسم المحلول تلقائيًا غالبًا غير الذي يقصده المستخدم.
            Dim resolutionIsSafe = If(
                String.Equals(er.MatchMode, "exact", StringComparison.OrdinalIgnoreCase),
                True, query.All(Function(ch) Char.IsDigit(ch)) AndAlso query.Length > 0)
            If resolutionIsSafe Then
                Return SilaAgentToolResult.Text("FOUND id=" & er.Id.Value.ToString(CultureInfo.InvariantCulture) & " name=" & SilaTreeResolver.OneLine(er.Name) &
                                If(String.IsNullOrWhiteSpace(er.Code), "", " code=" & er.Code) & " confidence=1" & WhereLine([where], er.Id.Value), 1)
            End If
            ' المطابقة الرئيسية كاحتواء/اقتراح واحد → وزنها أولًا (لا تُغرق بمنافع الاحتواء) لكن بعتبة
            ' اقتراح (<1.0) ليقع في «غامض ثم توافق» لا «توافق صامت»: 0.85 ≤ و < 1.0.
            Dim importanceBoost As Boolean = resolution.Suggestions Is Nothing OrElse resolution.Suggestions.Count = 0
            Dim sScore As Decimal = ScoreOneLine(query, er.Name)
            ' في حالة «مرشح واحد = احتواء جزئي صحيح»، ارفعها إلى عتبة الاقتراح كي تُقدَّم للمستخدم للتأكيد بدل ردّ مشوَّش.
            ' 90 (وليس الذروة 100) تُبقيها دائمًا في النطاق: 85 ≤ Score < 100.
            If importanceBoost AndAlso IsUniqueContainment(query, er.Name) Then sScore = Math.Max(sScore, 0.90D)
            cands.Add(New Candidate With {.Id = er.Id.Value, .Name = SilaTreeResolver.OneLine(er.Name), .Detail = If(er.Code, ""), .Score = sScore})
        End If
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing Then
            For Each s As VelratoSuggestionOption In resolution.Suggestions
                If s Is Nothing Then Continue For
                ' Candidates are deduplicated by Id. The resolved entity is added first, so
                ' its possibly boosted score wins over a suggestion's score.
                If cands.Any(Function(c) c.Id = s.EntityId) Then Continue For
                cands.Add(New Candidate With {.Id = s.EntityId, .Name = SilaTreeResolver.OneLine(s.Label), .Detail = If(s.SecondaryLabel, ""), .Score = ScoreOneLine(query, s.Label)})
            Next
        End If

        ' Reached when resolution is Nothing or yields no candidates.
        If cands.Count = 0 Then
            Return SilaAgentToolResult.Text("NOT_FOUND: لا يوجد " & kind & " يطابق «" & query & "». جرّب جزءًا من الاسم أو اسأل المستخدم.", 0)
        End If

        ' OrderByDescending is stable, so equal scores keep insertion order with the resolved
        ' entity first.
        cands = cands.OrderByDescending(Function(c) c.Score).ToList()
        Dim best As Candidate = cands(0)
        Dim second As Decimal = If(cands.Count > 1, cands(1).Score, 0D)

        If best.Score >= Threshold AndAlso (best.Score - second) >= Margin Then
            Return SilaAgentToolResult.Text("FOUND id=" & best.Id.ToString(CultureInfo.InvariantCulture) & " name=" & best.Name &
                                If(best.Detail = "", "", " code=" & best.Detail) & " confidence=" & Math.Min(best.Score, 0.99D).ToString("0.00", CultureInfo.InvariantCulture) & WhereLine([where], best.Id), 1)
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine("AMBIGUOUS: " & cands.Count.ToString(CultureInfo.InvariantCulture) & " احتمالات، ولا يكفي أي منها ليُختار وحده. " &
            "لا تختر بنفسك: استدعِ ask_choice بخيارات تنسخ نص كل سطر بعد id=… كما هو (الاسم ثم رقمه في الدليل ومكانه بين قوسين، حتى 6)، أو اسأل المستخدم أيها يقصد.")
        ' At most 10 lines are listed, while the header reports the full candidate count.
        For Each c As Candidate In cands.Take(10)
            Dim wl As String = ""
            If [where] IsNot Nothing AndAlso [where].ContainsKey(c.Id) Then wl = "، تحت " & [where](c.Id)
            ' Brackets hold "code، تحت parent". With no code, the leading separator is
            ' trimmed. With neither code nor parent, the brackets are omitted.
            sb.AppendLine("- id=" & c.Id.ToString(CultureInfo.InvariantCulture) & " " & c.Name & If(c.Detail = "" AndAlso wl = "", "", " (" & c.Detail & If(c.Detail = "", wl.TrimStart("،"c, " "c), wl) & ")") & " ثقة=" & c.Score.ToString("0.00", CultureInfo.InvariantCulture))
        Next
        Return SilaAgentToolResult.Text(sb.ToString().Trim(), cands.Count)
    End Function

    Private Shared Function ScoreOneLine(query As String, name As String) As Decimal
        Return Score(query, SilaTreeResolver.OneLine(name))
    End Function

    Private Shared Function WhereLine(where As IDictionary(Of Integer, String), id As Integer) As String
        If where Is Nothing OrElse Not where.ContainsKey(id) OrElse String.IsNullOrWhiteSpace(where(id)) Then Return ""
        ' The parent goes on its own line, so the first line keeps the agreed "FOUND id=..."
        ' form.
        Return ControlChars.Lf & "الحساب الأب: " & where(id)
    End Function

    ''' <summary>
    ''' true إذا طابقت كل كلمة في الاستعلام كلمةً في الاسم: تمامًا، أو كبداية لها (3 أحرف فأكثر)، أو بعد «ال».
    ''' </summary>
    Public Shared Function IsUniqueContainment(query As String, name As String) As Boolean
        Dim q As String = Normalize(query)
        Dim nm As String = Normalize(SilaTreeResolver.OneLine(name))
        ' Queries shorter than 3 letters, ignoring spaces, never count as containment.
        If (q.Replace(" ", "")).Length < 3 OrElse nm = "" Then Return False
        Dim nsWords() As String = nm.Split(" "c)
        Dim qWords() As String = q.Split(" "c)
        For Each w As String In qWords
            If w = "" Then Continue For
            ' A query word matches a name word in three ways: equal, a prefix of at least 3
            ' chars, or equal to the name word minus a leading "ال". Example: "صيانه" matches
            ' "الصيانه".
            If Not nsWords.Any(Function(nw) nw = w OrElse (w.Length >= 3 AndAlso nw.StartsWith(w, StringComparison.Ordinal)) OrElse (nw.StartsWith("ال", StringComparison.Ordinal) AndAlso nw.Substring(2) = w)) Then
                Return False
            End If
        Next
        Return True
    End Function

End Class
