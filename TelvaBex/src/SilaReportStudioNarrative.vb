Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' قالب الشرح الذكي وملؤه من نتيجة الاستعلام (ورشة التقارير).
'''
''' مبدأ الحماية الوحيد: <b>الأرقام لا تأتي إلا من قاعدة البيانات</b>. القالب لا يحوي
''' أرقامًا مكتوبة باليد ولا تعبيرًا رياضيًا؛ كل رقم فيه يجب أن يأتي من «رابط» مثل
''' <c>{{total:q}}</c> أو <c>{{cell:0:amount}}</c> يُحلّ بقيمة من الجدول المُنفَّذ.
''' وبعد الملء نفسه نتحقق: إن بقي في الشرح أي رقم غير مذكور في <i>النص المسموح</i>
''' (شروطك وعنوانك وبياناتك اليدوية) فامنعه وأخبر المستخدم.
''' </summary>
Public NotInheritable Class SilaReportStudioNarrative

  ''' <summary>
  ''' Only shared members are exposed; the type is never instantiated.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>نتيجة محاولة الملء.</summary>
  Public NotInheritable Class Outcome
    Public Property Ok As Boolean
    ''' <summary>نص الشرح بعد الملء (جاهز للعرض).</summary>
    Public Property Text As String = ""
    ''' <summary>رسالة الخطأ حين Ok=False.</summary>
    Public Property Problem As String = ""
  End Class

  ''' <summary>رابط في القالب: <c>{{total:col}}</c>، <c>{{cell:0:col}}</c>، …</summary>
  Private Shared ReadOnly Binding As New Regex(
        "\{\{\s*([a-z]+)\s*(?::\s*([^:{}]+?)\s*)?(?::\s*([^:{}]+?)\s*)?\}\}",
        RegexOptions.Compiled)
  ''' <summary>أيّ رقم بأرقام لاتينية أو عربية هندية؛ يُوحَّد شكله بعد ذلك.</summary>
  Private Shared ReadOnly AnyNumber As New Regex("[0-9٠-٩]+(?:[.,٫٬][0-9٠-٩]+)*", RegexOptions.Compiled)

  ''' <summary>حدّ طول القالب.</summary>
  Public Const MaxTemplateLength As Integer = 1500

  ''' <summary>
  ''' يملأ القالب بقيم الجدول، ثم يتحقق أنه لم يبقَ فيه رقم يتيم.
  ''' <paramref name="table"/> هو نتيجة استعلامك — نفسها التي تراها. <paramref name="allowedText"/>
  ''' نص شروطك وعنوانك وبياناتك اليدوية: أي رقم مكتوب باليد يجب أن يظهر فيها.
  ''' </summary>
  ''' <param name="complete">هل اكتملت النتيجة دون بلوغ حد الصفوف؟ النتيجة الناقصة
  ''' لا تصلح لعدّ الصفوف ولا للمجاميع.</param>
  ''' <param name="autoTotals">هل تُسمح مجاميع الأعمدة؟ تكون False حين تكون النتيجة
  ''' ربطًا بين مصادر قد تتكرر فيه القيم.</param>
  Public Shared Function Fill(template As String, table As DataTable,
                              complete As Boolean, autoTotals As Boolean,
                              allowedText As String) As Outcome
    Dim result As New Outcome
    ' A blank template succeeds with empty text and needs no table.
    If String.IsNullOrWhiteSpace(template) Then
      result.Ok = True
      Return result
    End If
    ' The limit applies to the raw template, before formatting marks are removed.
    If template.Length > MaxTemplateLength Then
      result.Problem = "الشرح أطول من المسموح؛ اختصره إلى بضعة أسطر."
      Return result
    End If

    ' نزيل علامات التنسيق من القالب فيبقى نصًا عاديًا.
    Dim body As String = PlainText(template)

    If table Is Nothing Then
      result.Problem = "لا توجد نتيجة يُبنى عليها الشرح."
      Return result
    End If
    Dim failure As String = Nothing
    Dim filled As String = Binding.Replace(
      body,
      Function(match As Match) As String
        ' Once one binding has failed, later ones become empty, so the first failure message is
        ' the one reported.
        If failure IsNot Nothing Then Return ""
        Dim value As String = Resolve(match.Groups(1).Value,
                                      match.Groups(2).Value,
                                      match.Groups(3).Value,
                                      table, complete, autoTotals, failure)
        ' The resolved value is wrapped in private-use marks U+E000 and U+E001 so the
        ' hand-typed-number check below can skip it. A Nothing value means failure is already set,
        ' so an empty string is enough.
        Return If(value Is Nothing, "", ChrW(&HE000) & value & ChrW(&HE001))
      End Function)
    If failure IsNot Nothing Then
      result.Problem = failure
      Return result
    End If
    ' Leftover braces mean text the binding pattern did not match, such as an uppercase kind or
    ' more than two arguments.
    If filled.Contains("{{") OrElse filled.Contains("}}") Then
      result.Problem = "في الشرح رابط غير مفهوم. الروابط المتاحة: " &
                       "{{rows}} و{{total:col}} و{{avg:col}} و{{min:col}} و{{max:col}} و" &
                       "{{cell:row:col}} و{{share:row:col}}."
      Return result
    End If

    ' القيم التي جاءت من الروابط مُعلَّمة فتُستثنى؛ ثم نبحث عن أرقام لم تأتِ منها.
    Dim whatRemains As String = Regex.Replace(filled, ChrW(&HE000) & "[^" & ChrW(&HE001) & "]*" & ChrW(&HE001), " ")
    ' Allowed numbers are normalized the same way as the template's numbers. A Nothing allowedText
    ' gives an empty set, so every hand-typed number is refused.
    Dim allowed As HashSet(Of String) =
      New HashSet(Of String)(
        (From m As Match In AnyNumber.Matches(If(allowedText, ""))
         Select Normalize(m.Value)), StringComparer.Ordinal)
    ' Numbers inside bound values were replaced by a space above, so only hand-typed digits reach
    ' this loop.
    For Each hand As Match In AnyNumber.Matches(whatRemains)
      Dim value As String = Normalize(hand.Value)
      If Not allowed.Contains(value) Then
        result.Problem = "في الشرح رقم مكتوب باليد (" & hand.Value &
                         "). كل رقم يأتي من رابط مثل {{total:col}} أو {{cell:0:col}}؛ " &
                         "أعد كتابة الشرح بالروابط."
        Return result
      End If
    Next

    result.Ok = True
    ' The marks are stripped only after the check, because the check relies on them.
    result.Text = filled.Replace(ChrW(&HE000), "").Replace(ChrW(&HE001), "").Trim()
    Return result
  End Function

  ''' <summary>يوحّد شكل الرقم بين نص الشرح والنص المسموح (8818٫4 ≡ 8818.4 ≡ 8,818.4).</summary>
  Private Shared Function Normalize(value As String) As String
    Dim text As New StringBuilder
    For Each ch As Char In value
      ' Arabic-Indic digits start at U+0660, so subtracting that offset maps each one to 0-9.
      If ch >= "٠"c AndAlso ch <= "٩"c Then
        text.Append(ChrW(AscW("0"c) + (AscW(ch) - &H660)))
      ElseIf ch = ChrW(&H66B) Then
        text.Append("."c)
      ElseIf ch = ","c OrElse ch = ChrW(&H66C) Then
      Else
        text.Append(ch)
      End If
    Next
    Dim n As String = text.ToString()
    ' Trailing zeros are trimmed only when a decimal point exists. For example, 8,818.40 becomes
    ' 8818.4 and 2.0 becomes 2, but 100 stays 100.
    If n.Contains(".") Then n = n.TrimEnd("0"c).TrimEnd("."c)
    Return n
  End Function

  ''' <summary>يفكّ رابطًا واحدًا إلى نص، ويعتذر إن تعذّر.</summary>
  Private Shared Function Resolve(kind As String, first As String, second As String,
                                  table As DataTable, complete As Boolean,
                                  autoTotals As Boolean, ByRef problem As String) As String
    Select Case kind
      Case "rows"
        If first <> "" Then
          problem = "الرابط {{rows}} بلا وسائط."
          Return Nothing
        End If
        If Not complete Then
          problem = "النتيجة ناقصة (بلغت حد الصفوف)؛ لا تذكر عدد الصفوف."
          Return Nothing
        End If
        Return table.Rows.Count.ToString("N0", CultureInfo.InvariantCulture)

      Case "total", "avg", "min", "max"
        Dim column As DataColumn = NumericColumn(table, first, problem)
        If column Is Nothing Then Return Nothing
        ' The column is validated before the argument count, so a bad column name is reported
        ' first.
        If second <> "" Then
          problem = "الرابط {{" & kind & ":col}} يأخذ اسم عمود واحدًا."
          Return Nothing
        End If
        If Not complete Then
          problem = "النتيجة ناقصة (بلغت حد الصفوف)؛ لا تذكر مجاميع فوقها."
          Return Nothing
        End If
        If kind = "total" OrElse kind = "avg" Then
          ' لا مجموع ولا متوسط حين لا تُسمح المجاميع (نتيجة ربط بين مصادر قد تتكرر فيها القيم).
          If Not autoTotals Then
            problem = "هذه النتيجة ربط بين مصادر، وقد تتكرر فيها القيم؛ لا تذكر مجموعًا أو متوسطًا لأعمدتها."
            Return Nothing
          End If
        End If
        Dim values As List(Of Decimal) =
          (From r As DataRow In table.Rows.Cast(Of DataRow)()
           Where Not r.IsNull(column)
           Select Convert.ToDecimal(r(column), CultureInfo.InvariantCulture)).ToList()
        ' A column with no non-null values yields "0" even for min and max.
        If values.Count = 0 Then Return "0"
        Select Case kind
          Case "total" : Return FormatNumber(values.Sum())
          ' Decimal division, so an average of 1, 2 and 2 is 1.666..., shown as 1.667.
          Case "avg" : Return FormatNumber(values.Sum() / values.Count)
          Case "min" : Return FormatNumber(values.Min())
          Case Else : Return FormatNumber(values.Max())
        End Select

      Case "cell", "share"
        Dim row As Integer
        ' NumberStyles.None rejects a sign, so the row cannot be negative and only the upper bound
        ' needs checking.
        If Not Integer.TryParse(first, NumberStyles.None, CultureInfo.InvariantCulture, row) Then
          problem = "الرابط {{" & kind & ":row:col}} يبدأ برقم الصف (من 0)."
          Return Nothing
        End If
        If row >= table.Rows.Count Then
          problem = "الصف " & first & " غير موجود في النتيجة (عدد صفوفها " &
                    table.Rows.Count.ToString(CultureInfo.InvariantCulture) & ")."
          Return Nothing
        End If
        If kind = "cell" Then
          If Not table.Columns.Contains(second) Then
            problem = "العمود " & second & " غير موجود في النتيجة."
            Return Nothing
          End If
          Dim value As Object = table.Rows(row)(second)
          ' A null cell shows a dash, not zero, so no number appears.
          If value Is Nothing OrElse value Is DBNull.Value Then Return "—"
          If IsNumeric(table.Columns(second)) Then _
            Return FormatNumber(Convert.ToDecimal(value, CultureInfo.InvariantCulture))
          If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
          Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End If
        ' “share”: نسبة الصف من مجموع عمود — لا تقوم بلا إكمال ولا بلا مجاميع مسموحة.
        Dim column As DataColumn = NumericColumn(table, second, problem)
        If column Is Nothing Then Return Nothing
        If Not complete Then
          problem = "النتيجة ناقصة (بلغت حد الصفوف)؛ لا تذكر نسبًا فوقها."
          Return Nothing
        End If
        If Not autoTotals Then
          problem = "هذه النتيجة ربط بين مصادر، وقد تتكرر فيها القيم؛ لا تذكر نسبة من مجموع أعمدتها."
          Return Nothing
        End If
        Dim total As Decimal = (From r As DataRow In table.Rows.Cast(Of DataRow)()
                                Where Not r.IsNull(column)
                                Select Convert.ToDecimal(r(column), CultureInfo.InvariantCulture)).Sum()
        ' A zero column total or a null cell gives a dash instead of dividing.
        If total = 0 OrElse table.Rows(row).IsNull(column) Then Return "—"
        ' For example, 25 of a total of 200 gives 12.5٪. Math.Round here rounds a midpoint to
        ' even, unlike FormatNumber's away-from-zero rounding.
        Return FormatNumber(Math.Round(Convert.ToDecimal(table.Rows(row)(column), CultureInfo.InvariantCulture) * 100 / total, 1)) & "٪"

      Case Else
        problem = "رابط غير معروف في الشرح: " & kind & "."
        Return Nothing
    End Select
  End Function

  ''' <summary>عمود رقمي داخل النتيجة، أو سبب الإخفاق.</summary>
  Private Shared Function NumericColumn(table As DataTable, name As String,
                                        ByRef problem As String) As DataColumn
    If String.IsNullOrWhiteSpace(name) OrElse Not table.Columns.Contains(name) Then
      problem = "العمود " & name & " غير موجود في النتيجة."
      Return Nothing
    End If
    Dim column As DataColumn = table.Columns(name)
    If Not IsNumeric(column) Then
      problem = "العمود " & name & " ليس رقميًا."
      Return Nothing
    End If
    Return column
  End Function

  ''' <summary>هل العمود رقمي فعلًا؟</summary>
  Friend Shared Function IsNumeric(column As DataColumn) As Boolean
    If IsNumericType(column.DataType) Then Return True
    ' An Object column counts as numeric only if every non-null value is numeric and at least one
    ' exists. An empty or all-null column is therefore not numeric.
    If column.DataType IsNot GetType(Object) OrElse column.Table Is Nothing Then Return False
    Dim seen As Boolean = False
    For Each r As DataRow In column.Table.Rows
      If r.IsNull(column) Then Continue For
      If Not IsNumericType(r(column).GetType()) Then Return False
      seen = True
    Next
    Return seen
  End Function

  Private Shared Function IsNumericType(type As Type) As Boolean
    Dim code As TypeCode = Type.GetTypeCode(type)
    ' This TypeCode range covers the integer types, Single, Double and Decimal. It excludes
    ' Boolean, Char and DateTime.
    Return code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal
  End Function

  ''' <summary>ينظّف الشرح من علامات التنسيق (** و__ و`).</summary>
  Friend Shared Function PlainText(text As String) As String
    If String.IsNullOrEmpty(text) Then Return If(text, "")
    Return text.Replace("**", "").Replace("__", "").Replace("`", "")
  End Function

  ''' <summary>منسّق رقم مقروء.</summary>
  Friend Shared Function FormatNumber(value As Decimal) As String
    ' Rounds to three places away from zero, then groups thousands. For example, 1234.5675 gives
    ' 1,234.568 and 2.50 gives 2.5.
    Return Math.Round(value, 3, MidpointRounding.AwayFromZero).ToString("#,##0.###", CultureInfo.InvariantCulture)
  End Function
End Class
