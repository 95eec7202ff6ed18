' Identifies laboratory samples and reads lab departments, worklists and request services from SQL
' Server. A sample code takes one of three forms: a request-tube code (bill number and tube
' index), a daily code (yyMMdd date plus daily number), or a legacy five-digit code wrapped from
' the accession number. Each form is built both in .NET (SampleCodeOf, SampleCodeOfRow) and in SQL
' (SampleCodeSql), so the two must stay in step. ParseSampleKey classifies typed or scanned input,
' and AddSampleKey turns the result into the @sampleKey, @dayNo and @dayDate parameters that
' SampleKeyMatchSql reads. Connections opened here go through OpenReady, and the readers authorize
' the user per clinic before returning rows.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class LabResultService
    Friend Const PreviousDayGraceHour As Integer = 6
    ''' <summary>
    ''' {0} is the report table alias. The query picks the newest approval row for the report that
    ''' is neither revoked nor deleted, ordered by IDNumber rather than by ApprovedAt.
    ''' </summary>
    Private Const ActiveApprovalSql As String = "SELECT TOP(1) a.IDNumber,a.ApprovedAt,a.ApprovedBy,a.Origin FROM dbo.TblLabResultApproval a WHERE a.ReportID={0}.IDNumber AND a.RevokedAt IS NULL AND a.Del=0 ORDER BY a.IDNumber DESC"
    ''' <summary>
    ''' A line counts as approved either by its own field-level approval or by any active
    ''' report-wide approval whose Origin is 'Upgrade'. Both sources are merged with UNION ALL, and
    ''' the most recent ApprovedAt wins. {0} is the report alias and {1} is the field key
    ''' expression.
    ''' </summary>
    Private Const LineApprovalSql As String = "SELECT TOP(1) x.ApprovedAt,x.ApprovedBy,x.Origin FROM (SELECT l.ApprovedAt,l.ApprovedBy,l.Origin FROM dbo.TblLabResultLineApproval l WHERE l.ReportID={0}.IDNumber AND l.FieldKey={1} AND l.RevokedAt IS NULL AND l.Del=0 UNION ALL SELECT u.ApprovedAt,u.ApprovedBy,u.Origin FROM dbo.TblLabResultApproval u WHERE u.ReportID={0}.IDNumber AND u.Origin=N'Upgrade' AND u.RevokedAt IS NULL AND u.Del=0) x ORDER BY x.ApprovedAt DESC"
    ''' <summary>
    ''' A value counts as filled only when it is not deleted (NULL Del is treated as 0) and its text
    ''' is non-blank after trimming. Whitespace-only text therefore counts as empty.
    ''' </summary>
    Private Const FilledValueSql As String = "ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0"
    ''' <summary>
    ''' Yields two columns for report alias {0}. LineCount counts filled values, using the same
    ''' predicate as FilledValueSql. ApprovedLineCount counts those filled values that are approved
    ''' under the same rule as LineApprovalSql. One active 'Upgrade' approval therefore makes every
    ''' filled line count as approved, so ApprovedLineCount equals LineCount.
    ''' </summary>
    Private Const LineCountsSql As String = "ISNULL((SELECT COUNT(*) FROM dbo.TblLabResultValue v WHERE v.ReportID={0}.IDNumber AND ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0),0) LineCount,ISNULL((SELECT COUNT(*) FROM dbo.TblLabResultValue v WHERE v.ReportID={0}.IDNumber AND ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0 AND (EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval l WHERE l.ReportID=v.ReportID AND l.FieldKey=v.FieldKey AND l.RevokedAt IS NULL AND l.Del=0) OR EXISTS(SELECT 1 FROM dbo.TblLabResultApproval u WHERE u.ReportID=v.ReportID AND u.Origin=N'Upgrade' AND u.RevokedAt IS NULL AND u.Del=0))),0) ApprovedLineCount"
    Friend Const DefaultRevokeText As String = "إلغاء المصادقة"
    Friend Const DefaultCorrectionText As String = "تعديل النتيجة"
    Friend Const RefreshReason As String = "تحديث القالب والمرجع"
    ''' <summary>
    ''' Has three branches, checked in order. A tube code applies when TubeIndex is set and
    ''' DocumentType is not 900001. A legacy five-digit code applies when DailyNo is NULL. Otherwise
    ''' a daily code is built from CONVERT style 12 (yymmdd), a dash and the number. The legacy
    ''' branch must match SampleCodeOf: AccessionNo 100000 gives ((99999 % 99999) + 1) = 00001.
    ''' </summary>
    Friend Shared ReadOnly SampleCodeSql As String = "CASE WHEN {0}.TubeIndex IS NOT NULL AND {0}.DocumentType<>" & 900001L.ToString(CultureInfo.InvariantCulture) & " THEN CONVERT(nvarchar(20),{0}.FatoraID)+N'-'+CONVERT(nvarchar(6),{0}.TubeIndex) WHEN {0}.DailyNo IS NULL THEN RIGHT(N'00000'+CONVERT(nvarchar(12),(({0}.AccessionNo-1)%99999)+1),5) ELSE CONVERT(nvarchar(6),{0}.DailyDate,12)+N'-'+CONVERT(nvarchar(12),{0}.DailyNo) END"
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated from outside; its members
    ''' are used through the class itself.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The caller owns and must dispose the returned connection. If opening fails, or the cached
    ''' laboratory schema inspection reports not ready, the connection is disposed here before the
    ''' exception propagates, so no half-open connection leaks.
    ''' </summary>
    Private Shared Function OpenReady(ByVal connectionString As String) As SqlConnection
        Dim connection As SqlConnection
        connection = New SqlConnection(connectionString)
        Try
            connection.Open()
            Dim readiness As MedicalSchemaReadinessResult
            readiness = MedicalSchemaReadinessService.InspectLaboratoryCached(connection)
            If readiness.IsReady Then Return connection
            Throw New MedicalSchemaNotReadyException(readiness)
        Catch
            connection.Dispose()
            Throw
        End Try
    End Function
    Private Shared Function Cmd(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String) As SqlCommand
        Return MedicalServiceExecutionService.CreateCommand(connection, transaction, sql)
    End Function
    Private Shared Sub Add(ByVal command As SqlCommand, ByVal name As String, ByVal kind As SqlDbType, ByVal value As Object, Optional ByVal size As Integer = 0)
        MedicalServiceExecutionService.Add(command, name, kind, value, size)
    End Sub
    Private Shared Function N(ByVal row As DataRow, ByVal column As String) As Long
        Return MedicalServiceExecutionService.Number(row, column)
    End Function
    Private Shared Function S(ByVal row As DataRow, ByVal column As String) As String
        Return MedicalServiceExecutionService.Str(row, column)
    End Function
    Private Shared Function ReadTable(ByVal command As SqlCommand) As DataTable
        Return MedicalServiceExecutionService.Table(command)
    End Function
    ''' <summary>
    ''' Throws unless the clinic id is positive and a lab-clinic check has been configured that
    ''' accepts it. A missing check is treated as "not a lab" rather than skipped.
    ''' </summary>
    Private Shared Sub RequireLab(ByVal clinic As Long)
        Dim labCheck As Func(Of Long, Boolean)
        labCheck = MedicalServiceExecutionService.LabClinicCheck
        If clinic <= 0 OrElse labCheck Is Nothing OrElse Not labCheck(clinic) Then Throw New InvalidOperationException("اختر قسماً معرفاً كمختبر قبل فتح طلبات التحاليل.")
    End Sub
    ''' <summary>
    ''' Wraps accession numbers into the range 1..99999 so the code always has five digits. 99999
    ''' gives 99999, 100000 gives 00001 and 100005 gives 00006. Non-positive input gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function SampleCodeOf(ByVal accessionNo As Long) As String
        If accessionNo <= 0 Then Return ""
        Dim code As Long
        code = ((accessionNo - 1) Mod 99999) + 1
        Return code.ToString("D5", CultureInfo.InvariantCulture)
    End Function
    Public Shared Function RequestTubeCodeOf(ByVal fatoraId As Long, ByVal tubeIndex As Integer) As String
        If fatoraId <= 0 OrElse tubeIndex <= 0 Then Return ""
        Return fatoraId.ToString(CultureInfo.InvariantCulture) & "-" & tubeIndex.ToString(CultureInfo.InvariantCulture)
    End Function
    Public Shared Function RegistrationOf(ByVal requestedAt As Date, ByVal fatoraId As Long) As String
        If fatoraId <= 0 Then Return ""
        Return requestedAt.ToString("yyMMdd", CultureInfo.InvariantCulture) & " / " & fatoraId.ToString(CultureInfo.InvariantCulture)
    End Function
    Public Shared Function DailyCodeOf(ByVal dailyDate As Date, ByVal dailyNo As Integer) As String
        If dailyNo <= 0 Then Return ""
        Return dailyDate.ToString("yyMMdd", CultureInfo.InvariantCulture) & "-" & dailyNo.ToString(CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Pads the daily number to at least four digits, then adds a leading zero whenever the digit
    ''' count is odd, so the barcode always has an even number of digits. For example, 7 becomes
    ''' 0007 and 12345 becomes 012345. The result is six date digits followed by that number, with
    ''' no separator.
    ''' </summary>
    Public Shared Function DailyBarcodeOf(ByVal dailyDate As Date, ByVal dailyNo As Integer) As String
        If dailyNo <= 0 Then Return ""
        Dim number As String
        number = dailyNo.ToString("D4", CultureInfo.InvariantCulture)
        If number.Length Mod 2 = 1 Then number = "0" & number
        Return dailyDate.ToString("yyMMdd", CultureInfo.InvariantCulture) & number
    End Function
    ''' <summary>
    ''' Mirrors SampleCodeSql for an in-memory row and tolerates tables that lack the columns. The
    ''' tube form needs TubeIndex, FatoraID and DocumentType columns, non-null tube and bill values,
    ''' and a document type other than 900001. The daily form needs both DailyNo and DailyDate.
    ''' Everything else falls back to the legacy code from AccessionNo.
    ''' </summary>
    Friend Shared Function SampleCodeOfRow(ByVal row As DataRow) As String
        If row Is Nothing Then Return ""
        If row.Table.Columns.Contains("TubeIndex") AndAlso
           row.Table.Columns.Contains("FatoraID") AndAlso
           row.Table.Columns.Contains("DocumentType") AndAlso
           Not row.IsNull("TubeIndex") AndAlso Not row.IsNull("FatoraID") AndAlso
           Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture) <> 900001L Then
            Return RequestTubeCodeOf(Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture), Convert.ToInt32(row("TubeIndex"), CultureInfo.InvariantCulture))
        End If
        If row.Table.Columns.Contains("DailyNo") AndAlso
           row.Table.Columns.Contains("DailyDate") AndAlso
           Not row.IsNull("DailyNo") AndAlso Not row.IsNull("DailyDate") Then
            Return DailyCodeOf(CDate(row("DailyDate")), Convert.ToInt32(row("DailyNo"), CultureInfo.InvariantCulture))
        End If
        Return SampleCodeOf(N(row, "AccessionNo"))
    End Function
    ''' <summary>
    ''' The alias is spliced straight into SQL, so blank aliases and qualified names containing a
    ''' dot are rejected. The tube code is built here without the document-type condition that
    ''' SampleCodeSql applies.
    ''' </summary>
    Friend Shared Function RequestTubeCodeSql(ByVal specimenAlias As String) As String
        If String.IsNullOrWhiteSpace(specimenAlias) OrElse specimenAlias.Contains(".") Then Throw New ArgumentException("specimen alias", "specimenAlias")
        Return "CONVERT(nvarchar(20)," & specimenAlias & ".FatoraID)+N'-'+CONVERT(nvarchar(6)," & specimenAlias & ".TubeIndex)"
    End Function
    Public Shared Function ParseSampleKey(ByVal value As String) As LabSampleKey
        Dim characters As Char()
        Dim latinSample As String
        Dim result As LabSampleKey
        ' Any Unicode decimal digit, such as Arabic-Indic digits from an Arabic keyboard, is
        ' rewritten as its ASCII counterpart. All later regexes and TryParse calls with invariant
        ' culture then see plain 0-9.
        characters = (If(value, "").Trim()).ToCharArray()
        For index As Integer = 0 To characters.Length - 1
            If Char.IsDigit(characters(index)) Then characters(index) = ChrW(AscW("0"c) + CInt(Char.GetNumericValue(characters(index))))
        Next
        latinSample = New String(characters)
        result = New LabSampleKey() With {.Kind = LabSampleKeyKind.None, .Text = latinSample}
        ' Empty input and input longer than 50 characters, the @sampleKey parameter size, stay
        ' Kind None with the normalized text.
        If latinSample.Length = 0 OrElse latinSample.Length > 50 Then Return result
        Dim requestTubeMatch As Match
        requestTubeMatch = Regex.Match(latinSample, "^(\d{1,12})([.-])(\d{1,3})$")
        Dim requestNo As Long
        Dim tubeIndex As Integer
        If requestTubeMatch.Success AndAlso
           Long.TryParse(requestTubeMatch.Groups(1).Value, NumberStyles.None, CultureInfo.InvariantCulture, requestNo) AndAlso requestNo > 0 AndAlso
           Integer.TryParse(requestTubeMatch.Groups(3).Value, NumberStyles.None, CultureInfo.InvariantCulture, tubeIndex) AndAlso tubeIndex > 0 Then
            result.FatoraID = requestNo
            result.TubeIndex = tubeIndex
            ' A dot always means request-tube. A dash is ambiguous with the daily form, so it
            ' means request-tube only when the left part is not a valid six-digit yyMMdd date. For
            ' example, 12345-2 is a tube code, while six date digits followed by -7 fall through
            ' to the daily match below.
            If requestTubeMatch.Groups(2).Value = "." OrElse Not DailyDateOf(requestTubeMatch.Groups(1).Value, Nothing) Then
                result.Kind = LabSampleKeyKind.RequestTube
                result.Text = RequestTubeCodeOf(requestNo, tubeIndex)
                Return result
            End If
        End If
        Dim dailyMatch As Match
        ' Accepts either the dashed display form (date-number) or the undashed barcode form with a
        ' 3-6 digit number. The barcode form is what DailyBarcodeOf emits: six date digits
        ' followed by 0007 parse as daily number 7. The result text is re-normalized to the dashed
        ' DailyCodeOf form.
        dailyMatch = Regex.Match(latinSample, "^(\d{6})(?:-(\d{1,6})|(\d{3,6}))$")
        If dailyMatch.Success Then
            Dim dailyNo As Integer
            Dim noText As String
            Dim dailyDate As Date
            noText = If(dailyMatch.Groups(2).Success, dailyMatch.Groups(2).Value, dailyMatch.Groups(3).Value)
            If DailyDateOf(dailyMatch.Groups(1).Value, dailyDate) AndAlso Integer.TryParse(noText, NumberStyles.None, CultureInfo.InvariantCulture, dailyNo) AndAlso dailyNo > 0 Then
                result.Kind = LabSampleKeyKind.Daily
                result.DailyDate = dailyDate
                result.DailyNo = dailyNo
                result.Text = DailyCodeOf(dailyDate, dailyNo)
                Return result
            End If
        End If
        ' Scanner formats can be 0000001/0000015... It is treated as 00001/00015.
        If latinSample.Length > 5 AndAlso latinSample.All(Function(c As Char) c >= "0"c AndAlso c <= "9"c) AndAlso latinSample.TrimStart("0"c).Length <= 5 Then
            latinSample = latinSample.TrimStart("0"c).PadLeft(5, "0"c)
            result.Text = latinSample
        End If
        If Regex.IsMatch(latinSample, "^\d{5}$") Then result.Kind = LabSampleKeyKind.Legacy : Return result
        ' One to four digits means a number from today's daily sequence. 0000 parses as 0 and
        ' returns with Kind None rather than DayNumber.
        If Regex.IsMatch(latinSample, "^\d{1,4}$") Then
            Dim dayNo As Integer
            dayNo = Integer.Parse(latinSample, NumberStyles.None, CultureInfo.InvariantCulture)
            If dayNo <= 0 Then Return result
            result.Kind = LabSampleKeyKind.DayNumber
            result.DailyNo = dayNo
            Return result
        End If
        result.Kind = LabSampleKeyKind.Text
        Return result
    End Function
    ''' <summary>
    ''' The two-digit year is always read as 20yy. Month and day are range-checked with DaysInMonth,
    ''' so leap days are accepted only in leap years. Callers pass only regex-matched ASCII digit
    ''' groups, so Integer.Parse does not meet non-digits.
    ''' </summary>
    Private Shared Function DailyDateOf(ByVal digits As String, ByRef day As Date) As Boolean
        If digits Is Nothing OrElse digits.Length <> 6 Then Return False
        Dim year As Integer
        Dim month As Integer
        Dim dayValue As Integer
        year = 2000 + Integer.Parse(digits.Substring(0, 2), NumberStyles.None, CultureInfo.InvariantCulture)
        month = Integer.Parse(digits.Substring(2, 2), NumberStyles.None, CultureInfo.InvariantCulture)
        dayValue = Integer.Parse(digits.Substring(4, 2), NumberStyles.None, CultureInfo.InvariantCulture)
        If month < 1 OrElse month > 12 OrElse dayValue < 1 OrElse dayValue > Date.DaysInMonth(year, month) Then Return False
        day = New Date(year, month, dayValue)
        Return True
    End Function
    Private Shared Function SampleKeyMatchSql(ByVal specimenAlias As String, ByVal textParameter As String) As String
        Return "(" & specimenAlias & ".AccessionText=" & textParameter & " OR " & SampleCodeColumn(specimenAlias) & "=" & textParameter & " OR " & SampleCodeColumn(specimenAlias) & "=@sampleKey OR (" & specimenAlias & ".DocumentType=" & CStr(900001L) & " AND " & specimenAlias & ".TubeIndex IS NOT NULL AND (" & RequestTubeCodeSql(specimenAlias) & "=" & textParameter & " OR " & RequestTubeCodeSql(specimenAlias) & "=@sampleKey)) OR (@dayNo IS NOT NULL AND " & specimenAlias & ".DailyNo=@dayNo AND " & specimenAlias & ".DailyDate=ISNULL(@dayDate,CONVERT(date,GETDATE()))))"
    End Function

    Private Shared Sub AddSampleKey(ByVal command As SqlCommand, ByVal search As String)
        Dim key As LabSampleKey
        key = ParseSampleKey(search)
        Dim dailySearch As Boolean
        dailySearch = key.Kind = LabSampleKeyKind.Daily
        Add(command, "@sampleKey", SqlDbType.NVarChar, If(dailySearch OrElse key.Kind = LabSampleKeyKind.Legacy OrElse key.Kind = LabSampleKeyKind.RequestTube, key.Text, ""), 50)
        Add(command, "@dayNo", SqlDbType.Int, If(dailySearch OrElse key.Kind = LabSampleKeyKind.DayNumber, CType(key.DailyNo, Object), DBNull.Value))
        Add(command, "@dayDate", SqlDbType.[Date], If(dailySearch, CType(key.DailyDate, Object), DBNull.Value))
    End Sub
    ''' <summary>
    ''' Converts a stored LAB-n accession label into its five-digit legacy code. For example,
    ''' LAB-123 gives 00123 and LAB-100000 gives 00001. The regex caps the number at 18 digits, so
    ''' TryParse cannot overflow Long. Any other text is returned trimmed and otherwise unchanged.
    ''' </summary>
    Public Shared Function SampleCodeFromText(ByVal accessionText As String) As String
        Dim value As String
        Dim legacyMatch As Match
        Dim no As Long
        value = If(accessionText, "").Trim()
        legacyMatch = Regex.Match(value, "^LAB-(\d{1,18})$")
        If legacyMatch.Success AndAlso Long.TryParse(legacyMatch.Groups(1).Value, NumberStyles.None, CultureInfo.InvariantCulture, no) Then Return SampleCodeOf(no)
        Return value
    End Function
    ''' <summary>
    ''' Fills SampleCodeSql with the validated alias, so every {0} placeholder refers to the same
    ''' specimen table.
    ''' </summary>
    Friend Shared Function SampleCodeColumn(ByVal specimenAlias As String) As String
        If String.IsNullOrWhiteSpace(specimenAlias) OrElse specimenAlias.Contains(".") Then Throw New ArgumentException("specimen alias", "specimenAlias")
        Return String.Format(CultureInfo.InvariantCulture, SampleCodeSql, specimenAlias)
    End Function
    Public Shared Function ReadDepartments(ByVal connectionString As String, ByVal user As Long) As DataTable
        Using connection As SqlConnection = OpenReady(connectionString)
            Using command As SqlCommand = Cmd(connection, Nothing, "SELECT c.EiadaNo,c.EiadaName,ISNULL(c.EiadaTypeNo,0) EiadaTypeNo,ISNULL(t.EiadaTypeName,N'') EiadaTypeName FROM dbo.TblEiada c LEFT JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=c.EiadaTypeNo WHERE ISNULL(c.Del,0)=0 ORDER BY t.EiadaTypeName,c.EiadaName,c.EiadaNo")
                Dim raw As DataTable
                Dim authorized As DataTable
                raw = ReadTable(command)
                ' Clone copies only the schema, so the result starts empty. Rows are imported only
                ' for clinics that pass the lab check and the Read authorization. If no lab check
                ' is configured, the result stays empty.
                authorized = raw.Clone()
                For Each row As DataRow In raw.Rows
                    Dim clinic As Long
                    Dim labCheck As Func(Of Long, Boolean)
                    clinic = N(row, "EiadaNo")
                    labCheck = MedicalServiceExecutionService.LabClinicCheck
                    If labCheck IsNot Nothing AndAlso labCheck(clinic) Then
                        Try
                            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0L, 0L, False)
                            authorized.ImportRow(row)
                        Catch denied As UnauthorizedAccessException
                            Continue For
                        End Try
                    End If
                Next
                Return authorized
            End Using
        End Using
    End Function
    Public Shared Function ReadWorklist(ByVal connectionString As String, ByVal clinic As Long, ByVal user As Long, Optional ByVal status As String = "Pending", Optional ByVal fromDate As Date? = Nothing, Optional ByVal toDate As Date? = Nothing, Optional ByVal search As String = "", Optional ByVal beforeId As Long = 0) As DataTable
        Dim value As DataTable
        Dim linkSql As String
        Dim labels As Dictionary(Of Guid, DataRow)
        RequireLab(clinic)
        ' Authorization uses its own short-lived connection, closed before ReadInbox runs. A
        ' denial throws here, before any inbox rows are read.
        Using connection As SqlConnection = OpenReady(connectionString)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0L, 0L, False)
        End Using
        value = MedicalServiceExecutionService.ReadInbox(connectionString, clinic, user, 0L, status, fromDate, toDate, search, beforeId)
        ' The four display columns are added even when the inbox is empty, so callers always get
        ' the same schema. Rows with no linked specimen keep DBNull in these columns.
        value.Columns.Add("AccessionText", GetType(String))
        ' SampleCode is the canonical display/search handle, not only a ListBox label.
        value.Columns.Add("SampleCode", GetType(String))
        value.Columns.Add("SpecimenStatus", GetType(String))
        value.Columns.Add("ReportStatus", GetType(String))
        ' Returning early also avoids building an empty IN () list, which would be invalid SQL.
        If value.Rows.Count = 0 Then Return value
        Using connection As SqlConnection = OpenReady(connectionString)
            Dim serviceIds As List(Of Guid)
            serviceIds = value.AsEnumerable().Select(Function(row As DataRow) CType(row("MedicalServiceID"), Guid)).Distinct().ToList()
            Using command As SqlCommand = Cmd(connection, Nothing, "")
                Dim parameters As List(Of String)
                parameters = New List(Of String)()
                ' Each distinct service id gets its own parameter (@id0, @id1, ...), so the IN
                ' list is parameterized rather than built from values.
                For index As Integer = 0 To serviceIds.Count - 1
                    Dim name As String
                    name = "@id" & index.ToString(CultureInfo.InvariantCulture)
                    parameters.Add(name)
                    Add(command, name, SqlDbType.UniqueIdentifier, serviceIds(index))
                Next
                ' The newest accession is authoritative for display/search; a live specimen outranks a rejected one.
                linkSql = "SELECT MedicalServiceID,AccessionText,SampleCode,SpecimenStatus,ReportStatus " &
                          "FROM (SELECT link.MedicalServiceID,s.AccessionText," & SampleCodeColumn("s") & " SampleCode," &
                          "s.SpecimenStatus,ISNULL(r.ReportStatus,N'') ReportStatus,ROW_NUMBER() OVER(PARTITION BY link.MedicalServiceID " &
                          "ORDER BY CASE WHEN s.SpecimenStatus=N'Rejected' THEN 1 ELSE 0 END,s.IDNumber DESC) RowNo " &
                          "FROM dbo.TblLabSpecimenService link JOIN dbo.TblLabSpecimen s ON s.IDNumber=link.SpecimenID " &
                          "LEFT JOIN dbo.TblLabResultReport r ON r.MedicalServiceID=link.MedicalServiceID AND r.ReportStatus=N'Current' " &
                          "WHERE link.MedicalServiceID IN (" & String.Join(",", parameters) & ") AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0) latest " &
                          "WHERE RowNo=1"
                command.CommandText = linkSql
                ' RowNo=1 leaves exactly one row per MedicalServiceID, which keeps ToDictionary
                ' from failing on a duplicate key even when several specimens or current reports
                ' join to the same service.
                labels = ReadTable(command).AsEnumerable().ToDictionary(Function(row As DataRow) CType(row("MedicalServiceID"), Guid))
            End Using
        End Using
        For Each row As DataRow In value.Rows
            Dim label As DataRow = Nothing
            If labels.TryGetValue(CType(row("MedicalServiceID"), Guid), label) Then
                row("AccessionText") = S(label, "AccessionText")
                row("SampleCode") = S(label, "SampleCode")
                row("SpecimenStatus") = S(label, "SpecimenStatus")
                row("ReportStatus") = S(label, "ReportStatus")
            End If
        Next
        Return value
    End Function
    Public Shared Function ReadRequestServices(ByVal anchor As MedicalServiceContext, ByVal user As Long) As List(Of MedicalServiceContext)
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Guid.Empty Then Throw New ArgumentException("اختر طلب مختبر محفوظاً.")
        Using connection As SqlConnection = OpenReady(anchor.ConnectionString)
            Dim source As MedicalServiceContext
            ' The anchor is re-read from the database instead of trusted. The request gate check
            ' runs before any identity comparison or authorization.
            source = MedicalServiceExecutionService.ReadContext(connection, Nothing, anchor.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, source.FatoraID, source.DocumentType)
            ' If the stored bill, document type, patient or clinic no longer match what the caller
            ' holds, or the service is no longer a lab service, the call is refused rather than
            ' returning a different order.
            If Not source.IsLab OrElse source.FatoraID <> anchor.FatoraID OrElse source.DocumentType <> anchor.DocumentType OrElse source.SickNo <> anchor.SickNo OrElse source.EiadaNo <> anchor.EiadaNo Then Throw New UnauthorizedAccessException("هوية طلب المختبر تغيرت.")
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, source.EiadaNo, "Read", source.SourceEncounterID, source.SickNo, False)
            ' TOP(101) fetches one row more than the allowed 100, so an oversized request can be
            ' detected below without reading it all. Cancelled services are excluded. Ordering
            ' uses the lab sort expression, then IDNumber and MedicalServiceID to keep ties
            ' stable.
            Using command As SqlCommand = Cmd(connection, Nothing, "SELECT TOP(101) MedicalServiceID FROM dbo.TblMedicalServiceExecution WHERE FatoraID=@bill AND DocumentType=@type AND SickNo=@patient AND EiadaNo=@clinic AND Status<>N'Cancelled' ORDER BY " & LabServiceOrderService.SortExpression("TblMedicalServiceExecution.ItemID") & ",IDNumber,MedicalServiceID")
                Add(command, "@bill", SqlDbType.BigInt, source.FatoraID)
                Add(command, "@type", SqlDbType.BigInt, source.DocumentType)
                Add(command, "@patient", SqlDbType.BigInt, source.SickNo)
                Add(command, "@clinic", SqlDbType.BigInt, source.EiadaNo)
                Dim ids As DataTable
                ids = ReadTable(command)
                If ids.Rows.Count > 100 Then Throw New InvalidOperationException("الطلب يحتوي أكثر من 100 تحليل؛ راجع مسؤول النظام.")
                Dim result As List(Of MedicalServiceContext)
                result = New List(Of MedicalServiceContext)()
                For Each row As DataRow In ids.Rows
                    Dim context As MedicalServiceContext
                    ' Each sibling is re-read and kept only if it is a lab service for the same
                    ' patient and clinic. Authorization runs per sibling, and a denial on any one
                    ' throws and aborts the whole list.
                    context = MedicalServiceExecutionService.ReadContext(connection, Nothing, CType(row("MedicalServiceID"), Guid))
                    If context.IsLab AndAlso context.SickNo = source.SickNo AndAlso context.EiadaNo = source.EiadaNo Then
                        MedicalServiceExecutionService.Authorize(connection, Nothing, user, context.EiadaNo, "Read", context.SourceEncounterID, context.SickNo, False)
                        result.Add(context)
                    End If
                Next
                ' Keeping the anchor service outside the list is corruption, not a renderable order.
                If result.Count = 0 OrElse Not result.Any(Function(context As MedicalServiceContext) context.MedicalServiceID = source.MedicalServiceID) Then Throw New InvalidOperationException("لم تعد تحاليل الطلب متاحة في هذا القسم.")
                Return result
            End Using
        End Using
    End Function
End Class
