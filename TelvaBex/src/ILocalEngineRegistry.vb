''' <summary>
''' Returns LocalDbRegistryRecord and SqlInstanceRecord lists, each for the view chosen by is64View.
''' </summary>
Friend Interface ILocalEngineRegistry
    Function LocalDbVersions(ByVal is64View As Boolean) As List(Of LocalDbRegistryRecord)
    Function SqlInstances(ByVal is64View As Boolean) As List(Of SqlInstanceRecord)
End Interface
