''' <summary>
''' Single Read call turning a file path into a LocalEngineMsiInfo.
''' </summary>
Friend Interface ILocalEngineMsiInspector
    Function Read(ByVal path As String) As LocalEngineMsiInfo
End Interface
