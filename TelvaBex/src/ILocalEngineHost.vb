' Machine facade for the LocalEngine code: machine name, app-data, Windows and program folders,
' bitness, Windows version, file and directory checks, pattern listing, reparse-point test,
' directory deletion and a cancellable wait.
Imports System.Threading

Friend Interface ILocalEngineHost
    ReadOnly Property MachineName As String
    ReadOnly Property LocalAppData As String
    ReadOnly Property WindowsDirectory As String
    ''' <summary>
    ''' Separate OS and process flags let a 32-bit process on a 64-bit OS be described.
    ''' </summary>
    ReadOnly Property Is64BitOs As Boolean
    ReadOnly Property Is64BitProcess As Boolean
    ReadOnly Property ProgramFilesDirectories As IList(Of String)
    ReadOnly Property ProgramBaseDirectory As String
    Function WindowsVersion() As Version
    Function FileExists(ByVal path As String) As Boolean
    Function DirectoryExists(ByVal path As String) As Boolean
    Function ListFiles(ByVal folder As String, ByVal pattern As String) As List(Of String)
    Function IsReparsePoint(ByVal path As String) As Boolean
    Sub DeleteDirectory(ByVal path As String)
    Function WaitOrCancel(ByVal milliseconds As Integer, ByVal token As CancellationToken) As Boolean
End Interface
