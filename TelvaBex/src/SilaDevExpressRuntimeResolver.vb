' Answers DevExpress v24.2 assembly requests that the runtime cannot satisfy by loading the
' matching DLL from the application's base directory. Install attaches
' ResolveLocalDevExpressAssembly to AssemblyResolve once. The handler narrows the request by name,
' public key token and location, reads the file's identity without loading it, and checks its
' version against SupportedVersions. It returns an already-loaded copy when one exists and
' otherwise falls back to LoadFrom. Any failure returns Nothing, so the runtime reports its usual
' load error.
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.Reflection
Imports System.Threading

Friend Module SilaDevExpressRuntimeResolver
    Private Const DevExpressPublicKeyToken As String = "b88d1754d700e49a"
    ''' <summary>
    ''' Set to 1 by the first Install call; 0 means the handler is not yet attached.
    ''' </summary>
    Private _installed As Integer

    Private ReadOnly SupportedVersions As Version() = {
        New Version(24, 2, 7, 0),
        New Version(24, 2, 8, 0)
    }

    Public Sub Install()
        ' Exchange returns the previous value, so only the first caller, even across threads, sees
        ' 0 and adds the handler.
        If Interlocked.Exchange(_installed, 1) = 0 Then
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveLocalDevExpressAssembly
        End If
    End Sub

    Friend Function ResolveLocalDevExpressAssembly(sender As Object, args As ResolveEventArgs) As Assembly
        Try
            If args Is Nothing OrElse String.IsNullOrWhiteSpace(args.Name) Then Return Nothing

            Dim requestedName As New AssemblyName(args.Name)
            Dim assemblyName As String = requestedName.Name
            ' Requiring the name to equal its own file-name part rejects names that carry
            ' directory separators before they reach Path.Combine.
            If String.IsNullOrWhiteSpace(assemblyName) OrElse
               Not assemblyName.StartsWith("DevExpress.", StringComparison.OrdinalIgnoreCase) OrElse
               assemblyName.IndexOf(".v24.2", StringComparison.OrdinalIgnoreCase) < 0 OrElse
               Not String.Equals(Path.GetFileName(assemblyName), assemblyName, StringComparison.Ordinal) OrElse
               Not String.Equals(PublicKeyTokenText(requestedName), DevExpressPublicKeyToken, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If

            Dim baseDirectory As String = Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory)
            Dim localPath As String = Path.GetFullPath(Path.Combine(baseDirectory, assemblyName & ".dll"))
            ' A base of "C:\App\" is trimmed and given one separator back, so the DLL must resolve
            ' to a path starting with "C:\App\"; links and junctions are refused.
            If Not localPath.StartsWith(baseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) OrElse
               Not File.Exists(localPath) OrElse
               (File.GetAttributes(localPath) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then
                Return Nothing
            End If

            ' GetAssemblyName reads the identity from the file without loading it, so a mismatched
            ' or unsupported file is rejected before anything enters the domain.
            Dim identity As AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(localPath)
            If Not String.Equals(identity.Name, assemblyName, StringComparison.Ordinal) OrElse
               Not String.Equals(PublicKeyTokenText(identity), DevExpressPublicKeyToken, StringComparison.OrdinalIgnoreCase) OrElse
               Not IsSupportedVersion(identity.Version) Then
                Return Nothing
            End If

            ' Returning a copy already in the domain avoids loading the same identity twice; if
            ' GetName fails on one assembly, only that assembly is skipped.
            For Each loadedAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Try
                    Dim loadedIdentity As AssemblyName = loadedAssembly.GetName()
                    If String.Equals(loadedIdentity.Name, identity.Name, StringComparison.Ordinal) AndAlso
                       loadedIdentity.Version.Equals(identity.Version) AndAlso
                       String.Equals(PublicKeyTokenText(loadedIdentity), DevExpressPublicKeyToken, StringComparison.OrdinalIgnoreCase) Then
                        Return loadedAssembly
                    End If
                Catch
                End Try
            Next

            Return Assembly.LoadFrom(localPath)
        Catch ex As Exception
            ' Only the exception type name is traced.
            Trace.TraceWarning("SILA_DEVEXPRESS_RESOLVE_FAILED " & ex.GetType().Name)
            Return Nothing
        End Try
    End Function

    Private Function IsSupportedVersion(value As Version) As Boolean
        If value Is Nothing Then Return False
        For Each supportedVersion As Version In SupportedVersions
            If value.Equals(supportedVersion) Then Return True
        Next
        Return False
    End Function

    Private Function PublicKeyTokenText(identity As AssemblyName) As String
        If identity Is Nothing Then Return String.Empty
        Dim tokenBytes As Byte() = identity.GetPublicKeyToken()
        If tokenBytes Is Nothing OrElse tokenBytes.Length = 0 Then Return String.Empty
        ' Formats the token as lowercase hex without dashes, e.g. bytes AB 01 give "ab01"; an
        ' unsigned name yields an empty string and so never matches.
        Return BitConverter.ToString(tokenBytes).Replace("-", String.Empty).ToLowerInvariant()
    End Function
End Module
