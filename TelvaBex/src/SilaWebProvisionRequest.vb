''' <summary>
''' بيانات طلب تجهيز خادم سيلا ويب المحلي.
''' </summary>
Friend NotInheritable Class SilaWebProvisionRequest

    Public Property Database As String = ""
    Public Property DataSource As String = ""
    Public Property Name As String = ""

    ''' <summary>خادم قاعدة البيانات.</summary>
    Public Property DbHost As String = ""

    Public Property DbUser As String = ""
    Public Property DbPort As Integer
    Public Property PasswordFile As String = ""

    ''' <summary>معاملات سطر الأوامر للسكربت بهذا الترتيب.</summary>
    Public Function ScriptArguments() As String
        ' Every string value is quoted. DbPort is sent only when positive, so zero or a negative
        ' value leaves the port out of the script call.
        Return " -PasswordFile " & SilaWebLocalServer.Quote(PasswordFile) &
               " -Name " & SilaWebLocalServer.Quote(Name) &
               " -DbHost " & SilaWebLocalServer.Quote(DbHost) &
               " -DbName " & SilaWebLocalServer.Quote(Database) &
               " -DbUser " & SilaWebLocalServer.Quote(DbUser) &
               If(DbPort > 0, " -DbPort " & DbPort.ToString(), "")
    End Function

End Class
