' Appends AI request diagnostics to a log file as JSON lines, one per event, each holding a
' timestamp, event name, message and a details dictionary. A caller builds a SilaAiLogContext with
' CreateContext, moves its stage forward with MarkStage, and ends with WriteResult or
' WriteFailure. Both copy context fields into details and hand them to WriteRuntimeEvent, which
' masks sensitive keys and secret-looking text, then appends under a shared lock.
' WriteRuntimeEvent swallows any error of its own. The file lives in a Logs folder under the
' runtime base path, which is the project's bin\Debug when running from an obj folder.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

''' <summary>
''' Carries a chat's raw and normalized request text; RequestedAt is local time taken when the
''' instance is constructed.
''' </summary>
Public Class SilaAiRequestContext
    Public Property ChatId As Long = 0
    Public Property UserText As String = ""
    Public Property NormalizedText As String = ""
    Public Property PriorContextText As String = ""
    Public Property RequestedAt As DateTime = DateTime.Now
End Class

''' <summary>
''' Mutable per-request state that accumulates as processing proceeds and is read back when a result
''' or failure is logged.
''' </summary>
Public Class SilaAiLogContext
    ''' <summary>
    ''' Takes 12 of the 32 hex digits of a new GUID, giving a short id to correlate the result and
    ''' failure lines of one request.
    ''' </summary>
    Public Property RequestId As String = Guid.NewGuid().ToString("N").Substring(0, 12)
    Public Property Timestamp As DateTime = DateTime.Now
    Public Property ChatId As Long = 0
    Public Property UserText As String = ""
    Public Property Source As String = "message"
    Public Property CallbackData As String = ""
    Public Property ParsedPlanJson As String = ""
    Public Property NormalizedPlanJson As String = ""
    Public Property EnrichedPlanJson As String = ""
    Public Property FinalPlanJson As String = ""
    Public Property ResolutionResultJson As String = ""
    Public Property AmbiguitiesJson As String = ""
    Public Property SuggestionCandidatesJson As String = ""
    Public Property FinalSql As String = ""
    Public Property ValidationResult As String = ""
    Public Property ExecutionTimeMs As Long = 0
    Public Property RowCount As Integer = 0
    Public Property ResponseType As String = ""
    ''' <summary>
    ''' Starts as "incoming"; WriteFailure falls back to this value when no stage name is passed.
    ''' </summary>
    Public Property CurrentStage As String = "incoming"
    Public Property ErrorStage As String = ""
    Public Property ExceptionMessage As String = ""
    Public Property StackTraceText As String = ""
    Public Property LastPlanJson As String = ""
End Class

Public NotInheritable Class SilaAiRuntimeLogger
    ''' <summary>
    ''' Serializes appends from threads in this process so lines from concurrent requests do not
    ''' interleave.
    ''' </summary>
    Private Shared ReadOnly _logLock As New Object()

    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Null arguments become empty text or "message"; user text goes through incoming normalization
    ''' while callback data goes through outgoing normalization.
    ''' </summary>
    Public Shared Function CreateContext(chatId As Long, userText As String, Optional source As String = "message", Optional callbackData As String = "") As SilaAiLogContext
        Return New SilaAiLogContext() With {
            .ChatId = chatId,
            .UserText = SilaResultFormatter.NormalizeIncomingText(If(userText, ""), Nothing),
            .Source = If(source, "message"),
            .CallbackData = SilaResultFormatter.NormalizeOutgoingText(If(callbackData, ""), Nothing)
        }
    End Function

    Public Shared Sub MarkStage(context As SilaAiLogContext, stageName As String)
        If context Is Nothing Then Return
        ' Trimmed and lowercased, so " Parsing " is stored as "parsing"; a null name stores "".
        context.CurrentStage = If(stageName, "").Trim().ToLowerInvariant()
    End Sub

    Public Shared Sub WriteRuntimeEvent(eventName As String, Optional message As String = "", Optional details As IDictionary(Of String, Object) = Nothing)
        ' Any failure, including directory creation or a locked file, drops the event silently so
        ' logging cannot interrupt the caller.
        Try
            Dim logPath As String = LogFilePath()
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))

            ' Keys are case-insensitive, so "Token" and "token" collapse to one entry and the
            ' later value wins; blank keys are skipped.
            Dim sanitizedDetails As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            If details IsNot Nothing Then
                For Each item In details
                    If String.IsNullOrWhiteSpace(item.Key) Then Continue For
                    ' A sensitive key has its whole value replaced, whatever its type; other
                    ' values are sanitized only when they are strings or exceptions.
                    sanitizedDetails(item.Key) = If(IsSensitiveDetailKey(item.Key), "***", SanitizeObject(item.Value))
                Next
            End If

            Dim entry As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            entry.Add("timestamp", Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
            entry.Add("event", SafeText(eventName))
            entry.Add("message", SafeText(message))
            entry.Add("details", sanitizedDetails)

            ' Masking runs again over the serialized line, reaching secrets inside values that
            ' SanitizeObject passed through unchanged.
            Dim jsonText As String = MaskSecrets(JsonConvert.SerializeObject(entry, Formatting.None)) & Environment.NewLine
            ' Only the append is locked; building and serializing the entry happen outside it.
            SyncLock _logLock
                File.AppendAllText(logPath, jsonText, Encoding.UTF8)
            End SyncLock
        Catch
        End Try
    End Sub

    Public Shared Sub WriteResult(context As SilaAiLogContext, result As SilaProcessResult, responseType As String)
        If context Is Nothing Then Return

        Try
            context.ResponseType = If(responseType, "").Trim()

            If result IsNot Nothing Then
                ' The row count is overwritten only when positive, so a result with 0 rows keeps
                ' any earlier count.
                If result.RowsCount > 0 Then context.RowCount = result.RowsCount
                If Not String.IsNullOrWhiteSpace(result.SqlText) Then context.FinalSql = result.SqlText
                ' The result's error is copied only for a real failure that is not a pick request,
                ' and only if WriteFailure has not already stored an exception message.
                If Not result.Succeeded AndAlso Not result.NeedsUserPick AndAlso String.IsNullOrWhiteSpace(context.ExceptionMessage) Then
                    context.ExceptionMessage = If(result.ErrorMessage, "")
                End If
            End If
        Catch ex As Exception
        End Try

        WriteRuntimeEvent("AI_REQUEST_RESULT", "تم تجهيز نتيجة طلب Telegram AI.", New Dictionary(Of String, Object) From {
            {"request_id", context.RequestId},
            {"chat_id", context.ChatId},
            {"source", context.Source},
            {"stage", context.CurrentStage},
            {"response_type", context.ResponseType},
            {"row_count", context.RowCount},
            {"succeeded", result IsNot Nothing AndAlso result.Succeeded},
            {"needs_user_pick", result IsNot Nothing AndAlso result.NeedsUserPick},
            {"message", If(result Is Nothing, "", result.MessageText)},
            {"error", context.ExceptionMessage}
        })
    End Sub

    ''' <summary>
    ''' If() catches only Nothing, so an empty stageName is kept as "" rather than replaced by
    ''' CurrentStage.
    ''' </summary>
    Public Shared Sub WriteFailure(context As SilaAiLogContext, stageName As String, ex As Exception)
        If context IsNot Nothing Then
            context.ErrorStage = If(stageName, context.CurrentStage)
            context.ExceptionMessage = SafeText(If(ex Is Nothing, "", ex.Message))
            context.StackTraceText = SafeText(If(ex Is Nothing, "", ex.ToString()))
        End If

        Dim details As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If context IsNot Nothing Then
            details("request_id") = context.RequestId
            details("chat_id") = context.ChatId
            details("source") = context.Source
            details("stage") = If(stageName, context.CurrentStage)
            ' The user's text is logged only on failure, not in the result event.
            details("user_text") = context.UserText
        Else
            details("stage") = If(stageName, "")
        End If
        ' Raw message and stack trace are passed here; WriteRuntimeEvent sanitizes them as strings
        ' before writing.
        details("exception_message") = If(ex Is Nothing, "", ex.Message)
        details("stacktrace") = If(ex Is Nothing, "", ex.ToString())

        WriteRuntimeEvent("AI_REQUEST_FAILURE", "حدث خطأ أثناء معالجة طلب Telegram AI.", details)
    End Sub

    ''' <summary>
    ''' Strings come back normalized and unquoted; other values become compact JSON without null
    ''' members, falling back to ToString and then "" if serialization fails.
    ''' </summary>
    Public Shared Function SerializeObject(value As Object) As String
        If value Is Nothing Then Return ""
        If TypeOf value Is String Then Return SilaResultFormatter.NormalizeOutgoingText(CStr(value), Nothing).Trim()

        Try
            Return JsonConvert.SerializeObject(value, Formatting.None, New JsonSerializerSettings() With {
                .NullValueHandling = NullValueHandling.Ignore
            })
        Catch
            Try
                Return If(value.ToString(), "").Trim()
            Catch
                Return ""
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Null becomes "" and an exception is reduced to its masked message, dropping the stack; other
    ''' types pass through and are masked only after serialization.
    ''' </summary>
    Private Shared Function SanitizeObject(value As Object) As Object
        If value Is Nothing Then Return ""
        If TypeOf value Is String Then Return SafeText(CStr(value))
        If TypeOf value Is Exception Then Return SafeText(CType(value, Exception).Message)
        Return value
    End Function

    ''' <summary>
    ''' Substring matching, so keys like "access_token" or "TokenCount" are masked too.
    ''' </summary>
    Private Shared Function IsSensitiveDetailKey(key As String) As Boolean
        Dim normalized As String = (If(key, "")).Trim().ToLowerInvariant()
        If normalized = "" Then Return False
        Return normalized.Contains("token") OrElse
               normalized.Contains("secret") OrElse
               normalized.Contains("password") OrElse
               normalized.Contains("authorization") OrElse
               normalized.Contains("api_key") OrElse
               normalized.Contains("api-key") OrElse
               normalized.Contains("apikey")
    End Function

    Private Shared Function SafeText(value As String) As String
        Dim text As String = If(value, "")

        ' A normalization failure keeps the original text, and masking is still applied.
        Try
            text = SilaResultFormatter.NormalizeOutgoingText(text, Nothing)
        Catch
        End Try

        Return MaskSecrets(text)
    End Function

    Private Shared Function MaskSecrets(value As String) As String
        Dim text As String = If(value, "")
        If text = "" Then Return ""

        Try
            ' Telegram bot token shape: "bot", at least 5 digits, a colon and at least 20 token
            ' characters; the "bot" prefix is kept in the replacement.
            text = Regex.Replace(text, "bot\d{5,}:[A-Za-z0-9_\-]{20,}", "bot***:***", RegexOptions.IgnoreCase)
            ' The same token without the prefix, allowed only where no word character precedes the
            ' digits.
            text = Regex.Replace(text, "(?<![\w])\d{5,}:[A-Za-z0-9_\-]{20,}", "***:***", RegexOptions.IgnoreCase)
            ' Keeps the key and separators and masks the value up to a quote, space, comma or
            ' brace; in JSON, "token":"abc" becomes "token":"***".
            text = Regex.Replace(text, "(token[""'\s:=]+)([^""'\s,}]+)", "$1***", RegexOptions.IgnoreCase)
            ' Masks long two-part dotted keys: 24 or more characters, a dot, then 12 or more.
            text = Regex.Replace(text, "(?<![A-Za-z0-9])[A-Za-z0-9_\-]{24,}\.[A-Za-z0-9_\-]{12,}(?![A-Za-z0-9])", "***AI_KEY***", RegexOptions.IgnoreCase)
        Catch
        End Try

        Return text
    End Function

    Private Shared Function LogFilePath() As String
        ' Recomputed on every write, so the base path is resolved for each event.
        Return Path.Combine(LogsFolderPath(), "SilaAi.log")
    End Function

    Private Shared Function LogsFolderPath() As String
        Return Path.Combine(RuntimeBasePath(), "Logs")
    End Function

    ''' <summary>
    ''' Tries the assembly folder, then the WinForms startup path, then the domain base directory,
    ''' then the current directory, taking the first that is not blank.
    ''' </summary>
    Private Shared Function RuntimeBasePath() As String
        Dim candidate As String = ""

        Try
            Dim assemblyLocation As String = GetType(SilaAiRuntimeLogger).Assembly.Location
            If Not String.IsNullOrWhiteSpace(assemblyLocation) Then
                candidate = Path.GetDirectoryName(assemblyLocation)
            End If
        Catch
        End Try

        If String.IsNullOrWhiteSpace(candidate) Then
            Try
                candidate = System.Windows.Forms.Application.StartupPath
            Catch
            End Try
        End If

        If String.IsNullOrWhiteSpace(candidate) Then
            Try
                candidate = AppDomain.CurrentDomain.BaseDirectory
            Catch
            End Try
        End If

        If String.IsNullOrWhiteSpace(candidate) Then
            candidate = Environment.CurrentDirectory
        End If

        Try
            ' Turns a relative candidate into an absolute path; if that fails the untrimmed
            ' candidate is kept.
            candidate = Path.GetFullPath(candidate.Trim())
        Catch
        End Try

        ' When running from an obj build folder, logs go to bin\Debug under the nearest folder
        ' holding TelvaBex.vbproj. If no such folder is found, the obj path is used as it is.
        If IsObjBuildPath(candidate) Then
            Dim projectRoot As String = FindProjectRoot(candidate)
            If projectRoot <> "" Then
                Return Path.Combine(projectRoot, "bin", "Debug")
            End If
        End If

        Return candidate
    End Function

    ''' <summary>
    ''' True for a path containing a separator-bounded "obj" segment or ending in one,
    ''' case-insensitively: C:\src\TelvaBex\obj\Debug matches, while C:\objects does not.
    ''' </summary>
    Private Shared Function IsObjBuildPath(pathValue As String) As Boolean
        Dim normalized As String = If(pathValue, "")

        Try
            normalized = Path.GetFullPath(normalized).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Catch
        End Try

        Return normalized.IndexOf(Path.DirectorySeparatorChar & "obj" & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               normalized.EndsWith(Path.DirectorySeparatorChar & "obj", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Checks the start folder and then each parent for TelvaBex.vbproj, returning "" when none is
    ''' found or the path cannot be read.
    ''' </summary>
    Private Shared Function FindProjectRoot(startPath As String) As String
        Try
            Dim current As DirectoryInfo = New DirectoryInfo(startPath)

            While current IsNot Nothing
                If File.Exists(Path.Combine(current.FullName, "TelvaBex.vbproj")) Then
                    Return current.FullName
                End If

                current = current.Parent
            End While
        Catch
        End Try

        Return ""
    End Function
End Class
