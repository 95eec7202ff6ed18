Imports System.Collections.Generic

''' <summary>
''' يمثل نطاق تكوين القوائم المنسدلة الخاصة بالشجرة والفئة.
''' </summary>
Public NotInheritable Class VelratoAccountCardListRequest
    Public Property ParentID As Long
    Public Property ChartType As Integer
    Public Property IncludeHidden As Boolean
    Public Property TreeCostID As Long
    Public Property ShowAll As Boolean
    Public Property SearchText As String
End Class

''' <summary>
''' يمثل طلب حفظ بطاقة حساب كامل مع خصائصها (Dictionary Values)
''' </summary>
Public NotInheritable Class VelratoAccountCardSaveRequest

    Public Property CardListScope As VelratoAccountCardListRequest
    Public Property TreeID As Long
    Public Property ParentID As Long
    Public Property EditUser As Long
    ''' <summary>
    ''' Defaults to local time at construction, not at save.
    ''' </summary>
    Public Property EditAt As Date = System.DateTime.Now
    Public Property CanCreate As Boolean
    Public Property CanEdit As Boolean
    Public Property MoveParentMovement As Boolean
    Public Property DefaultCurrencyID As Long

    ''' <summary>
    ''' Keys match ignoring case by ordinal rules, so "Name" and "NAME" are one entry. The
    ''' dictionary cannot be replaced, only filled.
    ''' </summary>
    Public ReadOnly Property Values As New Dictionary(Of String, Object)(System.StringComparer.OrdinalIgnoreCase)

End Class
