''' <summary>Decision of the offline licence check; only Allowed lets work go on.</summary>
Public Enum SilaOfflineLicenceOutcome
    Allowed
    NotVerifiable
    GraceExceeded
    NotAvailable
End Enum
