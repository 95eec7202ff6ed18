''' <summary>
''' Loads and saves the cooldown map, keyed by string, as one dictionary.
''' </summary>
Friend Interface ISilaCloudBrokerCooldownStore
    Function Load() As Dictionary(Of String, SilaCloudBrokerCooldown)
    Sub Save(ByVal entries As Dictionary(Of String, SilaCloudBrokerCooldown))
End Interface
