''' <summary>
''' Protect and Unprotect each map a byte array to a byte array.
''' </summary>
Public Interface IZaldaTorDataProtector
    Function Protect(ByVal data As Byte()) As Byte()
    Function Unprotect(ByVal data As Byte()) As Byte()
End Interface
