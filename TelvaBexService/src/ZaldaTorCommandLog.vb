' Keeps a pipe-delimited record of handled commands in a shared application-data folder. Each call
' to Append adds one line and the file is capped at its newest 500 lines. Append builds and writes
' the line, then calls TrimToMaximum, which rewrites the file when it has grown past the cap.
' ReadTail returns the last lines for display. Append and TrimToMaximum swallow every exception,
' so logging never throws to the caller, while ReadTail turns an error into a readable message.
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' سجل محلي لأوامر الدعم المنفّذة على هذا الجهاز.
''' الموقع: %ProgramData%\Velrato Technology\TelvaBex\Support\commands.log
''' يُحتفظ بآخر 500 سطر لتفادي نمو غير محدود.
''' </summary>
Public NotInheritable Class ZaldaTorCommandLog

    Private Const MaximumLines As Integer = 500

    Public Shared ReadOnly LogPath As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
        "Velrato Technology", "TelvaBex", "Support", "commands.log")

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each record has the form time|kind|guid|outcome|detail, and a null kind, outcome or detail
    ''' is written as empty text.
    ''' </summary>
    Public Shared Sub Append(kind As String, commandGuid As Guid, outcome As String, detail As String)
        Try
            Dim dir As String = Path.GetDirectoryName(LogPath)
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)

            Dim line As New StringBuilder()
            line.Append(DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture))
            line.Append("|").Append(If(kind, ""))
            line.Append("|").Append(commandGuid.ToString("N"))
            line.Append("|").Append(If(outcome, ""))
            Dim safeDetail As String = If(detail, String.Empty)
            If safeDetail.Length > 200 Then safeDetail = safeDetail.Substring(0, 200)
            ' The detail is cut to 200 characters first, and then any CR, LF or pipe in it becomes
            ' a space, so a detail cannot split the record across lines or shift the field
            ' positions.
            If safeDetail.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf, "|"c}) >= 0 Then
                safeDetail = safeDetail.Replace(vbCr, " ").Replace(vbLf, " ").Replace("|", " ")
            End If
            line.Append("|").Append(safeDetail)
            ' The line is written as UTF-8 without a byte-order mark and ends with a bare LF.
            File.AppendAllText(LogPath, line.ToString() & vbLf, New UTF8Encoding(False))
            TrimToMaximum()
        Catch
        End Try
    End Sub

    Public Shared Function ReadTail(lines As Integer) As String
        Try
            If Not File.Exists(LogPath) Then Return "لا يوجد سجل بعد."
            Dim all As String() = File.ReadAllLines(LogPath, Encoding.UTF8)
            ' The requested count is clamped, so asking for 20 lines of a 5-line file returns all
            ' 5, while zero or a negative count makes the loop run no times and returns an empty
            ' string.
            Dim count As Integer = Math.Min(lines, all.Length)
            Dim sb As New StringBuilder()
            For i As Integer = all.Length - count To all.Length - 1
                sb.AppendLine(all(i))
            Next
            Return sb.ToString()
        Catch ex As Exception
            Return "تعذر قراءة السجل: " & ex.GetType().Name
        End Try
    End Function

    Private Shared Sub TrimToMaximum()
        Try
            If Not File.Exists(LogPath) Then Return
            Dim all As String() = File.ReadAllLines(LogPath, Encoding.UTF8)
            If all.Length <= MaximumLines Then Return
            Dim keep(MaximumLines - 1) As String
            ' With 503 lines the copy starts at index 3, which drops the three oldest lines and
            ' keeps exactly MaximumLines.
            Array.Copy(all, all.Length - MaximumLines, keep, 0, MaximumLines)
            File.WriteAllLines(LogPath, keep, New UTF8Encoding(False))
        Catch
        End Try
    End Sub
End Class
