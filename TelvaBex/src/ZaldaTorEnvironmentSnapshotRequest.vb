''' <summary>
''' Holds the connection string, database name, product version, brand name, license kind and shell
''' mode as text, each defaulting to an empty string.
''' </summary>
Public NotInheritable Class ZaldaTorEnvironmentSnapshotRequest

    Public Property ConnectionString As String = ""
    Public Property DatabaseName As String = ""
    Public Property ProductVersion As String = ""
    Public Property BrandName As String = ""
    Public Property LicenseKindText As String = ""
    Public Property ShellMode As String = ""

End Class
