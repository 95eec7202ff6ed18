''' <summary>
''' Single Open call taking a file path.
''' </summary>
Public Interface IZaldaTorDefaultFileLauncher
    Sub Open(ByVal filePath As String)
End Interface
