' Loads guided-tour definitions from JSON files under the catalog root and chooses which tour, or
' which set of tours, applies to a topic, a form identity or a live control. LoadAll reads and
' parses the tours folder again on every call, and every lookup starts from that list. Lookups
' narrow it by topic, then by identity, native form type and caption, entry conditions and step
' access checks. UniquePreferred turns a candidate list into one tour only when the highest
' priority is not tied. ParseFile and its helpers reject a whole file on any malformed field.
Imports System.IO
Imports System.Text

''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class VelratoGuideTourCatalog
    Private Sub New()
    End Sub

    Public Shared Function ToursDirectory() As String
        Return Path.Combine(VelratoGuideCatalog.DefaultRoot(), "tours")
    End Function

    ''' <summary>
    ''' Files are sorted by path, ignoring case, so "first match" results elsewhere depend on
    ''' file-name order. A file that fails to parse is skipped. An exception while listing the
    ''' folder stops the loop and returns the tours collected so far.
    ''' </summary>
    Public Shared Function LoadAll() As List(Of SilaGuideTourDef)
        Dim tours As New List(Of SilaGuideTourDef)()
        Try
            Dim root = ToursDirectory()
            If Not Directory.Exists(root) Then Return tours
            For Each filePath In Directory.GetFiles(root, "*.json").OrderBy(Function(p) p, StringComparer.OrdinalIgnoreCase)
                Dim tour = ParseFile(filePath)
                If tour IsNot Nothing Then tours.Add(tour)
            Next
        Catch
        End Try
        Return tours
    End Function

    Public Shared Function Find(id As String) As SilaGuideTourDef
        If String.IsNullOrWhiteSpace(id) Then Return Nothing
        ' Only the argument is trimmed; the stored Id is compared as read from JSON.
        Return LoadAll().FirstOrDefault(Function(t) String.Equals(t.Id, id.Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns a tour for a topic without looking at any control.
    ''' </summary>
    Public Shared Function FindForTopic(topicId As String) As SilaGuideTourDef
        If String.IsNullOrWhiteSpace(topicId) Then Return Nothing
        Dim candidates = LoadAll().Where(Function(t) String.Equals(t.Topic, topicId, StringComparison.OrdinalIgnoreCase)).ToList()
        ' When no tour of the topic has an identity, the first one in file order wins and
        ' AutoSelect and priority are ignored.
        If Not candidates.Any(Function(t) t.Identity <> String.Empty) Then
            Return candidates.FirstOrDefault()
        End If

        ' Otherwise only tours that open unconditionally compete: AutoSelect, no entry "when"
        ' conditions, and not requiring a current context. A priority tie among them yields
        ' Nothing.
        Return UniquePreferred(candidates.Where(Function(t) t.AutoSelect AndAlso t.EntryWhen.Count = 0 AndAlso Not t.EntryRequiresCurrent).ToList())
    End Function

    ''' <summary>
    ''' Returns Nothing for unreadable JSON, a blank id, a missing or non-array "steps", no object
    ''' steps, or any FormatException thrown by the condition and array readers. One bad file
    ''' therefore only drops that tour.
    ''' </summary>
    Friend Shared Function ParseFile(path1 As String) As SilaGuideTourDef
        Try
            Dim root = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(path1, Encoding.UTF8))
            ' Defaults: autoSelect is true when absent, priority is 0, and requiresCurrent counts
            ' only when "entry" is an object with a true value. entry.bar is read only from an
            ' object "entry".
            Dim tour As New SilaGuideTourDef With {
                .EntryWhen = ReadConditions(root, "when"),
                .AutoSelect = root("autoSelect") Is Nothing OrElse CBool(root("autoSelect")),
                .SelectionPriority = If(root("priority") Is Nothing, 0, CInt(root("priority"))),
                .EntryRequiresCurrent = TypeOf root("entry") Is Newtonsoft.Json.Linq.JObject AndAlso root("entry")("requiresCurrent") IsNot Nothing AndAlso CBool(root("entry")("requiresCurrent")),
                .Identity = Str(root, "identity"),
                .EntryOpenBar = If(TypeOf root("entry") Is Newtonsoft.Json.Linq.JObject, Str(CType(root("entry"), Newtonsoft.Json.Linq.JObject), "bar"), String.Empty),
                .NativeFormTypes = IntArray(root, "nativeFormTypes"),
                .NativeFormCaption = Str(root, "nativeFormCaption"),
                .Id = CStr(root("id")),
                .Title = CStr(root("title")),
                .Topic = If(root("topic") Is Nothing, String.Empty, CStr(root("topic")))
            }

            ' A missing "id" leaves Id as Nothing, which this check also rejects.
            If String.IsNullOrWhiteSpace(tour.Id) Then Return Nothing
            Dim steps = TryCast(root("steps"), Newtonsoft.Json.Linq.JArray)
            If steps Is Nothing Then Return Nothing

            ' Non-object items in "steps" are ignored rather than rejected. Step defaults are kind
            ' "control", barProvider "devexpress" (both lowercased), keyField "Key" and expect
            ' "none".
            For Each item In steps.OfType(Of Newtonsoft.Json.Linq.JObject)()
                tour.Steps.Add(New SilaGuideTourStep With {
                    .Conditions = ReadConditions(item, "when"),
                    .Id = Str(item, "id"),
                    .CoverageKey = Str(item, "coverage"),
                    .TargetKind = If(Str(item, "kind") = String.Empty, "control", Str(item, "kind").ToLowerInvariant()),
                    .TargetName = Str(item, "target"),
                    .BarProvider = If(Str(item, "barProvider") = String.Empty, "devexpress", Str(item, "barProvider").ToLowerInvariant()),
                    .MenuPath = StringArray(item, "menuPath"),
                    .OwnerControl = Str(item, "owner"),
                    .ViewName = Str(item, "view"),
                    .FieldName = Str(item, "field"),
                    .RowKeyField = If(Str(item, "keyField") = String.Empty, "Key", Str(item, "keyField")),
                    .RowKey = Str(item, "key"),
                    .SystemTypes = IntArray(item, "systemTypes"),
                    .Products = StringArray(item, "products"),
                    .Scope = Str(item, "scope"),
                    .Permissions = StringArray(item, "permissions"),
                    .SheetContextMember = Str(item, "sheetMember"),
                    .FormName = Str(item, "form"),
                    .FormText = Str(item, "formText"),
                    .ControlName = Str(item, "control"),
                    .Text = Str(item, "text"),
                    .Expect = If(Str(item, "expect") = String.Empty, "none", Str(item, "expect")),
                    .OpenBar = Str(item, "open")
                })
            Next

            ' Because of this check, code such as TopicEntryChoices can read Steps(0) without a
            ' count check.
            If tour.Steps.Count = 0 Then Return Nothing
            Return tour
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves a tour from an identity string, using the native form type and caption only to
    ''' filter tours whose identity matches exactly.
    ''' </summary>
    Public Shared Function FindForIdentity(topicId As String,
                                            identity As String,
                                            Optional nativeFormType As Integer? = Nothing,
                                            Optional nativeCaption As String = "") As SilaGuideTourDef
        ' A blank identity never matches, even though the fallback below could match tours with an
        ' empty identity.
        If String.IsNullOrWhiteSpace(identity) Then Return Nothing
        Dim byTopic = LoadAll().Where(Function(t) String.Equals(t.Topic, topicId, StringComparison.OrdinalIgnoreCase)).ToList()
        Dim exact = byTopic.Where(Function(t) String.Equals(t.Identity, identity, StringComparison.OrdinalIgnoreCase)).ToList()
        Dim caption = nativeCaption
        ' When any tour declares this exact identity, the fallback is not used even if the filter
        ' below leaves nothing. An empty NativeFormTypes or NativeFormCaption on a tour accepts
        ' any form type or caption. A non-empty list needs a supplied type that it contains.
        If exact.Count > 0 Then
            Return UniquePreferred(exact.Where(Function(t) t.AutoSelect AndAlso
                                   t.EntryWhen.Count = 0 AndAlso
                                   (t.NativeFormTypes.Length = 0 OrElse
                                    (nativeFormType.HasValue AndAlso t.NativeFormTypes.Contains(nativeFormType.Value))) AndAlso
                                   (t.NativeFormCaption = String.Empty OrElse
                                    VelratoGuideCatalog.NormalizeArabic(t.NativeFormCaption) =
                                    VelratoGuideCatalog.NormalizeArabic(caption))).ToList())
        End If
        ' The identity is read as form name, then optional form text after "@". For example
        ' "FrmA@Sales" gives parts ("FrmA", "Sales"), and "FrmA" alone matches on form name only.
        ' Parts after a second "@" are ignored.
        Dim parts = identity.Split("@"c)
        ' Only tours without a declared identity are tried here, matched by their first step's
        ' form name (ignoring case) and normalized form text. The first one in file order wins.
        Return byTopic.FirstOrDefault(Function(t) t.Identity = String.Empty AndAlso
                                           t.Steps.Count > 0 AndAlso
                                           String.Equals(t.Steps(0).FormName, parts(0), StringComparison.OrdinalIgnoreCase) AndAlso
                                           (parts.Length = 1 OrElse
                                            VelratoGuideCatalog.NormalizeArabic(t.Steps(0).FormText) =
                                            VelratoGuideCatalog.NormalizeArabic(parts(1))))
    End Function

    ''' <summary>
    ''' Returns the single tour with the highest SelectionPriority, or Nothing for an empty list or
    ''' a tie. For example, priorities 5, 5, 2 give Nothing, and 5, 2 give the priority-5 tour.
    ''' </summary>
    Private Shared Function UniquePreferred(tours As List(Of SilaGuideTourDef)) As SilaGuideTourDef
        If tours.Count = 0 Then Return Nothing
        Dim maxPriority = tours.Max(Function(t) t.SelectionPriority)
        ' Two items are enough to detect a tie at the top priority.
        Dim preferred = tours.Where(Function(t) t.SelectionPriority = maxPriority).Take(2).ToList()
        Return If(preferred.Count = 1, preferred(0), Nothing)
    End Function

    ''' <summary>
    ''' Lists every tour of the topic that can start from the given control right now, ordered by
    ''' descending priority, then by title.
    ''' </summary>
    Public Shared Function AvailableForContext(topicId As String, source As Control) As List(Of SilaGuideTourDef)
        Dim tours As New List(Of SilaGuideTourDef)()
        If source Is Nothing OrElse source.IsDisposed Then Return tours

        SilaGuideRuntime.IdentityFor(source)
        ' The topic is compared with the VB "=" operator here, unlike the ignore-case comparison
        ' in FindForTopic and FindForIdentity.
        For Each item In LoadAll().Where(Function(t) t.Topic = topicId AndAlso IdentityMatchesSource(t, source))
            Dim candidateSource = VelratoGuideTourState.SourceRoot(item, source)
            ' An empty status string from NativeModeStatus means the native form check passed.
            If candidateSource IsNot Nothing AndAlso
               SilaGuideTourTargets.NativeModeStatus(candidateSource, item.NativeFormTypes, item.NativeFormCaption) = String.Empty Then
                ' Matches returns a nullable result, and only a definite True admits the tour;
                ' Nothing is treated like False.
                Dim matched = VelratoGuideTourState.Matches(item.EntryWhen, candidateSource)
                If matched.HasValue AndAlso matched.Value Then
                    Dim context As New VelratoGuideTourContext With {
                        .Root = candidateSource,
                        .Window = candidateSource.FindForm()
                    }
                    ' One step that passes its access check is enough. Each step uses its own
                    ' "open" bar and falls back to the tour's entry bar.
                    If item.Steps.Any(Function(step1) VelratoGuideTourAccess.Check(step1, context, If(step1.OpenBar <> String.Empty, step1.OpenBar, item.EntryOpenBar)) = String.Empty) Then tours.Add(item)
                End If
            End If
        Next

        Return tours.OrderByDescending(Function(t) t.SelectionPriority).ThenBy(Function(t) t.Title).ToList()
    End Function

    ''' <summary>
    ''' For tours with native form types, the native form check replaces the identity string
    ''' comparison entirely. Other tours compare identities ignoring case against the resolved
    ''' source root.
    ''' </summary>
    Private Shared Function IdentityMatchesSource(definition As SilaGuideTourDef, source As Control) As Boolean
        Dim owner = VelratoGuideTourState.SourceRoot(definition, source)
        If owner Is Nothing Then Return False
        If definition.NativeFormTypes.Length > 0 Then
            Return SilaGuideTourTargets.NativeModeStatus(owner, definition.NativeFormTypes, definition.NativeFormCaption) = String.Empty
        End If

        Return String.Equals(definition.Identity, SilaGuideRuntime.IdentityFor(owner), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Lists the tours of a topic that can be offered as entry points without a live control.
    ''' </summary>
    Public Shared Function TopicEntryChoices(topicId As String) As List(Of SilaGuideTourDef)
        Dim candidates = LoadAll().Where(Function(t) t.Topic = topicId).ToList()
        Dim byIdentity As List(Of SilaGuideTourDef) = candidates.Where(Function(t) t.Identity <> String.Empty).ToList()
        ' When no tour of the topic has an identity, every candidate is returned unfiltered in
        ' file order.
        If byIdentity.Count = 0 Then
            Return candidates
        End If

        Dim result As New List(Of SilaGuideTourDef)()
        ' Only identity tours that open from an entry bar and need no current context are offered.
        For Each tour In byIdentity.Where(Function(t) Not t.EntryRequiresCurrent AndAlso t.EntryOpenBar <> String.Empty)
            ' The first step is checked with no context. A result of "ContextStateUnknown" is
            ' still accepted, so tours are not hidden just because the state cannot be known
            ' without a control.
            Dim reason = VelratoGuideTourAccess.Check(tour.Steps(0), Nothing, tour.EntryOpenBar)
            If reason = String.Empty OrElse reason = "ContextStateUnknown" Then
                result.Add(tour)
            End If
        Next

        Return result.OrderByDescending(Function(t) t.SelectionPriority).ThenBy(Function(t) t.Title).ToList()
    End Function

    ''' <summary>
    ''' The return value says whether the control belongs to a form type covered by native tours.
    ''' The topic is set only when exactly one topic applies.
    ''' </summary>
    Public Shared Function TryResolveNativeTopic(source As Control, ByRef topic As VelratoGuideTopic) As Boolean
        topic = Nothing
        If source Is Nothing OrElse source.IsDisposed Then Return False

        ' The part of the identity before "@" is matched against the control's type.
        Dim nativeTours = LoadAll().Where(Function(t) t.Identity <> String.Empty AndAlso
                                         t.NativeFormTypes.Length > 0 AndAlso
                                         SilaGuideTourTargets.TypeMatches(source.GetType(), t.Identity.Split("@"c)(0))).ToList()
        If nativeTours.Count = 0 Then Return False

        Dim formType = SilaGuideTourTargets.NativeFormType(source)
        ' The form is recognized, but with no form type available the topic stays Nothing.
        If Not formType.HasValue Then Return True

        ' Tours must list the form type, match the caption when they declare one, and pass
        ' ContextMatches. Blank topics are dropped and duplicates are merged, ignoring case.
        Dim topicIds = nativeTours.Where(Function(t) t.NativeFormTypes.Contains(formType.Value) AndAlso
                                         (t.NativeFormCaption = String.Empty OrElse
                                          VelratoGuideCatalog.NormalizeArabic(t.NativeFormCaption) =
                                          VelratoGuideCatalog.NormalizeArabic(source.Text)) AndAlso
                                         VelratoGuideTourState.ContextMatches(t, source)).
                               Select(Function(t) t.Topic).
                               Where(Function(id) id <> String.Empty).
                               Distinct(StringComparer.OrdinalIgnoreCase).
                               ToList()
        ' Two or more distinct topics leave the result ambiguous, so the topic stays Nothing while
        ' the method still returns True. It also stays Nothing when the catalog has no topic with
        ' that id.
        If topicIds.Count = 1 Then
            topic = VelratoGuideCatalog.Load(Nothing).FirstOrDefault(Function(item) String.Equals(item.Id, topicIds(0), StringComparison.OrdinalIgnoreCase))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Chooses one auto-select tour for the topic and control, falling back to identity matching
    ''' when no tour is tied to the control.
    ''' </summary>
    Public Shared Function FindForContext(topicId As String, source As Control) As SilaGuideTourDef
        If source Is Nothing OrElse source.IsDisposed Then Return Nothing
        Dim identity = SilaGuideRuntime.IdentityFor(source)
        ' When some tour of the topic matches the control, the answer comes only from
        ' AvailableForContext, and an empty or tied result gives Nothing without trying the
        ' fallback.
        If LoadAll().Any(Function(t) t.Topic = topicId AndAlso
                                    IdentityMatchesSource(t, source)) Then
            Return UniquePreferred(AvailableForContext(topicId, source).Where(Function(t) t.AutoSelect).ToList())
        End If

        Return FindForIdentity(topicId, identity, SilaGuideRuntime.NativeFormTypeFor(source), source.Text)
    End Function

    ''' <summary>
    ''' Reads an optional "when" array. An absent key gives an empty list, and every other deviation
    ''' throws FormatException, which ParseFile turns into rejecting the file.
    ''' </summary>
    Friend Shared Function ReadConditions(root As Newtonsoft.Json.Linq.JObject, name As String) As List(Of VelratoGuideTourCondition)
        Dim conditions As New List(Of VelratoGuideTourCondition)()
        If root(name) Is Nothing Then Return conditions
        Dim items = TryCast(root(name), Newtonsoft.Json.Linq.JArray)
        If items Is Nothing Then Throw New FormatException("Tour conditions must be an array")
        For Each token In items
            Dim item = TryCast(token, Newtonsoft.Json.Linq.JObject)
            ' Each entry must be an object whose "equals" is a boolean or string value. A JSON
            ' null or a number is rejected.
            If item Is Nothing OrElse Not TypeOf item("equals") Is Newtonsoft.Json.Linq.JValue Then Throw New FormatException("Invalid tour condition")
            Dim value = CType(item("equals"), Newtonsoft.Json.Linq.JValue)
            If value.Type <> Newtonsoft.Json.Linq.JTokenType.Boolean AndAlso value.Type <> Newtonsoft.Json.Linq.JTokenType.String Then Throw New FormatException("Invalid condition value")
            Dim condition As New VelratoGuideTourCondition With {
                .Kind = If(Str(item, "kind") = String.Empty, "control", Str(item, "kind").ToLowerInvariant()),
                .Target = Str(item, "target"),
                .View = Str(item, "view"),
                .Field = Str(item, "field"),
                .Key = Str(item, "key"),
                .KeyField = If(Str(item, "keyField") = String.Empty, "Key", Str(item, "keyField")),
                .PropertyName = Str(item, "property").ToLowerInvariant(),
                .Expected = value.Value
            }
            ' The kind defaults to "control" and the property is lowercased before both lists are
            ' checked. A missing "property" becomes empty and is therefore rejected.
            If Not {"control", "tab", "column", "bar", "tile", "context"}.Contains(condition.Kind) OrElse Not {"visible", "enabled", "readonly", "text", "empty", "positive", "checked", "pagevisible", "selected", "onscreen", "present", "allowed", "journalmode"}.Contains(condition.PropertyName) Then Throw New FormatException("Unknown tour condition")
            ' The "context" kind is accepted only for the single target, property and three
            ' expected strings listed here. The target comparison is case-sensitive.
            If condition.Kind = "context" AndAlso (condition.Target <> "FrmQaidMaly" OrElse
                                                   condition.PropertyName <> "journalmode" OrElse
                                                   Not {"journal", "settlement-cash", "settlement-card"}.Contains(TryCast(condition.Expected, String))) Then
                Throw New FormatException("Unknown native context contract")
            End If
            conditions.Add(condition)
        Next
        Return conditions
    End Function

    ''' <summary>
    ''' An absent key gives an empty array. A non-array, or any non-string element, throws. Empty
    ''' strings are dropped, so ["a", ""] yields just "a".
    ''' </summary>
    Private Shared Function StringArray(o As Newtonsoft.Json.Linq.JObject, name As String) As String()
        If o(name) Is Nothing Then Return Array.Empty(Of String)()
        Dim items = TryCast(o(name), Newtonsoft.Json.Linq.JArray)
        If items Is Nothing OrElse items.Any(Function(v) v.Type <> Newtonsoft.Json.Linq.JTokenType.String) Then Throw New FormatException("Invalid tour string array: " & name)
        Return items.Select(Function(v) Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)).Where(Function(v) v <> String.Empty).ToArray()
    End Function

    ''' <summary>
    ''' Accepts only JSON integer tokens, so a value such as 3.0 or "3" makes the whole file
    ''' invalid.
    ''' </summary>
    Private Shared Function IntArray(o As Newtonsoft.Json.Linq.JObject, name As String) As Integer()
        If o(name) Is Nothing Then Return Array.Empty(Of Integer)()
        Dim items = TryCast(o(name), Newtonsoft.Json.Linq.JArray)
        If items Is Nothing OrElse items.Any(Function(v) v.Type <> Newtonsoft.Json.Linq.JTokenType.Integer) Then Throw New FormatException("Invalid tour integer array: " & name)
        Return items.Select(Function(v) CInt(v)).ToArray()
    End Function

    ''' <summary>
    ''' Absent keys and JSON null both read as an empty string, so callers test against String.Empty
    ''' rather than Nothing. Other values go through CStr, and a value that cannot convert throws.
    ''' </summary>
    Private Shared Function Str(o As Newtonsoft.Json.Linq.JObject, name As String) As String
        Dim value = o(name)
        If value Is Nothing OrElse value.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return String.Empty
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Looks up display text and a bar name for a control in elements.json, which is read from disk
    ''' on every call. The key is "form/control", for example "FrmA" and "btnSave" give
    ''' "FrmA/btnSave".
    ''' </summary>
    Public Shared Function Element(formName As String, controlName As String, ByRef text As String, ByRef bar As String) As Boolean
        ' The out values are cleared first so that early returns leave them empty.
        text = String.Empty
        bar = String.Empty
        Try
            Dim path1 = Path.Combine(VelratoGuideCatalog.DefaultRoot(), "elements.json")
            If Not File.Exists(path1) Then Return False
            Dim root = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(path1, Encoding.UTF8))
            Dim item = TryCast(root(formName & "/" & controlName), Newtonsoft.Json.Linq.JObject)
            If item Is Nothing Then Return False
            text = Str(item, "text")
            bar = Str(item, "bar")
            ' Success requires non-empty text; bar may still be filled when this returns False.
            Return text <> String.Empty
        Catch
            Return False
        End Try
    End Function
End Class
