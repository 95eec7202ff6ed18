' Imports an SQL item catalog that ships as an embedded resource, and reports whether it has
' already been imported. Run reads the script, rewrites its one database-name value to the
' database the connection is using, splits it on GO lines and executes the batches on one
' connection, collecting server messages and result rows into a text report. A preview runs only
' the first two batches. A full run then finds the root category, counts the items under it and
' records the template state. GetState instead counts ledger rows stored under the script's batch
' key. Each public call opens its own connection.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Carries the outcome of GetState, Preview or Apply; on failure, Success stays False and Message
''' holds the reason.
''' </summary>
Public NotInheritable Class HospitalPharmacyImportResult
    Public Property Success As Boolean
    Public Property AlreadyImported As Boolean
    Public Property Message As String = ""
    Public Property Report As String = ""
    Public Property ImportedItems As Integer
    Public Property PharmacyItems As Integer
    Public Property RootCategoryID As Long
End Class

Public NotInheritable Class HospitalPharmacyImportService
    Public Const RootCategoryName As String = "الصيدلية"
    ''' <summary>
    ''' Stored as the TemplateKey in the template state and map tables written by RecordState.
    ''' </summary>
    Public Const TemplateKey As String = "HospitalPharmacy2026-09"
    Private Const ResourceName As String = "TelvaBex.HospitalPharmacyCatalog.sql"
    ''' <summary>
    ''' PatchTarget requires this text to occur exactly once in the script and rewrites the value
    ''' that follows it.
    ''' </summary>
    Private Const ConfigNeedle As String = "VALUES (N'dbTelvaBex', N'"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Throws when the resource is missing, so every caller's Try block turns that into a failure
    ''' result; a byte-order mark, if present, selects the decoding.
    ''' </summary>
    Public Shared Function ReadScript() As String
        Using Stream = GetType(HospitalPharmacyImportService).Assembly.GetManifestResourceStream(ResourceName)
            If Stream Is Nothing Then Throw New InvalidOperationException("ملف كتالوج الصيدلية غير موجود في نسخة البرنامج.")
            Using Reader = New StreamReader(Stream, Encoding.UTF8, True)
                Return Reader.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the first quoted value of the form PHARM1- followed by at least eight upper-case hex
    ''' digits, without the N'' quoting, so N'PHARM1-0A1B2C3D' gives PHARM1-0A1B2C3D; returns an
    ''' empty string when nothing matches.
    ''' </summary>
    Public Shared Function BatchKey(script As String) As String
        Dim match = Regex.Match(If(script, ""), "N'(PHARM1-[0-9A-F]{8,})'")
        Return If(match.Success, match.Groups(1).Value, "")
    End Function

    ''' <summary>
    ''' GO lines act only as separators and are never sent to the server; batches that are blank or
    ''' whitespace-only are dropped, so "A, GO, blank line, GO, B" yields two batches. Text after
    ''' the last GO is kept as a final batch.
    ''' </summary>
    Public Shared Function SplitBatches(script As String) As List(Of String)
        Dim result As New List(Of String)
        Dim current As New StringBuilder
        For Each line In Regex.Split(If(script, ""), "\r?\n")
            If Regex.IsMatch(line, "^\s*GO\s*$", RegexOptions.IgnoreCase) Then
                If current.ToString().Trim().Length > 0 Then result.Add(current.ToString())
                current.Clear()
            Else
                current.AppendLine(line)
            End If
        Next
        If current.ToString().Trim().Length > 0 Then result.Add(current.ToString())
        Return result
    End Function

    ''' <summary>
    ''' Keeps the catalog's configuration row pointing at the current database; single quotes are
    ''' doubled, so O'Brien is written as N'O''Brien'.
    ''' </summary>
    Public Shared Function PatchTarget(script As String, databaseName As String) As String
        If String.IsNullOrWhiteSpace(databaseName) Then Throw New InvalidOperationException("تعذر تحديد قاعدة البيانات الحالية.")
        Dim index = script.IndexOf(ConfigNeedle, StringComparison.Ordinal)
        ' The second search starts just after the first match, so a script with no copy of the
        ' needle or with two copies is rejected rather than partly patched.
        If index < 0 OrElse script.IndexOf(ConfigNeedle, index + 1, StringComparison.Ordinal) >= 0 Then
            Throw New InvalidOperationException("ملف كتالوج الصيدلية غير مطابق للنسخة المعتمدة.")
        End If
        Return script.Substring(0, index) & "VALUES (N'" & databaseName.Replace("'", "''") & "', N'" & script.Substring(index + ConfigNeedle.Length)
    End Function

    ''' <summary>
    ''' Never throws; any failure comes back as Success False with the exception message.
    ''' </summary>
    Public Shared Function GetState(connectionString As String) As HospitalPharmacyImportResult
        Dim result As New HospitalPharmacyImportResult
        Try
            Dim key = BatchKey(ReadScript())
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                result.RootCategoryID = FindRoot(connection, Nothing)
                result.PharmacyItems = CountItems(connection, Nothing, result.RootCategoryID)
                ' When the ledger table does not exist the batch returns 0, and the count query
                ' runs through sp_executesql only when it does; @key is passed on as @k.
                Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblItemImportLedger',N'U') IS NULL SELECT 0 ELSE EXEC sp_executesql N'SELECT COUNT(*) FROM dbo.TblItemImportLedger WHERE ImportBatchKey=@k AND EntityType=1', N'@k nvarchar(64)', @k=@key", connection)
                    command.Parameters.Add("@key", SqlDbType.NVarChar, 64).Value = key
                    result.ImportedItems = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
                result.AlreadyImported = result.ImportedItems > 0
                result.Success = True
                result.Message = If(result.AlreadyImported, $"كتالوج الصيدلية مستورد: {result.PharmacyItems:N0} صنفًا تحت «{RootCategoryName}».", "كتالوج الصيدلية غير مستورد بعد.")
            End Using
        Catch ex As Exception
            result.Message = ex.Message
        End Try
        Return result
    End Function

    Public Shared Function Preview(connectionString As String) As HospitalPharmacyImportResult
        Return Run(connectionString, True, 0)
    End Function

    Public Shared Function Apply(connectionString As String, userId As Long) As HospitalPharmacyImportResult
        Return Run(connectionString, False, userId)
    End Function

    Private Shared Function Run(connectionString As String, previewOnly As Boolean, userId As Long) As HospitalPharmacyImportResult
        Dim result As New HospitalPharmacyImportResult
        Dim report As New StringBuilder
        Try
            Dim script = ReadScript()
            Using connection As New SqlConnection(connectionString)
                ' PRINT and other informational output from every batch goes into the same report
                ' as the result rows.
                AddHandler connection.InfoMessage, Sub(sender, e) report.AppendLine(e.Message)
                ' With this set to False, server errors raise a SqlException instead of arriving
                ' as info messages, so a failing batch reaches the Catch.
                connection.FireInfoMessageEventOnUserErrors = False
                connection.Open()
                Dim currentDatabase As String
                Using nameCommand As New SqlCommand("SELECT DB_NAME()", connection)
                    currentDatabase = Convert.ToString(nameCommand.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
                Dim batches = SplitBatches(PatchTarget(script, currentDatabase))
                ' Requires at least three batches; this also guarantees that a preview has its two
                ' batches to run.
                If batches.Count < 3 Then Throw New InvalidOperationException("ملف كتالوج الصيدلية غير مكتمل.")

                ' For a preview the upper bound is Math.Min(1, Count - 1); with five batches that
                ' is 1, so only batches 0 and 1 execute, and a full run executes all five.
                For i = 0 To If(previewOnly, Math.Min(1, batches.Count - 1), batches.Count - 1)
                    Using command As New SqlCommand(batches(i), connection)
                        ' The value is in seconds, allowing a single batch up to thirty minutes.
                        command.CommandTimeout = 1800
                        Using reader = command.ExecuteReader()
                            ' Walks every result set the batch returns; a column header line is
                            ' written only for sets that have at least one row.
                            Do
                                Dim columns As New List(Of String)
                                For index = 0 To reader.FieldCount - 1
                                    columns.Add(reader.GetName(index))
                                Next
                                Dim wroteHeader = False
                                While reader.Read()
                                    If Not wroteHeader AndAlso columns.Count > 0 Then
                                        report.AppendLine(String.Join(" | ", columns))
                                        wroteHeader = True
                                    End If
                                    Dim values As New List(Of String)
                                    For index = 0 To reader.FieldCount - 1
                                        ' Database nulls become empty strings; values are
                                        ' formatted with the current culture and trimmed.
                                        values.Add(Convert.ToString(reader.GetValue(index), CultureInfo.CurrentCulture).Trim())
                                    Next
                                    report.AppendLine(String.Join(" | ", values))
                                End While
                            Loop While reader.NextResult()
                        End Using
                    End Using
                Next

                result.Report = report.ToString()
                If previewOnly Then
                    result.Success = True
                    result.Message = "الفحص المسبق ناجح؛ لم يُكتب شيء."
                    Return result
                End If

                ' The root and the item count are read only after every batch has succeeded, so
                ' they reflect what the script just wrote.
                result.RootCategoryID = FindRoot(connection, Nothing)
                result.PharmacyItems = CountItems(connection, Nothing, result.RootCategoryID)
                ' The batch key is taken from the unpatched script and stored as SourceSha256.
                RecordState(connection, BatchKey(script), result.RootCategoryID, userId)
                result.Success = True
                result.Message = $"اكتمل استيراد كتالوج الصيدلية: {result.PharmacyItems:N0} صنفًا تحت «{RootCategoryName}»."
            End Using
        Catch ex As Exception
            ' Keeps the output gathered up to the failing batch so it can be inspected.
            result.Report = report.ToString()
            result.Success = False
            result.Message = "لم يُستورد كتالوج الصيدلية؛ لم يتغير شيء في الأصناف. " & ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Picks the lowest-numbered top-level, non-deleted category with the fixed root name;
    ''' CountItems treats a result of 0 or less as meaning there is no root.
    ''' </summary>
    Private Shared Function FindRoot(connection As SqlConnection, transaction As SqlTransaction) As Long
        Using command As New SqlCommand("SELECT TOP(1) CategoryID FROM dbo.TblItemCategory WHERE CategoryName=@name AND ParentCategoryID IS NULL AND ISNULL(Del,0)=0 ORDER BY CategoryID", connection, transaction)
            command.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = RootCategoryName
            Return AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
        End Using
    End Function

    Private Shared Function CountItems(connection As SqlConnection, transaction As SqlTransaction, rootId As Long) As Integer
        If rootId <= 0 Then Return 0
        ' Counts non-deleted items in the root and in all its descendant categories through the
        ' closure view.
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND i.ItemCategoryID IN (SELECT DescendantCategoryID FROM dbo.ViewItemCategoryClosure WHERE AncestorCategoryID=@root)", connection, transaction)
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = rootId
            Try
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            Catch ex As SqlException
                Using direct As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem WHERE ISNULL(Del,0)<>1 AND ItemCategoryID=@root", connection, transaction)
                    direct.Parameters.Add("@root", SqlDbType.BigInt).Value = rootId
                    Return Convert.ToInt32(direct.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
            End Try
        End Using
    End Function

    Private Shared Sub RecordState(connection As SqlConnection, batchKey As String, rootId As Long, userId As Long)
        ' Updates the state row for the template key, or inserts it if none exists, setting both
        ' ready flags and the save or edit stamp. A map row linking the template to the root
        ' category is added only once, and only when a root was found. Statements against tables
        ' that do not exist are skipped.
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblHospitalTemplateState',N'U') IS NOT NULL BEGIN IF EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateState WHERE TemplateKey=@key) " & " UPDATE dbo.TblHospitalTemplateState SET TemplateVersion=1,SourceSha256=@sha,BaseReady=1,CatalogReady=1,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE TemplateKey=@key ELSE " & "INSERT dbo.TblHospitalTemplateState(TemplateKey,TemplateVersion,SourceSha256,BaseReady,CatalogReady,Del,SaveUser,SaveDate,SaveTime) VALUES(@key,1,@sha,1,1,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE())) END; " & "IF @root>0 AND OBJECT_ID(N'dbo.TblHospitalTemplateMap',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@key AND EntityType=N'Category' AND SourceKey=N'Pharmacy') " & " INSERT dbo.TblHospitalTemplateMap(TemplateKey,EntityType,SourceKey,TargetID,Del,SaveUser,SaveDate,SaveTime) VALUES(@key,N'Category',N'Pharmacy',@root,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()));", connection)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 100).Value = TemplateKey
            command.Parameters.Add("@sha", SqlDbType.NVarChar, 100).Value = batchKey
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userId
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = rootId
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
