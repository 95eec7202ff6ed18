''' <summary>Which parts an offline print renders; combined with Or and tested with And.</summary>
<Flags>
Public Enum SilaOfflinePrintParts
    Paper = 1
    Kitchen = 2
End Enum
