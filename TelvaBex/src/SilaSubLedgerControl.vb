''' <summary>
''' كائن مجال الحساب التحليلي — يربط حسابا واحدا في الشجرة العامة (TblTree)
''' بعمود المجال المطابق في جداول الحساب التحليلي.
''' <para>المقابل في جميع الجداول: TreeID_1…TreeID_5 متناظرة ومباشرة مع الشجرة.
''' لذا تطابق فعلي حساب الشجرة مباشرةً بقيمة العمود، بلا جداول وسيطة.</para>
''' <para>الشجرة العامة محدودة عمليا في 5 مستويات، فلا مجال يتجاوزها: مستوى المجال = عمق الحساب−1.</para>
''' </summary>
Public NotInheritable Class SilaSubLedgerControl

    ''' <summary>معرف عقدة الشجرة العامة (TblTree.IDNumber).</summary>
    Public Property TreeID As Long

    ''' <summary>نوع الطرف/المجال: customer|supplier|employee|safe|bank|pettycash|expense|revenue|other.</summary>
    Public Property PartyType As String = ""

    ''' <summary>رقم الحساب في شجرة الشركة.</summary>
    Public Property TreeNum As String = ""

    ''' <summary>اسم الحساب في شجرة الشركة.</summary>
    Public Property TreeName As String = ""

    ''' <summary>مستوى مجال هذا الحساب في الشجرة المترابطة (0 للجذر … 4). لا يتجاوز 4 بحكم محدودية الشجرة.</summary>
    Public Property TreeLevel As Integer

    ''' <summary>ترتيب العرض.</summary>
    Public Property SortOrder As Integer

    ''' <summary>ملاحظات.</summary>
    Public Property Note As String = ""

    ''' <summary>عمود المجال المطابق في جداول الحساب التحليلي (1…5).</summary>
    Public ReadOnly Property ScopeColumn As String
        Get
            ' Level 0 maps to "TreeID_1" and level 4 to "TreeID_5". The level is not range-checked
            ' here, so callers must keep it within 0 to 4. InvariantCulture keeps the digit ASCII
            ' whatever the current culture is.
            Return "TreeID_" & (TreeLevel + 1).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>تمثيل نصي للقائمة والمعلومات.</summary>
    Public ReadOnly Property DisplayName As String
        Get
            ' Empty number or name fields still produce the separators, for example " -
            ' (caption)".
            Return TreeNum & " - " & TreeName & " (" & SilaSubLedgerControlService.PartyTypeCaption(PartyType) & ")"
        End Get
    End Property

End Class
