' Signals an unconfirmed save; its message asks the user to check the saved card before saving
' again.
Option Strict On
Option Explicit On
Option Infer Off

Friend NotInheritable Class SilaPartySaveUnknownException
  Inherits InvalidOperationException

  Public Sub New()
    ' Shares the one message, with no inner exception.
    Me.New(Nothing)
  End Sub

  Public Sub New(cause As Exception)
    MyBase.New("نتيجة حفظ البطاقة غير مؤكدة؛ تحقق من البطاقة المحفوظة قبل تكرار الحفظ.", cause)
  End Sub

End Class
