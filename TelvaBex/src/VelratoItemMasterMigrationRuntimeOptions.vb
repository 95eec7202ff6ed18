''' <summary>
''' Holds the settings a startup item-master migration runs with: file paths, the assemblies it
''' needs, a release manifest path and callbacks. One callback turns a startup request into a result
''' that carries the backup path.
''' </summary>
Public NotInheritable Class VelratoItemMasterBackupPathResult
    Inherits SilaItemMasterStartupStepResult

    Public Property BackupPath As String = ""
End Class

Public NotInheritable Class VelratoItemMasterMigrationRuntimeOptions
    Public Property StartupPath As String = ""
    Public Property ExecutablePath As String = ""
    Public Property RequiredAssemblyPaths As IEnumerable(Of String)
    Public Property ReleaseManifestPath As String = ""
    ''' <summary>
    ''' Receives the migration startup request and returns a result whose BackupPath names the
    ''' backup file.
    ''' </summary>
    Public Property BackupPathProvider As Func(Of SilaItemMasterMigrationStartupRequest, VelratoItemMasterBackupPathResult)
    Public Property ClearReadCaches As Action
    Public Property DiagnosticLogPathProvider As Func(Of String)
End Class
