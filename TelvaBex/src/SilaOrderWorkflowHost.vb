''' <summary>بوابة دورة الأوامر إلى بيئة النظام: سلسلة الاتصال ومفاتيح الصلاحيات وتقييمها.</summary>
Public NotInheritable Class SilaOrderWorkflowHost
    Private Sub New()
    End Sub


    ''' <summary>سلسلة اتصال الشركة الحالية.</summary>
    Public Shared Function CurrentConnectionString() As String
        Return SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
    End Function

    ''' <summary>مفتاح الصلاحية الموحد لفعل على دفتر؛ فارغ إن لم يصلح <paramref name="bookType"/> أو الفعل.</summary>
    Public Shared Function PermissionKey(bookType As Integer, actionName As String) As String
        ' Returns an empty key for a non-positive book type or a blank action, and CanExecute
        ' refuses an empty key.
        If bookType <= 0 OrElse String.IsNullOrWhiteSpace(actionName) Then Return String.Empty
        Return SilaPermissionCatalog.DocumentPermissionKey(bookType, actionName)
    End Function

    ''' <summary>تقييم الصلاحية الموحد: مفتاح فارغ = بلا صلاحية. ويصمد لعدم توفر نظام الصلاحيات/انتهاء الجلسة = عدم منح.</summary>
    Public Shared Function CanExecute(permissionKey As String) As Boolean
        ' A blank key refuses without consulting the evaluator.
        If String.IsNullOrWhiteSpace(permissionKey) Then Return False
        Try
            Return SilaPermissionEvaluator.CanExecute(permissionKey, False)
        Catch
            Return False
        End Try
    End Function


End Class
