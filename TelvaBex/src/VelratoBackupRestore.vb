' Carries preview details of a backup, plus an exception that reports the backup's major version
' against the server's and lists newer local instance names.
Option Strict On
Public Class VelratoBackupPreview
    Public Sub New()
        ' Position starts at 1 unless a caller sets it.
        Position = 1
    End Sub
    Public Property OriginalDatabase As String
    Public Property Finished As Date
    Public Property SqlMajor As Integer
    Public Property Files As DataTable
    Public Property HasChecksums As Boolean
    Public Property Position As Integer
End Class

Public Class VelratoNewerBackupException
    Inherits SystemException
    Public ReadOnly Property BackupMajor As Integer
    Public ReadOnly Property ServerMajor As Integer
    Public ReadOnly Property NewerLocalInstances As IReadOnlyList(Of String)
    Public Sub New(message As String, backupMajor As Integer, serverMajor As Integer,
                    newer As IReadOnlyList(Of String))
        MyBase.New(message)
        Me._BackupMajor = backupMajor
        Me._ServerMajor = serverMajor
        ' A null list becomes an empty one, so NewerLocalInstances is never Nothing.
        Me._NewerLocalInstances = If(newer, New List(Of String))
    End Sub
End Class
