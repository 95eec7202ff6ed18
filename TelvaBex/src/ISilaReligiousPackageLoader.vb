''' <summary>
''' Loads a package from a path, given public keys keyed by string.
''' </summary>
Public Interface ISilaReligiousPackageLoader
    Function Load(ByVal packagePath As String, ByVal publicKeys As IDictionary(Of String, String)) As SilaReligiousPackage
End Interface
