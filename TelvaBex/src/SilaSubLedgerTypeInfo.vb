''' <summary>
''' توصيف نوع طرف/مجال معتمد بالكامل: نوع الحساب التحليلي (رمز القيم المتبادلة بين
''' TblTree.SubLedgerType و SilaSubLedger.PartyType) وطبيعته المحاسبية ورمز الصنف المترابط
''' وصلاحية الجهة الصانعة. رمز الصنف يستخدم لإيجاد أول فرع بكود غير مكرر عند إدراج غصن جديد
''' تحت حساب رئيسي.
''' </summary>
Public NotInheritable Class SilaSubLedgerTypeInfo
    ''' <summary>رمز النوع المشترك (customer|supplier|employee|safe|bank|pettycash|expense|revenue|other أو مخصص).</summary>
    Public ReadOnly Property Code As String
    ''' <summary>الاسم العام/العملي للنوع.</summary>
    Public ReadOnly Property Caption As String
    ''' <summary>الطبيعة المحاسبية: True مدين / False دائن.</summary>
    Public ReadOnly Property IsDebit As Boolean
    ''' <summary>رمز الصنف المترابط (أول فرع بكود غير مكرر عند الإدراج).</summary>
    Public ReadOnly Property ClassCode As String
    ''' <summary>مفتاح صلاحية الجهة الصانعة (مثل «عميل/مورد»، «إديرات»).</summary>
    Public ReadOnly Property Permission As String
    ''' <summary>نوع مخصص من TblSubLederType لا يملك رمز صنف مترابط (لا يُدرج منه).</summary>
    Public ReadOnly Property IsCustom As Boolean

    ''' <summary>
    ''' Only classCode is replaced by "" when it is Nothing, so its length can be tested without a
    ''' null check. The other strings are kept as passed. All values are fixed once the object is
    ''' built.
    ''' </summary>
    Public Sub New(code As String, caption As String, isDebit As Boolean,
                   classCode As String, permission As String, isCustom As Boolean)
        _Code = code
        _Caption = caption
        _IsDebit = isDebit
        _ClassCode = If(classCode Is Nothing, "", classCode)
        _Permission = permission
        _IsCustom = isCustom
    End Sub
End Class
