Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>سجل أحداث سيلا ويب: قائمة في الذاكرة بأحدث 200 سطر (الأحدث أولاً)، وملف على القرص
''' يُقصّ إلى أحدث 500 سطر حين يتجاوز حجمه 200000 بايت. لا يُسجَّل نص يشبه مفتاحاً خاصاً أو كلمة مرور
''' أو رمز Bearer.</summary>
Public NotInheritable Class VelratoWebEvents

    Public Const FileName As String = "events.log"
    Private Const MemoryLines As Integer = 200
    Private Const FileLines As Integer = 500

    ''' <summary>
    ''' Counts accepted entries under Gate, and Stamp mixes it in, so every in-memory addition
    ''' changes the stamp.
    ''' </summary>
    Private Shared _version As Long
    Private Shared ReadOnly Gate As New Object
    Private Shared ReadOnly Memory As New List(Of String)

    Private Sub New()
    End Sub

    ''' <summary>يسجّل الخبر في الذاكرة وعلى القرص بعد توحيد المسافات فيه. يتجاهل الخبر الفارغ، وما يشبه
    ''' سراً، والخبر المطابق للخبر السابق في الدقيقة نفسها. تُتجاهل أخطاء الكتابة على القرص.</summary>
    Public Shared Sub Add(text As String)
        Dim v As String = Regex.Replace(If(text, ""), "\s+", " ").Trim()
        If v = "" Then Return
        ' Entries matching these patterns are dropped whole, not masked.
        If Regex.IsMatch(v, "(?i)(-----BEGIN|PRIVATE KEY|password|bearer\s)") Then Return
        Dim entry As String = Date.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) & "  " & v
        SyncLock Gate
            ' The first 16 characters are the "yyyy-MM-dd HH:mm" timestamp. A repeat of the newest
            ' text is skipped within the same minute and logged again in the next one.
            If Memory.Count > 0 AndAlso String.Equals(Memory(0), entry, StringComparison.Ordinal) Then Return
            Memory.Insert(0, entry)
            If Memory.Count > MemoryLines Then Memory.RemoveRange(MemoryLines, Memory.Count - MemoryLines)
            _version += 1
        Try
            Dim folder = SilaWebSecureLink.TlsFolder()
            Directory.CreateDirectory(folder)
            Dim logPath = Path.Combine(folder, FileName)
            ' Memory is updated before this write, so a disk failure still leaves the entry in
            ' memory.
            Using stream As FileStream = New FileStream(logPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                Using writer As New StreamWriter(stream, New UTF8Encoding(False))
                    writer.Write(entry & vbLf)
                End Using
            End Using
            ' A file over 200000 bytes but with 500 lines or fewer is left as it is.
            If New FileInfo(logPath).Length > 200000 Then
                Dim lines = File.ReadAllLines(logPath, Encoding.UTF8)
                If lines.Length > FileLines Then File.WriteAllText(logPath, String.Join(vbLf, lines.Skip(lines.Length - FileLines)) & vbLf, New UTF8Encoding(False))
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        End SyncLock
    End Sub

    ''' <summary>أحدث <paramref name="count"/> خبر بترتيب «الأحدث أولاً»: من الملف عند وجوده،
    ''' وإلا فمن الذاكرة.</summary>
    Public Shared Function Recent(count As Integer) As List(Of String)
        Try
            Dim logPath = Path.Combine(SilaWebSecureLink.TlsFolder(), FileName)
            If File.Exists(logPath) Then
                Dim text As String
                Using stream As FileStream = New FileStream(logPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using reader As New StreamReader(stream, Encoding.UTF8)
                        text = reader.ReadToEnd()
                    End Using
                End Using
                ' The file is oldest-first, so lines are reversed to newest-first; blank lines are
                ' dropped.
                Return text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Reverse().Take(count).ToList()
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        ' Memory is used only when the file is absent or unreadable.
        SyncLock Gate
            Return Memory.Take(count).ToList()
        End SyncLock
    End Function

    ''' <summary>بصمة تتغير عند كل خبر جديد أو عند تغيّر ملف السجل.</summary>
    Public Shared Function Stamp() As Long
        Dim diskStamp As Long = 0
        Try
            Dim logPath = Path.Combine(SilaWebSecureLink.TlsFolder(), FileName)
            If File.Exists(logPath) Then
                Dim writtenAt As Date = File.GetLastWriteTimeUtc(logPath)
                diskStamp = writtenAt.Ticks
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        SyncLock Gate
            ' The XOR is only for detecting change; callers should compare stamps for equality,
            ' not order.
            Return _version Xor diskStamp
        End SyncLock
    End Function

End Class
