Imports System.IO
Imports System.Globalization
Imports System.Text

''' <summary>
''' سجل أوامر الدعم المنفذة على الجهاز، للمراجعة المحلية مع العميل.
'''
''' الملف: <code>%ProgramData%\Velrato Technology\TelvaBex\Support\commands.log</code>: نص،
''' سطر لكل أمر، محدود في الحجم (أحدث 500 سطر) — تُحذف الأسطر الأقدم تلقائيًا عند التجاوز.
''' </summary>
Public NotInheritable Class ZaldaTorCommandLog

    Private Const MaximumLines As Integer = 500

    ''' <summary>مسار ملف السجل.</summary>
    Public Shared ReadOnly LogPath As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
        "Velrato Technology", "TelvaBex", "Support", "commands.log")

    Private Sub New()
    End Sub

    ''' <summary>يسجل سطرًا بصيغة <c>YYYY-MM-DDTHH:mm:ssZ|kind|guid|outcome|detail</c>.</summary>
    Public Shared Sub Append(kind As String, commandGuid As Guid, outcome As String, detail As String)
        Try
            Dim dir = Path.GetDirectoryName(LogPath)
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)

            Dim line As New StringBuilder()
            line.Append(DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture))
            line.Append("|").Append(If(kind, ""))
            line.Append("|").Append(commandGuid.ToString("N"))
            line.Append("|").Append(If(outcome, ""))
            Dim det = If(detail, String.Empty)
            ' Truncation happens before separators are replaced, and replacement keeps the length
            ' the same, so detail never exceeds 200 characters.
            If det.Length > 200 Then det = det.Substring(0, 200)
            ' لا نسمح للفاصل أن ينفلت داخل التفاصيل.
            If det.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf, "|"c}) >= 0 Then
                det = det.Replace(vbCr, " ").Replace(vbLf, " ").Replace("|", " ")
            End If
            line.Append("|").Append(det)

            ' Writing UTF-8 without a BOM stops a BOM from prefixing the first line. Lines end
            ' with LF only.
            File.AppendAllText(LogPath, line.ToString() & vbLf, New UTF8Encoding(False))
            ' The trim runs after every append, so the file holds at most 500 lines once this
            ' returns.
            TrimToMaximum()
        Catch
            ' فشل الكتابة في السجل لا يوقف تنفيذ الأمر.
        End Try
    End Sub

    ''' <summary>يُرجع آخر <paramref name="lines"/> سطور للعرض في الواجهة.</summary>
    Public Shared Function ReadTail(lines As Integer) As String
        Try
            If Not File.Exists(LogPath) Then Return "لا يوجد سجل بعد."
            Dim all = File.ReadAllLines(LogPath, Encoding.UTF8)
            ' For example, asking for 20 lines of a 10-line file returns all 10. A negative count
            ' makes the loop run zero times.
            Dim takeFrom = Math.Min(lines, all.Length)
            Dim sb As New StringBuilder()
            For i = all.Length - takeFrom To all.Length - 1
                sb.AppendLine(all(i))
            Next
            Return sb.ToString()
        Catch ex As Exception
            ' Only the exception type name is shown, not its message.
            Return "تعذر قراءة السجل: " & ex.GetType().Name
        End Try
    End Function

    Private Shared Sub TrimToMaximum()
        Try
            If Not File.Exists(LogPath) Then Return
            Dim all = File.ReadAllLines(LogPath, Encoding.UTF8)
            If all.Length <= MaximumLines Then Return
            Dim keep(MaximumLines - 1) As String
            ' For example, with 503 lines the copy starts at index 3 and keeps the newest 500.
            Array.Copy(all, all.Length - MaximumLines, keep, 0, MaximumLines)
            File.WriteAllLines(LogPath, keep, New UTF8Encoding(False))
        Catch
            ' تجاهل بصمت.
        End Try
    End Sub

End Class
