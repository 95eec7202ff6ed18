' Checks and edits report-layout XML templates kept as bytes. Read parses the bytes with DTDs and
' external resolution turned off and the size capped, then passes the tree to DemandSafe, which
' rejects scripts, data connections, external URLs, unlisted control types and executable data
' sources. Projection turns a template into JSON with page settings, header and footer note text,
' and a list of label and table-cell controls. Patch takes JSON of that same shape, checks every
' key and value, applies them to a freshly read document, runs DemandSafe again and returns the
' result as UTF-8 bytes. Both Projection and Patch use Controls, so the field keys one reports are
' the keys the other accepts.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only Shared members, and the private constructor stops anyone from creating an instance.
''' </summary>
Friend NotInheritable Class SilaReportStudioTemplateXml
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rejects Nothing, empty input, or input over 4194304 bytes before parsing, and
    ''' MaxCharactersInDocument limits the decoded text to the same count. Every document it returns
    ''' has already passed DemandSafe, so callers never receive an unchecked tree.
    ''' </summary>
    Friend Shared Function Read(bytes As Byte()) As XDocument
        If bytes Is Nothing OrElse bytes.Length = 0 OrElse bytes.Length > 4194304 Then
            Throw New ArgumentException("حجم تصميم التقرير غير صالح.")
        End If
        ' Prohibit makes any DOCTYPE raise an XmlException, and the Nothing resolver stops
        ' external entities or resources from loading.
        Dim settings As New XmlReaderSettings() With {
            .DtdProcessing = DtdProcessing.Prohibit,
            .XmlResolver = Nothing,
            .MaxCharactersInDocument = 4194304
        }
        Using stream As New MemoryStream(bytes)
            Using reader As XmlReader = XmlReader.Create(stream, settings)
                ' PreserveWhitespace keeps whitespace-only text, so a document that Patch saves
                ' again keeps its original spacing.
                Dim document = XDocument.Load(reader, LoadOptions.PreserveWhitespace)
                DemandSafe(document)
                Return document
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Visits every element and throws an ArgumentException at the first broken rule. Element and
    ''' attribute names are lowercased and compared ordinally, so case gives no way around a check.
    ''' </summary>
    Friend Shared Sub DemandSafe(document As XDocument)
        If document.Root Is Nothing Then
            Throw New ArgumentException("التصميم فارغ.")
        End If

        For Each node In document.Descendants()
            If node.Name.LocalName.ToLowerInvariant().StartsWith("script", StringComparison.Ordinal) Then
                ' An element whose name starts with "script" is allowed only when it is empty: no
                ' child elements, whitespace-only text, and every attribute value exactly "" with
                ' no trimming, so an attribute holding only spaces still throws.
                If node.HasElements OrElse Not String.IsNullOrWhiteSpace(node.Value) OrElse node.Attributes().Any(Function(item) item.Value <> "") Then
                    Throw New ArgumentException("التصميم يحتوي سكربتًا غير مسموح.")
                End If
            End If
            For Each attribute In node.Attributes()
                Dim name = attribute.Name.LocalName.ToLowerInvariant()
                Dim value = attribute.Value.Trim()
                ' Any attribute whose name starts with "script" must be blank after trimming. The
                ' one exception is scriptlanguage, which may hold any value.
                If name.StartsWith("script", StringComparison.Ordinal) AndAlso name <> "scriptlanguage" AndAlso value <> "" Then
                    Throw New ArgumentException("لا تُحفظ سكربتات في القوالب.")
                End If
                ' Contains matches names that merely include these words, so an attribute named
                ' xconnectionstringx is caught too. Only datasourcetype needs an exact match. A
                ' blank value is accepted.
                If name.Contains("connectionstring") OrElse name.Contains("datamembertype") OrElse name = "datasourcetype" Then
                    If value <> "" Then
                        Throw New ArgumentException("اتصالات البيانات داخل التصميم غير مسموحة.")
                    End If
                End If
                If name = "imageurl" OrElse name = "navigationurl" OrElse name = "navigateurl" Then
                    If value <> "" Then
                        Throw New ArgumentException("مصادر وروابط خارجية داخل التصميم غير مسموحة.")
                    End If
                End If
                ' Every ControlType value is checked, blank ones included. An empty value reduces
                ' to "", which is in neither list, so it throws.
                If name = "controltype" AndAlso Not SafeControlType(value) Then
                    Throw New ArgumentException("نوع عنصر غير معتمد في التصميم.")
                End If
                ' ObjectType is rejected when it contains either data-source name anywhere in the
                ' text, ignoring case.
                If name = "objecttype" AndAlso (value.IndexOf("SqlDataSource", StringComparison.OrdinalIgnoreCase) >= 0 _
                    OrElse value.IndexOf("ObjectDataSource", StringComparison.OrdinalIgnoreCase) >= 0) Then
                    Throw New ArgumentException("مصدر بيانات تنفيذي غير مسموح في التصميم.")
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keeps the text before the first comma, which drops any assembly part of a qualified name. It
    ''' then removes the UI namespace prefix and requires an exact, case-sensitive match. For
    ''' example, "DevExpress.XtraReports.UI.XRLabel, SomeAssembly" reduces to "XRLabel" and passes.
    ''' The four report class names keep their TelvaBex namespace because only the UI prefix is
    ''' removed.
    ''' </summary>
    Private Shared Function SafeControlType(value As String) As Boolean
        Dim typeName = value.Split(","c)(0).Trim()
        If typeName.StartsWith("DevExpress.XtraReports.UI.", StringComparison.Ordinal) Then
            typeName = typeName.Substring("DevExpress.XtraReports.UI.".Length)
        End If
        If {"TelvaBex.RptFatora", "TelvaBex.RptFatora_Cysarex", "TelvaBex.RptFatoraReceipt", "TelvaBex.RptEsal"}.Contains(typeName) Then
            Return True
        End If
        Return {"TopMarginBand", "BottomMarginBand", "ReportHeaderBand", "ReportFooterBand", "PageHeaderBand",
            "PageFooterBand", "DetailBand", "DetailReportBand", "GroupHeaderBand", "GroupFooterBand",
            "SubBand", "XRLabel", "XRTable", "XRTableRow", "XRTableCell", "XRPictureBox", "XRLine",
            "XRShape", "XRPageInfo", "XRCheckBox", "XRBarCode", "XRPanel", "XRRichText", "XRChart",
            "XRCrossBandLine", "XRCrossBandBox", "XRCharacterComb", "XRZipCode"}.Contains(typeName)
    End Function

    ''' <summary>
    ''' Yields, lazily, each element that has a Name and whose ControlType contains "XRLabel" or
    ''' "XRTableCell" as an ordinal substring. Each call scans the document again, so Patch sees
    ''' notes it added earlier in the same run.
    ''' </summary>
    Private Shared Iterator Function Controls(document As XDocument) As IEnumerable(Of XElement)
        For Each node In document.Descendants()
            If (node.Attribute("Name") IsNot Nothing AndAlso node.Attribute("ControlType") IsNot Nothing AndAlso node.Attribute("ControlType").Value.IndexOf("XRLabel", StringComparison.Ordinal) >= 0) OrElse (node.Attribute("Name") IsNot Nothing AndAlso node.Attribute("ControlType") IsNot Nothing AndAlso node.Attribute("ControlType").Value.IndexOf("XRTableCell", StringComparison.Ordinal) >= 0) Then
                Yield node
            End If
        Next
    End Function

    Friend Shared Function Projection(bytes As Byte()) As JObject
        Dim document = Read(bytes)
        Dim fields As New JArray()
        For Each node In Controls(document)
            ' The two note labels are reported only as header_text and footer_text, never as
            ' fields.
            If {"SilaStudioHeaderText", "SilaStudioFooterText"}.Contains(CStr(node.Attribute("Name"))) Then
                Continue For
            End If
            fields.Add(New JObject(
                New JProperty("key", node.Attribute("Name").Value),
                New JProperty("caption", If(CStr(node.Attribute("Text")), "")),
                New JProperty("visible", Not String.Equals(CStr(node.Attribute("Visible")), "false", StringComparison.OrdinalIgnoreCase)),
                New JProperty("caption_editable", Not IsBound(node))
            ))
        Next
        Dim root = document.Root
        Return New JObject(
            New JProperty("orientation", If(String.Equals(CStr(root.Attribute("Landscape")), "true", StringComparison.OrdinalIgnoreCase), "landscape", "portrait")),
            New JProperty("paper", If({"A4", "A5"}.Contains(CStr(root.Attribute("PaperKind"))), CStr(root.Attribute("PaperKind")), "native")),
            New JProperty("title", If(CStr(root.Attribute("DisplayName")), "")),
            New JProperty("header_text", NoteText(document, "SilaStudioHeaderText")),
            New JProperty("footer_text", NoteText(document, "SilaStudioFooterText")),
            New JProperty("fields", fields))
    End Function

    ''' <summary>
    ''' A control counts as bound when any element below it is named ExpressionBindings or
    ''' DataBindings, or when the control has an ExpressionBindings attribute.
    ''' </summary>
    Private Shared Function IsBound(node As XElement) As Boolean
        Return node.Descendants().Any(Function(child) child.Name.LocalName = "ExpressionBindings" OrElse
            child.Name.LocalName = "DataBindings") OrElse node.Attribute("ExpressionBindings") IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns the element with this Name that sits somewhere under a Parameters element. Zero
    ''' matches or more than one both give Nothing.
    ''' </summary>
    Private Shared Function ParameterNode(document As XDocument, key As String) As XElement
        Dim nodes As List(Of XElement) = document.Descendants().Where(Function(node) CStr(node.Attribute("Name")) = key AndAlso node.Ancestors().Any(Function(parent) parent.Name.LocalName = "Parameters")).ToList()
        If nodes.Count <> 1 Then
            Return Nothing
        End If
        Return nodes.Single()
    End Function

    Private Shared Function ParameterValue(document As XDocument, key As String) As String
        Dim node As XElement = ParameterNode(document, key)
        ' Prefers ValueInfo over Value, and gives "" when the node or both attributes are missing.
        Return If(node Is Nothing, "", If(CStr(node.Attribute("ValueInfo")), If(CStr(node.Attribute("Value")), "")))
    End Function

    ''' <summary>
    ''' Works on a document newly read from the original bytes, and any check that fails throws
    ''' before anything is written. A rejected request therefore returns no bytes and changes
    ''' nothing. Keys left out of layout keep the template's values.
    ''' </summary>
    Friend Shared Function Patch(original As Byte(), layout As JObject) As Byte()
        If layout Is Nothing Then
            Throw New ArgumentException("تعديلات التصميم مطلوبة.")
        End If
        Dim document = Read(original)
        ' Any top-level key outside the six known ones is rejected, and the error names the first
        ' such key.
        Dim modifiers = layout.Properties().Where(Function(item) Not {"orientation", "paper", "title", "header_text", "footer_text", "fields"}.Contains(item.Name))
        If modifiers.Any() Then
            Throw New ArgumentException("خاصية تصميم غير مسموحة: " & modifiers.First().Name)
        End If

        If layout("orientation") IsNot Nothing Then
            Dim orientation As String = CStr(layout("orientation"))
            If orientation <> "portrait" AndAlso orientation <> "landscape" Then
                Throw New ArgumentException("اتجاه الورقة غير صالح.")
            End If
            document.Root.SetAttributeValue("Landscape", If(orientation = "landscape", "true", "false"))
        End If
        If layout("paper") IsNot Nothing Then
            Dim paper As String = CStr(layout("paper"))
            If paper <> "A4" AndAlso paper <> "A5" AndAlso paper <> "native" Then
                Throw New ArgumentException("مقاس الورقة غير مدعوم.")
            End If
            ' "native" keeps whatever PaperKind is already present and does not remove it.
            If paper <> "native" Then
                document.Root.SetAttributeValue("PaperKind", paper)
            End If
        End If
        If layout("title") IsNot Nothing Then
            document.Root.SetAttributeValue("DisplayName", BoundedText(layout("title"), 160))
        End If

        ' Each tuple holds the JSON key, the Name of the note label, and the band type where that
        ' label is created if it is missing.
        Dim notes As Tuple(Of String, String, String)() = {
            Tuple.Create("header_text", "SilaStudioHeaderText", "ReportHeaderBand"),
            Tuple.Create("footer_text", "SilaStudioFooterText", "ReportFooterBand")}
        For Each note In notes
            If layout(note.Item1) IsNot Nothing Then
                SetStaticNote(document, note.Item2, note.Item3, BoundedText(layout(note.Item1), 1000))
            End If
        Next

        If layout("fields") IsNot Nothing Then
            Dim fields As JArray = TryCast(layout("fields"), JArray)
            ' A fields value that is not an array, or an array with more than 300 entries, is
            ' rejected.
            If fields Is Nothing OrElse fields.Count > 300 Then
                Throw New ArgumentException("قائمة عناصر التصميم غير صالحة.")
            End If
            Dim keys As New HashSet(Of String)(StringComparer.Ordinal)
            For Each item As JObject In fields
                Dim key As String = BoundedText(item("key"), 160)
                ' Keys are compared ordinally. A key repeated in the request throws before any
                ' lookup is made.
                If Not keys.Add(key) Then
                    Throw New ArgumentException("عنصر تصميم مكرر.")
                End If
                ' Exactly one matching control must carry the Name. The note labels are XRLabels
                ' too, so they can also be edited through fields.
                Dim matches As List(Of XElement) = Controls(document).Where(Function(control) control.Attribute("Name").Value = key).ToList()
                If matches.Count <> 1 Then
                    Throw New ArgumentException("عنصر التصميم غير معروف أو مكرر: " & key)
                End If
                Dim node As XElement = matches.Single()
                If item("caption") IsNot Nothing Then
                    Dim caption As String = BoundedText(item("caption"), 500)
                    ' A bound control accepts a caption only when it is unchanged, for example
                    ' when echoed from Projection, and any other text throws. An unbound control
                    ' gets its Text replaced.
                    If IsBound(node) AndAlso caption <> If(CStr(node.Attribute("Text")), "") Then
                        Throw New ArgumentException("قيمة الحقل مرتبطة ببيانات المستند؛ لا تستبدل بنص ثابت: " & key)
                    ElseIf Not IsBound(node) Then
                        node.SetAttributeValue("Text", caption)
                    End If
                End If
                If item("visible") IsNot Nothing Then
                    ' Only a JSON boolean is accepted, so the string "true" throws.
                    If item("visible").Type <> JTokenType.Boolean Then
                        Throw New ArgumentException("إظهار العنصر يحتاج قيمة منطقية.")
                    End If
                    node.SetAttributeValue("Visible", If(CBool(item("visible")), "true", "false"))
                End If
            Next
        End If

        ' Runs the checks again on the edited tree before it is serialized.
        DemandSafe(document)
        Using output As New MemoryStream()
            ' Writes UTF-8 without a byte-order mark and without indentation. CloseOutput False
            ' keeps the stream open, and disposing the writer first flushes it, so ToArray sees
            ' all the bytes.
            Using writer As XmlWriter = XmlWriter.Create(output, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = False, .CloseOutput = False})
                document.Save(writer)
            End Using
            Return output.ToArray()
        End Using
    End Function

    Private Shared Function NoteText(document As XDocument, key As String) As String
        ' SingleOrDefault throws if more than one element has this Name. When none is found, the
        ' result is "".
        Dim node As XElement = document.Descendants().SingleOrDefault(Function(item) CStr(item.Attribute("Name")) = key)
        Return If(node Is Nothing, "", If(CStr(node.Attribute("Text")), ""))
    End Function

    ''' <summary>
    ''' Adds a child named Item plus the smallest number from 1 up that is still free. With Item1
    ''' and Item3 present, it adds Item2.
    ''' </summary>
    Private Shared Function NewItem(parent As XElement) As XElement
        Dim index As Integer = 1
        Do While parent.Element("Item" & index.ToString(CultureInfo.InvariantCulture)) IsNot Nothing
            index += 1
        Loop
        Dim item As New XElement("Item" & index.ToString(CultureInfo.InvariantCulture))
        parent.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Returns one more than the largest Ref anywhere in the document, or 1 when there is none. For
    ''' Refs 1, 4 and 7 it returns 8. Integer.Parse throws on a Ref that is not an integer.
    ''' </summary>
    Private Shared Function NextReference(document As XDocument) As Integer
        Dim references = document.Descendants().Attributes("Ref").Select(Function(item) Integer.Parse(item.Value, CultureInfo.InvariantCulture))
        If Not references.Any() Then
            Return 1
        End If
        Return references.Max() + 1
    End Function

    ''' <summary>
    ''' Does nothing when the label is missing and the text is empty. Otherwise it finds the label,
    ''' or creates it in the first band of the given type under the root's Bands element, creating
    ''' that band with zero height if needed.
    ''' </summary>
    Private Shared Sub SetStaticNote(document As XDocument, key As String, bandType As String, text As String)
        Dim target As XElement = document.Descendants().SingleOrDefault(Function(item) CStr(item.Attribute("Name")) = key)
        If target Is Nothing AndAlso text = "" Then
            Return
        End If
        If target Is Nothing Then
            Dim bands As XElement = document.Root.Element("Bands")
            If bands Is Nothing Then
                Throw New ArgumentException("بنية أقسام التقرير غير متاحة.")
            End If
            Dim band As XElement = bands.Elements().FirstOrDefault(Function(item) CStr(item.Attribute("ControlType")) = bandType)
            If band Is Nothing Then
                band = NewItem(bands)
                ' The new band is already attached but has no Ref yet, so it does not affect the
                ' number computed here.
                band.SetAttributeValue("Ref", NextReference(document))
                band.SetAttributeValue("ControlType", bandType)
                band.SetAttributeValue("Name", "SilaStudio" & bandType)
                band.SetAttributeValue("HeightF", "0")
            End If
            ' The new label is placed at the band's current height, so it sits below the existing
            ' content.
            Dim top As Single = Single.Parse(If(CStr(band.Attribute("HeightF")), "0"), CultureInfo.InvariantCulture)
            Dim controlsNode As XElement = band.Element("Controls")
            If controlsNode Is Nothing Then
                controlsNode = New XElement("Controls")
                band.Add(controlsNode)
            End If
            target = NewItem(controlsNode)
            target.SetAttributeValue("Ref", NextReference(document))
            target.SetAttributeValue("ControlType", "XRLabel")
            target.SetAttributeValue("Name", key)
            target.SetAttributeValue("Multiline", "true")
            target.SetAttributeValue("CanGrow", "true")
            ' The width is PageWidth minus the first two Margins values. With both attributes
            ' missing, that is 827 minus 20 plus 20, which gives 787.
            Dim usableWidth As Single = Single.Parse(If(CStr(document.Root.Attribute("PageWidth")), "827"), CultureInfo.InvariantCulture)
            Dim margins As String() = If(CStr(document.Root.Attribute("Margins")), "20,20,20,20").Split(","c)
            If margins.Length <> 4 Then
                Throw New ArgumentException("هوامش الورقة غير صالحة.")
            End If
            usableWidth -= Single.Parse(margins(0), CultureInfo.InvariantCulture) + Single.Parse(margins(1), CultureInfo.InvariantCulture)
            target.SetAttributeValue("LocationFloat", "0, " & top.ToString(CultureInfo.InvariantCulture))
            target.SetAttributeValue("SizeF", usableWidth.ToString(CultureInfo.InvariantCulture) & ", 28")
            target.SetAttributeValue("TextAlignment", "MiddleCenter")
            ' The band grows by 32 for the 28-high label. For a band at 50, the label is placed at
            ' 0, 50 and the band becomes 82.
            band.SetAttributeValue("HeightF", (top + 32).ToString(CultureInfo.InvariantCulture))
        End If
        ' This applies to an existing label that is bound, since a newly created label never has
        ' bindings.
        If IsBound(target) Then
            Throw New ArgumentException("نص الرأس أو التذييل مرتبط ببيانات؛ حرره من المصمم الأصلي.")
        End If
        target.SetAttributeValue("Text", text)
    End Sub

    ''' <summary>
    ''' Requires a JSON string token. A missing token, a null, or a number throws. The maximum
    ''' counts UTF-16 characters, and an empty string is allowed.
    ''' </summary>
    Private Shared Function BoundedText(value As JToken, maximum As Integer) As String
        If value Is Nothing OrElse value.Type <> JTokenType.String Then
            Throw New ArgumentException("نص التصميم غير صالح.")
        End If
        Dim result As String = CStr(value)
        If result.Length > maximum Then
            Throw New ArgumentException("نص التصميم أطول من المسموح.")
        End If
        Return result
    End Function
End Class
