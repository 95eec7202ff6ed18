''' <summary>How the web provision marker compares with this company's server and database.</summary>
Public Enum SilaWebProvisionMarkerState
    Missing
    Current
    OtherDatabase
    OtherServer
End Enum
