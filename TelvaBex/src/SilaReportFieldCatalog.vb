Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' كتالوج «مصدر الحقول» الذي يبني منه مُصمّم التقارير صناديق الدمج
''' ([...]) في جميع تقارير النظام.
'''
''' إن هذا المصدر هو الوجه الوحيد: أي حقل يطبعه التقرير لا بد أن يكون
''' في هذا الكتالوج، ومن هنا يعرف المُصمّم ويتحقق الكتالوج ويكشف
''' الاستخدام. ولذلك يعيش الكتالوج إلى جانب تقارير النظام التي
''' يصفها: يتغيّر معها حين تتغيّر.
'''
''' كل حقل يظهر في الكتالوج مرة واحدة. وما لا مقابل له فيه من أعمدة
''' بيانات الطباعة يُضاف حين يُفتح المُصمّم. كل دخول يصف اسم الحقل
''' العربي، وكيف يُعرض، وهل هو تقني مخبّأ.
'''
''' لا يُقرأ الكتالوج بترتيب تصميم التقرير، بل يُرتَّب حسب ترتيب
''' الأقسام ثم ترتيب الحقول في الملف.
''' </summary>
Public NotInheritable Class SilaReportFieldCatalog
    ''' <summary>
    ''' Matched as a suffix of the manifest resource name, so the project's namespace prefix is not
    ''' part of it.
    ''' </summary>
    Private Const ResourceSuffix As String = "SilaReportFields.json"

    ''' <summary>معرّف القسم الذي ترحل إليه أعمدة لا مقابل لها في الكتالوج.</summary>
    Public Const OtherSectionId As String = "other"

    ''' <summary>
    ''' أنماط الأسماء التقنية المخبّأة افتراضيًا: معروفة من الأعمدة
    ''' الداخلية للنظام (المعرّفات، والمصادقة الرقمية، وأعمدة المسح
    ''' الرقمي، والحقول الداخلية بين قوسين مزدوجين). الاستثناء عبر
    ''' IsTechnical في خانة الكتالوج لا عبر القائمة.
    ''' </summary>
    Private Shared ReadOnly TechnicalNamePattern As New Regex(
        "^(IDNumber|Del|TOKEN)$|^(Save|Edit|Delete)(User|Date|Time)$|ID(_\w+)?$|^(Is|Has)[A-Z]|Opened|^__",
        RegexOptions.Compiled Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Stays Nothing until a parse succeeds; if Parse throws, the next call tries the resource
    ''' again.
    ''' </summary>
    Private Shared _data As SilaReportFieldCatalogData
    ''' <summary>
    ''' The lazy load and ResetForTests both take this lock, so a reset cannot interleave with a
    ''' load.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' يصفّر الكتالوج المحمّل حتى تُقرأ صناديق الاختبارات الطازجة
    ''' من الملف لا من نسخة سابقة.
    ''' </summary>
    Friend Shared Sub ResetForTests()
        SyncLock SyncRoot
            _data = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' The whole load happens under the lock, so concurrent first callers parse the resource once.
    ''' </summary>
    Private Shared Function Data() As SilaReportFieldCatalogData
        SyncLock SyncRoot
            If _data IsNot Nothing Then Return _data
            Dim assembly = GetType(SilaReportFieldCatalog).Assembly
            ' لاحقة بلا بادئة المشروع؛ البادئة تتغيّر بتغيير مجلد الإخراج
            Dim name = assembly.GetManifestResourceNames().FirstOrDefault(
                Function(n) n.EndsWith(ResourceSuffix, StringComparison.OrdinalIgnoreCase))
            If name Is Nothing Then
                Throw New InvalidOperationException("كتالوج حقول الطباعة غير موجود في البرنامج.")
            End If
            Using stream = assembly.GetManifestResourceStream(name)
                Using reader = New IO.StreamReader(stream, System.Text.Encoding.UTF8, True)
                    _data = Parse(reader.ReadToEnd())
                End Using
            End Using
            Return _data
        End SyncLock
    End Function

    ' ----- قراءة مُتساهلة داخل المدخل الواحد ، والتشدد يقع
    ' على مستوى الملف كي يُبلَّغ عن مدخل معطوب برسالته لا بخطأ تحويل.

    Private Shared Function Text(source As JObject, name As String) As String
        Dim token = source(name)
        ' A missing or JSON null value becomes "". Any other token type, such as a number, is
        ' returned as its text.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        Return token.ToString()
    End Function

    Private Shared Function Flag(source As JObject, name As String, fallback As Boolean) As Boolean
        Dim token = source(name)
        ' Only a real JSON boolean counts. A string such as "true" falls back to the default.
        If token Is Nothing OrElse token.Type <> JTokenType.Boolean Then Return fallback
        Return token.Value(Of Boolean)()
    End Function

    Private Shared Function KindOf(key As String) As SilaReportFieldKind
        ' Any prefix other than "p:" or "e:", including an unknown letter, is treated as Data.
        If key.StartsWith("p:", StringComparison.Ordinal) Then Return SilaReportFieldKind.Parameter
        If key.StartsWith("e:", StringComparison.Ordinal) Then Return SilaReportFieldKind.Element
        Return SilaReportFieldKind.Data
    End Function

    ''' <summary>
    ''' يحلّل محتوى الملف. الأخطاء هنا تعني أن الملف معطوب — لا تصدر عن
    ''' شاشة — لذلك تُبلَّغ للمطور برسالة مباشرة.
    ''' </summary>
    Friend Shared Function Parse(json As String) As SilaReportFieldCatalogData
        ' A null input is treated as empty text. A leading byte order mark is stripped because
        ' text passed straight in, as in tests, can still carry one.
        Dim root = JObject.Parse((If(json, "")).TrimStart(ChrW(&HFEFF)))
        Dim catalog As New SilaReportFieldCatalogData
        Dim sectionOrder As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

        ' ترتيب الأقسام = ترتيبها في الملف
        For Each section As JObject In CType(root.Value(Of JArray)("sections"), IEnumerable(Of JToken)).OfType(Of JObject)()
            Dim id = Text(section, "id")
            If id = "" OrElse sectionOrder.ContainsKey(id) Then
                Throw New InvalidOperationException("قسم مكرر أو بلا معرّف: " & id)
            End If
            sectionOrder(id) = catalog.Sections.Count
            catalog.Sections.Add(New KeyValuePair(Of String, String)(id, Text(section, "ar")))
        Next

        ' ترتيب الحقول = ترتيبها في الملف (لكل قسم)
        Dim order = 0
        For Each field As JObject In CType(root.Value(Of JArray)("fields"), IEnumerable(Of JToken)).OfType(Of JObject)()
            Dim key = Text(field, "key")
            ' The key needs a one-character prefix, a colon, and a nonempty name. "d:Total"
            ' passes; "d:" and "Total" are rejected.
            If key.Length < 3 OrElse key(1) <> ":"c Then
                Throw New InvalidOperationException("مفتاح حقل غير صالح: " & key)
            End If
            If catalog.Fields.ContainsKey(key) Then
                Throw New InvalidOperationException("حقل مكرر: " & key)
            End If
            Dim sectionId = Text(field, "section")
            If Not sectionOrder.ContainsKey(sectionId) Then
                Throw New InvalidOperationException("قسم غير معرّف في الحقل " & key & ": " & sectionId)
            End If
            Dim entry = New SilaReportFieldEntry With {
                .Key = key,
                .Kind = KindOf(key),
                .Name = key.Substring(2),
                .SectionId = sectionId
            }
            Dim section = catalog.Sections(sectionOrder(sectionId))
            entry.SectionCaption = section.Value
            entry.SectionOrder = sectionOrder(sectionId)
            ' The counter runs across all sections. Sorting by SectionOrder first makes it act as
            ' a per-section order.
            entry.Order = order
            entry.Caption = Text(field, "ar")
            entry.Hint = Text(field, "hint")
            entry.Example = Text(field, "example")
            entry.Format = Text(field, "format")
            entry.IsTechnical = Flag(field, "technical", False)
            entry.IsSensitive = Flag(field, "sensitive", False)
            ' Fields are insertable unless the file says otherwise; technical and sensitive
            ' default to off.
            entry.IsInsertable = Flag(field, "insertable", True)
            If entry.Caption = "" Then
                Throw New InvalidOperationException("حقل بلا اسم عربي: " & key)
            End If
            order += 1
            catalog.Fields.Add(key, entry)
        Next

        ' المجموعات: قوائم حقول مسمّاة تذكرها التقارير بالاسم
        Dim sets = TryCast(root("sets"), JObject)
        If sets IsNot Nothing Then
            For Each item In sets.Properties()
                Dim members As New List(Of String)
                For Each member In CType(item.Value, JArray)
                    Dim memberKey = member.ToString()
                    If Not catalog.Fields.ContainsKey(memberKey) Then
                        Throw New InvalidOperationException("المجموعة " & item.Name & " تذكر حقلًا غير معرّف: " & memberKey)
                    End If
                    members.Add(memberKey)
                Next
                catalog.Sets.Add(item.Name, members)
            Next
        End If

        ' التقارير: كل تقرير يجمع حقول مجموعاته المذكورة بالاسم وحقوله
        ' الخاصة وحقوله غير المعبّأة، ثم يستبعد ما في قائمة الاستبعاد.
        For Each report As JObject In CType(root.Value(Of JArray)("reports"), IEnumerable(Of JToken)).OfType(Of JObject)()
            Dim info = New SilaReportInfo With {
                .Id = Text(report, "id"),
                .Caption = Text(report, "ar"),
                .QueryKind = Text(report, "query")
            }
            ' The id check compares against earlier report ids ignoring case and against earlier
            ' aliases, as do the alias checks.
            If info.Id = "" OrElse catalog.Reports.Any(Function(existing) String.Equals(existing.Id, info.Id, StringComparison.OrdinalIgnoreCase) OrElse existing.Aliases.Contains(info.Id)) Then
                Throw New InvalidOperationException("تقرير مكرر أو بلا معرّف: " & info.Id)
            End If
            Dim aliases = TryCast(report("aliases"), JArray)
            If aliases IsNot Nothing Then
                For Each [alias] In aliases
                    ' An alias is rejected if it equals an earlier report's id or an earlier
                    ' report's alias. Only reports added before this one are checked.
                    If catalog.Reports.Any(Function(existing) String.Equals(existing.Id, [alias].ToString(), StringComparison.OrdinalIgnoreCase) OrElse existing.Aliases.Contains([alias].ToString())) Then
                        Throw New InvalidOperationException("اسم بديل مكرر: " & [alias].ToString())
                    End If
                    info.Aliases.Add([alias].ToString())
                Next
            End If

            Dim members As New List(Of String)
            Dim setNames = TryCast(report("sets"), JArray)
            If setNames IsNot Nothing Then
                For Each setName In setNames
                    Dim setKey = setName.ToString()
                    If Not catalog.Sets.ContainsKey(setKey) Then
                        Throw New InvalidOperationException("التقرير " & info.Id & " يذكر مجموعة غير معرّفة: " & setKey)
                    End If
                    members.AddRange(catalog.Sets(setKey))
                Next
            End If
            Dim own = TryCast(report("fields"), JArray)
            If own IsNot Nothing Then members.AddRange(own.Select(Function(token) token.ToString()))
            Dim unfilled = TryCast(report("unfilled"), JArray)
            If unfilled IsNot Nothing Then
                For Each key In unfilled
                    ' The key is recorded as unfilled even if it is later excluded. EntriesFor
                    ' walks only Keys, so an excluded unfilled field never appears.
                    info.Unfilled.Add(key.ToString())
                    members.Add(key.ToString())
                Next
            End If

            Dim excluded As New HashSet(Of String)(StringComparer.Ordinal)
            Dim excludeList = TryCast(report("exclude"), JArray)
            If excludeList IsNot Nothing Then
                For Each fieldKey In excludeList
                    If Not catalog.Fields.ContainsKey(fieldKey.ToString()) Then
                        Throw New InvalidOperationException("التقرير " & info.Id & " يستبعد حقلًا غير معرّف: " & fieldKey.ToString())
                    End If
                    excluded.Add(fieldKey.ToString())
                Next
            End If
            ' Own and unfilled keys are validated here rather than when they are read. Exclusion
            ' wins over every way of including a field.
            For Each fieldKey In members
                If Not catalog.Fields.ContainsKey(fieldKey) Then
                    Throw New InvalidOperationException("التقرير " & info.Id & " يذكر حقلًا غير معرّف: " & fieldKey)
                End If
                If excluded.Contains(fieldKey) OrElse info.Keys.Contains(fieldKey) Then Continue For
                info.Keys.Add(fieldKey)
            Next

            Dim names = TryCast(report("names"), JObject)
            If names IsNot Nothing Then
                For Each item In names.Properties()
                    If Not catalog.Fields.ContainsKey(item.Name) Then
                        Throw New InvalidOperationException("التقرير " & info.Id & " يعيد تسمية حقل غير معرّف: " & item.Name)
                    End If
                    ' A rename for a field that is not in Keys is stored but has no effect.
                    info.Names(item.Name) = item.Value.ToString()
                Next
            End If

            catalog.Reports.Add(info)
        Next

        Return catalog
    End Function

    ''' <summary>قائمة التقارير بترتيب الملف.</summary>
    Public Shared Function Reports() As IList(Of SilaReportInfo)
        ' This returns a new list, so callers cannot reorder or resize the cached one. The items
        ' are the same objects.
        Return Data().Reports.ToList()
    End Function

    ''' <summary>يعيد التقرير المعرّف باسمه أو باسم بديل، أو Nothing.</summary>
    Public Shared Function FindReport(reportId As String) As SilaReportInfo
        Dim id = (If(reportId, "")).Trim()
        Return Data().Reports.FirstOrDefault(
            Function(report) String.Equals(report.Id, id, StringComparison.OrdinalIgnoreCase) OrElse report.Aliases.Contains(id))
    End Function

    ''' <summary>عناوين الأقسام بترتيب الملف (أزواج: المعرّف والاسم العربي).</summary>
    Public Shared Function SectionCaptions() As IList(Of KeyValuePair(Of String, String))
        Return Data().Sections.ToList()
    End Function

    ''' <summary>
    ''' مدخلات تقرير واحد بنسخ مستقلة من الكتالوج، مع أسمائه الخاصة
    ''' وحقوله غير المعبّأة، مرتبة حسب ترتيب الأقسام ثم ترتيب الحقول
    ''' في الملف.
    ''' </summary>
    Public Shared Function EntriesFor(reportId As String) As IList(Of SilaReportFieldEntry)
        Dim report = FindReport(reportId)
        ' An unknown or blank report id gives an empty list, not an error.
        If report Is Nothing Then Return New List(Of SilaReportFieldEntry)
        Dim catalog = Data()
        Dim entries As New List(Of SilaReportFieldEntry)
        For Each fieldKey In report.Keys
            ' The per-report caption and unfilled flag are set on Clone's result, not on the
            ' catalog's stored entry.
            Dim entry = catalog.Fields(fieldKey).Clone()
            Dim caption As String = Nothing
            If report.Names.TryGetValue(fieldKey, caption) Then entry.Caption = caption
            If report.Unfilled.Contains(fieldKey) Then entry.IsFilled = False
            entries.Add(entry)
        Next
        Return entries.OrderBy(Function(entry) entry.SectionOrder).ThenBy(Function(entry) entry.Order).ToList()
    End Function

    ''' <summary>
    ''' مدخلات تقرير مضافًا إليها أعمدة بيانات الطباعة التي لا مقابل لها
    ''' في الكتالوج، في قسم «حقول أخرى» وباسمها الفني، مع تعليم الأسماء
    ''' التقنية المخبّأة.
    ''' </summary>
    Public Shared Function WithExtraColumns(reportId As String, columnNames As IEnumerable(Of String)) As IList(Of SilaReportFieldEntry)
        Dim entries = EntriesFor(reportId).ToList()
        Dim catalog = Data()
        ' Only Data-kind names block extra columns, compared ignoring case. A column "total" is
        ' therefore absorbed by "d:Total".
        Dim seen As New HashSet(Of String)(
            entries.Where(Function(entry) entry.Kind = SilaReportFieldKind.Data).Select(Function(entry) entry.Name),
            StringComparer.OrdinalIgnoreCase)
        Dim ungroupedIndex = catalog.Sections.FindIndex(Function(section) section.Key = OtherSectionId)
        ' If the file has no "other" section, Integer.MaxValue below places the extras after every
        ' catalog section.
        Dim ungroupedCaption = If(ungroupedIndex < 0, "حقول أخرى", catalog.Sections(ungroupedIndex).Value)
        For Each columnName In If(columnNames, Enumerable.Empty(Of String)())
            ' Names are trimmed before the duplicate check. Blank names and repeats within
            ' columnNames are skipped.
            If String.IsNullOrWhiteSpace(columnName) OrElse Not seen.Add(columnName.Trim()) Then Continue For
            entries.Add(New SilaReportFieldEntry With {
                .Key = "d:" & columnName.Trim(),
                .Kind = SilaReportFieldKind.Data,
                .Name = columnName.Trim(),
                .SectionId = OtherSectionId,
                .SectionCaption = ungroupedCaption,
                .SectionOrder = If(ungroupedIndex >= 0, ungroupedIndex, Integer.MaxValue),
                .Order = entries.Count,
                .Caption = columnName.Trim(),
                .Hint = "عمود موجود في بيانات الطباعة ولم يُسمَّ بالعربي بعد.",
                .IsTechnical = IsTechnicalName(columnName),
                .IsExtra = True
            })
        Next
        Return entries.OrderBy(Function(entry) entry.SectionOrder).ThenBy(Function(entry) entry.Order).ToList()
    End Function

    ''' <summary>هل الاسم من الأنماط المخبّأة افتراضيًا؟</summary>
    Public Shared Function IsTechnicalName(name As String) As Boolean
        ' Matching is case-sensitive. "CustomerID", "ID_Ref", "SaveUser" and "HasImage" match, but
        ' "isPaid" does not.
        Return TechnicalNamePattern.IsMatch((If(name, "")).Trim())
    End Function

    ''' <summary>
    ''' هل المدخل مطابق لنص البحث؟ كل كلمة بحث يجب أن توجد في نص يجمع
    ''' الاسم العربي والاسم الفني واسم القسم والملاحظة، بعد توحيد
    ''' الكتابة بـ VelratoCanonicalTerms.
    ''' </summary>
    Public Shared Function Matches(entry As SilaReportFieldEntry, query As String) As Boolean
        If entry Is Nothing Then Return False
        ' Terms are split on spaces only. Both query and text go through the same normalization
        ' and lowercasing, so they compare in one form.
        Dim terms = VelratoCanonicalTerms.NormalizeArabic(If(query, "")).ToLowerInvariant().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' An empty or all-space query matches every entry.
        If terms.Length = 0 Then Return True
        Dim haystack = VelratoCanonicalTerms.NormalizeArabic(
            entry.Caption & " " & entry.Name & " " & entry.SectionCaption & " " & entry.Hint).ToLowerInvariant()
        ' Every term must appear somewhere in the text as a substring. Terms may match inside
        ' longer words and in any order.
        Return terms.All(Function(word) haystack.Contains(word))
    End Function
End Class
