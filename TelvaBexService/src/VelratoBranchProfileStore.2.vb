Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal

' The two members of the profile store that its other piece calls, as the program's copy of the
' same class holds them.
Partial Public NotInheritable Class VelratoBranchProfileStore

    ' An unreadable file (wrong key, broken JSON) gives an empty working set and is replaced by
    ' the next write; unreadable tells the caller so.
    Private Shared Function ReadFileForReplace(ByRef unreadable As Boolean) As List(Of VelratoBranchProfileRecord)
        unreadable = False
        If Not File.Exists(FilePath) Then Return New List(Of VelratoBranchProfileRecord)()
        Try
            Return ReadFile(FilePath)
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse
                                   TypeOf ex Is Runtime.Serialization.SerializationException OrElse
                                   TypeOf ex Is System.Xml.XmlException
            Trace.WriteLine("Branch profile unreadable, replacing it: " & ex.GetType().Name)
            unreadable = True
            Return New List(Of VelratoBranchProfileRecord)()
        End Try
    End Function

    ' A new folder gets System, Administrators and its creator; every folder lets Users modify,
    ' so the program and the service share the file. An ACL that cannot be set is only traced.
    Private Shared Sub EnsureFolder(folder As String)
        Dim createdNow As Boolean = Not Directory.Exists(folder)
        Dim info = If(createdNow, Directory.CreateDirectory(folder), New DirectoryInfo(folder))
        Try
            Dim inherit As InheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            Dim users As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)
            Dim security As DirectorySecurity
            If createdNow Then
                security = New DirectorySecurity()
                security.SetAccessRuleProtection(True, False)
                security.AddAccessRule(New FileSystemAccessRule(
                    New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), FileSystemRights.FullControl,
                    inherit, PropagationFlags.None, AccessControlType.Allow))
                security.AddAccessRule(New FileSystemAccessRule(
                    New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing), FileSystemRights.FullControl,
                    inherit, PropagationFlags.None, AccessControlType.Allow))
                Dim owner = WindowsIdentity.GetCurrent().User
                If owner IsNot Nothing Then
                    security.AddAccessRule(New FileSystemAccessRule(owner, FileSystemRights.Modify, inherit,
                        PropagationFlags.None, AccessControlType.Allow))
                End If
            Else
                security = info.GetAccessControl()
                If UsersMayModify(security, users) Then Return
            End If
            security.AddAccessRule(New FileSystemAccessRule(users, FileSystemRights.Modify, inherit,
                PropagationFlags.None, AccessControlType.Allow))
            info.SetAccessControl(security)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is IOException OrElse
                                   TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is NotImplementedException OrElse
                                   TypeOf ex Is NotSupportedException
            ' Mono has no Windows ACLs or account SIDs; the folder then keeps its own rights.
            Trace.WriteLine("Branch profile folder ACL: " & ex.GetType().Name)
        End Try
    End Sub
End Class
