''' <summary>
''' Plain data classes for a hospital bootstrap template, its recorded state, and the preview,
''' result and clinic-save request around it; none of them has behavior. A template holds lists of
''' department types, departments, items and notes. Items and departments point to other records by
''' string keys such as DepartmentKey and TypeKey, and nothing here checks those keys against the
''' lists.
''' </summary>
Public Class HospitalBootstrapTemplate
    Public Property TemplateKey As String
    Public Property Version As Integer
    Public Property SourceFileName As String
    Public Property SourceSha256 As String
    Public Property SourceRowCount As Integer
    Public Property ExpectedItemCount As Integer
    ''' <summary>
    ''' These four lists have no initializer, so each stays Nothing until it is assigned.
    ''' </summary>
    Public Property DepartmentTypes As List(Of HospitalTemplateDepartmentType)
    Public Property Departments As List(Of HospitalTemplateDepartment)
    Public Property Items As List(Of HospitalTemplateItem)
    Public Property Notes As List(Of HospitalTemplateNote)
End Class

Public Class HospitalTemplateDepartment
    Public Property Key As String
    Public Property Name As String
    Public Property TypeKey As String
    Public Property IsBase As Boolean
    Public Property HasConsultations As Boolean
    Public Property ModuleKeys As List(Of String)
End Class

Public Class HospitalTemplateItem
    Public Property Key As String
    Public Property DepartmentKey As String
    Public Property Name As String
    Public Property LegacyName As String
    Public Property EnglishName As String
    Public Property Price As Decimal
    Public Property Kind As String
    Public Property IsConsultation As Boolean
    Public Property SourceSheet As String
    Public Property SourceRow As Integer
    Public Property SourceName As String
    ''' <summary>
    ''' This is a String, unlike the Decimal Price, so it can keep text that Price cannot represent.
    ''' </summary>
    Public Property SourcePrice As String
    ''' <summary>
    ''' The brackets are required because Variant is a reserved keyword in Visual Basic.
    ''' </summary>
    Public Property [Variant] As Integer
End Class

Public Class HospitalTemplateNote
    Public Property SourceSheet As String
    Public Property SourceRow As Integer
    Public Property Text As String
End Class

Public Class HospitalBootstrapState
    Public Property BaseReady As Boolean
    Public Property CatalogReady As Boolean
    Public Property TemplateVersion As Integer
    Public Property SourceSha256 As String

End Class

Public Class HospitalBootstrapPreview
    Public Property CanApply As Boolean
    Public Property AlreadyApplied As Boolean
    ''' <summary>
    ''' Message and Conflicts start empty rather than Nothing, so callers can read them or add to
    ''' Conflicts straight away.
    ''' </summary>
    Public Property Message As String = ""
    Public Property Conflicts As List(Of String) = New List(Of String)()
End Class

Public Class HospitalBootstrapResult
    Public Property Success As Boolean
    Public Property AlreadyApplied As Boolean
    ''' <summary>
    ''' Message starts as an empty string; the three counts start at zero.
    ''' </summary>
    Public Property Message As String = ""
    Public Property CreatedAccounts As Integer
    Public Property CreatedClinics As Integer
    Public Property CreatedItems As Integer
End Class

Public Class HospitalClinicSaveRequest
    Public Property ExistingEiadaNo As Long
    Public Property EiadaName As String
    Public Property EiadaTypeNo As Long
    Public Property EiadaTypeName As String
    Public Property StoreID As Long
    Public Property AllDocExam As Integer
    Public Property MostatmerNum As Long
    Public Property MostatmerNisba As String
End Class
