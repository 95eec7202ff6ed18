''' <summary>
''' Resolve takes no input and returns a SilaRustDeskExecutableResult.
''' </summary>
Public Interface ISilaRustDeskExecutableResolver
    Function Resolve() As SilaRustDeskExecutableResult
End Interface
