' Shared string constants for a category code and its display name. The private constructor
' prevents instances.
Option Strict On

Public NotInheritable Class VelratoItemCategoryConstants

    Public Const ProtectedUnclassifiedCode As String = "1"
    Public Const ProtectedUnclassifiedName As String = "غير مصنف"

    Private Sub New()
    End Sub

End Class
