Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

' ===========================================================================
'  SilaAgentToolResult — ما يُعاد من تشغيل أداة واحدة.
'
'  تفصل نتيجة الأداة إلى جزأين:
'   • نص للنموذج (TextForModel): موجز، يحوي البيانات كي يستنتج منها.
'     القيمة هو ما يُعاد لمحادثة الذكاء، فيجيب عن سؤاله الفرعي ويتابع.
'   • قراءة للمستخدم (UserFacing): النتيجة الغنية المعروفة (مستند PDF،
'     أزرار اختيار...) التي تُعرض على المستخدم مباشرة.
'
'  StopLoop: حين تولّد الأداة أزرار اختيار ينبغي على الحلقة التوقف
'  والتقديم للمستخدم، فلا يُعاد تشغيل الأداة من جديد.
' ===========================================================================
Public Class SilaAgentToolResult

    Public Property Succeeded As Boolean = True
    Public Property TextForModel As String = ""
    Public Property UserFacing As SilaProcessResult
    Public Property StopLoop As Boolean
    Public Property RowCount As Integer
    Public Property SqlText As String = ""
    ''' <summary>حدّ “الصغير” بالصفوف: حتى هذا العدد تُبثّ البيانات كاملة داخل
    ''' المحادثة. فوقه يُرسل ملف PDF، وكذلك إذا طلبت الأداة output=pdf.</summary>

    Public Const InlineRowLimit As Integer = 30

    Public Shared Function Text(value As String, Optional rows As Integer = 0) As SilaAgentToolResult
        ' Nothing becomes an empty string, so TextForModel is never Nothing.
        Return New SilaAgentToolResult With {.Succeeded = True, .TextForModel = If(value, ""), .RowCount = rows}
    End Function

    Public Shared Function Fail(message As String) As SilaAgentToolResult
        Return New SilaAgentToolResult With {.Succeeded = False, .TextForModel = "ERROR: " & message}
    End Function

    ''' <summary>يحوّل نتيجة الخدمة إلى نتيجة أداة: يأخذ الرسالة لتكون
    ''' النص للنموذج، ويحتفظ بالأصل كقراءة غنية (مستند/أزرار).
    ''' إن أعادت الخدمة أزرار اختيار يُتوقَّف ويُعرض للمستخدم.</summary>
    Public Shared Function FromProcessResult(result As SilaProcessResult, Optional prefix As String = "") As SilaAgentToolResult
        If result Is Nothing Then Return Fail("الخدمة لم ترجع نتيجة.")
        ' A pending user pick counts as success even when the service itself did not succeed.
        Dim outcome As New SilaAgentToolResult With {
            .Succeeded = (result.Succeeded OrElse result.NeedsUserPick),
            .RowCount = result.RowsCount,
            .SqlText = If(result.SqlText, "")
        }
        ' A ReplyMarkup alone also stops the loop, even without NeedsUserPick.
        Dim wantsKeyboard As Boolean = (result.NeedsUserPick OrElse result.ReplyMarkup IsNot Nothing)
        Dim producedDocument As Boolean = (Not String.IsNullOrWhiteSpace(result.DocumentPath)) OrElse
                                      (result.Documents IsNot Nothing AndAlso result.Documents.Count > 0)
        If wantsKeyboard Then
            outcome.StopLoop = True
            outcome.UserFacing = result
        ElseIf producedDocument Then
            ' مستند PDF يُرسل للمستخدم تلقائيًا.
            outcome.UserFacing = result
        End If
        Dim sb As New System.Text.StringBuilder()
        If prefix <> "" Then sb.AppendLine(prefix)
        ' A pick-in-progress is not labelled FAILED, because the service is waiting on the
        ' user.
        If result.Succeeded = False AndAlso result.NeedsUserPick = False Then sb.Append("FAILED: ")
        ' Up to 3500 characters here, while the data path keeps only 600, because there the
        ' tables carry the numbers.
        sb.AppendLine(SilaAgentText.Truncate(SilaResultFormatter.ToPlainText(If(result.MessageText, "")), 3500))
        If producedDocument Then
            sb.AppendLine("[تم إرسال ملف PDF للمستخدم مباشرة؛ لا تكرر محتواه كاملًا، علّق عليه باختصار.]")
        End If
        If wantsKeyboard Then sb.AppendLine("[عُرضت أزرار على المستخدم؛ ينتظر اختياره.]")
        outcome.TextForModel = sb.ToString().Trim()
        Return outcome
    End Function

    ''' <summary>تحويل نتيجة الخدمة + الجدول/الجداول الملتقطة منها إلى نتيجة أداة
    ''' يستنتج منها النموذج.</summary>
    Public Shared Function FromProcessResultWithData(result As SilaProcessResult,
                                                     captured As List(Of DataTable),
                                                     Optional prefix As String = "",
                                                     Optional output As String = "") As SilaAgentToolResult
        Dim baseOutcome As SilaAgentToolResult = FromProcessResult(result, prefix)
        If result Is Nothing OrElse captured Is Nothing OrElse captured.Count = 0 Then Return baseOutcome
        ' A keyboard result returns before the tables are read. That also means NeedsUserPick
        ' is always false below, so the FAILED marker further down matches the one in
        ' FromProcessResult.
        If baseOutcome.StopLoop Then Return baseOutcome   ' أزرار اختيار: لا تمس.
        ' Matched after trimming and ignoring case, so " PDF " also asks for a document.
        Dim wantsDocument As Boolean = String.Equals(If(output, "").Trim(), "pdf", StringComparison.OrdinalIgnoreCase)
        Dim maxRows As Integer = 0
        ' The largest captured table decides. One table over 30 rows sends the whole result as
        ' a document. For example, tables of 12 and 31 rows give maxRows 31.
        For Each t In captured
            If Not t Is Nothing Then maxRows = Math.Max(maxRows, t.Rows.Count)
        Next
        ' التقرير الكبير، أو ما طُلب ملفًا، يُرسل مستندًا.
        Dim sendDoc As Boolean = wantsDocument OrElse (maxRows > InlineRowLimit)
        ' Dropping UserFacing also drops any PDF the service produced, so a small table
        ' reaches the user only through the reply.
        If sendDoc = False Then baseOutcome.UserFacing = Nothing   ' يُبثّ ضمن الرد.
        Dim sb As New System.Text.StringBuilder()
        If prefix <> "" Then sb.AppendLine(prefix)
        If result.Succeeded = False Then sb.Append("FAILED: ")
        Dim narrative As String = SilaAgentText.Truncate(SilaResultFormatter.ToPlainText(If(result.MessageText, "")), 600)
        If narrative <> "" Then sb.AppendLine(narrative)
        For Each t In captured
            If Not t Is Nothing Then
                sb.AppendLine("عدد الصفوف الكلي: " & t.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))

                ' ===== بطاقات الأرقام تُبنى في الكود — خارج النموذج =====
                ' حالة الكشف الفردي تُقرأ من شكل الجدول نفسه.
                Dim spot As SilaAgentCommitments = If(SilaAssistantGateway.IsWebTurn, SilaAgentCommitments.Current, Nothing)
                If SilaAssistantGateway.IsWebTurn Then
                    Dim st = VelratoAgentColumnPolicy.Summarize(t)
                    If Not st Is Nothing Then
                        sb.AppendLine(VelratoAgentColumnPolicy.DescribeStatement(st))
                        If Not spot Is Nothing Then
                            spot.AddStatementCard(st.Account, st.FromDate, st.ToDate,
                                                  st.Opening, st.Debit, st.Credit, st.Closing, st.Movements)
                        End If
                    ElseIf Not spot Is Nothing AndAlso t.Rows.Count >= 2 Then
                        spot.AddReportCard(ReportTitleFrom(prefix, result.MessageText), PeriodFrom(prefix),
                                           t.Rows.Count, SilaAgentText.NumericTotalPairs(t))
                    End If
                End If

                Dim totals As String = SilaAgentText.NumericTotals(t)
                If totals <> "" Then sb.AppendLine("مجاميع الأعمدة الرقمية لكل الصفوف: " & totals)
                Dim monthly As String = SilaAgentText.MonthlyBreakdown(t)
                If monthly <> "" Then sb.AppendLine(monthly)
                ' Over 25 rows the model sees only the first 25, and the summary lines above
                ' carry counts and totals for all rows. At 25 rows or fewer the 40-row cap
                ' never cuts anything.
                If t.Rows.Count > 25 Then
                    sb.AppendLine("عينة من أول الصفوف فقط (ليست كل البيانات؛ لا تستنتج منها توزيعًا زمنيًا ولا عددًا — استعمل الملخص أعلاه):")
                    sb.AppendLine(SilaAgentText.TableForModel(t, 25, 3000))
                Else
                    sb.AppendLine("البيانات:")
                    sb.AppendLine(SilaAgentText.TableForModel(t, 40, 5000))
                End If
            End If
        Next
        ' التوجيه الختامي للنموذج بحسب ما أُرسل للمستخدم.
        Dim board As SilaAgentCommitments = If(SilaAssistantGateway.IsWebTurn, SilaAgentCommitments.Current, Nothing)
        ' A pending unrecorded PDF on the web board takes priority over both other closing
        ' instructions.
        If board IsNot Nothing AndAlso board.HasUnrecordedPdf Then
            sb.AppendLine("[لخّص أهم الأرقام من الملخص أعلاه وحلّلها، ولا تنسخ الجدول.]")
        ElseIf sendDoc AndAlso Not baseOutcome.UserFacing Is Nothing Then
            sb.AppendLine("[أُرسل التقرير كاملًا ملف PDF للمستخدم. لخّص أهم الأرقام من البيانات أعلاه، ولا تنسخ الجدول.]")
        Else
            sb.AppendLine("[لم يُرسل ملف. أجب المستخدم بالأرقام من الملخص أعلاه مباشرة. إن كانت القائمة طويلة فاذكر أهمها واعرض إرسالها ملف PDF؛ إن طلب المستخدم ملفًا أو قائمة كاملة فأعد الأداة نفسها مع output=pdf.]")
        End If
        baseOutcome.TextForModel = sb.ToString().Trim()
        Return baseOutcome
    End Function

    ''' <summary>عنوان التقرير يُستخرج من بادئة النتيجة (“التقرير: …”). إن لم
    ''' توجد، يُستعار السطر الأول من نص التقرير.</summary>
    Private Shared Function ReportTitleFrom(prefix As String, messageText As String) As String
        ' Takes everything after "التقرير:" up to the end of that line. An empty string is
        ' returned if nothing follows on the line.
        Dim m As Match = Regex.Match(If(prefix, ""), "التقرير:\s*([^\r\n]+)")
        If m.Success Then Return m.Groups(1).Value.Trim()
        Dim lines() As String = SilaResultFormatter.ToPlainText(If(messageText, "")).Split(ChrW(10))
        ' Split always yields at least one element, and & "" turns Nothing into an empty
        ' string. The title is capped at 80 characters.
        Return SilaAgentText.Truncate((lines.FirstOrDefault() & "").Trim(), 80)
    End Function

    ''' <summary>فترة التقرير تُستخرج من بادئة النتيجة (“الفترة: …”).</summary>
    Private Shared Function PeriodFrom(prefix As String) As String
        Dim m As Match = Regex.Match(If(prefix, ""), "الفترة:\s*([^\r\n]+)")
        Return If(m.Success, m.Groups(1).Value.Trim(), "")
    End Function

End Class

' ===========================================================================
'  SilaAgentDataCapture — وعاء تُلتقط فيه الجداول التي تنتجها الخدمة.
'  يُضبط الوعاء في AsyncLocal قبل استدعاء الخدمة، فتضيف إليه الجداول
'  عبر Offer، ثم تُعرض للنموذج بدل أن يكتفي بوصف نصي.
' ===========================================================================
Public NotInheritable Class SilaAgentDataCapture
    Private NotInheritable Class Box
        Public ReadOnly Tables As New List(Of DataTable)()
        ''' <summary>وضع «تحليل فقط»: لا يُسجَّل فيه أي مستند.</summary>
        Public SkipDocuments As Boolean
    End Class
    Private Shared ReadOnly _current As New System.Threading.AsyncLocal(Of Box)

    Private Sub New()
    End Sub

    ''' <summary>هل الاستدعاء الجاري في وضع «تحليل فقط».</summary>
    Public Shared ReadOnly Property SkipDocuments As Boolean
        Get
            Dim box As Box = _current.Value
            Return (Not box Is Nothing AndAlso box.SkipDocuments)
        End Get
    End Property

    ''' <summary>ينفّذ العمل دون تسجيل أي مستند، ويلتقط الجداول الناتجة،
    ''' ثم يعيد الوعاء السابق.</summary>
    Public Shared Function RunWithoutDocuments(Of T)(work As Func(Of T), ByRef captured As List(Of DataTable)) As T
        Dim previous As Box = _current.Value
        Dim box As New Box() With {.SkipDocuments = True}
        _current.Value = box
        Try
            Return work.Invoke()
        Finally
            ' Restored even when work throws, so a nested or failing capture never leaves its
            ' box visible to later calls.
            _current.Value = previous
            ' Set in Finally, so captured is assigned even when work throws.
            captured = box.Tables
        End Try
    End Function

    ''' <summary>يضيف جدولًا إلى الوعاء الحالي إن وُجد، بحد أقصى أربعة جداول.</summary>
    Public Shared Sub Offer(table As DataTable)
        ' Outside Run, RunAsync or RunWithoutDocuments there is no box, so Offer does nothing.
        Dim box As Box = _current.Value
        If Not box Is Nothing AndAlso Not table Is Nothing Then
            SyncLock box.Tables
                ' Only the first four tables are kept and later ones are dropped without
                ' notice. The lock lets concurrent work offer into the same list.
                If box.Tables.Count < 4 Then box.Tables.Add(table)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Tables offered during work are collected, and the previous box is put back afterwards.
    ''' </summary>
    Public Shared Function Run(Of T)(work As Func(Of T), ByRef captured As List(Of DataTable)) As T
        Dim previous As Box = _current.Value
        Dim box As New Box()
        _current.Value = box
        Try
            Return work.Invoke()
        Finally
            _current.Value = previous
            captured = box.Tables
        End Try
    End Function

    ''' <summary>الإصدار غير المتزامن للالتقاط: يضبط وعاءً جديدًا، ينتظر العمل،
    ''' ويعيد قيمته مع الجداول الملتقطة.</summary>
    Public Shared Async Function RunAsync(Of T)(work As Func(Of Task(Of T))) As Task(Of Tuple(Of T, List(Of DataTable)))
        Dim box As New Box()
        ' This value is set inside an async method, so it reaches only the work and what it
        ' awaits. The caller's value is left as it was when this method returns.
        _current.Value = box
        Dim value As T = Await work.Invoke().ConfigureAwait(False)
        Return Tuple.Create(value, box.Tables)
    End Function
End Class

' ===========================================================================
'  SilaAgentTool — تعريف أداة لطبقة الوكيل. يجمع اسم الأداة ووصفها وسكيمتها
'  ومعالجها وما تتطلبه من صلاحية. وهو ما يُمرَّر إلى مزود الذكاء كدالة.
'
'  IsAvailable اختياري: يحدّد ظروف توفر الأداة.
' ===========================================================================
Public Class SilaAgentTool
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property Schema As JObject
    Public Property Kind As SilaAgentToolKind = SilaAgentToolKind.ReadOnlyTool
    Public Property PermissionGroup As String = "" ' صلاحية الإعداد التي يجب توفرها.
    Public Property AnyPermission As String() = {} ' أي من هذه الصلاحيات تكفي.
    Public Property IsAvailable As Func(Of SilaAgentToolContext, Boolean)
    ''' <summary>معالج الأداة، غير متزامن دائمًا: الأدوات المحلية ترجع
    ''' Task.FromResult، والأدوات التي تتصل بالشبكة تنتظر ردّها.</summary>
    Public Property Handler As Func(Of SilaAgentToolContext, JObject, Task(Of SilaAgentToolResult))
    Public Property WebDescription As String = ""

    Public Function ToDefinition() As SilaAiToolDefinition
        ' The web text is used only on web turns and only when it is not blank; otherwise
        ' Description is used.
        Dim d As String = If(SilaAssistantGateway.IsWebTurn AndAlso Not String.IsNullOrWhiteSpace(WebDescription), WebDescription, Description)
        Return New SilaAiToolDefinition() With {
            .Name = Name,
            .Description = d,
            .ParametersSchema = Schema
        }
    End Function

End Class
