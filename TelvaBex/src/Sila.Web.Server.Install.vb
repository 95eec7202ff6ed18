'*** WebServer buffer: the remembered install of the local web server.
'    InstallDir is the folder it stands in; Port is the demo API's port;
'    Version the deployed build.
Friend NotInheritable Class SilaWebServerInstall
    Public Property InstallDir As String = ""
    ''' <summary>
    ''' 8080 applies whenever a remembered install gives no port.
    ''' </summary>
    Public Property Port As Integer = 8080
    Public Property Version As String = ""
End Class

'*** WebServer buffer: a reading of the two local web server services;
'    Healthy tells whether the running server also answers.
Friend NotInheritable Class SilaWebLocalServerStatus
    Public Property Install As SilaWebServerInstall
    Public Property ApiRunning As Boolean
    Public Property AppRunning As Boolean
    Public Property Healthy As Boolean
    Public Property LanUrl As String = ""

    ''' <summary>
    ''' Install being Nothing means not installed, whatever the service flags say.
    ''' </summary>
    Public ReadOnly Property Installed As Boolean
        Get
            Return Install IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Running As Boolean
        Get
            Return ApiRunning AndAlso AppRunning
        End Get
    End Property

    Public ReadOnly Property AnyRunning As Boolean
        Get
            Return ApiRunning OrElse AppRunning
        End Get
    End Property

    Public ReadOnly Property StateText As String
        Get
            ' The order matters: the install check comes first, then both running and healthy,
            ' both running, one running, and stopped last.
            If Not Installed Then Return "غير مثبت"
            If Running AndAlso Healthy Then Return "يعمل"
            If Running Then Return "يبدأ العمل… انتظر قليلًا ثم حدّث الحالة"
            If AnyRunning Then Return "يعمل جزئيًا، أعد تشغيله"
            Return "متوقف"
        End Get
    End Property
End Class
