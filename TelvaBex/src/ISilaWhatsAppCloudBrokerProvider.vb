''' <summary>
''' Exposes one read-only flag, AdministrationAvailable.
''' </summary>
Friend Interface ISilaWhatsAppCloudBrokerProvider
    ReadOnly Property AdministrationAvailable As Boolean
End Interface
