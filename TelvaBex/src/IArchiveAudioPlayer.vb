''' <summary>عارض قراءة الصوت داخل معاينة الأرشيف — مُشاهدة فحسب: تشغيل/إيقاف/موقع/مستوى/مدة.</summary>
Public Interface IArchiveAudioPlayer
    Inherits IDisposable
    Sub Open(ByVal path As String)
    Sub Play()
    Sub Pause()
    ''' <summary>
    ''' Position is writable, unlike Duration and Playing, which only report state.
    ''' </summary>
    Property Position As TimeSpan
    ReadOnly Property Duration As TimeSpan
    Property Volume As Single
    ReadOnly Property Playing As Boolean
End Interface
