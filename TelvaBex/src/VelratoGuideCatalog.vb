Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' Loads the on-disk Guide. The catalog lives under the application's Guide
''' folder as an <c>index.json</c> manifest listing topics, with one body file
''' per topic.
''' </summary>
Public NotInheritable Class VelratoGuideCatalog

    ''' <summary>
    ''' Compared without regard to case. AppOrder puts this key first, and AppCaption gives it a
    ''' fixed caption instead of looking it up in the catalog.
    ''' </summary>
    Public Const WorkspaceApp As String = "workspace"

    ''' <summary>
    ''' Guards the three cache fields together, so a caller never gets a list paired with
    ''' another root's stamp.
    ''' </summary>
    Private Shared ReadOnly Sync As New Object()
    Private Shared _cacheRoot As String = String.Empty
    Private Shared _cacheStamp As DateTime = DateTime.MinValue
    Private Shared _cache As List(Of VelratoGuideTopic) = Nothing

    ''' <summary>
    ''' A non-blank value replaces the folder under the application base for every default-root
    ''' lookup.
    ''' </summary>
    Friend Shared RootOverride As String = String.Empty

    Private Sub New()
    End Sub

    ''' <summary>Folder the installed Guide lives in.</summary>
    Public Shared Function DefaultRoot() As String
        If Not String.IsNullOrWhiteSpace(RootOverride) Then
            Return RootOverride
        End If
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Guide")
    End Function

    ''' <summary>Returns every declared topic. The manifest is cached until its write time changes.</summary>
    Public Shared Function Load(Optional root As String = Nothing) As IReadOnlyList(Of VelratoGuideTopic)
        Dim folder = If(String.IsNullOrWhiteSpace(root), DefaultRoot(), root)
        Dim manifestPath = Path.Combine(folder, "index.json")
        ' A missing manifest returns a new empty list and leaves the cache as it was.
        If Not File.Exists(manifestPath) Then
            Return New List(Of VelratoGuideTopic)()
        End If

        ' The UTC write time is the cache key together with the folder. Any change reloads the
        ' file, even a clock moving backwards. Only one root is cached, so switching roots
        ' evicts the other.
        Dim stamp = File.GetLastWriteTimeUtc(manifestPath)
        SyncLock Sync
            If _cache IsNot Nothing AndAlso String.Equals(_cacheRoot, folder, StringComparison.OrdinalIgnoreCase) AndAlso _cacheStamp = stamp Then
                ' Every hit returns the same shared list instance.
                Return _cache
            End If

            Dim parsed As List(Of VelratoGuideTopic)
            ' A manifest that fails to read or parse becomes an empty list. That result is
            ' cached under the current stamp, so no retry happens until the file is rewritten.
            Try
                parsed = Parse(File.ReadAllText(manifestPath, Encoding.UTF8))
            Catch
                parsed = New List(Of VelratoGuideTopic)()
            End Try

            _cache = parsed
            _cacheRoot = folder
            _cacheStamp = stamp
            Return parsed
        End SyncLock
    End Function

    ''' <summary>Parses the manifest JSON. Entries without an id or a body file are ignored.</summary>
    Public Shared Function Parse(json As String) As List(Of VelratoGuideTopic)
        Dim items As New List(Of VelratoGuideTopic)()
        ' Throws on invalid JSON or a non-object root. Load catches this, but direct callers
        ' do not.
        Dim root = JObject.Parse(json)
        Dim topics = TryCast(root("topics"), JArray)
        If topics Is Nothing Then
            Return items
        End If

        For Each element In topics
            Dim obj = TryCast(element, JObject)
            If obj Is Nothing Then
                Continue For
            End If

            ' A missing, null or blank status defaults to "ready".
            Dim topic = New VelratoGuideTopic() With {
                .Id = Text(obj, "id"),
                .Title = Text(obj, "title"),
                .App = Text(obj, "app"),
                .License = Text(obj, "license"),
                .RelativeFile = Text(obj, "file"),
                .Status = If(String.IsNullOrWhiteSpace(Text(obj, "status")), "ready", Text(obj, "status")),
                .RequiresImages = Flag(obj, "requiresImages"),
                .Forms = TextArray(obj, "forms"),
                .ParityIds = TextArray(obj, "parityIds"),
                .SystemTypes = NumberArray(obj, "systemTypes"),
                .Products = TextArray(obj, "products"),
                .Surfaces = TextArray(obj, "surfaces")
            }

            ' Duplicate ids are not merged, so every entry that passes is kept.
            If topic.Id <> String.Empty AndAlso topic.RelativeFile <> String.Empty Then
                items.Add(topic)
            End If
        Next

        Return items
    End Function

    Private Shared Function Text(item As JObject, name As String) As String
        Dim token = item(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then
            Return String.Empty
        End If
        ' A non-string token comes back as its JSON text, so 12 becomes "12".
        Return token.ToString()
    End Function

    Private Shared Function Flag(item As JObject, name As String) As Boolean
        Dim token = item(name)
        ' Only a real JSON boolean counts. The string "true" reads as False.
        If token Is Nothing OrElse token.Type <> JTokenType.Boolean Then
            Return False
        End If
        Return CBool(CType(token, JValue).Value)
    End Function

    Private Shared Function TextArray(item As JObject, name As String) As String()
        Dim list = TryCast(item(name), JArray)
        If list Is Nothing Then
            Return Array.Empty(Of String)()
        End If
        ' Null and empty elements produce empty strings and are dropped.
        Return list.
            Select(Function(v) v.ToString()).
            Where(Function(s) s <> String.Empty).
            ToArray()
    End Function

    Private Shared Function NumberArray(item As JObject, name As String) As Integer()
        Dim list = TryCast(item(name), JArray)
        If list Is Nothing Then
            Return Array.Empty(Of Integer)()
        End If
        Dim values As New List(Of Integer)()
        For Each v In list
            Dim n As Integer
            ' An entry that is not a whole number, such as "3.0" or "x", is skipped silently.
            If Integer.TryParse(v.ToString(), n) Then
                values.Add(n)
            End If
        Next
        Return values.ToArray()
    End Function

    ''' <summary>
    ''' Narrows topics to those applicable to the desktop, the current system
    ''' and product, and the bars the audience may open. Only ready topics pass
    ''' unless the audience asks for all; a topic declaring no targets on an
    ''' axis passes that test.
    ''' </summary>
    Public Shared Function Visible(topics As IEnumerable(Of VelratoGuideTopic), audience As VelratoGuideAudience) As List(Of VelratoGuideTopic)
        Dim result As New List(Of VelratoGuideTopic)()
        For Each topic In topics
            ' Surface is a hard check: a topic for other platforms never shows
            ' here, not even when the audience asks for all topics.
            If topic.Surfaces.Length > 0 AndAlso Not topic.Surfaces.Contains("desktop", StringComparer.OrdinalIgnoreCase) Then
                Continue For
            End If
            If audience IsNot Nothing AndAlso audience.ShowAll Then
                result.Add(topic)
                Continue For
            End If
            If Not String.Equals(topic.Status, "ready", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            ' With no audience, only surface and readiness filter the topics.
            If audience IsNot Nothing Then
                ' A negative SystemType matches every topic, as does a topic that lists no
                ' system types.
                If audience.SystemType >= 0 AndAlso topic.SystemTypes.Length > 0 AndAlso Not topic.SystemTypes.Contains(audience.SystemType) Then
                    Continue For
                End If
                If audience.Product <> String.Empty AndAlso topic.Products.Length > 0 AndAlso Not topic.Products.Contains(audience.Product, StringComparer.OrdinalIgnoreCase) Then
                    Continue For
                End If

                ' A topic whose bars are all screens the user cannot open is
                ' hidden. Topics documenting no bars are unaffected, as is a
                ' caller that supplied no predicate.
                Dim bars = topic.BarNames()
                ' One permitted bar is enough to show the topic. A predicate that throws
                ' counts as a denial for that bar.
                If bars.Length > 0 AndAlso audience.BarAllowed IsNot Nothing Then
                    Dim permitted = False
                    For Each bar In bars
                        Dim allowed As Boolean
                        Try
                            allowed = audience.BarAllowed.Invoke(bar)
                        Catch
                            allowed = False
                        End Try
                        If allowed Then
                            permitted = True
                            Exit For
                        End If
                    Next
                    If Not permitted Then
                        Continue For
                    End If
                End If
            End If
            result.Add(topic)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Resolves the topic anchored to a specific form, or null. Each candidate's
    ''' Forms entries are <c>TypeName</c> or <c>TypeName@Text-pattern</c>. An entry
    ''' with a pattern is chosen at once when the pattern appears in the form's
    ''' name or text; otherwise the first bare entry for the type is the fallback.
    ''' </summary>
    Public Shared Function FindForForm(topics As IEnumerable(Of VelratoGuideTopic), typeName As String, formName As String, formText As String) As VelratoGuideTopic
        Dim fallback As VelratoGuideTopic = Nothing
        ' Name and text are normalized once, with null treated as empty. Patterns go through
        ' the same normalization, so hamza and diacritic variants still match.
        Dim haystack = NormalizeArabic((If(formName, String.Empty)) & " " & (If(formText, String.Empty)))

        For Each topic In topics
            For Each entry In topic.Forms
                ' Only the text between the first and second '@' is used as the pattern. A
                ' pattern of only whitespace makes the entry a bare one.
                Dim parts = entry.Split("@"c)
                If Not String.Equals(parts(0), typeName, StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                If parts.Length > 1 AndAlso parts(1).Trim() <> String.Empty Then
                    If Not haystack.Contains(NormalizeArabic(parts(1))) Then
                        Continue For
                    End If
                    ' A pattern match returns at once, even when an earlier topic already set
                    ' the fallback. The fallback is the first bare entry in topic order.
                    Return topic
                End If
                If fallback Is Nothing Then
                    fallback = topic
                End If
            Next
        Next

        Return fallback
    End Function

    ''' <summary>Arabic catalog caption for an application key, or the key itself when unknown.</summary>
    Public Shared Function AppCaption(appKey As String) As String
        If String.Equals(appKey, WorkspaceApp, StringComparison.OrdinalIgnoreCase) Then
            Return "الشاشة الرئيسية والواجهة"
        End If
        Dim definition = VelratoAppCatalog.Find(appKey)
        Return If(definition Is Nothing, appKey, definition.Caption)
    End Function

    ''' <summary>Sort position of an application group: workspace first, then catalog order.</summary>
    Public Shared Function AppOrder(appKey As String) As Integer
        If String.Equals(appKey, WorkspaceApp, StringComparison.OrdinalIgnoreCase) Then
            Return 0
        End If
        Dim definition = VelratoAppCatalog.Find(appKey)
        ' Keys the catalog does not know get 9999.
        Return If(definition Is Nothing, 9999, definition.DisplayOrder)
    End Function

    ''' <summary>Returns the text of a topic's body, or an empty string when the file is missing.</summary>
    Public Shared Function ReadTopicText(topic As VelratoGuideTopic, Optional root As String = Nothing) As String
        ' Manifest paths use '/' and are converted to the local separator. Read errors other
        ' than a missing file propagate.
        Dim filePath = Path.Combine(If(String.IsNullOrWhiteSpace(root), DefaultRoot(), root), topic.RelativeFile.Replace("/"c, Path.DirectorySeparatorChar))
        If Not File.Exists(filePath) Then
            Return String.Empty
        End If
        Return File.ReadAllText(filePath, Encoding.UTF8)
    End Function

    ''' <summary>Contains search: folds diacritics and tatweel, unifies hamza forms, and lowercases.</summary>
    Public Shared Function NormalizeArabic(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If
        Dim builder As New StringBuilder(value.Length)
        For Each c In value
            ' Characters from 0x64B to 0x65F, along with 0x640 and 0x670, are dropped
            ' entirely.
            Select Case AscW(c)
                Case &H640, &H64B To &H65F, &H670
                    ' Tatweel and combining diacritics add no meaning.
                Case &H623, &H625, &H622
                    ' Hamza and madda forms compare as their bare alif.
                    builder.Append("ا"c)
                Case &H649
                    ' Alif maqsura searches as ya.
                    builder.Append("ي"c)
                Case &H629
                    ' Ta marbuta searches as ha.
                    builder.Append("ه"c)
                Case Else
                    builder.Append(Char.ToLowerInvariant(c))
            End Select
        Next
        ' The trim runs after mapping. Invariant lowercasing also folds Latin letters, so a
        ' search for "VAT" matches "vat".
        Return builder.ToString().Trim()
    End Function

    ''' <summary>True when the topic matches a query; every term must appear in the title or body.</summary>
    Public Shared Function Matches(topic As VelratoGuideTopic, query As String, Optional root As String = Nothing) As Boolean
        ' A blank query matches every topic.
        If String.IsNullOrWhiteSpace(query) Then
            Return True
        End If
        ' The body file is read from disk on every call, once per topic for each search.
        Dim haystack = NormalizeArabic(topic.Title & " " & ReadTopicText(topic, root))
        ' Terms split only on spaces after normalization, so a tab stays inside a term.
        Dim terms = NormalizeArabic(query).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each term In terms
            If Not haystack.Contains(term) Then
                Return False
            End If
        Next
        Return True
    End Function

End Class
