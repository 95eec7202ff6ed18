Friend Interface ISilaQaidLineWriter
    ''' <summary>
    ''' SaveLine takes one draft line and returns a SilaQaidLineSaveResult.
    ''' </summary>
    Function SaveLine(ByVal draft As SilaQaidLineDraft) As SilaQaidLineSaveResult
End Interface
