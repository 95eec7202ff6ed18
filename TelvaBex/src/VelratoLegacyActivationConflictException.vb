''' <summary>
''' InvalidOperationException with a fixed Arabic message saying the code was used on another device
''' mid-attempt.
''' </summary>
Public NotInheritable Class VelratoLegacyActivationConflictException
    Inherits InvalidOperationException

    Public Sub New()
        MyBase.New("تم استخدام كود التفعيل على جهاز آخر أثناء المحاولة. أعد التحقق من الكود قبل المحاولة مرة أخرى.")
    End Sub

End Class
