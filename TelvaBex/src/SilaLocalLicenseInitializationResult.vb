''' <summary>
''' Holds the outcome of local license initialization: a status, a message, an Arabic caption, a
''' transient flag and a reason code.
''' </summary>
Public NotInheritable Class SilaLocalLicenseInitializationResult
    Public Property LicenseWork As SilaLicenseWork
    Public Property Status As SilaLocalLicenseInitializationStatus
    Public Property Message As String = ""
    Public Property Caption As String = "التفعيل"
    Public Property IsTransient As Boolean
    Public Property ReasonCode As String = ""

    ''' <summary>
    ''' Only Status and Message are set, so Caption keeps its default, IsTransient stays False,
    ''' ReasonCode stays empty and LicenseWork stays Nothing unless callers assign them.
    ''' </summary>
    Public Shared Function FromStatus(status As SilaLocalLicenseInitializationStatus, Optional message As String = "") As SilaLocalLicenseInitializationResult
        Return New SilaLocalLicenseInitializationResult() With {
            .Status = status,
            .Message = message
        }
    End Function
End Class
