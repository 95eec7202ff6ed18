''' <summary>
''' Plain data holders for one branch and for the result of saving it, plus an exception raised when
''' a save's outcome cannot be confirmed. String properties start as empty strings rather than
''' Nothing, and numeric IDs default to zero.
''' </summary>
Public NotInheritable Class VelratoBranchRecord
    Public Property BranchID As Long
    Public Property BranchNo As String = ""
    Public Property BranchName As String = ""
    Public Property BranchAddress As String = ""
    Public Property BranchPhone As String = ""
    Public Property BranchLogoPath As String = ""
    Public Property DefaultStoreID As Long
    Public Property DefaultTreeCostID As Long
    Public Property DefaultKhazenaTreeID As Long
    Public Property InterBranchTreeID As Long
    Public Property IsMainBranch As Boolean
    Public Property HideBranch As Boolean
    Public Property BranchDetails As String = ""
End Class

Public NotInheritable Class VelratoBranchSaveResult
    Public Property BranchID As Long
    Public Property BranchNo As String = ""
    Public Property CreatedMainBranch As Boolean
    Public Property EnabledBranches As Boolean
    Public Property LicenceBlockedEnable As Boolean
End Class

Friend NotInheritable Class VelratoUserBranchSaveOutcomeUnknownException
    Inherits InvalidOperationException

    Public Sub New(cause As Exception)
        ' The message is fixed, and the caught exception is kept as InnerException so callers can
        ' still inspect the underlying failure.
        MyBase.New("نتيجة حفظ الفروع المسموحة غير مؤكدة؛ أعد فتح إعدادات المستخدم وتحقق قبل تكرار الحفظ.", cause)
    End Sub
End Class
