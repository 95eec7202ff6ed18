''' <summary>سطر في خطة الربط التلقائي.</summary>
Public NotInheritable Class LabAutoMapLine
    ''' <summary>
    ''' The five action codes are compared as exact, case-sensitive strings against Action, both in
    ''' ActionText and in LabAutoMapPlan.CountOf, so a misspelt or differently cased value matches
    ''' none of them.
    ''' </summary>
    Public Const ActionMap As String = "Map"
    Public Const ActionCreate As String = "Create"
    Public Const ActionDisable As String = "Disable"
    Public Const ActionAmbiguous As String = "Ambiguous"
    Public Const ActionKeep As String = "Keep"

    Public Property DeviceCode As String = ""
    Public Property DeviceName As String = ""
    Public Property DeviceUnit As String = ""      ' وحدة الجهاز
    Public Property Action As String = ""          ' Map/Create/Disable/...
    Public Property TemplateFieldID As Long        ' FieldID (للربط)
    Public Property FieldKey As String = ""
    Public Property FieldLabel As String = ""
    Public Property FieldUnit As String = ""
    Public Property UnitFactor As Decimal = 1D     ' من DeviceUnit إلى FieldUnit (معايرة)
    Public Property Note As String = ""
    ''' <summary>
    ''' This flag only changes ActionText for Map lines, and Summary counts Map lines that have it
    ''' apart from the rest.
    ''' </summary>
    Public Property AlreadyMapped As Boolean       ' مربوط مسبقًا (نفس الجهاز)

    Public ReadOnly Property ActionText As String
        Get
            Select Case Action
                Case ActionMap : Return If(AlreadyMapped, "مربوط كما يجب", "يُربط")
                Case ActionCreate : Return "يُنشأ حقل ويُربط"
                Case ActionDisable : Return "يُعطَّل (ليس نتيجة)"
                Case ActionAmbiguous : Return "غامض — اربطه يدويًا"
                ' Any other value falls through to the unchanged text, including ActionKeep, the
                ' empty default and unrecognised strings.
                Case Else : Return "يبقى كما هو"
            End Select
        End Get
    End Property
End Class

''' <summary>خطة الربط التلقائي لقالب.</summary>
Public NotInheritable Class LabAutoMapPlan
    Public Property InstrumentID As Long
    Public Property TemplateID As Long
    Public Property TemplateTitle As String = ""
    Public ReadOnly Property Lines As New List(Of LabAutoMapLine)
    ''' <summary>Keys of duplicate fields that are NOT used yet.</summary>
    Public ReadOnly Property UnusedDuplicates As New List(Of String)
    ''' <summary>Template keys the device has never been seen sending.</summary>
    Public ReadOnly Property NotSeen As New List(Of String)

    ''' <summary>
    ''' This counts lines whose Action equals the given code exactly, so an unknown code or an empty
    ''' plan gives 0.
    ''' </summary>
    Public Function CountOf(action As String) As Integer
        Return Lines.Where(Function(line) line.Action = action).Count()
    End Function

    Public Function Summary() As String
        Dim parts As New List(Of String)
        ' Map lines that are already mapped are counted separately so the first entry shows only
        ' new mappings. For example, 5 Map lines with 2 already mapped give a first count of 3 and
        ' then a second entry of 2.
        Dim alreadyOk = Lines.Where(Function(line) line.Action = LabAutoMapLine.ActionMap AndAlso line.AlreadyMapped).Count()
        parts.Add("يُربط: " & (CountOf(LabAutoMapLine.ActionMap) - alreadyOk).ToString(Globalization.CultureInfo.CurrentCulture))
        If alreadyOk > 0 Then parts.Add("مربوط كما يجب: " & alreadyOk.ToString(Globalization.CultureInfo.CurrentCulture))
        parts.Add("يُنشأ: " & CountOf(LabAutoMapLine.ActionCreate).ToString(Globalization.CultureInfo.CurrentCulture))
        parts.Add("يُعطَّل: " & CountOf(LabAutoMapLine.ActionDisable).ToString(Globalization.CultureInfo.CurrentCulture))
        parts.Add("غامض: " & CountOf(LabAutoMapLine.ActionAmbiguous).ToString(Globalization.CultureInfo.CurrentCulture))
        ' Duplicate keys are listed by name, joined with an Arabic comma, while NotSeen is
        ' reported only as a count.
        If UnusedDuplicates.Count > 0 Then parts.Add("مكرر غير مستعمل: " & String.Join("، ", UnusedDuplicates))
        If NotSeen.Count > 0 Then parts.Add("لم يرسلها الجهاز بعد: " & NotSeen.Count.ToString(Globalization.CultureInfo.CurrentCulture))
        ' Keep lines never appear in the summary. Zero counts for map, create, disable and
        ' ambiguous are still shown, while the optional parts appear only when non-zero.
        Return String.Join(" | ", parts)
    End Function
End Class
