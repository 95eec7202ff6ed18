''' <summary>
''' What the offline licence check reads from the running machine: the
''' licence folder, the app code, the device identity, the product name and
''' the clocks.
''' </summary>
Public NotInheritable Class SilaOfflineLicenceEnvironment

    Public Property LicenceRoot As String = String.Empty
    Public Property AppCode As String = String.Empty
    Public Property DeviceFingerprint As String = String.Empty
    ''' <summary>
    ''' When set, this provider is called on each grouped check and its value replaces
    ''' DeviceFingerprint. MachineHashProvider works the same way over MachineHash.
    ''' </summary>
    Public Property DeviceFingerprintProvider As Func(Of String)
    Public Property SilaProductName As String = String.Empty
    Public Property UtcNow As Func(Of DateTime)
    Public Property Elapsed As Func(Of TimeSpan)
    ''' <summary>
    ''' Must be set: when Nothing, every check that reaches the device step refuses with
    ''' "environment".
    ''' </summary>
    Public Property SavedStatePrecedesCloneMark As Func(Of DateTime?, Boolean)
    Public Property MachineHash As String = String.Empty
    Public Property MachineHashProvider As Func(Of String)

End Class
