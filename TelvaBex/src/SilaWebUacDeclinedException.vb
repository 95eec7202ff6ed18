''' <summary>
''' يُرفع عند رفض طلب رفع صلاحيات ويندوز (UAC).
''' </summary>
Friend NotInheritable Class SilaWebUacDeclinedException
    Inherits InvalidOperationException

    ''' <summary>النص المعروض في الواجهة عند رفض الإذن.</summary>
    Public Const OneClickText As String = "لم يُمنح إذن المسؤول، فلم يُنفَّذ شيء من هذه الخطوة. اضغط «تشغيل سيلا ويب» ووافق على طلب ويندوز."

    ''' <summary>
    ''' This message sends the user back to the same button, while OneClickText names the start
    ''' button.
    ''' </summary>
    Public Sub New()
        MyBase.New("لم يُمنح إذن المسؤول، فلم يُنفَّذ شيء. اضغط الزر نفسه مرة أخرى ووافق على طلب ويندوز.")
    End Sub

End Class
