''' <summary>نتيجة محاولة نسخ احتياطي مجدول.</summary>
Public NotInheritable Class VelratoScheduledBackupResult
    ''' <summary>اكتملت النسخة الاحتياطية الرئيسية بنجاح.</summary>
    Public Property Succeeded As Boolean
    ''' <summary>
    ''' These start empty rather than Nothing.
    ''' </summary>
    Public Property FilePath As String = String.Empty
    Public Property State As String = String.Empty
    Public Property SecondCopyState As String = String.Empty
    Public Property Deleted As Integer
End Class
