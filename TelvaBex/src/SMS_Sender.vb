' Sends debt-reminder SMS messages through an HTTP gateway. Grid rows become VelratoSmsDebtRow
' objects, each mobile number is normalised to a 218-prefixed form and checked, and the text comes
' from a custom message, a template or the fixed layout. SendMelsavelSMSRowsWithUiAsync is the UI
' entry point: it checks the ProgDr SMS settings, then awaits SendMelsavelSMSRowsAsync, which
' sends one request per row on a background thread. One VelratoSmsSendResult collects the counters
' and log rows, and these feed both the HTML report opened from the temp folder and the summary
' message box.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Module SMS_Sender

    ''' <summary>
    ''' Every data row yields one VelratoSmsDebtRow, even when cells are blank or unparsable, so
    ''' filtering of bad numbers happens later in SendMelsavelSMSRowsAsync.
    ''' </summary>
    Public Function BuildMelsavelSMSRowsFromGridView(GV As GridView) As List(Of VelratoSmsDebtRow)
        Dim Rows As New List(Of VelratoSmsDebtRow)

        ' A null view gives an empty list rather than an exception, and the UI path then reports
        ' that there is nothing to send.
        If GV Is Nothing Then Return Rows

        ' Data row handles run from 0 to DataRowCount - 1; group rows are not among them.
        For RowHandle As Integer = 0 To GV.DataRowCount - 1
            Dim TreeName As String = GetGridCellText(GV, RowHandle, "colTreeName")
            Dim TreeMelsavel As Decimal = 0D
            ' TryParse uses the current culture and leaves TreeMelsavel at 0 on failure. For
            ' example, an empty cell or "abc" produces a 0.00 amount rather than skipping the row.
            Decimal.TryParse(GetGridCellText(GV, RowHandle, "colTreeMelsavel"), TreeMelsavel)

            Dim CurrName As String = GetGridCellText(GV, RowHandle, "colCurrName")
            ' The number is cleaned here and again before sending. Cleaning a result such as
            ' 218912345678 a second time leaves it unchanged.
            Dim MobileNo As String = CleanLibyaMobileNo(GetGridCellText(GV, RowHandle, "colMobileNo"))

            Rows.Add(New VelratoSmsDebtRow() With {
                .SMS_TreeName = TreeName,
                .SMS_TreeMelsavel = TreeMelsavel,
                .SMS_MobileNo = MobileNo,
                .SMS_CurrName = CurrName
            })
        Next

        Return Rows
    End Function

    ''' <summary>
    ''' Once filled by BuildMelsavelSmsTemplateMessage, this template yields exactly the same text
    ''' as BuildMelsavelSmsMessage, including the blank line before the company title.
    ''' </summary>
    Public Function BuildDefaultMelsavelSmsTemplate() As String
        Return "السيد {TreeName}" & vbCrLf &
               "مديونيتكم لدينا {TreeMelsavel} {CurrName}" & vbCrLf & vbCrLf &
               "{CompanyTitle}"
    End Function

    ''' <summary>
    ''' Placeholders are swapped by exact, case-sensitive match, and any other brace text is left as
    ''' typed. A blank template falls back to the fixed message, so keep
    ''' BuildDefaultMelsavelSmsTemplate and BuildMelsavelSmsMessage producing the same layout.
    ''' </summary>
    Public Function BuildMelsavelSmsTemplateMessage(row As VelratoSmsDebtRow, template As String, Optional companyTitle As String = "") As String
        ' A null row gives an empty string, and a blank or whitespace-only template delegates to
        ' the fixed layout.
        If row Is Nothing Then Return ""

        ' Trimming removes leading and trailing blank lines that the user typed around the
        ' template.
        Dim usedTemplate As String = (If(template, "")).Trim
        If usedTemplate = "" Then
            Return BuildMelsavelSmsMessage(row, companyTitle)
        End If

        Dim usedCompanyTitle As String = (If(companyTitle, "")).Trim
        ' An empty title falls back to the cached Titel from TblInfo, the same lookup
        ' SendMelsavelSMSRowsAsync performs once per batch.
        If usedCompanyTitle = "" Then
            usedCompanyTitle = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30))
        End If

        ' The amount is formatted with N2 in the current culture. For example, 1234.5 becomes
        ' "1,234.50" under an English culture.
        Return usedTemplate.
            Replace("{TreeName}", (If(row.SMS_TreeName, "")).Trim).
            Replace("{TreeMelsavel}", row.SMS_TreeMelsavel.ToString("N2")).
            Replace("{CurrName}", (If(row.SMS_CurrName, "")).Trim).
            Replace("{CompanyTitle}", usedCompanyTitle)
    End Function

    ''' <summary>
    ''' Any of the three settings that is empty or exactly "0" counts as unset. Exceptions while
    ''' reading ProgDr are caught and turned into a False result with the error text in
    ''' failureMessage.
    ''' </summary>
    Public Function HasValidSmsSettings(Optional ByRef failureMessage As String = "") As Boolean
        failureMessage = ""
        Try
            Dim ApiKey As String = Convert.ToString(ProgDr("SMSApiKey")).Trim
            Dim SecretKey As String = Convert.ToString(ProgDr("SMSSecretKey")).Trim
            Dim CallerID As String = Convert.ToString(ProgDr("SMSCallerID")).Trim

            If ApiKey = "" OrElse SecretKey = "" OrElse CallerID = "" OrElse
               ApiKey = "0" OrElse SecretKey = "0" OrElse CallerID = "0" Then
                failureMessage = "يرجى التحقق من إعدادات SMS في البرنامج."
                Return False
            End If

            Return True
        Catch ex As Exception
            failureMessage = "تعذر قراءة إعدادات SMS: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This public wrapper exposes the private normalisation so callers outside the module clean
    ''' numbers the same way the sender does.
    ''' </summary>
    Public Function CleanSmsMobileNo(MobileNo As Object) As String
        Return CleanLibyaMobileNo(MobileNo)
    End Function

    ''' <summary>
    ''' This public wrapper applies the same 12-digit, 218 plus operator 91–95 rule that decides
    ''' whether a row is skipped.
    ''' </summary>
    Public Function IsValidSmsMobileNo(MobileNo As String) As Boolean
        Return IsValidLibyaMobileNo(MobileNo)
    End Function

    Public Function BuildMelsavelSmsMessage(row As VelratoSmsDebtRow, Optional companyTitle As String = "") As String
        If row Is Nothing Then Return ""

        Dim usedCompanyTitle As String = (If(companyTitle, "")).Trim
        If usedCompanyTitle = "" Then
            usedCompanyTitle = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30))
        End If

        ' Null name and currency become empty text, so the line layout stays fixed even when data
        ' is missing.
        Return "السيد " & (If(row.SMS_TreeName, "")).Trim & vbCrLf &
               "مديونيتكم لدينا " & row.SMS_TreeMelsavel.ToString("N2") & " " & (If(row.SMS_CurrName, "")).Trim & vbCrLf & vbCrLf &
               usedCompanyTitle
    End Function

    ''' <summary>
    ''' Any lookup or read failure returns an empty string, so a missing or renamed column silently
    ''' produces blank fields instead of stopping the batch.
    ''' </summary>
    Private Function GetGridCellText(GV As GridView, RowHandle As Integer, ColumnName As String) As String
        Try
            Dim Column As GridColumn = GV.Columns.ColumnByName(ColumnName)
            ' If no column has this Name, the collection's string indexer is tried with the same
            ' text before giving up.
            If Column Is Nothing Then Column = GV.Columns(ColumnName)
            If Column Is Nothing Then Return ""

            Dim Value As Object = GV.GetRowCellValue(RowHandle, Column)
            ' DBNull from a bound data source is treated like Nothing.
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            Return Value.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the gateway's raw response body, or "ERROR: " plus the exception message.
    ''' GetArabicSmsResponse passes that prefix through unchanged into the log.
    ''' </summary>
    Private Function SendLibyaSMS(ApiKey As String, SecretKey As String, CallerID As String, ToUser As String, MessageContent As String) As String
        Try
            ' This assignment sets the process-wide protocol to TLS 1.2 only, which affects every
            ' later ServicePointManager-based request in the application.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Every parameter is escaped with EscapeDataString, so Arabic text, spaces and the
            ' CrLf line breaks in the message travel as UTF-8 percent-encoding in the query
            ' string.
            Dim Url As String = "https://my.libyasms.com/sendtext?apikey=" & Uri.EscapeDataString(ApiKey) &
                                "&secretkey=" & Uri.EscapeDataString(SecretKey) &
                                "&callerID=" & Uri.EscapeDataString(CallerID) &
                                "&toUser=" & Uri.EscapeDataString(ToUser) &
                                "&messageContent=" & Uri.EscapeDataString(MessageContent)

            Using Client As New WebClient()
                Client.Encoding = Encoding.UTF8
                ' A single GET per message is sent, and the body is decoded as UTF-8.
                Return Client.DownloadString(Url)
            End Using
        Catch ex As Exception
            Return "ERROR: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The report is rebuilt from LogRows on each run. Any failure is shown as a warning only,
    ''' because by this point the messages have already been sent.
    ''' </summary>
    Private Sub SaveAndOpenSmsLog(SentCount As Integer, SkipCount As Integer, ErrorCount As Integer, LogRows As List(Of VelratoSmsSendLogRow))
        Try
            Dim FolderPath As String = Path.Combine(Path.GetTempPath(), "TelvaBex", "SmsReports")
            If Not Directory.Exists(FolderPath) Then Directory.CreateDirectory(FolderPath)

            ' The fixed file name means each run overwrites the previous report.
            Dim FilePath As String = Path.Combine(FolderPath, "SMS_Report.html")
            Dim Body As New StringBuilder()
            For Each Item As VelratoSmsSendLogRow In LogRows
                Dim rowClass As String = If(Item.IsSuccess, "ok", "bad")
                Body.AppendLine("<tr class='" & rowClass & "'>")
                ' Every cell value passes through HtmlText, so names or gateway responses
                ' containing markup characters render as text.
                Body.AppendLine("<td>" & HtmlText(Item.StatusText) & "</td>")
                Body.AppendLine("<td>" & HtmlText(Item.TreeName) & "</td>")
                Body.AppendLine("<td>" & HtmlText(Item.MobileNo) & "</td>")
                Body.AppendLine("<td>" & HtmlText(Item.Note) & "</td>")
                Body.AppendLine("</tr>")
            Next

            Dim Html As String = "<!DOCTYPE html><html><head><meta charset='utf-8'><title>SMS_Report</title>" &
                "<style>body{font-family:Tahoma,Arial;direction:rtl;background:#f6f7f9;color:#222;margin:24px}" &
                ".run{background:#fff;border:1px solid #ddd;border-radius:6px;padding:16px;margin-bottom:18px}" &
                "h1,h2{margin:0 0 12px}.summary{display:flex;gap:10px;flex-wrap:wrap;margin:12px 0}" &
                ".summary span{background:#eef2f7;border:1px solid #d8dee8;padding:8px 12px;border-radius:4px}" &
                "table{width:100%;border-collapse:collapse;margin-top:12px}th,td{border:1px solid #ddd;padding:8px;text-align:right}" &
                "th{background:#f0f0f0}.ok td:first-child{color:#17803b;font-weight:bold}" &
                ".bad td:first-child{color:#b42318;font-weight:bold}</style></head><body>" &
                "<h1>سجل إرسال الرسائل SMS</h1>" &
                "<section class='run'><h2>تقرير إرسال الرسائل</h2>" &
                "<p>تاريخ العملية: " & HtmlText(Now.ToString("yyyy-MM-dd HH:mm:ss")) & "</p>" &
                "<div class='summary'><span>تم الإرسال: " & SentCount & "</span>" &
                "<span>أرقام غير صالحة: " & SkipCount & "</span>" &
                "<span>أخطاء إرسال: " & ErrorCount & "</span></div>" &
                "<table><thead><tr><th>الحالة</th><th>العميل</th><th>رقم الهاتف</th><th>الملاحظة</th></tr></thead>" &
                "<tbody>" & Body.ToString & "</tbody></table></section></body></html>"
            File.WriteAllText(FilePath, Html, Encoding.UTF8)
            ' Process.Start on the file path opens it with whatever application the system
            ' associates with .html files.
            Process.Start(FilePath)
        Catch Ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تم الإرسال. تعذر فتح سجل الإرسال.", Ex, "SMS_Sender.SaveAndOpenSmsLog", Nothing,
                "تم الإرسال، لكن تعذر فتح ملف السجل" & vbCrLf & Ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Worked examples: "0912345678" becomes "218912345678"; "00218 91-234-5678" is stripped to
    ''' digits, loses "00" and stays "218912345678"; "2180912345678" drops the trunk 0 to give
    ''' "218912345678"; and the nine-digit "912345678" gets "218" prepended.
    ''' </summary>
    Private Function CleanLibyaMobileNo(MobileNo As Object) As String
        If MobileNo Is Nothing OrElse IsDBNull(MobileNo) Then Return ""

        Dim Ret As String = MobileNo.ToString.Trim
        ' Arabic-Indic and Extended Arabic-Indic digits are mapped to ASCII first. Without this,
        ' .NET's \d would keep them, but the StartsWith checks below, which use ASCII digits,
        ' would not match.
        Ret = Ret.Replace("٠", "0").Replace("١", "1").Replace("٢", "2").Replace("٣", "3").Replace("٤", "4")
        Ret = Ret.Replace("٥", "5").Replace("٦", "6").Replace("٧", "7").Replace("٨", "8").Replace("٩", "9")
        Ret = Ret.Replace("۰", "0").Replace("۱", "1").Replace("۲", "2").Replace("۳", "3").Replace("۴", "4")
        Ret = Ret.Replace("۵", "5").Replace("۶", "6").Replace("۷", "7").Replace("۸", "8").Replace("۹", "9")
        Ret = Regex.Replace(Ret, "[^\d]", "")

        ' A "00" international prefix is dropped before the country-code checks.
        If Ret.StartsWith("00") Then Ret = Ret.Substring(2)

        If Ret.StartsWith("2180") Then
            Ret = "218" & Ret.Substring(4)
        ElseIf Ret.StartsWith("0") Then
            Ret = "218" & Ret.Substring(1)
        ElseIf Ret.StartsWith("9") AndAlso Ret.Length = 9 Then
            Ret = "218" & Ret
        End If

        Return Ret
    End Function

    ''' <summary>
    ''' The input is expected to be already cleaned. Non-digit characters are not checked, only the
    ''' length, the "218" prefix and the two digits after it.
    ''' </summary>
    Private Function IsValidLibyaMobileNo(MobileNo As String) As Boolean
        If MobileNo Is Nothing Then Return False
        If MobileNo.Trim = "" Then Return False
        If MobileNo.Length <> 12 Then Return False
        If Not MobileNo.StartsWith("218") Then Return False

        ' For example, in "218912345678" the two digits at positions 3–4 are "91", which is
        ' accepted; "218212345678" gives "21" and is rejected.
        Dim [Operator] As String = MobileNo.Substring(3, 2)
        Return [Operator] = "91" OrElse [Operator] = "92" OrElse [Operator] = "93" OrElse [Operator] = "94" OrElse [Operator] = "95"
    End Function

    Private Function IsSuccessfulSmsResponse(Response As String) As Boolean
        If Response Is Nothing Then Return False
        ' Success is found by substring matching. Status "0" is recognised with or without one
        ' space after the colon, and ACCEPTD or ACCEPTED is recognised in any letter case. A
        ' response in any other shape counts as an error.
        Return Response.Contains(Chr(34) & "Status" & Chr(34) & ":" & Chr(34) & "0" & Chr(34)) OrElse
               Response.Contains(Chr(34) & "Status" & Chr(34) & ": " & Chr(34) & "0" & Chr(34)) OrElse
               Response.ToUpper.Contains("ACCEPTD") OrElse
               Response.ToUpper.Contains("ACCEPTED")
    End Function

    Private Function GetArabicSmsResponse(Response As String) As String
        If Response Is Nothing OrElse Response.Trim = "" Then Return "لم يرجع رد من خدمة الرسائل"
        ' Transport errors from SendLibyaSMS keep their "ERROR:" text as the log note.
        If Response.StartsWith("ERROR:") Then Return Response

        ' Each known Status code is matched in both spacing forms used by IsSuccessfulSmsResponse.
        ' Any unrecognised response is logged in full after a prefix.
        If Response.Contains("""Status"":""108""") OrElse Response.Contains("""Status"": ""108""") Then Return "خطأ في ApiKey أو SecretKey"
        If Response.Contains("""Status"":""109""") OrElse Response.Contains("""Status"": ""109""") Then Return "الحساب غير موجود أو محذوف"
        If Response.Contains("""Status"":""114""") OrElse Response.Contains("""Status"": ""114""") Then Return "بيانات الرسالة غير مكتملة"
        If Response.Contains("""Status"":""137""") OrElse Response.Contains("""Status"": ""137""") Then Return "تم تجاوز حد الإرسال المسموح"
        If Response.Contains("""Status"":""1""") OrElse Response.Contains("""Status"": ""1""") Then Return "تم رفض طلب الإرسال"

        Return "رد الخدمة: " & Response
    End Function

    Private Function HtmlText(Value As Object) As String
        If Value Is Nothing Then Return ""
        ' The ampersand is replaced first so that the entities added by the later replacements are
        ' not escaped a second time. For example, "A&B<" becomes "A&amp;B&lt;".
        Return Value.ToString.
            Replace("&", "&amp;").
            Replace("<", "&lt;").
            Replace(">", "&gt;").
            Replace(Chr(34), "&quot;").
            Replace("'", "&#39;")
    End Function

    Public Async Function SendMelsavelSMSFromGridViewAsync(GV As GridView) As Task
        Await SendMelsavelSMSRowsWithUiAsync(BuildMelsavelSMSRowsFromGridView(GV))
    End Function

    Public Async Function SendMelsavelSMSRowsWithUiAsync(rows As IEnumerable(Of VelratoSmsDebtRow)) As Task
        Try
            Dim FailureMessage As String = ""
            ' Settings are checked before anything is sent. The warning shown uses its own fixed
            ' text, not FailureMessage.
            If Not HasValidSmsSettings(FailureMessage) Then
                XtraMessageBox.Show("يرجى التحقق من إعدادات SMS في البرنامج", "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Null entries are dropped here so the "no data" message reflects only usable rows.
            Dim DebtRows As List(Of VelratoSmsDebtRow) = (If(rows, New List(Of VelratoSmsDebtRow)())).Where(Function(item) item IsNot Nothing).ToList

            If DebtRows.Count = 0 Then
                XtraMessageBox.Show("لا توجد بيانات للإرسال", "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' This await does not use ConfigureAwait(False), so the code after it resumes on the
            ' caller's context, and the report, message box and history calls run back on the UI
            ' thread.
            Dim Result As VelratoSmsSendResult = Await SendMelsavelSMSRowsAsync(DebtRows)
            SaveAndOpenSmsLog(Result.SentCount, Result.SkipCount, Result.ErrorCount, Result.LogRows)

            Dim msg As String = "انتهى إرسال الرسائل" & vbCrLf &
                                "تم الإرسال: " & Result.SentCount & vbCrLf &
                                "أرقام غير صالحة: " & Result.SkipCount & vbCrLf &
                                "أخطاء إرسال: " & Result.ErrorCount

            XtraMessageBox.Show(msg, "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The same summary text shown to the user is recorded through SetUserHistory.
            SetUserHistory(0, 0, "إرسال رسالة نصية SMS", msg)
        Catch Ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                Ex,
                "SMS_Sender.SendMelsavelSMSRowsWithUiAsync",
                Nothing,
                Ex.Message,
                MessageBoxIcon.Warning,
                ""
            )
        End Try
    End Function

    ''' <summary>
    ''' This method can run without UI. It returns an empty result for null input and does not
    ''' itself validate the ProgDr keys. Each non-null row increments exactly one of SentCount,
    ''' SkipCount or ErrorCount and adds one log row, so the three counts sum to TotalCount.
    ''' </summary>
    Public Async Function SendMelsavelSMSRowsAsync(rows As IEnumerable(Of VelratoSmsDebtRow)) As Task(Of VelratoSmsSendResult)
        Dim Result As New VelratoSmsSendResult()

        If rows Is Nothing Then Return Result

        Dim ApiKey As String = Convert.ToString(ProgDr("SMSApiKey")).Trim
        Dim SecretKey As String = Convert.ToString(ProgDr("SMSSecretKey")).Trim
        Dim CallerID As String = Convert.ToString(ProgDr("SMSCallerID")).Trim
        ' The company title is read once per batch and reused for every fixed-layout message.
        Dim CompanyTitle As String = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30))

        Dim DebtRows As List(Of VelratoSmsDebtRow) = (If(rows, New List(Of VelratoSmsDebtRow)())).Where(Function(item) item IsNot Nothing).ToList
        Result.TotalCount = DebtRows.Count

        ' Rows are sent one after another on a single background thread, so Result's counters and
        ' LogRows are never touched concurrently. ConfigureAwait(False) lets this method finish
        ' off the UI thread.
        Await Task.Run(Sub()
                           For Each Debt As VelratoSmsDebtRow In DebtRows
                               ' Rows arriving from BuildMelsavelSMSRowsFromGridView are already
                               ' cleaned, but rows from other callers may not be.
                               Dim ToUser As String = CleanLibyaMobileNo(Debt.SMS_MobileNo)

                               If Not IsValidLibyaMobileNo(ToUser) Then
                                   Result.SkipCount += 1
                                   Result.LogRows.Add(New VelratoSmsSendLogRow() With {
                                       .StatusText = "لم يتم الإرسال",
                                       .TreeName = Debt.SMS_TreeName,
                                       .MobileNo = ToUser,
                                       .Note = "رقم الهاتف غير صالح",
                                       .IsSuccess = False
                                   })
                                   Continue For
                               End If

                               ' A per-row custom message takes precedence. Convert.ToString turns
                               ' Nothing into an empty string, so a null custom message falls back
                               ' to the fixed layout.
                               Dim MessageContent As String = Convert.ToString(Debt.SMS_CustomMessage).Trim
                               If MessageContent = "" Then
                                   ' The message is built from a copy of the row carrying the
                                   ' cleaned number, so the caller's row objects are not modified.
                                   MessageContent = BuildMelsavelSmsMessage(New VelratoSmsDebtRow() With {
                                       .SMS_TreeName = Debt.SMS_TreeName,
                                       .SMS_TreeMelsavel = Debt.SMS_TreeMelsavel,
                                       .SMS_MobileNo = ToUser,
                                       .SMS_CurrName = Debt.SMS_CurrName
                                   }, CompanyTitle)
                               End If

                               ' SendLibyaSMS never throws, so a network failure becomes an error
                               ' row and the loop continues with the next debt.
                               Dim Response As String = SendLibyaSMS(ApiKey, SecretKey, CallerID, ToUser, MessageContent)

                               If IsSuccessfulSmsResponse(Response) Then
                                   Result.SentCount += 1
                                   Result.LogRows.Add(New VelratoSmsSendLogRow() With {
                                       .StatusText = "تم الإرسال",
                                       .TreeName = Debt.SMS_TreeName,
                                       .MobileNo = ToUser,
                                       .Note = "تم قبول الرسالة بنجاح",
                                       .IsSuccess = True
                                   })
                               Else
                                   ' Any response not recognised as success, including "ERROR:"
                                   ' transport failures, is counted here, with the mapped Arabic
                                   ' explanation as the note.
                                   Result.ErrorCount += 1
                                   Result.LogRows.Add(New VelratoSmsSendLogRow() With {
                                       .StatusText = "خطأ إرسال",
                                       .TreeName = Debt.SMS_TreeName,
                                       .MobileNo = ToUser,
                                       .Note = GetArabicSmsResponse(Response),
                                       .IsSuccess = False
                                   })
                               End If
                           Next
                       End Sub).ConfigureAwait(False)

        Return Result
    End Function

End Module
