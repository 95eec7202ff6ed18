' Remembers a folded flag per server, database and user in a small text file of key=1 or key=0
' lines, capped at 200 entries. BuildKey builds the lowercase key that Load and Save look up. All
' file access runs under one shared lock. Any exception is swallowed, so Load then returns Nothing
' and Save returns without reporting it.
Imports System.IO

Friend NotInheritable Class VelratoWorkspaceHomeMyDayState

    Private Const StateFileName As String = "home-myday.txt"
    Private Const MaximumEntries As Integer = 200

    Friend Shared PathOverride As String
    Private Shared ReadOnly StateSync As New Object()

    Private Sub New()
    End Sub

    Friend Shared Function BuildKey(serverName As String, databaseName As String, userNumber As Long) As String
        If userNumber < 0 Then
            ' An empty key makes both Load and Save return without touching the file.
            Return String.Empty
        End If

        ' For example " SRV1 ", "Sales" and 42 give "srv1|sales|42"; stripping CR and LF keeps
        ' each key on one line of the file.
        Return (CleanPart(serverName) & "|" & CleanPart(databaseName) & "|" & userNumber.ToString(Globalization.CultureInfo.InvariantCulture)).ToLowerInvariant()
    End Function

    Private Shared Function CleanPart(value As String) As String
        Return If(value, String.Empty).Replace(vbCr, String.Empty).Replace(vbLf, String.Empty).Trim()
    End Function

    Friend Shared Function Load(key As String) As Boolean?
        If String.IsNullOrEmpty(key) Then Return Nothing

        Try
            SyncLock StateSync
                Dim statePath = GetStatePath()
                If Not File.Exists(statePath) Then Return Nothing

                For Each entry In File.ReadAllLines(statePath)
                    ' The last '=' splits key from value, so keys containing '=' still parse;
                    ' lines with no '=' or starting with one are skipped.
                    Dim separator = entry.LastIndexOf("="c)
                    If separator <= 0 OrElse Not String.Equals(entry.Substring(0, separator), key, StringComparison.OrdinalIgnoreCase) Then Continue For

                    ' The first matching line holding 1 or 0 wins; any other value is ignored and
                    ' scanning continues.
                    Select Case entry.Substring(separator + 1).Trim()
                        Case "1" : Return True
                        Case "0" : Return False
                    End Select
                Next
            End SyncLock
        Catch
        End Try

        Return Nothing
    End Function

    Friend Shared Sub Save(key As String, folded As Boolean)
        If String.IsNullOrEmpty(key) Then Return

        Try
            SyncLock StateSync
                Dim statePath = GetStatePath()
                Dim entries As New List(Of String)()
                If File.Exists(statePath) Then
                    For Each existing In File.ReadAllLines(statePath)
                        Dim separator = existing.LastIndexOf("="c)
                        ' Drops the old entry for this key and any malformed line, so the new
                        ' entry added below is the only one for the key and sits last.
                        If separator <= 0 OrElse String.Equals(existing.Substring(0, separator), key, StringComparison.OrdinalIgnoreCase) Then Continue For
                        entries.Add(existing)
                    Next
                End If

                entries.Add(key & "=" & If(folded, "1", "0"))
                If entries.Count > MaximumEntries Then
                    ' Oldest lines are at the front, so with 200 kept, a new key makes 201 and the
                    ' first line is removed.
                    entries.RemoveRange(0, entries.Count - MaximumEntries)
                End If

                Directory.CreateDirectory(Path.GetDirectoryName(statePath))
                File.WriteAllLines(statePath, entries)
            End SyncLock
        Catch
        End Try
    End Sub

    Private Shared Function GetStatePath() As String
        If Not String.IsNullOrWhiteSpace(PathOverride) Then Return PathOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VelratoTechnology", "TelvaBex", "Workspace", StateFileName)
    End Function
End Class
