' Serialises writes to the user settings across processes in one session, and strips characters
' that XML cannot hold. Every change goes through UpdateSettings, which reloads, applies the
' caller's action and saves while holding a named mutex.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Module SilaSettingsStore
    Public Sub UpdateSettings(changeSettings As Action)
        ' The "Local\" prefix scopes the mutex to the current Windows session, so only processes
        ' in that session wait on each other.
        Using settingsFileMutex As New Mutex(False, "Local\TelvaBex_UserConfig_Write")
            Dim mutexWasAcquired As Boolean = False
            Try
                Try
                    mutexWasAcquired = settingsFileMutex.WaitOne(TimeSpan.FromSeconds(10))
                Catch ex As AbandonedMutexException
                    mutexWasAcquired = True
                End Try
                If Not mutexWasAcquired Then
                    Throw New IOException("Settings file is locked")
                End If
                ' Reloading first makes the saved file include changes other processes saved; Save
                ' runs while still holding the lock.
                My.Settings.Reload()
                changeSettings.Invoke()
                My.Settings.Save()
            Finally
                ' ReleaseMutex throws when the thread does not own the mutex, so it is called only
                ' after a successful wait.
                If mutexWasAcquired Then
                    settingsFileMutex.ReleaseMutex()
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Null gives "". Characters not allowed in XML are dropped, valid surrogate pairs are kept,
    ''' and lone surrogates are removed. The result is trimmed.
    ''' </summary>
    Public Function CleanXml(value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Dim builder As New StringBuilder(value.Length)
        Dim i As Integer = 0
        While i < value.Length
            Dim c As Char = value(i)
            If XmlConvert.IsXmlChar(c) Then
                builder.Append(c)
            ElseIf i + 1 < value.Length AndAlso XmlConvert.IsXmlSurrogatePair(value(i + 1), c) Then
                builder.Append(c).Append(value(i + 1))
                i += 1
            End If
            i += 1
        End While
        Return builder.ToString().Trim()
    End Function

End Module
