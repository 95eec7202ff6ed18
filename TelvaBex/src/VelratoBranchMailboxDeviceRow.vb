''' <summary>
''' One active desktop device with its signing key, as read from the company database.
''' </summary>
Friend NotInheritable Class VelratoBranchMailboxDeviceRow

    Public DeviceKey As Guid

    Public DeviceCode As Integer

    Public SignKey As String = String.Empty

    Public Name As String = String.Empty

    ''' <summary>
    ''' Zero when no branch is known or the stored value is outside Int32 range.
    ''' </summary>
    Public BranchId As Integer

End Class
