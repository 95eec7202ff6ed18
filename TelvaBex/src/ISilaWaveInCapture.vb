''' <summary>
''' Capture lifecycle: Start, Finish returning captured bytes, and Cancel with no result.
''' </summary>
Public Interface ISilaWaveInCapture
    Sub Start()
    Function Finish() As Byte()
    Sub Cancel()
End Interface
