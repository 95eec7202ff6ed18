''' <summary>What the web auto-provisioning check decides for this device.</summary>
Public Enum SilaWebAutoProvisionDecision
    None
    Provision
    WaitRetry
    NotInstalled
    NotEnabled
    NotMainDevice
    OtherCompany
End Enum
