Option Strict On
Option Explicit On

''' <summary>
''' Version, bitness, client registry keys and tool paths of the detected
''' LocalDB installation.
''' </summary>
Public NotInheritable Class VelratoLocalDbInfo
    ''' <summary>
    ''' Text properties start as "" rather than Nothing, so unset fields compare as empty.
    ''' </summary>
    Public Property Version As String = ""
    Public Property MajorVersion As Integer
    Public Property Bitness As String = ""
    Public Property ClientKey32Present As Boolean
    Public Property ClientKey64Present As Boolean
    Public Property ToolPath As String = ""
    Public Property InstanceApiPath As String = ""
End Class

''' <summary>
''' One LocalDB instance found on the machine, with what could be done on it.
''' </summary>
Public NotInheritable Class VelratoLocalSqlCandidate
    Public Property InstanceName As String = ""
    Public Property CanConnect As Boolean
    Public Property CanCreateDatabase As Boolean
    Public Property ProductVersion As String = ""
    Public Property IsCompanyServer As Boolean
End Class

''' <summary>
''' Result of resolving the local engine's state for the setup screen.
''' </summary>
Public NotInheritable Class VelratoLocalEngineResolution
    ''' <summary>
    ''' A fresh resolution reads as code Ok with kind NeedsInstall until the resolver overwrites
    ''' both.
    ''' </summary>
    Public Property Code As SilaLocalEngineCode = SilaLocalEngineCode.Ok
    Public Property Kind As SilaLocalEngineKind = SilaLocalEngineKind.NeedsInstall
    ''' <summary>
    ''' Has no initializer, so it stays Nothing unless set and readers must check it before use.
    ''' </summary>
    Public Property LocalDb As VelratoLocalDbInfo
    ''' <summary>Other installed versions found.</summary>
    Public ReadOnly Property StaleVersions As New Generic.List(Of String)
    ''' <summary>Other LocalDB instances found.</summary>
    Public ReadOnly Property Candidates As New Generic.List(Of VelratoLocalSqlCandidate)
    Public Property OnlyCompanyServerUsable As Boolean
    Public Property InstallDescription As String = ""
    ''' <summary>
    ''' Zero until set; as a Long it holds sizes past 2 GB.
    ''' </summary>
    Public Property InstallSizeBytes As Long
    Public Property InstallerPublished As Boolean
    Public Property Message As String = ""
End Class

''' <summary>
''' Status, code and message of a local engine operation.
''' </summary>
Public Class VelratoLocalEngineResult
    ''' <summary>
    ''' Ok starts False while Code starts Ok, so a default instance is neither a clear success
    ''' nor a coded failure.
    ''' </summary>
    Public Property Ok As Boolean
    Public Property Code As SilaLocalEngineCode = SilaLocalEngineCode.Ok
    Public Property Message As String = ""
    Public Property Detail As String = ""
End Class

''' <summary>Result of an instance operation, with the resolved
''' connection string.</summary>
Public NotInheritable Class VelratoLocalEngineInstanceResult
    Inherits VelratoLocalEngineResult

    Public Property ConnectionString As String = ""
    Public Property Via As String = ""
    Public Property PipeName As String = ""
    Public Property InstanceName As String = ""
    Public Property LocalDbVersion As String = ""
End Class
