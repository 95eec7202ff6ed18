Friend Interface ISilaQaidLineWriter
    ''' <summary>
    ''' SaveLine takes one draft line and returns a SilaQaidLineSaveResult.
    ''' </summary>
    Function SaveLine(ByVal draft As VelratoQaidLineDraft) As VelratoQaidLineSaveResult
End Interface
