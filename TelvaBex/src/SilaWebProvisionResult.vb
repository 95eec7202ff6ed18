Friend NotInheritable Class SilaWebProvisionResult

    Public ReadOnly Ok As Boolean
    Public ReadOnly Message As String

    ''' <summary>
    ''' رمز خطأ منظّم يفسّر به المستدعي سبب الفشل دون قراءة النص.
    ''' الفارغ يعني: لا رمز.
    ''' </summary>
    Public ReadOnly Code As String = ""

    ''' <summary>
    ''' With this constructor Code stays empty.
    ''' </summary>
    Public Sub New(ok As Boolean, message As String)
        Me.Ok = ok
        Me.Message = message
    End Sub

    ''' <summary>نسخة تحمل رمز الخطأ إلى جانب الرسالة.</summary>
    Public Sub New(ok As Boolean, message As String, code As String)
        Me.New(ok, message)
        ' A Nothing code is stored as empty, so Code is never Nothing.
        Me.Code = If(code, "")
    End Sub

End Class
