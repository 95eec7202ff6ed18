' Checks a signed file in two stages. WinVerifyTrust is called without revocation checks, and any
' nonzero result rejects the file with TrustValid left false. After that passes, the signing
' certificate is read from the file and its chain is built with online revocation. Each element's
' status is sorted into ignored, revoked, revocation-unknown or other problems. Revoked and other
' problems set Reason and clear RootIsMicrosoft but leave TrustValid true. Unknown revocation only
' leaves RevocationChecked false. Any caught exception sets TrustValid back to false, even after
' the first stage passed.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates

''' <summary>النسخة الحقيقية: WinVerifyTrust لوثاقة التوقيع، ثم فحص سلسلة الشهادة
''' مع الإبطال، وقراءة الموقِّع وهل الجذر لمايكروسوفت. فحص الإبطال هنا ثانوي فلا
''' يُرفض لرقابة عاجزة تقنيا؛ المرفوض إخفاق الوثاقة نفسها، وتُسقط الشهادة المُبطَلة
''' أو السلسلة المعيبة صفة الجذر.</summary>
Friend NotInheritable Class LocalEngineRealSignatureVerifier
    Implements ILocalEngineSignatureVerifier

    ''' <summary>
    ''' The field order and sequential layout must match the native structure exactly. cbStruct is
    ''' filled with the marshaled size so the native side can read it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure WinTrustFileInfo
        Public cbStruct As UInteger
        <MarshalAs(UnmanagedType.LPWStr)> Public pcwszFilePath As String
        Public hFile As IntPtr
        Public pgKnownSubject As IntPtr
    End Structure

    ''' <summary>
    ''' The same layout rule holds here. pFile points to an unmanaged copy of WinTrustFileInfo
    ''' rather than to a managed object.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure WinTrustData
        Public cbStruct As UInteger
        Public pPolicyCallbackData As IntPtr
        Public pSIPClientData As IntPtr
        Public dwUIChoice As UInteger
        Public fdwRevocationChecks As UInteger
        Public dwUnionChoice As UInteger
        Public pFile As IntPtr
        Public dwStateAction As UInteger
        Public hWVTStateData As IntPtr
        Public pwszURLReference As IntPtr
        Public dwProvFlags As UInteger
        Public dwUIContext As UInteger
        Public pSignatureSettings As IntPtr
    End Structure

    ''' <summary>
    ''' The call takes the action and data by reference, so handle state written into the data by
    ''' the verify call is still present for the close call.
    ''' </summary>
    <DllImport("wintrust.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function WinVerifyTrust(hwnd As IntPtr, ByRef action As Guid, ByRef data As WinTrustData) As Integer
    End Function

    ''' <summary>
    ''' Revocation is switched off in both revocation fields, so this stage judges only the
    ''' signature. Revocation is examined later through X509Chain.
    ''' </summary>
    Private Const WTD_UI_NONE As UInteger = 2
    Private Const WTD_REVOKE_NONE As UInteger = 0
    Private Const WTD_CHOICE_FILE As UInteger = 1
    Private Const WTD_STATEACTION_VERIFY As UInteger = 1
    Private Const WTD_STATEACTION_CLOSE As UInteger = 2
    Private Const WTD_REVOCATION_CHECK_NONE As UInteger = &H10

    Public Function Verify(path As String) As LocalEngineSignatureResult _
        Implements ILocalEngineSignatureVerifier.Verify
        Dim result As New LocalEngineSignatureResult()
        Try
            Dim trustResult = RunWinVerifyTrust(path)
            If trustResult <> 0 Then
                ' The code is formatted as eight hex digits in the invariant culture. A negative
                ' Integer prints in two's complement, so -1 becomes "0xFFFFFFFF".
                result.Reason = "WinVerifyTrust 0x" & trustResult.ToString("X8", Globalization.CultureInfo.InvariantCulture)
                Return result
            End If
            result.TrustValid = True
            Dim certificate As X509Certificate2
            ' The signer certificate is copied into an X509Certificate2, which is needed for
            ' GetNameInfo and chain building. The first object is then disposed.
            Using bare As X509Certificate = X509Certificate.CreateFromSignedFile(path)
                certificate = New X509Certificate2(bare)
            End Using
            Using certificate
                result.SignerSubject = certificate.Subject
                ' Ordinal comparison of the signer's simple name against a fixed string, so case
                ' and spelling must match exactly.
                result.SignerIsMicrosoft =
                    String.Equals(certificate.GetNameInfo(X509NameType.SimpleName, False),
                                  "Microsoft Corporation", StringComparison.Ordinal)
                Using chain As New X509Chain()
                    ' Online revocation is checked for all elements except the root. Each
                    ' revocation fetch waits at most six seconds.
                    chain.ChainPolicy.RevocationMode = X509RevocationMode.Online
                    chain.ChainPolicy.RevocationFlag = X509RevocationFlag.ExcludeRoot
                    chain.ChainPolicy.UrlRetrievalTimeout = TimeSpan.FromSeconds(6)
                    ' The time-validity flags are ignored here, and their statuses are skipped in
                    ' the loop below, so an expired certificate does not count as a chain problem.
                    chain.ChainPolicy.VerificationFlags = X509VerificationFlags.IgnoreNotTimeValid Or
                                                         X509VerificationFlags.IgnoreCtlNotTimeValid Or
                                                         X509VerificationFlags.IgnoreNotTimeNested
                    ' The return value of Build is not used. The verdict comes only from the
                    ' per-element statuses examined next.
                    chain.Build(certificate)
                    Dim revoked As Boolean = False
                    Dim noRevocationInfo As Boolean = False
                    Dim chainProblem As Boolean = False
                    Dim problemText As String = ""
                    For Each element As X509ChainElement In chain.ChainElements
                        For Each status As X509ChainStatus In element.ChainElementStatus
                            Select Case status.Status
                                Case X509ChainStatusFlags.NoError,
                                     X509ChainStatusFlags.NotTimeValid,
                                     X509ChainStatusFlags.NotTimeNested
                                Case X509ChainStatusFlags.CtlNotTimeValid
                                Case X509ChainStatusFlags.Revoked
                                    revoked = True
                                ' Missing or offline revocation data is recorded, but it neither
                                ' sets a Reason nor clears RootIsMicrosoft.
                                Case X509ChainStatusFlags.RevocationStatusUnknown,
                                     X509ChainStatusFlags.OfflineRevocation
                                    noRevocationInfo = True
                                ' Any other status marks the chain as faulty. Its flag name is
                                ' appended to the text that becomes part of Reason.
                                Case Else
                                    chainProblem = True
                                    problemText &= status.Status.ToString() & "; "
                            End Select
                        Next
                    Next
                    ' The last chain element is the root. It is accepted when its simple name
                    ' starts with the fixed prefix and contains the authority phrase somewhere
                    ' after position 0.
                    If chain.ChainElements.Count > 0 Then
                        Dim rootName = chain.ChainElements(chain.ChainElements.Count - 1) _
                            .Certificate.GetNameInfo(X509NameType.SimpleName, False)
                        result.RootIsMicrosoft = rootName.StartsWith("Microsoft ", StringComparison.Ordinal) AndAlso
                                                 rootName.IndexOf("Root Certificate Authority", StringComparison.Ordinal) > 0
                    End If
                    ' True only when none of the three conditions was seen on any element.
                    result.RevocationChecked = Not noRevocationInfo AndAlso Not revoked AndAlso Not chainProblem
                    If revoked Then
                        result.Reason = "certificate revoked"
                        result.RootIsMicrosoft = False
                    ElseIf chainProblem Then
                        result.Reason = "certificate chain problem: " & problemText
                        result.RootIsMicrosoft = False
                    End If
                End Using
            End Using
        Catch ex As System.Security.Cryptography.CryptographicException
            ' Exceptions from reading the certificate or from the native call land here, and
            ' TrustValid is cleared even if the first stage had already passed.
            result.Reason = ex.GetType().Name
            result.TrustValid = False
        Catch ex As ArgumentException
            result.Reason = ex.GetType().Name
            result.TrustValid = False
        Catch ex As IO.IOException
            result.Reason = ex.GetType().Name
            result.TrustValid = False
        Catch ex As DllNotFoundException
            result.Reason = ex.GetType().Name
            result.TrustValid = False
        Catch ex As MarshalDirectiveException
            result.Reason = ex.GetType().Name
            result.TrustValid = False
        End Try
        Return result
    End Function

    Private Shared Function RunWinVerifyTrust(path As String) As Integer
        Dim fileInfo As New WinTrustFileInfo() With {
            .cbStruct = CUInt(Marshal.SizeOf(GetType(WinTrustFileInfo))),
            .pcwszFilePath = path,
            .hFile = IntPtr.Zero,
            .pgKnownSubject = IntPtr.Zero}
        ' The file info is copied into unmanaged memory because the data structure holds it
        ' through a raw pointer.
        Dim filePtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(WinTrustFileInfo)))
        Dim structureWritten As Boolean = False
        Try
            Marshal.StructureToPtr(fileInfo, filePtr, False)
            structureWritten = True
            Dim data As New WinTrustData() With {
                .cbStruct = CUInt(Marshal.SizeOf(GetType(WinTrustData))),
                .pPolicyCallbackData = IntPtr.Zero,
                .pSIPClientData = IntPtr.Zero,
                .dwUIChoice = WTD_UI_NONE,
                .fdwRevocationChecks = WTD_REVOKE_NONE,
                .dwUnionChoice = WTD_CHOICE_FILE,
                .pFile = filePtr,
                .dwStateAction = WTD_STATEACTION_VERIFY,
                .hWVTStateData = IntPtr.Zero,
                .pwszURLReference = IntPtr.Zero,
                .dwProvFlags = WTD_REVOCATION_CHECK_NONE,
                .dwUIContext = 0,
                .pSignatureSettings = IntPtr.Zero}
            Dim action As Guid = New Guid("00AAC56B-CD44-11d0-8CC2-00C04FC295EE")
            ' The result of the verify call is the one returned. The close call that follows only
            ' releases the state the verify call allocated, and its own result is ignored.
            Dim code As Integer = WinVerifyTrust(New IntPtr(-1), action, data)
            data.dwStateAction = WTD_STATEACTION_CLOSE
            WinVerifyTrust(New IntPtr(-1), action, data)
            Return code
        Finally
            ' DestroyStructure frees the unmanaged copy of the path string. It runs only if the
            ' structure was written, while the buffer itself is always freed.
            If structureWritten Then Marshal.DestroyStructure(filePtr, GetType(WinTrustFileInfo))
            Marshal.FreeHGlobal(filePtr)
        End Try
    End Function
End Class
