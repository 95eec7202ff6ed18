''' <summary>Why prior permission policies are written: a new company, or an existing company moving over.</summary>
Public Enum SilaPermissionPriorOrigin
    NewCompanyInitialization
    ExistingCompanyTransition
End Enum
