' Decides whether a permission tag is granted. IsAllowed normalizes the tag and rejects a blank
' tag or an invalid entitlement, then compares the tag case-insensitively with EffectiveFeatures,
' which substitutes the fixed catalogue while the lifecycle is exactly "TrialActive".
Option Strict On
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Linq

Public NotInheritable Class VelratoCloudTrialFeaturePolicy
    ''' <summary>
    ''' Feature set granted during an active trial; EffectiveFeatures returns a clone, so callers
    ''' cannot alter this shared array.
    ''' </summary>
    Private Shared ReadOnly TrialCatalogue As String() = {
        "الفواتير",
        "الإيصالات",
        "الحسابات",
        "المحاسبة المالية",
        "إدارة المستشفيات",
        "إدارة الغرف",
        "أوامر العمل",
        "الأصول الثابتة",
        "المرتبات",
        "تعدد العملات",
        "مراكز التكلفة",
        "الدفاتر المالية",
        "حركة المستخدمين",
        "الواتساب",
        "علاقات العملاء",
        "المخزون",
        "إدارة المخازن",
        "تواريخ الصلاحية",
        "الأرقام التسلسلية",
        "الأرشيف الالكتروني",
        "ملفات الإكسيل",
        "تعدد الوحدات",
        "باقة شريك النجاح",
        "إدارة الفروع",
        "المشاريع"}

    Private Sub New()
    End Sub

    Public Shared Function NormalizeFeature(ByVal value As String) As String
        ' Null becomes empty and non-breaking spaces become ordinary spaces before trimming, so
        ' tags padded with either still match.
        Return If(value, String.Empty).Replace(ChrW(160), " "c).Trim()
    End Function

    Public Shared Function EffectiveFeatures(ByVal lifecycle As String, ByVal features As IEnumerable(Of String)) As String()
        ' Checked before the lifecycle, so a null list yields no features even during an active
        ' trial.
        If features Is Nothing Then Return New String() {}
        If String.Equals(lifecycle, "TrialActive", StringComparison.Ordinal) Then Return CType(TrialCatalogue.Clone(), String())
        Return features.ToArray()
    End Function

    Public Shared Function IsAllowed(ByVal lifecycle As String, ByVal validEntitlement As Boolean, ByVal features As IEnumerable(Of String), ByVal permissionTag As String) As Boolean
        Dim tag = NormalizeFeature(permissionTag)
        If Not validEntitlement OrElse tag.Length = 0 Then Return False
        Return EffectiveFeatures(lifecycle, features).Any(Function(value) String.Equals(NormalizeFeature(value), tag, StringComparison.OrdinalIgnoreCase))
    End Function
End Class
