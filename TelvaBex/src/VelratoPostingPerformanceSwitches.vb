' Resolves four posting on/off switches, each of which defaults to on. A switch turns off when its
' environment variable is exactly "0". Otherwise it turns off when its registry value under the
' current user reads as 0. The first answer for each value name is memoized for the rest of the
' process, so later environment or registry edits are ignored until ResetForTests clears the memo.
' ApproveNoWait is read from a separate Startup\Posting key; the other three use the Posting key.
Imports Microsoft.Win32

''' <summary>
''' Posting switches, resolved once per process from the registry; an environment value of 0 turns a switch off.
''' </summary>
Public NotInheritable Class VelratoPostingPerformanceSwitches
    Private Const RegistryPath As String = "Software\TelvaBex\Posting"
    ''' <summary>
    ''' Keyed by registry value name alone, compared case-insensitively; the key path is not part of
    ''' the memo key.
    ''' </summary>
    Private Shared ReadOnly Memo As New Concurrent.ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property SetBasedStock As Boolean
        Get
            Return Read("SetBasedStock", "VELRATO_POSTING_SET_BASED_STOCK")
        End Get
    End Property

    Public Shared ReadOnly Property BatchedAccounts As Boolean
        Get
            Return Read("BatchedAccounts", "VELRATO_POSTING_BATCHED_ACCOUNTS")
        End Get
    End Property

    Public Shared ReadOnly Property BatchedCost As Boolean
        Get
            Return Read("BatchedCost", "VELRATO_POSTING_BATCHED_COST")
        End Get
    End Property

    Public Shared ReadOnly Property ApproveNoWait As Boolean
        Get
            ' Follows the same rules as Read, but looks up its value under the Startup\Posting key
            ' instead of the Posting key.
            Return ReadFromKey("Software\TelvaBex\Startup\Posting", "ApproveNoWait", "VELRATO_POSTING_APPROVE_NO_WAIT")
        End Get
    End Property

    Friend Shared Sub ResetForTests()
        Memo.Clear()
    End Sub

    Private Shared Function ReadFromKey(registryPath As String, registryValueName As String, environmentVariable As String) As Boolean
        Dim cached As Boolean
        ' A memo hit returns at once, without reading the environment or the registry.
        If Memo.TryGetValue(registryValueName, cached) Then Return cached
        Dim resolved As Boolean
        Try
            resolved = True
            ' Only the exact string "0" disables the switch, so "00", " 0" or "false" leave it on.
            ' A disabled result skips the registry read entirely.
            If String.Equals(Environment.GetEnvironmentVariable(environmentVariable), "0", StringComparison.Ordinal) Then resolved = False
            If resolved Then
                Using key = Registry.CurrentUser.OpenSubKey(registryPath, False)
                    If key IsNot Nothing Then
                        Dim configured = key.GetValue(registryValueName)
                        If configured IsNot Nothing Then
                            Dim value As Integer
                            ' A DWORD arrives as Integer. Any other kind is converted to text and
                            ' parsed: " 0 " trims to 0 and turns the switch off, while "off" fails
                            ' to parse, is treated as 1 and leaves it on.
                            If TypeOf configured Is Integer Then value = CInt(configured) Else If Not Integer.TryParse(Convert.ToString(configured, Globalization.CultureInfo.InvariantCulture).Trim(), value) Then value = 1
                            If value = 0 Then resolved = False
                        End If
                    End If
                End Using
            End If
        Catch
            ' Any failure falls back to on, and that fallback is memoized like any other result.
            resolved = True
        End Try
        Memo(registryValueName) = resolved
        Return resolved
    End Function

    ''' <summary>
    ''' Applies the same resolution as ReadFromKey, but always reads under the Posting key path.
    ''' </summary>
    Private Shared Function Read(registryValueName As String, environmentVariable As String) As Boolean
        Dim cached As Boolean
        If Memo.TryGetValue(registryValueName, cached) Then Return cached
        Dim resolved As Boolean
        Try
            resolved = True
            If String.Equals(Environment.GetEnvironmentVariable(environmentVariable), "0", StringComparison.Ordinal) Then resolved = False
            If resolved Then
                Using key = Registry.CurrentUser.OpenSubKey(RegistryPath, False)
                    If key IsNot Nothing Then
                        Dim configured = key.GetValue(registryValueName)
                        If configured IsNot Nothing Then
                            Dim value As Integer
                            If TypeOf configured Is Integer Then value = CInt(configured) Else If Not Integer.TryParse(Convert.ToString(configured, Globalization.CultureInfo.InvariantCulture).Trim(), value) Then value = 1
                            If value = 0 Then resolved = False
                        End If
                    End If
                End Using
            End If
        Catch
            resolved = True
        End Try
        Memo(registryValueName) = resolved
        Return resolved
    End Function
End Class
