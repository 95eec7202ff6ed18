Option Strict On
Option Explicit On

''' <summary>معاينة بايتات جهاز وصلت مكلخبطة.</summary>
Public NotInheritable Class LabDeviceRawPreview
    Public Property Text As String = ""
    Public Property TotalLength As Long
    Public Property Truncated As Boolean
End Class

''' <summary>سطر واحد في خطة الربط الكيميائي لجهاز.</summary>
''' <remarks>قرار كل سطر يُتخذ في الخدمة (LabChemistryMapService) ويظهر كما هو في
''' شاشة الخطة ليراجع المختبر «أتسوي بيه كذا ولكذا» قبل التنفيذ — لا ربط صامت.</remarks>
Public NotInheritable Class LabChemistryMapLine
    ' أكواد الإجراء
    Public Const ActionMap As String = "Map"                 ' ربط بحقل موجود على تعداد سيلا
    Public Const ActionAddUnit As String = "AddUnit"         ' ربط + إضافة وحدة الجهاز
    Public Const ActionCreate As String = "Create"           ' إنشاء حقل رقمي جديد
    Public Const ActionDisable As String = "Disable"         ' تعطيل (مؤشر عدادي / لا نتيجة)
    Public Const ActionNoService As String = "NoService"     ' لا تحليل له في سيلا
    Public Const ActionAmbiguous As String = "Ambiguous"     ' غامضة — يدوي
    Public Const ActionManual As String = "Manual"           ' يدوي فقط
    Public Const ActionAlreadyMapped As String = "AlreadyMapped" ' مربوط أصلًا كما يجب
    Public Const ActionKeep As String = "Keep"               ' يبقى كما هو (مربوط بحقل مختلف)

    Public Property DeviceCode As String = ""
    Public Property DeviceName As String = ""
    Public Property DeviceUnit As String = ""
    Public Property AnalyteKey As String = ""
    Public Property AnalyteLabel As String = ""
    Public Property Action As String = ""
    Public Property TemplateID As Long
    Public Property TemplateTitle As String = ""
    Public Property Services As String = ""
    Public Property TemplateFieldID As Long
    Public Property FieldKey As String = ""
    Public Property FieldLabel As String = ""
    Public Property TargetUnit As String = ""    ' كيف تُحفظ النتيجة (وحدة سيلا المعتمدة للحقل)
    Public Property Decimals As Integer?
    Public Property ReferenceMissing As Boolean  ' الحقل بلا مدى مرجعي لوحدة الجهاز تحديدًا
    Public Property Note As String = ""

    ''' <summary>هل السطر يكتب تعيينًا في الجدول؟</summary>
    Public ReadOnly Property IsWrite As Boolean
        Get
            ' Only Map, AddUnit and Create count as writes. AlreadyMapped and Keep leave the table
            ' as is. The comparison is exact and case-sensitive, so an Action that matches no
            ' constant is never a write.
            Return Action = ActionMap OrElse Action = ActionAddUnit OrElse Action = ActionCreate
        End Get
    End Property

    ''' <summary>وصف السطر بلغة المختبر للعرض.</summary>
    Public ReadOnly Property ActionText As String
        Get
            ' Any Action not listed here, including Keep and an empty string, shows the Keep
            ' wording.
            Select Case Action
                Case ActionMap : Return "يُربط"
                Case ActionAddUnit : Return "تُضاف وحدة الجهاز ويُربط"
                Case ActionCreate : Return "يُنشأ حقل رقمي ويُربط"
                Case ActionDisable : Return "يُعطَّل (ليس نتيجة)"
                Case ActionNoService : Return "لا تحليل له في سيلا"
                Case ActionAmbiguous : Return "غامض — اربطه يدويًا"
                Case ActionManual : Return "يدوي فقط"
                Case ActionAlreadyMapped : Return "مربوط كما يجب"
                Case Else : Return "يبقى كما هو"
            End Select
        End Get
    End Property

    Friend Function WithAction(ByVal actionName As String, ByVal noteText As String) As LabChemistryMapLine
        ' MemberwiseClone is a shallow copy, but every field is a String, Long, Boolean or
        ' Integer?, so the copy shares nothing mutable. The original line in the plan stays
        ' unchanged.
        Dim copy As LabChemistryMapLine = DirectCast(MemberwiseClone(), LabChemistryMapLine)
        copy.Action = actionName
        ' A Nothing note is stored as "", matching the property defaults.
        copy.Note = If(noteText, "")
        Return copy
    End Function

    Friend Function CopyFor(ByVal templateId As Long, ByVal title As String,
                            ByVal serviceNames As String, ByVal fieldId As Long,
                            ByVal key As String, ByVal label As String,
                            ByVal decimalPlaces As Integer?) As LabChemistryMapLine
        ' This is the same shallow clone as WithAction. Action, the device fields, TargetUnit and
        ' ReferenceMissing carry over, and only the target template, field and decimals change.
        Dim copy As LabChemistryMapLine = DirectCast(MemberwiseClone(), LabChemistryMapLine)
        copy.TemplateID = templateId
        copy.TemplateTitle = If(title, "")
        copy.Services = If(serviceNames, "")
        copy.TemplateFieldID = fieldId
        copy.FieldKey = If(key, "")
        copy.FieldLabel = If(label, "")
        copy.Decimals = decimalPlaces
        Return copy
    End Function
End Class

''' <summary>خطة ربط جهاز مولَّدة مسبقًا (مراجعة ثم حفظ بموافقة) + تقريرها.</summary>
Public NotInheritable Class LabChemistryMapPlan
    Public Property InstrumentID As Long
    ''' <summary>
    ''' The list instance cannot be replaced, only filled or cleared.
    ''' </summary>
    Public ReadOnly Property Lines As New List(Of LabChemistryMapLine)

    ''' <summary>
    ''' Counting is exact and case-sensitive. An Action outside the constants is counted only when
    ''' that exact string is asked for.
    ''' </summary>
    Public Function CountOf(ByVal action As String) As Integer
        Return Lines.Where(Function(line) line.Action = action).Count()
    End Function

    ''' <summary>أسماء من يُراد لهم مدى مرجعي بوحدة الجهاز ولم يُدرجوا فيه بعد.</summary>
    Public ReadOnly Property MissingReferences As List(Of String)
        Get
            ' AlreadyMapped lines count too, because a correct link still needs a reference range
            ' in the device unit. The label falls back to AnalyteLabel when FieldLabel is empty.
            ' Distinct merges lines with the same label and unit, so two lines for "Glucose
            ' (mmol/L)" give one entry.
            Return Lines.Where(Function(line) (line.IsWrite OrElse line.Action = LabChemistryMapLine.ActionAlreadyMapped) AndAlso line.ReferenceMissing) _
                .Select(Function(line) If(line.FieldLabel.Length > 0, line.FieldLabel, line.AnalyteLabel) & " (" & line.TargetUnit & ")") _
                .Distinct().ToList()
        End Get
    End Property

    Public Function Summary() As String
        Dim parts As New List(Of String)
        ' The linked total includes AddUnit lines, which are also listed on their own: 3 Map and 2
        ' AddUnit give 5 here and then 2. Create lines are not in this total. The total always
        ' appears, even as 0 on an empty plan. The other parts appear only when nonzero, and Keep
        ' lines are never counted.
        parts.Add("يُربط: " & (CountOf(LabChemistryMapLine.ActionMap) + CountOf(LabChemistryMapLine.ActionAddUnit)).ToString())
        If CountOf(LabChemistryMapLine.ActionAddUnit) > 0 Then parts.Add("تُضاف وحدة: " & CountOf(LabChemistryMapLine.ActionAddUnit).ToString())
        If CountOf(LabChemistryMapLine.ActionCreate) > 0 Then parts.Add("يُنشأ حقل: " & CountOf(LabChemistryMapLine.ActionCreate).ToString())
        If CountOf(LabChemistryMapLine.ActionDisable) > 0 Then parts.Add("يُعطَّل: " & CountOf(LabChemistryMapLine.ActionDisable).ToString())
        If CountOf(LabChemistryMapLine.ActionAlreadyMapped) > 0 Then parts.Add("مربوط كما يجب: " & CountOf(LabChemistryMapLine.ActionAlreadyMapped).ToString())
        If CountOf(LabChemistryMapLine.ActionAmbiguous) > 0 Then parts.Add("غامض: " & CountOf(LabChemistryMapLine.ActionAmbiguous).ToString())
        If CountOf(LabChemistryMapLine.ActionManual) > 0 Then parts.Add("يدوي فقط: " & CountOf(LabChemistryMapLine.ActionManual).ToString())
        If CountOf(LabChemistryMapLine.ActionNoService) > 0 Then parts.Add("لا تحليل له في سيلا: " & CountOf(LabChemistryMapLine.ActionNoService).ToString())
        Dim missing As List(Of String) = MissingReferences
        ' This counts distinct label and unit entries, not lines.
        If missing.Count > 0 Then parts.Add("بلا مدى مرجعي بوحدة الجهاز: " & missing.Count.ToString())
        Return String.Join(" | ", parts)
    End Function
End Class

''' <summary>تعديل أو إضافة صف من صفوف DeviceCodeMap.</summary>
Public NotInheritable Class LabDeviceCodeMapEdit
    Public Property ID As Long
    Public Property DeviceCode As String = ""
    Public Property DeviceName As String = ""
    Public Property TemplateFieldID As Long
    Public Property DeviceUnit As String = ""
    ''' <summary>
    ''' The default of 1 is the neutral factor, so a new row scales nothing until it is set.
    ''' </summary>
    Public Property UnitFactor As Decimal = 1D
    Public Property DecimalPlaces As Integer?
    Public Property IsActive As Boolean = True
End Class
