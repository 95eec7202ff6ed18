' Helpers for a payroll module. They load employee pay components for a period grouped by tree,
' map component types by code, and total payroll lines. They also read program settings for the
' BioTime connection and convert values into text, numbers and SQL literals. Most helpers turn a
' missing table, missing column, null or failed conversion into an empty string or zero rather
' than raising. The classes at the end only carry data for fixed-asset journal posting and
' depreciation results.
Option Explicit On
Option Strict On

Partial Public Module SilaPayrollService

    ''' <summary>
    ''' Returns active, non-deleted components whose date range overlaps the period, keyed by
    ''' TreeID. A null DateFrom or DateTo counts as open-ended. For example, a component ending one
    ''' day before periodStart is excluded, while one ending on periodStart is included. The result
    ''' is empty when the schema check fails or the query returns Nothing.
    ''' </summary>
    Private Function PayrollEmployeeComponentsByTree(periodStart As Date, periodEnd As Date) As Dictionary(Of Long, List(Of DataRow))
        Dim Result As New Dictionary(Of Long, List(Of DataRow))
        If EnsurePayrollSchemaReady(False) = False Then Return Result
        ' ISNULL defaults are applied here so callers reading these rows never meet DBNull in the
        ' type columns. ORDER BY SortNo keeps each tree's list in component-type order, because
        ' rows are appended in query order below.
        Dim Tb As DataTable = TelvaBexModule.OBJ.GetDataTable("
SELECT
    ec.EmployeeComponentID,
    ec.TreeID,
    ec.PayrollComponentTypeID,
    ISNULL(ec.Amount,0) AS Amount,
    ISNULL(ec.Rate,0) AS Rate,
    ISNULL(ec.Quantity,0) AS Quantity,
    ec.DateFrom,
    ec.DateTo,
    ISNULL(ec.ComponentNote,N'') AS ComponentNote,
    ISNULL(t.ComponentCode,N'') AS ComponentCode,
    ISNULL(t.ComponentName,N'') AS ComponentName,
    ISNULL(t.ComponentSource,N'Velrato') AS ComponentSource,
    ISNULL(t.ComponentType,N'Earning') AS ComponentType,
    ISNULL(t.ComponentDirection,N'Earning') AS ComponentDirection,
    ISNULL(t.DebitTreeID,0) AS DebitTreeID,
    ISNULL(t.CreditTreeID,0) AS CreditTreeID,
    ISNULL(t.RequiresAccount,0) AS RequiresAccount,
    ISNULL(t.CalcMethod,N'Fixed') AS CalcMethod,
    ISNULL(t.CalcBaseMode,N'BaseSalary') AS CalcBaseMode,
    ISNULL(t.DefaultAmount,0) AS DefaultAmount,
    ISNULL(t.DefaultRate,0) AS DefaultRate,
    ISNULL(t.IsRecurring,0) AS IsRecurring,
    ISNULL(t.AffectsNet,1) AS AffectsNet,
    ISNULL(t.PostMode,N'EmployeeNet') AS PostMode
FROM TblPayrollEmployeeComponent ec
INNER JOIN TblPayrollComponentType t ON t.PayrollComponentTypeID=ec.PayrollComponentTypeID
WHERE ISNULL(ec.Del,0)<>1
  AND ISNULL(ec.IsActive,1)=1
  AND ISNULL(t.Del,0)<>1
  AND ISNULL(t.IsActive,1)=1
  AND (ec.DateFrom IS NULL OR ec.DateFrom<=" & SqlDate(periodEnd) & ")
  AND (ec.DateTo IS NULL OR ec.DateTo>=" & SqlDate(periodStart) & ")
ORDER BY t.SortNo, ec.EmployeeComponentID")
        If Tb Is Nothing Then Return Result

        For Each Dr As DataRow In Tb.Rows
            Dim TreeID As Long = ToLong(Dr("TreeID"))
            ' A null or non-numeric TreeID becomes 0 through ToLong, so such rows are dropped
            ' instead of being grouped under key 0.
            If TreeID = 0 Then Continue For
            If Not Result.ContainsKey(TreeID) Then Result.Add(TreeID, New List(Of DataRow))
            Result(TreeID).Add(Dr)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Keys are trimmed codes compared without regard to case. Blank codes are skipped, and when
    ''' two rows share a code the first row read is kept.
    ''' </summary>
    Private Function PayrollComponentTypeMap() As Dictionary(Of String, DataRow)
        Dim Result As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        Dim Tb As DataTable = PayrollComponentTypesTable()
        If Tb Is Nothing Then Return Result
        For Each Dr As DataRow In Tb.Rows
            Dim Code As String = Convert.ToString(Dr("ComponentCode")).Trim
            If Code <> "" AndAlso Not Result.ContainsKey(Code) Then Result.Add(Code, Dr)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' The tuple holds, in order: base salary total, BioTime net total, manual increase total,
    ''' manual deduction total, final net total, row count and problem-row count. Each sum is
    ''' rounded to 3 decimals only after summing, so three values of 0.0004 give 0.0012, which
    ''' becomes 0.001.
    ''' </summary>
    Private Function CalculateTotals(lines As DataTable) As Tuple(Of Decimal, Decimal, Decimal, Decimal, Decimal, Integer, Integer)
        Dim Total As Decimal = 0D
        Dim BioTimeNetTotal As Decimal = 0D
        Dim ManualIncreaseTotal As Decimal = 0D
        Dim ManualDeductionTotal As Decimal = 0D
        Dim FinalTotal As Decimal = 0D
        Dim ProblemCount As Integer = 0

        If lines IsNot Nothing Then
            For Each Dr As DataRow In lines.Rows
                Total += ToDecimalSafe(Dr("BaseSalary"))
                Dim BioTimeNetValue As Decimal = ToDecimalSafe(Dr("BioTimeNetSalary"))
                ' The attendance figure is used only when the BioTime value is exactly zero and
                ' the column exists. A row with BioTime 0 and attendance 150 therefore adds 150.
                If BioTimeNetValue = 0D AndAlso lines.Columns.Contains("AttendanceNetSalary") Then BioTimeNetValue = ToDecimalSafe(Dr("AttendanceNetSalary"))
                BioTimeNetTotal += BioTimeNetValue
                ManualIncreaseTotal += ToDecimalSafe(Dr("ManualIncrease"))
                ManualDeductionTotal += ToDecimalSafe(Dr("ManualDeduction"))
                FinalTotal += ToDecimalSafe(Dr("FinalNetSalary"))
                ' This is an exact, case-sensitive string match against RowProblem.
                If Convert.ToString(Dr("ReviewStatus")) = RowProblem Then ProblemCount += 1
            Next
        End If

        ' A Nothing table yields zeros for every total and a row count of 0.
        Return Tuple.Create(Math.Round(Total, 3), Math.Round(BioTimeNetTotal, 3), Math.Round(ManualIncreaseTotal, 3), Math.Round(ManualDeductionTotal, 3), Math.Round(FinalTotal, 3), If(lines Is Nothing, 0, lines.Rows.Count), ProblemCount)
    End Function

    ''' <summary>
    ''' The cached TreeDr row is preferred. Any error while reading it is swallowed, and the value
    ''' is then read from the first row of TblTreeStatic.
    ''' </summary>
    Private Function PayrollExpenseTreeID() As Long
        Try
            If TelvaBexModule.TreeDr IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table.Columns.Contains("TreeID_Moratabat") Then
                Return ToLong(TelvaBexModule.TreeDr("TreeID_Moratabat"))
            End If
        Catch
        End Try
        Return ToLong(TelvaBexModule.OBJ.GetValue("SELECT TOP(1) TreeID_Moratabat FROM TblTreeStatic", "TreeID_Moratabat"))
    End Function

    ''' <summary>
    ''' This overload discards the error text for callers that only need the yes/no answer.
    ''' </summary>
    Private Function IsBioTimeConfigured() As Boolean
        Dim ConfigError As String = ""
        Return IsBioTimeConfigured(ConfigError)
    End Function

    ''' <summary>
    ''' If all five settings are blank, the result is False with an empty configError, meaning
    ''' BioTime is not set up at all. A partial setup also returns False but lists every missing
    ''' setting in Arabic. For example, if only the server is set, the message names the other four.
    ''' </summary>
    Private Function IsBioTimeConfigured(ByRef configError As String) As Boolean
        configError = ""
        Dim Server As String = GetProgSettingText("BioServerName")
        Dim User As String = GetProgSettingText("BioUserName")
        Dim Pass As String = GetProgSettingText("BioPassword")
        Dim Db As String = GetProgSettingText("BioDatabaseName")
        Dim ServerType As String = GetProgSettingText("BioTimeServerType")
        If Server = "" AndAlso User = "" AndAlso Pass = "" AndAlso Db = "" AndAlso ServerType = "" Then Return False

        Dim Missing As New List(Of String)
        If Server = "" Then Missing.Add("اسم سيرفر البصمة")
        If Db = "" Then Missing.Add("اسم قاعدة البصمة")
        If User = "" Then Missing.Add("مستخدم قاعدة البصمة")
        If Pass = "" Then Missing.Add("كلمة مرور قاعدة البصمة")
        If ServerType = "" Then Missing.Add("نوع سيرفر قاعدة البصمة")

        If Missing.Count > 0 Then
            configError = "إعدادات قاعدة البصمة غير مكتملة: " & String.Join("، ", Missing.ToArray()) & "."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The cached ProgDr row is read first when it has the column. Otherwise the first row of
    ''' TblProgSetting is queried. Any failure gives an empty string, and every result is trimmed.
    ''' </summary>
    Private Function GetProgSettingText(fieldName As String) As String
        Try
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains(fieldName) Then
                Return Convert.ToString(TelvaBexModule.ProgDr(fieldName)).Trim
            End If
        Catch
        End Try
        Try
            Return Convert.ToString(TelvaBexModule.OBJ.GetValue("SELECT TOP(1) " & fieldName & " FROM TblProgSetting", fieldName)).Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Numeric text is returned as parsed, so "2" gives 2. "PostgreSQL" or "Postgres" in any letter
    ''' case gives 1, and anything else, including blank, gives 0.
    ''' </summary>
    Private Function GetBioTimeServerTypeValue() As Integer
        Dim Text As String = GetProgSettingText("BioTimeServerType")
        Dim ValueInt As Integer = 0
        If Integer.TryParse(Text, ValueInt) Then Return ValueInt
        If Text.Trim.Equals("PostgreSQL", StringComparison.OrdinalIgnoreCase) OrElse Text.Trim.Equals("Postgres", StringComparison.OrdinalIgnoreCase) Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' The text is split at the last colon, and only if the part after it parses as an integer.
    ''' "db1:5433" gives host "db1" and port 5433. "db1:x" keeps the whole text as the host with the
    ''' default port 7496. A colon at position 0 is never treated as a separator.
    ''' </summary>
    Private Sub SplitBioTimePostgreServer(serverName As String, ByRef host As String, ByRef port As Integer)
        host = If(serverName, "").Trim
        port = 7496
        If host = "" Then Exit Sub

        Dim Pos As Integer = host.LastIndexOf(":"c)
        If Pos > 0 Then
            Dim ParsedPort As Integer = 0
            If Integer.TryParse(host.Substring(Pos + 1), ParsedPort) Then
                host = host.Substring(0, Pos)
                port = ParsedPort
            End If
        End If
    End Sub

    ''' <summary>
    ''' Null and DBNull both become "", and other values are trimmed text.
    ''' </summary>
    Private Function NormalizeBioCode(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value).Trim
    End Function

    ''' <summary>
    ''' A null row, a detached row or an absent column gives 0 instead of an exception.
    ''' </summary>
    Private Function RowDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing Then Return 0D
        If Not row.Table.Columns.Contains(columnName) Then Return 0D
        Return ToDecimalSafe(row(columnName))
    End Function

    Private Function RowText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing Then Return ""
        If Not row.Table.Columns.Contains(columnName) Then Return ""
        If row(columnName) Is Nothing OrElse IsDBNull(row(columnName)) Then Return ""
        Return Convert.ToString(row(columnName)).Trim
    End Function

    ''' <summary>
    ''' This only forwards to RowText, so the same null and missing-column rules apply.
    ''' </summary>
    Private Function LineText(row As DataRow, columnName As String) As String
        Return RowText(row, columnName)
    End Function

    ''' <summary>
    ''' Messages are joined with " | ". The duplicate check is a case-sensitive substring test on
    ''' the whole old text, so a new message already contained inside a longer entry is not added
    ''' again.
    ''' </summary>
    Private Function AppendMessage(oldMessage As String, newMessage As String) As String
        oldMessage = If(oldMessage, "").Trim
        If oldMessage.Contains(newMessage) Then Return oldMessage
        If oldMessage = "" Then Return newMessage
        Return oldMessage & " | " & newMessage
    End Function

    ''' <summary>
    ''' This splits on the same " | " separator, drops blank parts and parts equal to
    ''' messageToRemove ignoring case, and then rejoins the rest. Text added by AppendMessage can be
    ''' removed here part by part.
    ''' </summary>
    Private Function RemoveMessage(oldMessage As String, messageToRemove As String) As String
        Dim Parts() As String = If(oldMessage, "").Split(New String() {" | "}, StringSplitOptions.None)
        Dim NewParts As New List(Of String)
        For Each Part As String In Parts
            Part = If(Part, "").Trim
            If Part = "" Then Continue For
            If Part.Equals(messageToRemove, StringComparison.OrdinalIgnoreCase) Then Continue For
            NewParts.Add(Part)
        Next
        Return String.Join(" | ", NewParts.ToArray())
    End Function

    ''' <summary>
    ''' Conversion is left to OBJ.ToDec, and any exception during conversion or the cast to Long
    ''' gives 0.
    ''' </summary>
    Public Function ToLong(value As Object) As Long
        Try
            Return CType(TelvaBexModule.OBJ.ToDec(value, Nothing), Long)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Any conversion failure gives 0, so callers summing amounts never see an exception.
    ''' </summary>
    Public Function ToDecimalSafe(value As Object) As Decimal
        Try
            Return CType(TelvaBexModule.OBJ.ToDec(value, Nothing), Decimal)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Null and DBNull become the empty Unicode literal. Single quotes are doubled, so "it's"
    ''' becomes N'it''s'.
    ''' </summary>
    Public Function SqlText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return "N''"
        Return "N'" & Convert.ToString(value).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Uses invariant culture and a fixed yyyy-MM-dd pattern so the literal does not depend on the
    ''' machine locale. Any time part is dropped.
    ''' </summary>
    Public Function SqlDate(value As Date) As String
        Return "'" & value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>
    ''' Invariant culture always writes "." as the decimal separator, and values that fail
    ''' conversion are written as 0.
    ''' </summary>
    Public Function SqlNumber(value As Object) As String
        Return ToDecimalSafe(value).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

''' <summary>
''' Holds one journal line: an account tree ID, a cost tree ID, debit and credit amounts, and a note
''' that defaults to empty.
''' </summary>
Public Class FendaTraedAssetJournalLine
    Public Property TreeID As Long
    Public Property TreeCostID As Long
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property Note As String = ""
End Class

''' <summary>
''' Returned from a fixed-asset posting. ErrorMessage starts empty, and the ID fields stay 0 unless
''' they are set.
''' </summary>
Public Class FendaTraedAssetPostResult
    Public Property Success As Boolean
    Public Property ErrorMessage As String = ""
    Public Property QaidID As Long
    Public Property DepRunID As Long
    Public Property DocumentID As Long
    Public Property DocumentType As Long
End Class

''' <summary>
''' Found tells a located journal reference apart from an instance whose IDs are still at their
''' default 0.
''' </summary>
Public Class FendaTraedAssetQaidReference
    Public Property QaidID As Long
    Public Property QaidDocumentType As Long
    Public Property QaidDocumentID As Long
    Public Property Found As Boolean
End Class

''' <summary>
''' Skipped and Success are separate flags, and Message and ErrorMessage both start empty.
''' </summary>
Public Class FendaTraedAssetAutoDepreciationResult
    Public Property Success As Boolean
    Public Property Skipped As Boolean
    Public Property ErrorMessage As String = ""
    Public Property Message As String = ""
    Public Property YearNo As Integer
    Public Property MonthNo As Integer
    Public Property QaidID As Long
    Public Property TotalDepreciation As Decimal
End Class

''' <summary>
''' Holds before-and-after accumulated and book values for one asset. OriginalDepreciationAmount,
''' ManualDepreciationAmount and ManualReason sit beside DepreciationAmount so an adjusted figure
''' and its source can be recorded together.
''' </summary>
Public Class FendaTraedAssetDepreciationLine
    Public Property FixedAssetID As Long
    Public Property AssetCode As String = ""
    Public Property AssetName As String = ""
    Public Property DepExpenseTreeID As Long
    Public Property AccumDepTreeID As Long
    Public Property TreeCostID As Long
    Public Property CostAmount As Decimal
    Public Property SalvageValue As Decimal
    Public Property AccumulatedBefore As Decimal
    Public Property BookValueBefore As Decimal
    Public Property DepreciationAmount As Decimal
    Public Property OriginalDepreciationAmount As Decimal
    Public Property ManualDepreciationAmount As Decimal
    Public Property ManualReason As String = ""
    Public Property LineType As String = ""
    Public Property AccumulatedAfter As Decimal
    Public Property BookValueAfter As Decimal
    Public Property UsefulLifeMonths As Integer
End Class
