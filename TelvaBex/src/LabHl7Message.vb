' Turns HL7 v2 text from laboratory instruments into one flat message object, builds reply
' messages, and converts between bytes and text for MLLP over TCP. Parse strips the frame, takes
' the delimiters from the MSH header, splits the segments and fills the header, patient,
' first-order and observation properties; the derived members then classify the message and pick
' sample keys and the analysis time. The reply builders read only the control id, trigger event
' and sender fields from the parsed original, accept Nothing for it, and return CR-terminated
' segments that Frame wraps into bytes. DecodePayload and ResolveEncoding cover the byte-to-text
' side. The private helpers Field, Component and Unescape read this instance's separators, so
' Parse sets the delimiters before it reads any field.
Imports System.Globalization
Imports System.Text

''' <summary>
''' غلاف HL7 v2.x بسيط لربط الأجهزة المعملية: تحليل الرسائل، وبناء الردود،
''' وتغليفها بإطار MLLP للإرسال عبر TCP.
''' </summary>
Public NotInheritable Class LabHl7Message

    ' محددات إطار MLLP - <VT> + الرسالة + <FS> + <CR>
    Public Const StartBlock As Byte = 11
    ''' <summary>
    ''' Parse also trims these bytes from both ends of its input, so framed text can be passed in
    ''' directly; Frame appends EndBlock and then CarriageReturn after the body.
    ''' </summary>
    Public Const EndBlock As Byte = 28
    Public Const CarriageReturn As Byte = 13

#Region "Message properties"
    ''' <summary>
    ''' Parse overwrites these defaults with the message's own MSH characters; a message built by
    ''' hand keeps them.
    ''' </summary>
    Public Property FieldSeparator As Char = "|"c
    Public Property ComponentSeparator As Char = "^"c
    Public Property RepetitionSeparator As Char = "~"c
    Public Property EscapeCharacter As Char = "\"c
    Public Property SubcomponentSeparator As Char = "&"c

    ''' <summary>
    ''' MSH values are stored trimmed. Because MSH-1 is the separator itself, MSH-n sits at split
    ''' index n-1: MessageType comes from index 8, which is MSH-9.
    ''' </summary>
    Public Property SendingApplication As String = ""
    Public Property SendingFacility As String = ""
    Public Property MessageDateTime As String = ""
    Public Property MessageType As String = "" ' MSH-9 مثل ORU^R01
    Public Property MessageControlId As String = ""
    ''' <summary>
    ''' Holds only the first component of MSH-11.
    ''' </summary>
    Public Property ProcessingId As String = ""
    Public Property VersionId As String = ""
    ''' <summary>
    ''' MSH-16 — application acknowledgment type as sent by the instrument;
    ''' the values 1 or 2 mark a quality control message.
    ''' </summary>
    Public Property ApplicationAckType As String = ""
    ''' <summary>
    ''' MSH-18 — character set declared by the sender, e.g. "ASCII", "8859/1",
    ''' "UNICODE" or "UNICODE UTF-8".
    ''' </summary>
    Public Property CharacterSet As String = ""

    ''' <summary>
    ''' Filled from the last PID segment; a name of "A^B" is stored as "A B".
    ''' </summary>
    Public Property PatientId As String = "" ' PID-3 (أو PID-2)
    Public Property PatientName As String = "" ' PID-5
    ''' <summary>
    ''' Each OBR-based property takes the first non-empty value across all OBR segments, so two
    ''' properties can come from different OBR segments.
    ''' </summary>
    Public Property PlacerOrderNumber As String = "" ' OBR-2 (Sila → Order)
    Public Property FillerOrderNumber As String = "" ' OBR-3 (Result / Instrument Identifier)
    Public Property UniversalServiceId As String = ""
    Public Property ObservationDateTime As String = "" ' OBR-7
    Public Property SpecimenSource As String = ""
    ''' <summary>
    ''' Component separators become dashes and outer dashes are trimmed, so "3^12" gives "3-12" and
    ''' "^5" gives "5".
    ''' </summary>
    Public Property SamplePosition As String = "" ' OBR-10

    ''' <summary>
    ''' _Observations holds only accepted OBX rows, while _Segments keeps every parsed segment, in
    ''' order, including types Parse does not interpret.
    ''' </summary>
    Private ReadOnly _Observations As New List(Of LabHl7Observation)
    Private ReadOnly _Segments As New List(Of String())

    ''' <summary>
    ''' Returns the live list, so changes made by callers change the message itself.
    ''' </summary>
    Public ReadOnly Property Observations As List(Of LabHl7Observation)
        Get
            Return _Observations
        End Get
    End Property

    Public ReadOnly Property Segments As List(Of String())
        Get
            Return _Segments
        End Get
    End Property
#End Region

#Region "Derived"
    ''' <summary>المحفز من MSH-9 مثل R01 أو Q02.</summary>
    Public ReadOnly Property TriggerEvent As String
        Get
            ' "ORU^R01" yields "R01"; a type with no component separator, such as "ACK", yields
            ' "".
            Dim Parts = MessageType.Split(ComponentSeparator)
            Return If(Parts.Length > 1, Parts(1), "")
        End Get
    End Property

    ''' <summary>نوع الرسالة مجرداً من المحفز - ORU / QRY / ORM / ACK.</summary>
    Public ReadOnly Property MessageCode As String
        Get
            ' Parse rejects an empty MSH-9, but on a hand-built message with an empty type this
            ' returns "".
            Return MessageType.Split(ComponentSeparator)(0)
        End Get
    End Property

    Public ReadOnly Property IsResult As Boolean
        Get
            Return String.Equals(MessageCode, "ORU", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' A control sample: MSH-11 = "Q" or MSH-16 = 1/2. The sample number here
    ''' is not a real sample and must never reach the patient result logic.
    ''' </summary>
    Public ReadOnly Property IsQualityControl As Boolean
        Get
            ' The "Q" test ignores case; the ack-type test is an exact match on the already
            ' trimmed MSH-16.
            Return String.Equals(ProcessingId, "Q", StringComparison.OrdinalIgnoreCase) _
                OrElse ApplicationAckType = "1" OrElse ApplicationAckType = "2"
        End Get
    End Property

    ''' <summary>اقتراح مفتاح العينة (OBR-2، وإلا OBR-3).</summary>
    Public Function SampleIdCandidates() As List(Of String)
        ' Returns at most one key: OBR-2 when it is non-blank, otherwise OBR-3, otherwise an empty
        ' list.
        Dim Candidates As New List(Of String)
        Dim Placer = If(PlacerOrderNumber, "").Trim()
        Dim Filler = If(FillerOrderNumber, "").Trim()
        If Placer.Length > 0 Then
            Candidates.Add(Placer)
        ElseIf Filler.Length > 0 Then
            Candidates.Add(Filler)
        End If
        Return Candidates
    End Function

    ''' <summary>
    ''' The value the instrument sent as barcode (OBR-2), when present.
    ''' </summary>
    Public Function BarcodeCandidates() As List(Of String)
        ' Unlike SampleIdCandidates, OBR-3 is never used, so the list is empty whenever OBR-2 is
        ' blank.
        Dim Candidates As New List(Of String)
        Dim Placer = If(PlacerOrderNumber, "").Trim()
        If Placer.Length > 0 Then Candidates.Add(Placer)
        Return Candidates
    End Function

    Public ReadOnly Property IsSampleQuery As Boolean
        Get
            Return String.Equals(MessageCode, "QRY", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' An order message (ORM).
    ''' </summary>
    Public ReadOnly Property IsOrderRequest As Boolean
        Get
            Return String.Equals(MessageCode, "ORM", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>وقت التحليل: OBR-7، وإلا وقت الرسالة MSH-7.</summary>
    Public Function AnalyzedAt() As DateTime?
        ' Falls back to MSH-7 only when OBR-7 is blank. Nothing comes back when the chosen value
        ' cannot be parsed, even if the other one could be.
        Return ParseTimestamp(If(String.IsNullOrWhiteSpace(ObservationDateTime), MessageDateTime, ObservationDateTime))
    End Function

    ''' <summary>تحويل طابع وقت HL7 (بدون المنطقة الزمنية وأجزاء الثانية).</summary>
    Public Shared Function ParseTimestamp(value As String) As DateTime?
        ' Anything shorter than a full yyyyMMdd date returns Nothing.
        Dim Raw = If(value, "").Trim()
        If Raw.Length < 8 Then Return Nothing

        Dim Stamp = Raw
        ' The search starts at index 8, so only a sign after the date part counts as a zone
        ' offset. A value shaped like yyyyMMddHHmmss.ffff+zzzz loses "+zzzz" here and ".ffff" just
        ' below.
        Dim ZoneAt = Stamp.IndexOfAny(New Char() {"+"c, "-"c}, 8)
        If ZoneAt > 0 Then Stamp = Stamp.Substring(0, ZoneAt)
        Dim DotAt = Stamp.IndexOf("."c)
        If DotAt > 0 Then Stamp = Stamp.Substring(0, DotAt)

        ' Only these exact lengths parse (14, 12, 10 or 8 digits), so, for example, a 9-digit
        ' stamp gives Nothing. With DateTimeStyles.None the result has Kind Unspecified and no
        ' zone conversion is applied.
        Dim Formats = New String() {"yyyyMMddHHmmss", "yyyyMMddHHmm", "yyyyMMddHH", "yyyyMMdd"}
        Dim Parsed As DateTime
        If DateTime.TryParseExact(Stamp, Formats, CultureInfo.InvariantCulture, DateTimeStyles.None, Parsed) Then
            Return Parsed
        End If
        Return Nothing
    End Function
#End Region

#Region "Parsing"
    ''' <summary>تحليل نص رسالة HL7 (أول مقطع MSH).</summary>
    Public Shared Function Parse(text As String) As LabHl7Message
        ' Blank input and a missing MSH-9 both surface as FormatException, which TryParse turns
        ' into error text.
        If String.IsNullOrWhiteSpace(text) Then Throw New FormatException("رسالة فارغة.")

        ' Stripping VT, FS, CR, LF and spaces from both ends lets a raw MLLP frame be passed in
        ' unchanged.
        Dim Raw = text.Trim(ChrW(StartBlock), ChrW(EndBlock), ControlChars.Cr, ControlChars.Lf, " "c)
        ' At least eight characters guarantees "MSH", the field separator at index 3, and the four
        ' encoding characters at indexes 4 to 7 (component, repetition, escape, subcomponent).
        If Not Raw.StartsWith("MSH", StringComparison.Ordinal) OrElse Raw.Length < 8 Then
            Throw New FormatException("الرسالة لا تبدأ بمقطع MSH.")
        End If

        Dim Message As New LabHl7Message()
        Message.FieldSeparator = Raw(3)
        Message.ComponentSeparator = If(Raw.Length > 4, Raw(4), "^"c)
        Message.RepetitionSeparator = If(Raw.Length > 5, Raw(5), "~"c)
        Message.EscapeCharacter = If(Raw.Length > 6, Raw(6), "\"c)
        Message.SubcomponentSeparator = If(Raw.Length > 7, Raw(7), "&"c)

        ' Splitting on both CR and LF and dropping empty entries accepts CR, LF or CRLF segment
        ' endings.
        Dim Lines = Raw.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        For Each LineItem In Lines
            Dim Segment = LineItem.Trim()
            ' Fragments shorter than a segment id are skipped and are not kept in Segments.
            If Segment.Length < 3 Then Continue For

            Dim Fields = Segment.Split(Message.FieldSeparator)
            Message.Segments.Add(Fields)
            ' Segment ids match regardless of case; other segment types are only stored in
            ' Segments.
            Select Case Fields(0).ToUpperInvariant()

                ' Every MSH segment overwrites these values, so the last one in the text wins.
                Case "MSH"
                    Message.SendingApplication = Message.Field(Fields, 2)
                    Message.SendingFacility = Message.Field(Fields, 3)
                    Message.MessageDateTime = Message.Field(Fields, 6)
                    Message.MessageType = Message.Field(Fields, 8)
                    Message.MessageControlId = Message.Field(Fields, 9)
                    Message.ProcessingId = Message.Component(Message.Field(Fields, 10), 1)
                    Message.VersionId = Message.Field(Fields, 11)
                    Message.ApplicationAckType = Message.Field(Fields, 15)
                    Message.CharacterSet = Message.Field(Fields, 17)

                ' Outside MSH, split index n is field n, so index 3 is PID-3. PID-2 is used only
                ' when the first component of PID-3 is empty.
                Case "PID"
                    Dim Pid = Message.Component(Message.Field(Fields, 3), 1)
                    If Pid.Length = 0 Then Pid = Message.Component(Message.Field(Fields, 2), 1)
                    Message.PatientId = Pid
                    Message.PatientName = Message.Field(Fields, 5) _
                        .Replace(Message.ComponentSeparator, " "c) _
                        .Trim()

                ' Each field is assigned only while it is still empty, which is what makes the
                ' first non-empty value win.
                Case "OBR"
                    If Message.PlacerOrderNumber.Length = 0 Then _
                        Message.PlacerOrderNumber = Message.Component(Message.Field(Fields, 2), 1)
                    If Message.FillerOrderNumber.Length = 0 Then _
                        Message.FillerOrderNumber = Message.Component(Message.Field(Fields, 3), 1)
                    If Message.UniversalServiceId.Length = 0 Then _
                        Message.UniversalServiceId = Message.Field(Fields, 4)
                    If Message.ObservationDateTime.Length = 0 Then _
                        Message.ObservationDateTime = Message.Field(Fields, 7)
                    If Message.SpecimenSource.Length = 0 Then _
                        Message.SpecimenSource = Message.Component(Message.Field(Fields, 15), 1)
                    If Message.SamplePosition.Length = 0 Then _
                        Message.SamplePosition = Message.Field(Fields, 10) _
                            .Replace(Message.ComponentSeparator, "-"c) _
                            .Trim("-"c)

                Case "OBX"
                    Dim Observation As LabHl7Observation
                    ' Code, Name and coding system are components 1 to 3 of OBX-3; Unit is the
                    ' first component of OBX-6; Flags keeps only the first repetition of OBX-8.
                    Observation = New LabHl7Observation With {
                            .SetId = Message.Field(Fields, 1),
                            .ValueType = Message.Field(Fields, 2),
                            .Code = Message.Component(Message.Field(Fields, 3), 1),
                            .Name = Message.Component(Message.Field(Fields, 3), 2),
                            .CodingSystem = Message.Component(Message.Field(Fields, 3), 3),
                            .Unit = Message.Component(Message.Field(Fields, 6), 1),
                            .ReferenceRange = Message.Field(Fields, 7),
                            .Flags = Message.Field(Fields, 8).Split(Message.RepetitionSeparator)(0).Trim(),
                            .ResultStatus = Message.Field(Fields, 11)
                        }
                    With Observation
                        ' When OBX-3 has no second component, the name falls back to OBX-4, and an
                        ' empty code then takes the name. For example, OBX-3 empty with OBX-4 "1"
                        ' gives both Code and Name "1".
                        If .Name.Length = 0 Then .Name = Message.Field(Fields, 4)
                        If .Code.Length = 0 Then .Code = .Name
                        If Not .IsEncapsulated Then
                            ' Only the first repetition and its first component are kept, so
                            ' "5.2^x~6" becomes "5.2" before unescaping.
                            Dim ValueToken = Message.Field(Fields, 5).Split(Message.RepetitionSeparator)(0)
                            .Value = Message.Unescape(Message.Component(ValueToken, 1))
                        End If
                        ' Rows with no code, or that the observation reports as encapsulated, are
                        ' dropped from Observations, but their segment stays in Segments.
                        If .Code.Length > 0 AndAlso Not .IsEncapsulated Then _
                        Message.Observations.Add(Observation)
                    End With

            End Select
        Next

        ' The check runs after every segment is read, so a later MSH can still supply the type.
        If Message.MessageType.Length = 0 Then Throw New FormatException("نوع الرسالة (MSH-9) غير موجود.")
        Return Message
    End Function

    ''' <summary>
    ''' Every exception is caught: on failure, message is Nothing and errorText holds the exception
    ''' text.
    ''' </summary>
    Public Shared Function TryParse(text As String, ByRef message As LabHl7Message, ByRef errorText As String) As Boolean
        Try
            message = Parse(text)
            errorText = ""
            Return True
        Catch ex As Exception
            message = Nothing
            errorText = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An index past the end gives "" rather than throwing, so short segments leave trailing
    ''' properties empty.
    ''' </summary>
    Private Function Field(fields As String(), index As Integer) As String
        If index < 0 OrElse index >= fields.Length Then Return ""
        Return fields(index).Trim()
    End Function

    ''' <summary>
    ''' The index is 1-based; index 0 or an index past the last component gives "".
    ''' </summary>
    Private Function Component(value As String, index As Integer) As String
        If String.IsNullOrEmpty(value) Then Return ""
        Dim Parts = value.Split(ComponentSeparator)
        Return If(index >= 1 AndAlso index <= Parts.Length, Parts(index - 1).Trim(), "")
    End Function

    ''' <summary>
    ''' Only the F, S, T, R and E sequences are replaced, using this message's own delimiters; any
    ''' other escape sequence stays in the text literally.
    ''' </summary>
    Private Function Unescape(value As String) As String
        If String.IsNullOrEmpty(value) OrElse value.IndexOf(EscapeCharacter) < 0 Then Return value
        Dim E = EscapeCharacter
        Return value _
            .Replace(E & "F" & E, CStr(FieldSeparator)) _
            .Replace(E & "S" & E, CStr(ComponentSeparator)) _
            .Replace(E & "T" & E, CStr(SubcomponentSeparator)) _
            .Replace(E & "R" & E, CStr(RepetitionSeparator)) _
            .Replace(E & "E" & E, CStr(E))
    End Function
#End Region

#Region "Acknowledgement"
    ''' <summary>بناء رد ACK على رسالة أصلية.</summary>
    Public Shared Function BuildAck(original As LabHl7Message, ackCode As String, textMessage As String) As String
        ' The trigger falls back to R01 when there is no original or its MSH-9 had no trigger.
        Dim Event_ As String = If(original IsNot Nothing AndAlso original.TriggerEvent.Length > 0, original.TriggerEvent, "R01")
        Dim ControlId = If(original Is Nothing, "", original.MessageControlId)
        Dim SendingApplication = If(original Is Nothing, "", original.SendingApplication)
        Dim SendingFacility = If(original Is Nothing, "", original.SendingFacility)
        ' The same timestamp becomes both MSH-7 and MSH-10. The header always uses the standard
        ' delimiters and echoes the original sender in MSH-5 and MSH-6.
        Dim Now_ As String = DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)

        Dim Sb As New StringBuilder()
        Sb.Append("MSH|^~\&|TelvaBex|Laboratory|") _
          .Append(Sanitize(SendingApplication)).Append("|") _
          .Append(Sanitize(SendingFacility)).Append("|") _
          .Append(Now_).Append("||ACK^").Append(Event_).Append("|") _
          .Append(Now_).Append("|P|2.3.1||||||UNICODE").Append(ControlChars.Cr)
        ' A blank ackCode becomes AA; a non-blank code is written untrimmed (BuildBsAck trims it).
        ' MSA-2 echoes the original control id.
        Sb.Append("MSA|").Append(If(String.IsNullOrWhiteSpace(ackCode), "AA", ackCode)).Append("|") _
          .Append(Sanitize(ControlId)).Append("|") _
          .Append(Sanitize(textMessage)).Append(ControlChars.Cr)
        Return Sb.ToString()
    End Function

    ''' <summary>
    ''' بناء رد ACK بالشكل المبسط الذي تتوقعه بعض الأجهزة:
    '''      "MSH|^~\&|||||" + الوقت + "||ACK^R01|" + رقم التحكم + "|P|2.3.1||||0||ASCII|||"^M
    '''      "MSA|AA|" + رقم التحكم + "|Message accepted|||0|"^M
    ''' بعض الأجهزة لا تفك ترميز UTF-8 متعدد البايت ضمن نص الرد، لذا يُفرض
    ''' ASCII ويُنقّى نص الرسالة من غير المطبوع.
    ''' </summary>
    Public Shared Function BuildBsAck(original As LabHl7Message, ackCode As String, textMessage As String) As String
        ' The header has no sender fields, and MSH-10 reuses the original control id instead of a
        ' timestamp; MSH-16 is "0" and MSH-18 is ASCII.
        Dim Event_ As String = If(original IsNot Nothing AndAlso original.TriggerEvent.Length > 0, original.TriggerEvent, "R01")
        Dim ControlId = If(original Is Nothing, "", original.MessageControlId)
        Dim Ack As String = If(String.IsNullOrWhiteSpace(ackCode), "AA", ackCode.Trim())
        ' The comparison ignores case, so "aa" counts as accepted but is still written as "aa" in
        ' MSA-1.
        Dim Accepted As Boolean = String.Equals(Ack, "AA", StringComparison.OrdinalIgnoreCase)
        Dim Now_ As String = DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)

        Dim Sb As New StringBuilder()
        Sb.Append("MSH|^~\&|||||").Append(Now_).Append("||ACK^").Append(Event_).Append("|") _
          .Append(Sanitize(ControlId)).Append("|P|2.3.1||||0||ASCII|||").Append(ControlChars.Cr)
        ' An accepted reply always says "Message accepted" with "0" in MSA-6; any other code sends
        ' the filtered caller text with "207".
        Sb.Append("MSA|").Append(Ack).Append("|").Append(Sanitize(ControlId)).Append("|") _
          .Append(If(Accepted, "Message accepted", AsciiText(textMessage))).Append("|||") _
          .Append(If(Accepted, "0", "207")).Append("|").Append(ControlChars.Cr)
        Return Sb.ToString()
    End Function

    ' تنقية نص حر ليصير ASCII آمناً (يُحذف كل حرف خارج نطاق ASCII المطبوع).
    Private Shared Function AsciiText(value As String) As String
        ' Sanitize runs first, then only characters 32 to 126 are kept. Text with nothing
        ' printable left, such as Arabic-only text, becomes "Message rejected".
        Dim Clean = Sanitize(value)
        Dim Sb As New StringBuilder()
        For Each Ch In Clean
            If Ch >= " "c AndAlso Ch < ChrW(127) Then Sb.Append(Ch)
        Next
        Dim Result = Sb.ToString().Trim()
        Return If(Result.Length = 0, "Message rejected", Result)
    End Function

    ''' <summary>
    ''' Decodes an inbound payload into text. When the configured encoding is
    ''' UTF-8 and ANSI fallback is on, the payload is decoded as strict UTF-8
    ''' first, and only bytes that are not valid UTF-8 fall back to Windows-1252.
    ''' Any other encoding decodes the configured way.
    ''' </summary>
    Public Shared Function DecodePayload(bytes As Byte(), configured As Encoding, allowAnsiFallback As Boolean) As String
        ' Null bytes decode as empty text, and a null encoding means UTF-8 without a byte order
        ' mark.
        Dim Buffer As Byte() = If(bytes, New Byte() {})
        Dim Encoding_ As Encoding = If(configured, New UTF8Encoding(False))

        ' The fallback applies only to UTF8Encoding instances; any other encoding decodes
        ' leniently below.
        If allowAnsiFallback AndAlso TypeOf Encoding_ Is UTF8Encoding Then
            Try
                Return New UTF8Encoding(False, True).GetString(Buffer) ' throwOnInvalid
            Catch DecoderEx As System.Text.DecoderFallbackException
                ' When strict decoding fails, the whole buffer is decoded again as code page 1252,
                ' not just the invalid bytes.
                Return Encoding.GetEncoding(1252).GetString(Buffer)
            End Try
        End If

        Return Encoding_.GetString(Buffer)
    End Function

    ''' <summary>رد استعلام بلا بيانات.</summary>
    Public Shared Function BuildQueryNoData(original As LabHl7Message) As String
        ' Appends ERR and QAK segments after the header and MSA; QAK carries SR|NF.
        Return BuildReply(original, "QCK^Q02", "Message accepted") & "ERR|0" & ControlChars.Cr & "QAK|SR|NF" & ControlChars.Cr
    End Function

    ''' <summary>رد طلب عمل بلا طلب معلق.</summary>
    Public Shared Function BuildOrderNoData(original As LabHl7Message) As String
        ' Produces only the header and an AA MSA whose text is fixed.
        Return BuildReply(original, "ORR^O02", "No order in Sila")
    End Function

    ''' <summary>
    ''' Uses the same header layout as BuildAck with the given type. MSA-1 is always AA, whatever
    ''' the reply means.
    ''' </summary>
    Private Shared Function BuildReply(original As LabHl7Message, messageType As String, textMessage As String) As String
        Dim ControlId = If(original Is Nothing, "", original.MessageControlId)
        Dim SendingApplication = If(original Is Nothing, "", original.SendingApplication)
        Dim SendingFacility = If(original Is Nothing, "", original.SendingFacility)
        Dim Now_ As String = DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)

        Dim Sb As New StringBuilder()
        Sb.Append("MSH|^~\&|TelvaBex|Laboratory|") _
          .Append(Sanitize(SendingApplication)).Append("|") _
          .Append(Sanitize(SendingFacility)).Append("|") _
          .Append(Now_).Append("||").Append(messageType).Append("|") _
          .Append(Now_).Append("|P|2.3.1||||||UNICODE").Append(ControlChars.Cr)
        Sb.Append("MSA|AA|").Append(Sanitize(ControlId)).Append("|") _
          .Append(Sanitize(textMessage)).Append(ControlChars.Cr)
        Return Sb.ToString()
    End Function

    Private Shared Function Sanitize(value As String) As String
        ' Only the field and component separators and line breaks become spaces; "~", "\" and "&"
        ' pass through, and Nothing becomes "".
        Return If(value, "").Replace("|"c, " "c).Replace("^"c, " "c).Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
    End Function
#End Region

#Region "Framing"
    ''' <summary>تغليف رسالة بإطار MLLP للإرسال عبر TCP.</summary>
    Public Shared Function Frame(message As String, encoding As Encoding) As Byte()
        ' The caller must supply the encoding. GetBytes writes no preamble, so a body of n bytes
        ' yields n+3 bytes; "ABC" in ASCII becomes 11, 65, 66, 67, 28, 13.
        Dim Body = encoding.GetBytes(If(message, ""))
        Dim Frame_ As Byte() = New Byte(Body.Length + 2) {}
        Frame_(0) = StartBlock
        Array.Copy(Body, 0, Frame_, 1, Body.Length)
        Frame_(Body.Length + 1) = EndBlock
        Frame_(Body.Length + 2) = CarriageReturn
        Return Frame_
    End Function

    ''' <summary>حل أسماء ترميز الأحرف المستخدمة في رسائل HL7 MSH-18.</summary>
    Public Shared Function ResolveEncoding(charsetName As String) As Encoding
        ' Matching is trimmed and ignores case. Blank and unknown names, and "UNICODE", all
        ' resolve to UTF-8 without a byte order mark, not UTF-16.
        Select Case If(charsetName, "").Trim().ToUpperInvariant()
            Case "", "UTF-8", "UTF8", "UNICODE", "UNICODE UTF-8"
                Return New UTF8Encoding(False)
            Case "8859/1", "ISO-8859-1", "LATIN1"
                Return Encoding.GetEncoding(28591)
            Case "ASCII"
                Return Encoding.ASCII
            Case "WINDOWS-1256", "CP1256", "1256"
                Return Encoding.GetEncoding(1256)
            Case Else
                Return New UTF8Encoding(False)
        End Select
    End Function
#End Region

End Class
