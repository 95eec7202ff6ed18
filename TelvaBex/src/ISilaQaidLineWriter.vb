Friend Interface ISilaQaidLineWriter
    ''' <summary>
    ''' SaveLine takes one draft line and returns a VelratoQaidLineSaveResult.
    ''' </summary>
    Function SaveLine(ByVal draft As VelratoQaidLineDraft) As VelratoQaidLineSaveResult
End Interface
