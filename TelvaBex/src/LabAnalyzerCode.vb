Option Strict On
Option Explicit On

''' <summary>
''' رمز رسمي واحد داخل دليل مساحة كود الجهاز: الكود ووصفه، والميزة التعريفية
''' (المفتاح الأساسي)، والأسماء المكافئة المعتمدة، إلى جانب تصنيف الوحدة ووحدة
''' سيلا المعتمدة.
''' </summary>
Public NotInheritable Class LabAnalyzerCode
    Public Sub New(ByVal code As String, ByVal deviceName As String, ByVal label As String,
                   ByVal primaryKey As String, ByVal altKeys() As String, ByVal synonyms() As String,
                   ByVal unitClass As String, ByVal silaUnit As String,
                   ByVal fractionEligible As Boolean, ByVal marker As String)
        _Code = code
        _DeviceName = deviceName
        _Label = label
        _PrimaryKey = primaryKey
        ' altKeys and synonyms are kept by reference, not copied. ReadOnly only stops
        ' reassignment, so changing the caller's array or an element of AltKeys or Synonyms
        ' changes this code. No argument is checked, so Nothing is stored as given.
        _AltKeys = altKeys
        _Synonyms = synonyms
        _UnitClass = unitClass
        _SilaUnit = silaUnit
        _FractionEligible = fractionEligible
        _Marker = marker
    End Sub

    Public ReadOnly Property Code As String
    Public ReadOnly Property DeviceName As String
    Public ReadOnly Property Label As String
    Public ReadOnly Property PrimaryKey As String
    Public ReadOnly Property AltKeys() As String()
    Public ReadOnly Property Synonyms() As String()
    Public ReadOnly Property UnitClass As String
    Public ReadOnly Property SilaUnit As String
    ''' <summary>هل يندرج الرمز لتحويل ضمني بين الكسر العشري والجزء من الألف؟</summary>
    Public ReadOnly Property FractionEligible As Boolean
    Public ReadOnly Property Marker As String
End Class
