''' <summary>A department type in a hospital bootstrap template; types are set up in SortOrder.</summary>
Public Class HospitalTemplateDepartmentType
    Public Property Key As String
    Public Property Name As String
    Public Property SortOrder As Integer
End Class
