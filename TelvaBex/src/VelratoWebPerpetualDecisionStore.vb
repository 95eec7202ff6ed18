' Persists per-key allow or deny decisions, each with a reason, in one machine-wide file encrypted
' with DPAPI at LocalMachine scope plus fixed entropy. The decrypted text is a header line
' followed by lines of the form key|flag|reason|ticks. Write locks, reloads the file, replaces or
' appends the key's line and swaps in a new encrypted file, while Read decrypts and scans without
' the lock.
Imports System
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Friend NotInheritable Class VelratoWebPerpetualDecisionStore

    Private Const Header As String = "VELRATO-WEB-SEAT-DECISION-1"

    Friend Shared PathOverride As String

    ''' <summary>
    ''' Used by both Protect and Unprotect; a file written with other entropy fails to decrypt, so
    ''' Read reports no decision and Write starts from an empty list.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoTechnology/VelratoWeb/PerpetualDecision/v1")
    Private Shared ReadOnly Gate As New Object

    Private Shared ReadOnly Property StorePath As String
        Get
            If Not String.IsNullOrEmpty(PathOverride) Then
                Return PathOverride
            End If
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Velrato Technology", "TelvaBex", "Licenses", "web-seat-decision.bin")
        End Get
    End Property

    ''' <summary>
    ''' Outputs are reset first, so a missing, undecryptable or headerless file, or an absent key,
    ''' leaves allowed Nothing and reason empty; failures are only traced by exception type.
    ''' </summary>
    Friend Shared Sub Read(ByVal key As String, ByRef allowed As Boolean?, ByRef reason As String)
        allowed = Nothing
        reason = ""

        Try
            If Not File.Exists(StorePath) Then
                Return
            End If

            Dim payload() As Byte = ProtectedData.Unprotect(File.ReadAllBytes(StorePath), Entropy, DataProtectionScope.LocalMachine)
            Dim lines() As String = Encoding.UTF8.GetString(payload).Split(New Char() {ChrW(10)})
            If lines.Length < 2 OrElse lines(0) <> Header Then
                Return
            End If

            For index As Integer = 1 To lines.Length - 1
                ' At most four parts are taken, so a line stored by Write("A", True, "ok") as
                ' A|1|ok|<ticks> reads back as allowed True and reason "ok"; the first matching
                ' line wins, and a flag other than 1 or 0 still returns the reason.
                Dim parts() As String = lines(index).Trim().Split(New Char() {CChar("|")}, 4)
                If parts.Length = 4 AndAlso String.Equals(parts(0), key, StringComparison.Ordinal) Then
                    If parts(1) = "1" Then
                        allowed = True
                    ElseIf parts(1) = "0" Then
                        allowed = False
                    End If
                    reason = parts(2).Trim()
                    Return
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine("Perpetual seat decision store unreadable: " & ex.GetType().Name)
        End Try
    End Sub

    Friend Shared Sub Write(ByVal key As String, ByVal allowed As Boolean, ByVal reason As String)
        SyncLock Gate
            Try
                Dim entries As New List(Of String)

                If File.Exists(StorePath) Then
                    ' If the existing file cannot be decrypted, its entries are dropped and the
                    ' rewrite holds only the new line.
                    Try
                        Dim payload() As Byte = ProtectedData.Unprotect(File.ReadAllBytes(StorePath), Entropy, DataProtectionScope.LocalMachine)
                        Dim lines() As String = Encoding.UTF8.GetString(payload).Split(New Char() {ChrW(10)})
                        If lines.Length >= 1 AndAlso lines(0) = Header Then
                            For index As Integer = 1 To lines.Length - 1
                                If lines(index).Trim().Length > 0 Then
                                    entries.Add(lines(index).Trim())
                                End If
                            Next
                        End If
                    Catch
                    End Try
                End If

                Dim updated As String = key & "|" & If(allowed, "1", "0") & "|" & reason & "|" & DateTime.UtcNow.Ticks.ToString(CultureInfo.InvariantCulture)
                Dim found As Boolean = False
                For index As Integer = 0 To entries.Count - 1
                    ' Matching on the key plus the separator keeps a key from matching a longer
                    ' key that starts with it.
                    If entries(index).StartsWith(key & "|", StringComparison.Ordinal) Then
                        entries(index) = updated
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    entries.Add(updated)
                End If

                Dim content As String = Header & ChrW(10) & String.Join(ChrW(10).ToString(), entries) & ChrW(10)

                Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
                ' The encrypted text goes to a uniquely named file beside the store, then replaces
                ' or becomes it, so the store is swapped in whole rather than rewritten in place.
                Dim tempPath As String = StorePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
                File.WriteAllBytes(tempPath, ProtectedData.Protect(Encoding.UTF8.GetBytes(content), Entropy, DataProtectionScope.LocalMachine))
                If File.Exists(StorePath) Then
                    File.Replace(tempPath, StorePath, Nothing)
                Else
                    File.Move(tempPath, StorePath)
                End If
            Catch ex As Exception
                Trace.WriteLine("Perpetual seat decision store not written: " & ex.GetType().Name)
            End Try
        End SyncLock
    End Sub

End Class
