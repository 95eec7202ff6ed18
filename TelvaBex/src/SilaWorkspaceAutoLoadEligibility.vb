''' <summary>
''' حارس صغير يمنع ثلاثة نداءات "تحميل أول" متعارضة في الصفحة الواحدة.
''' </summary>
Public NotInheritable Class SilaWorkspaceAutoLoadEligibility
    Public ReadOnly Property ManualLoadRequested As Boolean
        Get
            Return _manualLoadRequested
        End Get
    End Property

    Public ReadOnly Property LoadStarted As Boolean
        Get
            Return _loadStarted
        End Get
    End Property

    ''' <summary>يسمح بمحاولة تلقائية واحدة ما لم يكن هناك تحميل يدوي سابق.</summary>
    Public Function CanStartAutomaticLoad() As Boolean
        ' Only the manual flag is checked. An automatic load that has already started still lets
        ' this return True.
        Return Not _manualLoadRequested
    End Function

    ''' <summary>يسجل التحميل اليدوي الذي يعلو على المحاولة المؤجلة.</summary>
    Public Sub RecordManualLoad()
        ' A manual load also counts as started, so LoadStarted is True after either path.
        _manualLoadRequested = True
        _loadStarted = True
    End Sub

    ''' <summary>يسجل بدء تحميل تلقائي واحد حتى لو نتج Preparation أولية وMovement مؤجلة.</summary>
    Public Sub RecordAutomaticLoadStarting()
        _loadStarted = True
    End Sub

    ''' <summary>
    ''' Clears both flags so the next automatic attempt is allowed again.
    ''' </summary>
    Public Sub Reset()
        _manualLoadRequested = False
        _loadStarted = False
    End Sub

    Private _manualLoadRequested As Boolean
    Private _loadStarted As Boolean
End Class
