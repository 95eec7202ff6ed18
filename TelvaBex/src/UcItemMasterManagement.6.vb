' Turns machine-style error codes returned by a service into Arabic messages for the item master
' screen, and defines the immutable event data that reports a saved item master record.
' Translation first tries exact codes for categories, code series and stores, then falls back to
' generic suffix rules, and finally returns the raw code. The event arguments class only carries
' values fixed at construction, so a handler can read them without worrying about later changes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTreeList.Nodes
Imports Newtonsoft.Json

Partial Public Class UcItemMasterManagement
    Inherits XtraUserControl

    ''' <summary>
    ''' Shared and side-effect free, so it can be called from anywhere a service result code needs
    ''' to be shown to the user. It never returns Nothing.
    ''' </summary>
    Friend Shared Function TranslateServiceMessage(ByVal messageCode As String) As String

        ' A Nothing code becomes an empty string, and surrounding spaces are removed, so "
        ' STORE_LAST " matches its case below.
        Dim normalizedCode As String = If(messageCode, "").Trim()

        ' Exact cases are checked before the suffix fallbacks. That is why
        ' "ITEM_CATEGORY_CODE_DUPLICATE" gets its category-specific text, while an unlisted code
        ' such as "UNIT_CODE_DUPLICATE" falls through to the generic duplicate-code text.
        Select Case normalizedCode

            Case "ITEM_CATEGORY_REQUIRED" : Return "بيانات الفئة مطلوبة."
            Case "ITEM_CATEGORY_IN_USE" : Return "لا يمكن حذف الفئة لارتباطها بأصناف أو فئات فرعية أو دفاتر أو بيانات تاريخية. أزل الارتباطات المسموح بها أولاً."
            Case "ITEM_CATEGORY_PARENT_INVALID" : Return "الفئة الأصل غير موجودة أو موقوفة. اختر فئة أصل نشطة."
            Case "ITEM_CATEGORY_CYCLE" : Return "لا يمكن اختيار هذه الفئة كأصل لأنها ستنشئ دورة داخل شجرة الفئات."
            Case "ITEM_CATEGORY_PROTECTED" : Return "هذه فئة نظام محمية ولا يمكن تعديل تعريفها أو إيقافها."
            Case "ITEM_CATEGORY_NOT_FOUND" : Return "لم تعد الفئة المحددة موجودة. حدّث القائمة ثم حاول مجدداً."
            Case "ITEM_CATEGORY_CODE_DUPLICATE" : Return "كود الفئة مستخدم مسبقاً."
            Case "ITEM_CATEGORY_NAME_DUPLICATE" : Return "يوجد اسم فئة مماثل تحت نفس الفئة الأصل."
            Case "ITEM_CATEGORY_SERIES_INVALID" : Return "تسلسل الأرقام المختار غير موجود أو موقوف. اختر تسلسلًا نشطًا أو اتركه فارغًا ليرث."

            Case "ITEM_CODE_SERIES_REQUIRED" : Return "بيانات سلسلة الأرقام مطلوبة."
            Case "ITEM_CODE_SERIES_AFFIX_TOO_LONG" : Return "البادئة أو اللاحقة أطول من الحد المسموح (20 حرفاً)."
            Case "ITEM_CODE_SERIES_DIGIT_COUNT_INVALID" : Return "عدد خانات الرقم يجب أن يكون بين 1 و50."
            Case "ITEM_CODE_SERIES_NEXT_NUMBER_INVALID" : Return "الرقم التالي يجب أن يكون أكبر من صفر."
            Case "ITEM_CODE_SERIES_CODE_TOO_LONG" : Return "معاينة كود الصنف تتجاوز الحد المسموح (50 حرفاً)."
            Case "ITEM_CODE_SERIES_DEFAULT_INACTIVE" : Return "لا يمكن جعل سلسلة موقوفة هي السلسلة الافتراضية."
            Case "ITEM_CODE_SERIES_DEFAULT_REQUIRED" : Return "يجب أن تبقى هناك سلسلة أرقام افتراضية نشطة."
            Case "ITEM_CODE_SERIES_ONLY_ACTIVE" : Return "لا يمكن إيقاف آخر سلسلة أرقام نشطة."
            Case "ITEM_CODE_SERIES_PROTECTED" : Return "هذه سلسلة نظام محمية ولا يمكن تعديل تعريفها أو إيقافها."
            Case "ITEM_CODE_SERIES_NOT_FOUND" : Return "لم تعد سلسلة الأكواد المحددة موجودة. حدّث القائمة ثم حاول مجدداً."
            Case "ITEM_CODE_SERIES_CODE_DUPLICATE" : Return "كود سلسلة الأرقام مستخدم مسبقاً."
            Case "ITEM_CODE_SERIES_NAME_DUPLICATE" : Return "اسم سلسلة الأرقام مستخدم مسبقاً."

            Case "STORE_REQUIRED" : Return "بيانات المخزن مطلوبة."
            Case "STORE_NAME_DUPLICATE" : Return "اسم المخزن موجود مسبقاً, الرجاء التأكد"
            Case "STORE_ACCOUNT_REQUIRED" : Return "حساب المخزن مطلوب."
            Case "STORE_ACCOUNT_INVALID" : Return "حساب المخزن المحدد غير موجود."
            Case "STORE_BRANCH_INVALID" : Return "الفرع المحدد للمخزن لم يعد موجوداً. اختر فرعاً آخر."
            Case "STORE_NOT_FOUND" : Return "لم يعد المخزن المحدد موجوداً. حدّث القائمة ثم حاول مجدداً."
            Case "STORE_LAST" : Return "عذرا... لا يمكن حذف كل المخازن"
            Case "STORE_IN_USE" : Return "لا يمـكن حـذف هـذا المخـزن لأن لديـه حـركـة أو ارتباطات"
            Case "STORE_HAS_BALANCE" : Return "لا يمكن حذف مخزن لديه رصيد أصناف."

            Case Else

                ' These suffix checks ignore case and are tried in order, and the first match
                ' wins. Each suffix names a distinct field and problem, so an unlisted code like
                ' "BRAND_NAME_TOO_LONG" reaches the generic name-too-long text.
                If (normalizedCode).EndsWith("_CODE_REQUIRED", StringComparison.OrdinalIgnoreCase) Then Return "الكود مطلوب."
                If (normalizedCode).EndsWith("_NAME_REQUIRED", StringComparison.OrdinalIgnoreCase) Then Return "الاسم مطلوب."
                If (normalizedCode).EndsWith("_CODE_TOO_LONG", StringComparison.OrdinalIgnoreCase) Then Return "الكود أطول من الحد المسموح."
                If (normalizedCode).EndsWith("_NAME_TOO_LONG", StringComparison.OrdinalIgnoreCase) Then Return "الاسم أطول من الحد المسموح."
                If (normalizedCode).EndsWith("_CODE_DUPLICATE", StringComparison.OrdinalIgnoreCase) Then Return "الكود مستخدم مسبقاً."
                If (normalizedCode).EndsWith("_NAME_DUPLICATE", StringComparison.OrdinalIgnoreCase) Then Return "الاسم مستخدم مسبقاً."
                ' An empty or Nothing input ends with none of the suffixes, so it arrives here and
                ' gets a generic failure message instead of a blank one.
                If normalizedCode = "" Then Return "تعذر إكمال العملية."
                ' Any other unknown code is returned unchanged after trimming, so the user still
                ' sees something identifiable.
                Return normalizedCode

        End Select

    End Function

End Class

''' <summary>
''' Event payload describing one saved entity: which section it belongs to, its ID, its names, an
''' optional parent category, and whether the save created it or updated it.
''' </summary>
Public NotInheritable Class UcItemMasterSavedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal section As UcItemMasterSection,
                   ByVal entityID As Long,
                   ByVal entityName As String,
                   ByVal parentCategoryID As Long?)

        ' The short form reuses the entity name as the display text and reports WasCreated as
        ' False. Callers that insert a new record need the full constructor to flag creation.
        Me.New(section, entityID, entityName, entityName, parentCategoryID, False)

    End Sub

    Public Sub New(ByVal section As UcItemMasterSection,
                   ByVal entityID As Long,
                   ByVal entityName As String,
                   ByVal entityDisplayText As String,
                   ByVal parentCategoryID As Long?,
                   ByVal wasCreated As Boolean)

        Me._Section = section
        Me._EntityID = entityID
        ' Both text values are trimmed, and Nothing is turned into an empty string. This way
        ' handlers can compare or show EntityName and EntityDisplayText without null checks.
        Me._EntityName = If(entityName, "").Trim()
        Me._EntityDisplayText = If(entityDisplayText, "").Trim()
        ' Kept as a nullable value, so Nothing passes through unchanged and handlers must check
        ' HasValue before using it.
        Me._ParentCategoryID = parentCategoryID
        Me._WasCreated = wasCreated

    End Sub

    Public ReadOnly Property Section As UcItemMasterSection
        Get
            Return _Section
        End Get
    End Property

    Public ReadOnly Property EntityID As Long
        Get
            Return _EntityID
        End Get
    End Property

    Public ReadOnly Property EntityName As String
        Get
            Return _EntityName
        End Get
    End Property

    Public ReadOnly Property EntityDisplayText As String
        Get
            Return _EntityDisplayText
        End Get
    End Property

    Public ReadOnly Property ParentCategoryID As Long?
        Get
            Return _ParentCategoryID
        End Get
    End Property

    Public ReadOnly Property WasCreated As Boolean
        Get
            Return _WasCreated
        End Get
    End Property

    ''' <summary>
    ''' These backing fields are assigned only in the full constructor and exposed through read-only
    ''' properties, so an instance cannot change after it is raised.
    ''' </summary>
    Private _Section As UcItemMasterSection
    Private _EntityID As Long
    Private _EntityName As String
    Private _EntityDisplayText As String
    Private _ParentCategoryID As Long?
    Private _WasCreated As Boolean

End Class
