' Defines the nested specification, row and header records and two private exceptions used by
' SilaBranchOutbox, plus WorkOrderState, the comparable snapshot of a work order. WorkOrderState
' keeps carried fields in an ordinal sorted map and lines as pipe-joined strings. It is filled
' either from an XML row fragment and its lines fragment, or from its own JSON. Two states count
' as equal only when their canonical JSON text matches.
Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Private NotInheritable Class CaptureSpec
        Public Table, Family, Watermark, KeysSql, GuardKey, WaitColumn As String
        Public Content() As String
        ''' <summary>
        ''' Each capture spec counts as required unless it sets this to False.
        ''' </summary>
        Public Required As Boolean = True
    End Class
    Private NotInheritable Class CardTableSpec
        Public Table, Family, Key, MarkColumn As String
        Public Fields() As SilaWebRequests.CardField
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so code can loop over it without a null
        ''' check.
        ''' </summary>
        Public ExtraFields() As SilaWebRequests.CardField = {}
        Public Refused() As String
        Public Extra() As KeyValuePair(Of String, String)
        Public BinaryColumn As String
    End Class
    Private NotInheritable Class BornSpec
        Public Table, Family, Key, MarkColumn As String
        Public Travels() As String
    End Class
    Private NotInheritable Class Row
        Public Family As String
        Public KeyId, ChangeNo As Long
        Public Built As Long?
        Public State, Gen As Integer
        Public Seq, VoidSeq As Long
        Public Hash As String
        Public Ready As Date
    End Class
    Private NotInheritable Class Header
        Public Exists, Deleted, Waiting, Busy As Boolean
        Public Kind, Legs As Integer
        Public Sheet, Id, QaidId As Long
        Public DocDate, Saved As Date
        Public UserNo, MaxAccount, MaxItem As Long
        Public MoveLines As Integer
    End Class
    Private NotInheritable Class NotReadyException
        Inherits Exception
    End Class
    Private NotInheritable Class CardStaysException
        Inherits Exception
        Public ReadOnly Reason As String
        ''' <summary>
        ''' With no argument the reason is "NEW_CARD".
        ''' </summary>
        Public Sub New(Optional ByVal why As String = "NEW_CARD")
            Reason = why
        End Sub
    End Class
    Friend NotInheritable Class WorkOrderState
        ''' <summary>
        ''' Ordinal sorting fixes key order by character code, so the JSON written for equality
        ''' checks does not depend on insertion order or culture.
        ''' </summary>
        Public ReadOnly Fields As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
        Public ReadOnly Lines As New List(Of String)
        ''' <summary>
        ''' A Nothing argument is never equal. Otherwise both states are serialised and compared as
        ''' exact strings.
        ''' </summary>
        Public Function SameAs(ByVal other As WorkOrderState) As Boolean
            Return other IsNot Nothing AndAlso ToJson() = other.ToJson()
        End Function
        Public Function FieldsJson() As JObject
            Dim body As New JObject
            For Each pair In Fields
                body(pair.Key) = pair.Value
            Next pair
            Return body
        End Function
        Public Function LinesJson() As JArray
            Dim arr As New JArray
            For Each line In Lines
                ' The split makes at most three parts, so a note may itself contain "|". For
                ' example "101|5.000|a|b" gives account "101", amount "5.000" and note "a|b". A
                ' missing amount becomes "0.000" and a missing note "".
                Dim f() As String = line.Split(New Char() {"|"c}, 3)
                arr.Add(New JObject From {New JProperty("account", f(0)), New JProperty("amount", If(f.Length > 1, f(1), "0.000")), New JProperty("note", If(f.Length > 2, f(2), ""))})
            Next line
            Return arr
        End Function
        Public Function ToJson() As String
            ' Lines are stored as their raw joined strings under "l", not as the objects LinesJson
            ' builds, which is the shape FromJson reads back.
            Return VelratoOfflineCanonicalJson.Write(New JObject(New JProperty("f", FieldsJson()), New JProperty("l", New JArray(Lines.Select(Of Object)(Function(x) x).ToArray()))))
        End Function
        Public Shared Function FromJson(ByVal text As String) As WorkOrderState
            Dim doc As JObject = SilaBranchOutbox.ParseJson(text)
            Dim st As New WorkOrderState
            ' A missing "f" or "l" entry, or one of the wrong JSON type, yields empty fields or
            ' lines instead of an error.
            Dim fieldObj As JObject = TryCast(doc("f"), JObject)
            If fieldObj IsNot Nothing Then
                For Each prop In fieldObj.Properties()
                    st.Fields(prop.Name) = CStr(prop.Value)
                Next prop
            End If
            Dim lineArr As JArray = TryCast(doc("l"), JArray)
            If lineArr IsNot Nothing Then
                For Each line In lineArr
                    st.Lines.Add(CStr(line))
                Next line
            End If
            Return st
        End Function
        Public Shared Function FromXml(ByVal rowXml As String, ByVal linesXml As String) As WorkOrderState
            Dim st As New WorkOrderState
            ' Fragment conformance accepts several top-level elements. DTDs are refused and no
            ' external resolver is used.
            Dim settings As New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment, .CheckCharacters = False, .DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing}
            Using reader As XmlReader = XmlReader.Create(New StringReader(rowXml), settings)
                While reader.Read()
                    ' Only the first "r" element is read. Each carried field whose attribute is
                    ' absent is stored as "".
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "r" Then
                        For Each f In VelratoWorkOrderCardService.CarriedFields
                            Dim raw As String = reader.GetAttribute(f.Column)
                            st.Fields(f.Column) = If(raw Is Nothing, "", VelratoWorkOrderCardService.FieldText(f.Type, XmlValue(f.Type, raw)))
                        Next f
                        Exit While
                    End If
                End While
            End Using
            If linesXml.Length > 0 Then
                Using reader As XmlReader = XmlReader.Create(New StringReader(linesXml), settings)
                    While reader.Read()
                        If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "l" Then
                            Dim item As String = reader.GetAttribute("AmalTreeID")
                            Dim amount As String = reader.GetAttribute("AmalQema")
                            Dim note As String = reader.GetAttribute("AmalNote")
                            ' A missing item gives an empty account, a missing amount gives 0 and
                            ' a missing note gives "", so every "l" element adds exactly one line.
                            st.Lines.Add(VelratoWorkOrderCardService.LineText(If(item Is Nothing, "", VelratoWorkOrderCardService.FieldText("i"c, XmlValue("i"c, item))), If(amount Is Nothing, CObj(0D), XmlValue("n"c, amount)), If(note, "")))
                        End If
                    End While
                End Using
            End If
            Return st
        End Function
        Private Shared Function XmlValue(ByVal type As Char, ByVal raw As String) As Object
            Select Case type
                Case "i"c, "n"c
                    ' Numbers parse with the invariant culture and Float style, so "12.5" and
                    ' "1E2" both parse. Text that is not a number throws.
                    Return Decimal.Parse(raw, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
                Case "d"c
                    ' Only the first 10 characters are parsed, so any time part after the date is
                    ' dropped.
                    Return Date.Parse(raw.Substring(0, Math.Min(10, raw.Length)), Globalization.CultureInfo.InvariantCulture)
                Case "h"c
                    ' Only the first 8 characters are parsed, which keeps hh:mm:ss and drops
                    ' fractional seconds.
                    Return TimeSpan.Parse(raw.Substring(0, Math.Min(8, raw.Length)), Globalization.CultureInfo.InvariantCulture)
                Case Else
                    Return raw
            End Select
        End Function
    End Class
    Private NotInheritable Class OwnedSpec
        Public Table, Family, Key As String
        Public MarkKey As Long
        Public WaitColumn As String
        Public Content() As String
    End Class
End Class
