Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

Namespace Global.PrivaFen.SecurityLibalary
''' <summary>
''' Machine fingerprint and stored activation key, written from its callers (EvnolorLibalary.CheckActivation;
''' FrmMain and FrmLogin hold one). The activation key scheme is not part of this source, so no key passes
''' CheckActivationKey: the activation check stays in force.
''' </summary>
Public Class FingerPrint

    ''' <summary>
    ''' This machine's fingerprint: SHA-256 over the machine name and the processor and board serials that WMI
    ''' reports (none where WMI is not there), as four groups of four hex digits.
    ''' </summary>
    Public Function Value() As String
        Dim parts As New List(Of String) From {Environment.MachineName}
        For Each item In {({"Win32_Processor", "ProcessorId"}), ({"Win32_BaseBoard", "SerialNumber"})}
            Try
                Using searcher As New ManagementObjectSearcher("SELECT " & item(1) & " FROM " & item(0))
                    For Each mo As ManagementObject In searcher.Get()
                        parts.Add(Convert.ToString(mo(item(1))).Trim())
                    Next
                End Using
            Catch ex As Exception
            End Try
        Next
        Using sha As SHA256 = SHA256.Create()
            Dim hex = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(String.Join("|", parts)))).Replace("-", "")
            Return String.Join("-", Enumerable.Range(0, 4).Select(Function(i) hex.Substring(i * 4, 4)))
        End Using
    End Function

    ''' <summary>
    ''' Reads a string value under HKEY_LOCAL_MACHINE\keyPath\keyName; "" when the key or value is missing.
    ''' </summary>
    Public Function GetValueFromReg(ByVal keyPath As String, ByVal keyName As String, ByVal valueName As String) As String
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(keyPath & "\" & keyName)
                If key Is Nothing Then Return ""
                Return Convert.ToString(key.GetValue(valueName, ""))
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Whether activationKey activates the machine with this fingerprint. The key scheme is not part of this
    ''' source, so no key is accepted.
    ''' </summary>
    Public Function CheckActivationKey(ByVal machineFingerPrint As String, ByVal activationKey As String) As Boolean
        Return False
    End Function

End Class
End Namespace
