' Loads two embedded JSON resources on first use: a schema catalog whose "tables" entries hold
' columns and link strings, and a semantics file whose "objects" entries hold purpose, module,
' sensitivity, reviewed flag and column meanings. It turns them, together with two hardcoded
' dictionaries, into plain text for an assistant's context. Catalog() and Semantics() are the only
' loaders, and every query method goes through them, so the first call parses under a shared lock
' and later calls reuse the cached objects. PurposeOf ranks reviewed semantics above the
' TablePurpose fallback. DescribeObject and SearchObjects combine purposes, column meanings,
' catalog columns, links and reverse links from ReferencedBy into one answer.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' وصول إلى كتالوج المخطط (مورد مضمّن) ومعجم مصطلحات سيلا.
''' المحتوى يُقرأ من SILA_SCHEMA_CATALOG.generated.json وSILA_SEMANTICS.json.
''' </summary>
Public NotInheritable Class SilaAgentKnowledge

    ''' <summary>
    ''' The private constructor and all-shared members mean the class is never instantiated; callers
    ''' use it only through the type name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stays Nothing until the first Catalog() call and is never reset afterwards. A failed or
    ''' missing load caches an empty {"tables":{}} object, so the resource is not retried for the
    ''' rest of the process.
    ''' </summary>
    Private Shared _catalog As JObject
    ''' <summary>
    ''' Works the same way as the catalog cache, with the placeholder {"objects":{}} when loading
    ''' fails or the resource is absent.
    ''' </summary>
    Private Shared _semantics As JObject
    ''' <summary>
    ''' A single lock guards both caches, so a slow first catalog parse also holds up a concurrent
    ''' first semantics load.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()

    ''' <summary>
    ''' معجم مصطلحات سيلا (عربي/تقني) - مكتوب، لا يحتاج كتالوج حي، لذلك فهو
    ''' متوفر دائمًا في كل بيئة.
    ''' </summary>
    Public Shared ReadOnly Glossary As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"DocumentWait", "مستند معلّق: محفوظ لكنه غير معتمد، فلا يدخل الأرصدة ولا التقارير المالية حتى يعتمده المستخدم المخول."},
        {"معلق", "المستند المعلّق محفوظ لكنه غير معتمد، فلا يؤثر على الأرصدة حتى يُعتمد."},
        {"Del", "حذف منطقي: المستند يبقى في القاعدة للتدقيق لكنه يُستبعد من كل التقارير."},
        {"الدفتر", "الدفتر (TblSheet) هو سلسلة ترقيم لنوع مستند معين، مثل دفتر فواتير مبيعات الفرع أ. الصلاحيات قد تقيّد المستخدم بدفاتر محددة."},
        {"الحساب الإجمالي", "حساب في الشجرة (مثل العملاء) تُفتح تحته الحسابات التحليلية لكل عميل، ويجب أن يساوي رصيده مجموعها. كان يسمى «حساب الرقابة»."},
        {"الحساب التحليلي", "حساب فرعي لكل عميل أو مورد أو موظف تحت الحساب الإجمالي، وله كشف وأعمار ديون وسقف ائتمان."},
        {"أعمار الديون", "تقسيم دين كل حساب حسب عمر الفواتير غير المسددة: غير مستحق، حتى 30 يومًا، 60، 90، 180، وأكثر، مع الدفعات المقدمة."},
        {"ميزان المراجعة", "قائمة بكل الحسابات: رصيد أول المدة، حركة الفترة مدين ودائن، والرصيد الختامي. مجموع المدين يساوي مجموع الدائن إذا كانت القيود متوازنة."},
        {"مركز التكلفة", "بُعد تحليلي يوزع الإيرادات والمصروفات على أقسام أو فروع أو أنشطة لمعرفة ربحية كل منها."},
        {"قيد أول المدة", "القيد الذي ينقل أرصدة الافتتاح في بداية السنة المالية (IsQaidFirst)."},
        {"الوردية", "فترة عمل كاشير بخزينة محددة: يفتحها برصيد افتتاحي ويغلقها بمقارنة النقد الفعلي بالمتوقع."},
        {"الفاتورة المبدئية", "عرض سعر أو فاتورة مؤقتة لا تؤثر على المخزون ولا الحسابات حتى تُحوَّل لفاتورة نهائية."}
    }

    ''' <summary>
    ''' الغرض المعروف لكل جدول، يُستعمل حين لا يوجد غرض مراجَع في الدلالات.
    ''' </summary>
    Private Shared ReadOnly TablePurpose As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"TblFatora", "رأس الفاتورة لكل أنواع الفواتير والمذكرات (المبيعات، المشتريات، المردودات، الجرد، التحويل، التصنيع...)."},
        {"TblFatoraHaraka", "بنود الفواتير: الصنف والكمية والسعر والخصم والمخزن."},
        {"TblEsal", "الإيصالات: قبض، صرف، تحويل، تسويات."},
        {"TblQaidNo", "رأس القيد اليومي لكل مستند مرحّل أو قيد يدوي."},
        {"TblQaid", "سطور القيود: الحساب، المدين ma، الدائن da، العملة، مركز التكلفة، المشروع، الفرع."},
        {"TblTree", "دليل الحسابات (الشجرة) بما فيه العملاء والموردون والموظفون والخزائن."},
        {"TblTreeStatic", "ربط الجذور الأساسية لدليل الحسابات (العملاء، الموردون، الخزائن...)."},
        {"TblTreeCost", "مراكز التكلفة."},
        {"TblItem", "بطاقة الصنف: الاسم والأسعار والتكلفة والرصيد والتصنيفات."},
        {"TblStoreItem", "رصيد الصنف في كل مخزن."},
        {"TblStore", "المخازن."},
        {"TblSheet", "الدفاتر وترقيمها ونوع المستند وحساباتها الافتراضية."},
        {"TblUser", "مستخدمو النظام ومجموعاتهم."},
        {"TblSecurity", "صلاحيات كل مجموعة مستخدمين."},
        {"TblProgSetting", "إعدادات البرنامج والمفاتيح العامة (الصف ProgGroupNo=0)."},
        {"TblProject", "بطاقات المشاريع."},
        {"TblBranch", "الفروع."},
        {"TblParty", "بطاقة الحساب التحليلي الموحدة (عميل/مورد)."},
        {"TblSubLedgerControl", "الحسابات الإجمالية للحساب التحليلي ونوع كل منها."},
        {"TblUserShift", "الورديات."},
        {"TblGarmetraAmal", "أوامر العمل."},
        {"TblPayrollRun", "كشوف المرتبات."},
        {"TblFixedAsset", "بطاقات الأصول الثابتة."},
        {"TblSick", "ملف المريض (المستشفى)."},
        {"TblEwa", "الإيواء (تنويم المرضى)."},
        {"ViewQaidHaraka", "عرض سطور القيود مع بيانات رأسها؛ مصدر كشف الحساب."},
        {"ViewTree", "عرض الشجرة مع مستوياتها TreeID_1..10 لتجميع الحسابات."},
        {"ViewFatora", "عرض بنود الفواتير مع رؤوسها."},
        {"ViewEsal", "عرض الإيصالات بأسماء الحسابات."}
    }

    ''' <summary>معرفة عامة عن سيلا تُحقن في سياق المساعد (جاهزة ولا تحتاج كتالوج حي).</summary>
    Public Shared Function SemanticsDigest() As String
        ' Everything in the digest is fixed text except the module map at the end, which is the
        ' only part that depends on the embedded semantics resource.
        Dim sb As New StringBuilder()
        sb.AppendLine("## كيف تعمل سيلا (مرجعك لفهم الأسئلة والنتائج)")
        sb.AppendLine("- الدفتر = TblSheet.SheetID، ولكل دفتر نوع مستند: 1 مبيعات، 2 مشتريات، 3 مردود مبيعات، 4 مردود مشتريات، 5 عرض سعر (مبيعات مبدئية سابقًا)، 6 أول المدة، 7 تسويات جردية (جرد المخزون سابقًا)، 10 مذكرة مخزون/تحويل، 13 طلب شراء (مشتريات مبدئية سابقًا)، 14 تصنيع، 15 إذن صرف، 16 إذن استلام، 17 أمر بيع (أمر توريد سابقًا)، 18 أمر شراء، 24 مذكرة جرد، 8 إيصال قبض، 9 إيصال صرف، 12 تحويل، 11 قيد يومية.")
        sb.AppendLine("- الفاتورة: TblFatora رأس وTblFatoraHaraka بنود، والربط بالرقم + الدفتر. الإيصال: TblEsal (مدين TreeID_ma، دائن TreeID_da). القيد: TblQaidNo رأس وTblQaid سطور.")
        sb.AppendLine("- في TblFatora وTblEsal: DocumentType = رقم الدفتر (TblSheet.SheetID) لا نوع المستند. نوع المستند هو TblSheet.DocumentType. فواتير المبيعات = JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType=1. FatoraType ليس نوع المستند. التاريخ DocumentDate (لا يوجد FatoraDate). (تحقق حيًا 2026-10-14: هذا يطابق تقرير المبيعات.)")
        sb.AppendLine("- كل مستند مرحَّل يكتب سطور قيد في TblQaid. رصيد أي حساب = مجموع المدين ma ناقص الدائن da للسطور غير المحذوفة وغير المعلقة؛ الموجب مدين.")
        sb.AppendLine("- المستند المعلق (DocumentWait=1) غير معتمد ولا يدخل الأرصدة. المحذوف منطقيًا Del=1 يبقى في القاعدة ولا يدخل التقارير.")
        sb.AppendLine("- دليل الحسابات TblTree شجري (TreeParentID) وحتى 10 مستويات؛ جذور مهمة معرّفة في TblTreeStatic: العملاء، الموردون، الموظفون، الخزائن، المصارف، المصروفات، المبيعات، المشتريات، المخزون، تكلفة المبيعات.")
        sb.AppendLine("- العميل والمورد والموظف والخزينة كلها حسابات في الشجرة. «دين العميل» = رصيد حسابه حتى التاريخ. باقي الفاتورة FatoraAlbaqy وتاريخ استحقاقها EstehqaqDate.")
        sb.AppendLine("- الصنف TblItem: الرصيد العام ItemMelsavel، وأرصدة المخازن في TblStoreItem، سعر البيع ItemSar، والتكلفة ItemCost معلومة حساسة لا تُعرض إلا لمن يملك صلاحيتها.")
        sb.AppendLine("- مراكز التكلفة TblTreeCost وأوامر العمل TblGarmetraAmal أبعاد على المستندات وسطور القيود.")
        sb.AppendLine("- الحساب التحليلي (عند تفعيله): حسابات العملاء/الموردين الفرعية تحت «حساب إجمالي» (كان يسمى «حساب رقابة»)، وأعمار الديون تحسب من أقدم الفواتير. يسمى «الحساب التحليلي» لا «طرف».")
        sb.AppendLine("- المشاريع والفروع (عند تفعيلها): بُعدان على المستندات وسطور القيود؛ المستند بلا مشروع = لا مشروع، وبلا فرع = الفرع الرئيسي. المستخدم المقيد يرى فروعه فقط.")
        sb.AppendLine("- الورديات TblUserShift: خزينة الكاشير، الافتتاح، المتوقع والفعلي والفرق عند الإغلاق.")
        sb.AppendLine("- المستشفى: المريض TblSick، الأقسام/العيادات TblEiada، الأطباء TblDoctor، الإيواء TblEwa، العمليات TblOperationSchedule. البيانات السريرية لا تُرسل عبر المساعد؛ الأعداد والحالات فقط.")
        sb.AppendLine("- السنة المالية تبدأ من تاريخ بداية السنة في إعدادات البرنامج، وقيد أول المدة (IsQaidFirst) يمثل أرصدة الافتتاح.")
        ' Calling ModuleMap forces Semantics() to load. With no usable semantics it returns "",
        ' and the map line is left out of the digest.
        Dim map = ModuleMap()
        If map <> "" Then sb.AppendLine("- خريطة الجداول المراجَعة حسب الوحدة (للتفاصيل استعمل describe_schema): " & map)
        ' Trim removes the newline that the last AppendLine leaves behind.
        Return sb.ToString().Trim()
    End Function

    ''' <summary>خريطة الكتالوج مختصرة: أسماء الجداول المراجَعة لكل وحدة (أول 8)، باستثناء الحساسة والسريرية.</summary>
    Public Shared Function ModuleMap() As String
        ' TryCast yields Nothing when "objects" is absent or is not an object. The placeholder
        ' yields Count 0, and both cases give "".
        Dim objs = TryCast(Semantics()("objects"), JObject)
        If objs Is Nothing OrElse objs.Count = 0 Then Return ""
        ' An entry is kept only when "reviewed" is true (missing or null counts as false), its
        ' module is not one of the excluded modules, and its sensitivity is not secret or
        ' clinical. An entry with no module has a Nothing key, which passes the Contains test and
        ' forms its own group; it sorts first and prints with an empty label before the colon.
        Dim groups = objs.Properties().Where(Function(p) p.Value.Value(Of Boolean?)("reviewed").GetValueOrDefault(False) AndAlso Not {"numbering", "clinical", "laboratory"}.Contains(p.Value.Value(Of String)("module")) AndAlso Not {"secret", "clinical"}.Contains(p.Value.Value(Of String)("sensitivity"))).GroupBy(Function(p) p.Value.Value(Of String)("module")).OrderBy(Function(g) g.Key)
        Dim lines As New List(Of String)
        For Each g In groups
            ' Names inside each module keep their order in the JSON file. For example, a module
            ' with 12 reviewed tables lists only its first 8.
            lines.Add(g.Key & ": " & String.Join(" ", g.Select(Function(p) p.Name).Take(8)))
        Next
        Dim map = String.Join(" | ", lines)
        ' Caps the map length. A 2000-character map becomes its first 1800 characters plus " ...",
        ' which is 1804 in total, and the cut can fall in the middle of a table name.
        If map.Length > 1800 Then map = map.Substring(0, 1800) & " ..."
        Return map
    End Function

    ''' <summary>
    ''' Returns the cached catalog or loads it once. Once it returns, it never gives back Nothing,
    ''' so callers only need to guard against a missing or non-object "tables" property.
    ''' </summary>
    Public Shared Function Catalog() As JObject
        SyncLock _syncRoot
            If _catalog IsNot Nothing Then Return _catalog
            Try
                Dim asm = GetType(SilaAgentKnowledge).Assembly
                ' Matches by suffix because manifest resource names carry a namespace/folder
                ' prefix. If several resources share the suffix, the first one listed wins.
                Dim resName = asm.GetManifestResourceNames().FirstOrDefault(Function(n) n.EndsWith("SILA_SCHEMA_CATALOG.generated.json", StringComparison.OrdinalIgnoreCase))
                If resName IsNot Nothing Then
                    Using s = asm.GetManifestResourceStream(resName)
                        Using reader = New StreamReader(s, Encoding.UTF8)
                            _catalog = JObject.Parse(reader.ReadToEnd())
                        End Using
                    End Using
                End If
            Catch ex As Exception
                ' The failure is logged with the exception message and swallowed, so callers never
                ' see the exception and instead get the placeholder below.
                SilaAiRuntimeLogger.WriteRuntimeEvent("AGENT_CATALOG_LOAD_FAILED", "تعذر تحميل كتالوج المخطط.", New Dictionary(Of String, Object) From {
                    {"exception_message", ex.Message}
                })
            End Try
            ' The placeholder keeps callers working on an empty "tables" object. DescribeObject
            ' checks its Count = 0 to report that the catalog is unavailable, which is a different
            ' message from "table not found".
            If _catalog Is Nothing Then _catalog = New JObject(New JProperty("tables", New JObject()))
            Return _catalog
        End SyncLock
    End Function

    ''' <summary>
    ''' Mirrors Catalog(): it loads the semantics resource once under the same lock and caches
    ''' either the parsed object or the placeholder.
    ''' </summary>
    Public Shared Function Semantics() As JObject
        SyncLock _syncRoot
            If _semantics IsNot Nothing Then Return _semantics
            Try
                Dim asm = GetType(SilaAgentKnowledge).Assembly
                Dim resName = asm.GetManifestResourceNames().FirstOrDefault(Function(n) n.EndsWith("SILA_SEMANTICS.json", StringComparison.OrdinalIgnoreCase))
                If resName IsNot Nothing Then
                    Using s = asm.GetManifestResourceStream(resName)
                        Using reader = New StreamReader(s, Encoding.UTF8)
                            _semantics = JObject.Parse(reader.ReadToEnd())
                        End Using
                    End Using
                End If
            Catch ex As Exception
                SilaAiRuntimeLogger.WriteRuntimeEvent("AGENT_SEMANTICS_LOAD_FAILED", "تعذر تحميل دلالات المخطط.", New Dictionary(Of String, Object) From {
                    {"exception_message", ex.Message}
                })
            End Try
            ' The empty "objects" placeholder makes SemanticsOf return Nothing and makes ModuleMap
            ' return "" without any extra checks.
            If _semantics Is Nothing Then _semantics = New JObject(New JProperty("objects", New JObject()))
            Return _semantics
        End SyncLock
    End Function

    ''' <summary>إدخال دلالة كائن واحد بالاسم.</summary>
    Public Shared Function SemanticsOf(name As String) As JObject
        ' A Nothing result covers three cases: "objects" is missing, no name matches, or the
        ' matching value is not an object.
        Dim objs = TryCast(Semantics()("objects"), JObject)
        If objs Is Nothing Then Return Nothing
        ' The name is trimmed and compared case-insensitively. A Nothing name becomes "", which
        ' matches only a property whose name is empty.
        Dim p = objs.Properties().FirstOrDefault(Function(x) String.Equals(x.Name, (If(name, "")).Trim(), StringComparison.OrdinalIgnoreCase))
        Return If(p Is Nothing, Nothing, TryCast(p.Value, JObject))
    End Function

    ''' <summary>غرض جدول/منظر.</summary>
    Public Shared Function PurposeOf(name As String) As String
        ' Priority order: a reviewed semantic purpose first, then the TablePurpose dictionary,
        ' then an unreviewed purpose tagged as uncertain, and finally "". Example: for TblQaid
        ' with purpose "X" and reviewed false, the dictionary text is returned; for a name missing
        ' from the dictionary, "X (غير مؤكد)" is returned.
        Dim e = SemanticsOf(name)
        Dim p = If(e IsNot Nothing, If(e.Value(Of String)("purpose"), ""), "")
        ' A missing or null "reviewed" counts as not reviewed, even when a purpose is present.
        Dim reviewed = (e IsNot Nothing AndAlso e.Value(Of Boolean?)("reviewed").GetValueOrDefault(False))
        If p <> "" AndAlso reviewed Then Return p
        ' غير مراجع (أو فارغ): أرجع الغرض المعروف من القاموس إن وُجد، وإلا الغرض غير المراجع مع وسم «غير مؤكد» لمنع الاعتماد الأعمى.
        Dim tp As String = Nothing
        ' The dictionary lookup uses the name as passed, without the trim that SemanticsOf
        ' applies.
        If TablePurpose.TryGetValue(If(name, ""), tp) Then Return tp
        If p <> "" Then Return p & " (غير مؤكد)"
        Return ""
    End Function

    ''' <summary>الجداول/المناظر التي تُشير إلى كائن معين عبر علاقة FK.</summary>
    Public Shared Function ReferencedBy(name As String) As List(Of String)
        ' Link entries are strings of the form "column -> Table.column". This method scans every
        ' table's links for ones whose right side points at the given object.
        Dim results As New List(Of String)
        Dim tables = TryCast(Catalog()("tables"), JObject)
        If tables Is Nothing Then Return results
        ' The trailing dot limits matches to exactly this table. For example, target "TblTree."
        ' matches "TblTree.TreeID" but not "TblTreeCost.CostID". A source table's link "TreeID ->
        ' TblTree.TreeID" is reported as "Source.TreeID".
        Dim target = (If(name, "")).Trim() & "."
        For Each p In tables.Properties()
            Dim links = TryCast(p.Value("links"), JArray)
            If links Is Nothing Then Continue For
            For Each l In links
                Dim s = l.ToString()
                Dim i = s.IndexOf("->", StringComparison.Ordinal)
                ' Link strings without "->" cannot be split and are skipped.
                If i < 0 Then Continue For
                Dim right = s.Substring(i + 2).Trim()
                If right.StartsWith(target, StringComparison.OrdinalIgnoreCase) Then
                    ' A table linking to itself is reported as well, because the source table is
                    ' not excluded.
                    results.Add(p.Name & "." & s.Substring(0, i).Trim())
                End If
            Next
        Next
        Return results
    End Function

    ''' <summary>
    ''' Builds a new case-insensitive set on each call, so membership checks ignore letter case and
    ''' changing the returned set does not touch the cache.
    ''' </summary>
    Public Shared Function KnownObjectNames() As HashSet(Of String)
        Dim s As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim tables = TryCast(Catalog()("tables"), JObject)
        If tables IsNot Nothing Then
            For Each p In tables.Properties()
                s.Add(p.Name)
            Next
        End If
        Return s
    End Function

    ''' <summary>
    ''' Returns an empty list when the name is not in the catalog. Column names come from each
    ''' column's "n" field.
    ''' </summary>
    Public Shared Function ObjectColumns(name As String) As List(Of String)
        Dim res As New List(Of String)
        Dim tables = TryCast(Catalog()("tables"), JObject)
        Dim entry As JObject = Nothing
        If tables IsNot Nothing Then
            For Each p In tables.Properties()
                ' The loop does not stop at the first match, so if two table names differ only in
                ' case, the later one wins.
                If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then entry = TryCast(p.Value, JObject)
            Next
        End If
        If entry Is Nothing Then Return res
        Dim cols = TryCast(entry("columns"), JArray)
        If cols IsNot Nothing Then
            For Each c In cols
                res.Add(c.Value(Of String)("n"))
            Next
        End If
        Return res
    End Function

    ''' <summary>وصف ممتد لكائن واحد: غرضه، معاني أعمدته، أعمدته، علاقاته، ومن يشير إليه.</summary>
    Public Shared Function DescribeObject(name As String, full As Boolean) As String
        ' The name is trimmed before lookup. The result is multi-line text; full raises or removes
        ' the caps on each section.
        Dim target = (If(name, "")).Trim()
        Dim tables = TryCast(Catalog()("tables"), JObject)
        If tables Is Nothing OrElse tables.Count = 0 Then Return "كتالوج المخطط غير متاح في هذه النسخة."
        Dim p = tables.Properties().FirstOrDefault(Function(x) String.Equals(x.Name, target, StringComparison.OrdinalIgnoreCase))
        If p Is Nothing Then
            ' Suggests up to 15 table names that contain the target as a substring. An empty
            ' target matches every name, because IndexOf of "" is 0, so the first 15 tables are
            ' listed.
            Dim near = tables.Properties().Select(Function(x) x.Name).Where(Function(n) n.IndexOf(target, StringComparison.OrdinalIgnoreCase) >= 0).Take(15).ToList()
            Return "لا يوجد جدول بهذا الاسم." & If(near.Count > 0, " أسماء قريبة: " & String.Join(", ", near), "")
        End If

        Dim e As JObject = CType(p.Value, JObject)
        Dim sb As New StringBuilder()
        ' A missing "kind" leaves empty parentheses after the name.
        sb.AppendLine(p.Name & " (" & e.Value(Of String)("kind") & ")")
        Dim purpose = PurposeOf(p.Name)
        If purpose <> "" Then sb.AppendLine("الغرض: " & purpose)

        Dim semEntry = SemanticsOf(p.Name)
        ' The module and sensitivity line appears whenever a semantics entry exists, whether or
        ' not it has been reviewed.
        If semEntry IsNot Nothing Then sb.AppendLine("الوحدة: " & semEntry.Value(Of String)("module") & " | الحساسية: " & semEntry.Value(Of String)("sensitivity"))

        ' معاني الأعمدة (معلومة دقيقة تفيد في الإجابة عن المعنى والسلوك)
        Dim scols = If(semEntry Is Nothing, Nothing, TryCast(semEntry("columns"), JObject))
        If scols IsNot Nothing AndAlso scols.Count > 0 Then
            ' Shows at most 25 column meanings, or 60 when full. Values are rendered with
            ' ToString, so nested JSON appears as raw JSON text.
            sb.AppendLine("معاني الأعمدة: " & String.Join("; ", scols.Properties().Select(Function(c) c.Name & " = " & c.Value.ToString()).Take(If(full, 60, 25))))
        End If

        Dim cols = TryCast(e("columns"), JArray)
        If cols IsNot Nothing Then
            Dim names = cols.Select(Function(c) c.Value(Of String)("n") & ":" & c.Value(Of String)("t")).ToList()
            ' The count in parentheses is always the total number of columns. For example, 55
            ' columns in brief mode shows "(55)", the first 40 as name:type, and then " ...".
            sb.AppendLine("الأعمدة (" & names.Count.ToString() & "): " & String.Join(", ", If(full, names, names.Take(40).ToList())) & If(Not full AndAlso names.Count > 40, " ...", ""))
        End If
        Dim links = TryCast(e("links"), JArray)
        If links IsNot Nothing AndAlso links.Count > 0 Then
            ' Links are capped at 20, or 60 when full, and no ellipsis marks the cut.
            sb.AppendLine("العلاقات: " & String.Join("; ", links.Select(Function(l) l.ToString()).Take(If(full, 60, 20))))
        End If
        ' ReferencedBy rescans every table in the catalog on each call.
        Dim refBy = ReferencedBy(p.Name)
        If refBy.Count > 0 Then
            ' Reverse links are capped at 15, or 60 when full; the ellipsis appears only in brief
            ' mode.
            sb.AppendLine("يُشار إليه من: " & String.Join("; ", refBy.Take(If(full, 60, 15))) & If(Not full AndAlso refBy.Count > 15, " ...", ""))
        End If
        Return sb.ToString().Trim()
    End Function

    ''' <summary>بحث في اسم الكائن أو غرضه أو معاني أعمدته أو أسماء أعمدته عن مصطلح (حتى 30 نتيجة).</summary>
    Public Shared Function SearchObjects(term As String) As String
        ' Each table is matched on four things: a substring of its name (ignoring case), its
        ' purpose, its column-meaning text, or an exact column name (ignoring case).
        Dim t = (If(term, "")).Trim()
        Dim tables = TryCast(Catalog()("tables"), JObject)
        If tables Is Nothing Then Return ""
        Dim results As New List(Of String)
        For Each p In tables.Properties()
            Dim purpose = PurposeOf(p.Name)
            Dim semEntry = SemanticsOf(p.Name)
            ' The column meanings are searched as serialized JSON text, so a term can match a key,
            ' a value, or even JSON punctuation.
            Dim colsDict As String = If(semEntry Is Nothing OrElse semEntry("columns") Is Nothing, "", semEntry("columns").ToString())
            ' String.Contains is ordinal and case-sensitive, so purpose and meaning matches depend
            ' on case while name matches do not. An empty term matches every table by name, which
            ' returns the first 30.
            If p.Name.IndexOf(t, StringComparison.OrdinalIgnoreCase) >= 0 _
               OrElse (purpose <> "" AndAlso purpose.Contains(t)) _
               OrElse (colsDict <> "" AndAlso colsDict.Contains(t)) _
               OrElse ObjectColumns(p.Name).Any(Function(c) c.Equals(t, StringComparison.OrdinalIgnoreCase)) Then
                ' The purpose is appended only when PurposeOf finds one, which may include the
                ' uncertain tag.
                results.Add(p.Name & If(purpose <> "", " — " & purpose, ""))
            End If
            ' The check runs after each add, so the list never grows past 30 entries.
            If results.Count >= 30 Then Exit For
        Next
        ' With the catalog placeholder, "tables" is an empty object rather than Nothing, so a
        ' failed load gives this "no results" text rather than "".
        If results.Count = 0 Then Return "لا نتائج."
        Return String.Join(vbLf, results)
    End Function

End Class
