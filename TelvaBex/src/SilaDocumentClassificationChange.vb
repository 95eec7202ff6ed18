' Changes the stored sensitivity level of one existing document and carries that change to the
' records that depend on it, inside a single server-side SQL batch. SetDocumentLevel checks the
' caller's permission and the connection, then passes the caller's clearance to Execute. Execute
' validates the request, reads the table and column list from the cached ProbeSchema result, and
' runs the batch that BuildBatch writes. BuildBatch puts together the floor, children and
' journal-recompute fragments, and their order inside the transaction matters. The last result set
' of the batch is read back into a result object, and any SQL error marker is mapped to a code and
' a message.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Product service: change an already-existing document's sensitivity level.
''' One server transaction updates the document, its connected journal sources,
''' indirect children, recomputes the journal, and records ONE explicit change
''' history journal.
''' </summary>
Public NotInheritable Class SilaDocumentClassificationChange
    ''' <summary>
    ''' The private constructor together with NotInheritable means the class is never created; every
    ''' member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' CanChange passes this permission key to SilaPermissionEvaluator, and only its ExecuteAllowed
    ''' flag decides the result.
    ''' </summary>
    Public Const ChangePermission As String = "documents.classification.change"

    ' @date mandates DateTime and @time Time in the batch.
    ''' <summary>Fixed Arabic deferral line (Unit-14 term).</summary>
    Public Const BranchLaterLine As String = "تغيير السرية لمستند وصل الشركة يكون مع الاتصال بالشركة."

    ''' <summary>
    ''' SheetColumn is empty when the key alone finds the row. HistoryTypeColumn feeds the
    ''' DocumentType value written to the change history. JournalColumns lists the columns that hold
    ''' journal ids, and these seed the journal band.
    ''' </summary>
    Friend NotInheritable Class FamilyInfo
        Public Table As String
        Public Key As String
        Public SheetColumn As String = ""
        Public HistoryTypeColumn As String = ""
        Public JournalColumns() As String = New String() {}
    End Class

    ''' <summary>
    ''' Keys are compared ordinally, so callers must pass the exact lowercase family name. The
    ''' khedma and invoice entries both use FatoraID as the key, but on different tables.
    ''' </summary>
    Private Shared ReadOnly Families As New Dictionary(Of String, FamilyInfo)(StringComparer.Ordinal) From {
        {"invoice", New FamilyInfo With {.Table = "TblFatora", .Key = "FatoraID", .SheetColumn = "DocumentType", .HistoryTypeColumn = "DocumentType", .JournalColumns = {"QaidID"}}},
        {"receipt", New FamilyInfo With {.Table = "TblEsal", .Key = "EsalID", .SheetColumn = "DocumentType", .HistoryTypeColumn = "DocumentType", .JournalColumns = {"QaidID"}}},
        {"journal", New FamilyInfo With {.Table = "TblQaidNo", .Key = "QaidID", .HistoryTypeColumn = "DocumentType"}},
        {"financialtxn", New FamilyInfo With {.Table = "TblFinancialTxn", .Key = "FinancialTxnID", .SheetColumn = "DocumentType", .HistoryTypeColumn = "DocumentType", .JournalColumns = {"QaidID"}}},
        {"workorder", New FamilyInfo With {.Table = "TblGarmetraAmal", .Key = "GarmetraAmalID", .SheetColumn = "DocumentType", .HistoryTypeColumn = "DocumentType", .JournalColumns = {"QaidID_GarmetraAmalCost", "QaidID_GarmetraAmalClose"}}},
        {"countmemo", New FamilyInfo With {.Table = "TblItemJardMemo", .Key = "JardSessionID", .HistoryTypeColumn = "SheetID", .JournalColumns = {"QaidID"}}},
        {"payroll", New FamilyInfo With {.Table = "TblPayrollRun", .Key = "PayrollRunID", .HistoryTypeColumn = "QaidDocumentType", .JournalColumns = {"QaidID"}}},
        {"assetmovement", New FamilyInfo With {.Table = "TblFixedAssetMovement", .Key = "MovementID", .HistoryTypeColumn = "QaidDocumentType", .JournalColumns = {"QaidID"}}},
        {"assetdepreciation", New FamilyInfo With {.Table = "TblFixedAssetDepRun", .Key = "DepRunID", .HistoryTypeColumn = "QaidDocumentType", .JournalColumns = {"QaidID"}}},
        {"khedma", New FamilyInfo With {.Table = "TblKhedma", .Key = "FatoraID", .JournalColumns = {"QaidID"}}},
        {"operation", New FamilyInfo With {.Table = "TblAlamalyat", .Key = "AmalyaNo", .JournalColumns = {"QaidID"}}}
    }

    ' -- Journal source tables: every one may host many journals. The column
    ' -- holding the QaidID differs per table, so it is stated explicitly.
    Private Shared ReadOnly JournalSourceCandidates As String()() = New String()() {
        New String() {"TblFatora", "QaidID"},
        New String() {"TblEsal", "QaidID"},
        New String() {"TblFinancialTxn", "QaidID"},
        New String() {"TblGarmetraAmal", "QaidID_GarmetraAmalCost"},
        New String() {"TblGarmetraAmal", "QaidID_GarmetraAmalClose"},
        New String() {"TblItemJardMemo", "QaidID"},
        New String() {"TblPayrollRun", "QaidID"},
        New String() {"TblFixedAssetMovement", "QaidID"},
        New String() {"TblFixedAssetDepRun", "QaidID"},
        New String() {"TblKhedma", "QaidID"},
        New String() {"TblAlamalyat", "QaidID"}
    }

    ''' <summary>
    ''' ProbeLock guards only access to ProbedSchemas, which is keyed by "DataSource|Database". The
    ''' schema query itself runs outside the lock.
    ''' </summary>
    Private Shared ReadOnly ProbeLock As New Object
    Private Shared ReadOnly ProbedSchemas As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Trims and lowercases the name before the lookup. Execute and ReadStoredLevel look up
    ''' identity.Family without this step, so there only an exact lowercase key matches.
    ''' </summary>
    Public Shared Function IsKnownFamily(family As String) As Boolean
        Return family IsNot Nothing AndAlso Families.ContainsKey(family.Trim().ToLowerInvariant())
    End Function

    ''' <summary>
    ''' Any exception from the evaluator counts as a denial and returns False.
    ''' </summary>
    Public Shared Function CanChange() As Boolean
        Try
            Return SilaPermissionEvaluator.Evaluate(ChangePermission, Nothing, False).ExecuteAllowed
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refuses the change when permission is missing. The actor id comes from CurrentActor and may
    ''' be 0, and the clearance comes from SilaDocumentClassification.
    ''' </summary>
    Public Shared Function SetDocumentLevel(identity As VelratoDocumentClassificationIdentity,
                                            newLevel As SilaDocumentClassificationLevel) As VelratoDocumentClassificationChangeResult
        If Not CanChange() Then
            Return Fail("NO_PERMISSION", "لا تملك صلاحية تغيير درجة السرية.")
        End If
        Dim connectionString As String = ""
        Try
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
                connectionString = If(TelvaBexModule.OBJ.SQLconn.ConnectionString, "")
            End If
        Catch ex As Exception
            connectionString = ""
        End Try
        ' An empty or whitespace connection string, or one that could not be read, gives FAILED
        ' before any database work starts.
        If connectionString.Trim() = "" Then
            Return Fail("FAILED", "تعذر الاتصال بقاعدة البيانات. أعد المحاولة.")
        End If
        Return Execute(connectionString, CurrentActor(), SilaDocumentClassification.CurrentClearance(),
                       identity, newLevel, Environment.MachineName)
    End Function

    ''' <summary>
    ''' Entry point that takes every input as a parameter. The UI-facing method calls it, and it can
    ''' also be called directly with an explicit connection string, actor and clearance.
    ''' </summary>
    Public Shared Function Execute(connectionString As String, actor As Long, clearance As SilaDocumentClassificationLevel,
                                   identity As VelratoDocumentClassificationIdentity,
                                   newLevel As SilaDocumentClassificationLevel,
                                   Optional computerName As String = "") As VelratoDocumentClassificationChangeResult
        ' Unsaved documents, a missing identity and unmapped families are all rejected as INVALID.
        If identity Is Nothing OrElse identity.IsNew OrElse Not Families.ContainsKey(identity.Family) Then
            Return Fail("INVALID", "احفظ المستند أولًا، ثم غيّر درجة سريته.")
        End If
        Dim requested As Integer = CInt(newLevel)
        ' Only levels 0, 1 and 2 are valid. Anything outside that range is refused before the
        ' clearance test, which also keeps the CByte conversion below in range.
        If requested < 0 OrElse requested > 2 Then
            Return Fail("INVALID", "درجة السرية غير صالحة.")
        End If
        ' UI is not trust: the server re-checks the target level too.
        If requested > CInt(clearance) Then
            ' For example, clearance 1 with a request for 2 is refused here. The batch repeats the
            ' test on both the old and the final level.
            Return Fail("ABOVE_CLEARANCE", "لا تملك صلاحية هذه الدرجة من السرية.")
        End If

        Dim info As FamilyInfo = Families(identity.Family)
        ' Families that key their rows by sheet need a positive sheet number. Without it the key
        ' filter could match rows from several sheets.
        If info.SheetColumn <> "" AndAlso identity.Sheet <= 0 Then
            Return Fail("INVALID", "تعذر تحديد دفتر المستند. أعد تحميله.")
        End If

        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                ' The level column must exist on the family's own table, otherwise the database
                ' has not been upgraded for this feature.
                Dim schema As HashSet(Of String) = ProbeSchema(con)
                If Not schema.Contains(info.Table & ".DocumentClassification") Then
                    Return Fail("FAILED", "حدّث قاعدة البيانات أولًا (لا يوجد عمود السرية).")
                End If
                ' Every value reaches the batch as a parameter. Only table and column names taken
                ' from the fixed maps are joined into the SQL text.
                Using cmd As New SqlCommand(BuildBatch(identity, info, schema), con)
                    cmd.CommandTimeout = 60
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = identity.DocumentId
                    cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = identity.Sheet
                    cmd.Parameters.Add("@new", SqlDbType.TinyInt).Value = CByte(requested)
                    cmd.Parameters.Add("@clear", SqlDbType.TinyInt).Value = CByte(clearance)
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = actor
                    cmd.Parameters.Add("@pc", SqlDbType.NVarChar, 128).Value = If(String.IsNullOrWhiteSpace(computerName), Environment.MachineName, computerName)
                    ' Date.Now is read once, so the date and time stored in the history come from
                    ' the same instant even near midnight.
                    Dim stamp As Date = Date.Now
                    cmd.Parameters.Add("@date", SqlDbType.DateTime).Value = stamp.Date
                    cmd.Parameters.Add("@time", SqlDbType.Time).Value = stamp.TimeOfDay
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        Do
                            ' The batch may return several result sets. Only the final
                            ' three-column set whose first column is OldLevel carries the outcome.
                            If reader.FieldCount = 3 AndAlso reader.GetName(0) = "OldLevel" AndAlso reader.Read() Then
                                Dim result As New VelratoDocumentClassificationChangeResult With {
                                    .Ok = True,
                                    .Code = "OK",
                                    .OldLevel = SilaDocumentClassification.Parse(reader.GetValue(0)),
                                    .StoredLevel = SilaDocumentClassification.Parse(reader.GetValue(1)),
                                    .FollowersChanged = Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture)
                                }
                                result.Message = SuccessText(result, newLevel)
                                Return result
                            End If
                        Loop While reader.NextResult()
                    End Using
                End Using
            End Using
            ' Reached when the batch finished without returning the outcome row.
            Return Fail("FAILED", "لم تُحفظ درجة السرية. أعد المحاولة.")
        Catch ex As SqlException
            ' Errors raised by THROW in the batch, and lock errors, are turned into specific codes
            ' by FromSql.
            Return FromSql(ex)
        Catch ex As Exception
            Return Fail("FAILED", "لم تُحفظ درجة السرية. أعد المحاولة.")
        End Try
    End Function

    ''' <summary>
    ''' The deferral line, but ONLY when the connected-database path list
    ''' really defers this concrete document. Returns "" otherwise -- the
    ''' change then goes through on both sides, or is refused cleanly by
    ''' the check primitive (no seeded record: no Unit-21 card, so the
    ''' "authority or sending database" branch would be undecidable; no
    ''' answered path: nothing to reopen).
    ''' </summary>
    Public Shared Function BranchReadOnlyReason(identity As VelratoDocumentClassificationIdentity) As String
        ' New or missing documents are never deferred. Any exception inside the body is also
        ' swallowed and gives "".
        If identity Is Nothing OrElse identity.IsNew Then Return ""
        Try
            If Not SilaBranchMode.IsBranchDatabase Then Return ""
            Dim h As SilaBranchHeader
            ' Only these four families have a branch header. In a branch database every other
            ' family always gets the deferral line.
            Select Case identity.Family
                Case "invoice" : h = SilaBranchHeader.Invoice
                Case "receipt" : h = SilaBranchHeader.Receipt
                Case "journal" : h = SilaBranchHeader.Journal
                Case "financialtxn" : h = SilaBranchHeader.FinancialVoucher
                Case Else : Return BranchLaterLine
            End Select
            ' A document seeded into the branch database is deferred.
            If SilaBranchMode.IsBranchDatabase AndAlso
               SilaBranchMode.IsSeededDocument(h, identity.DocumentId, identity.Sheet, Nothing) Then
                Return BranchLaterLine
            End If
            ' A non-empty answered note for the document also defers it.
            If SilaBranchMode.AnsweredNote(h, identity.DocumentId, identity.Sheet) <> "" Then
                Return BranchLaterLine
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Any failure, missing column, missing row or NULL value is read as Normal, so this method
    ''' never throws to its caller.
    ''' </summary>
    Public Shared Function ReadStoredLevel(identity As VelratoDocumentClassificationIdentity) As SilaDocumentClassificationLevel
        If identity Is Nothing OrElse identity.IsNew OrElse Not Families.ContainsKey(identity.Family) Then
            Return SilaDocumentClassificationLevel.Normal
        End If
        Dim info As FamilyInfo = Families(identity.Family)
        Try
            Using con As New SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                con.Open()
                If Not ProbeSchema(con).Contains(info.Table & ".DocumentClassification") Then
                    Return SilaDocumentClassificationLevel.Normal
                End If
                ' The sheet filter is added only when the family has a sheet column and a positive
                ' sheet number is given, which matches the key filter in BuildBatch.
                Dim sql As String = "SELECT TOP(1) ISNULL(DocumentClassification,0) FROM dbo." & info.Table &
                    " WHERE " & info.Key & "=@id" &
                    If(info.SheetColumn <> "" AndAlso identity.Sheet > 0, " AND " & info.SheetColumn & "=@sheet", "")
                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = identity.DocumentId
                    cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = identity.Sheet
                    Dim value As Object = cmd.ExecuteScalar()
                    If value Is Nothing OrElse IsDBNull(value) Then Return SilaDocumentClassificationLevel.Normal
                    Return SilaDocumentClassification.Parse(value)
                End Using
            End Using
        Catch ex As Exception
            Return SilaDocumentClassificationLevel.Normal
        End Try
    End Function

    ''' <summary>
    ''' Produces one batch that runs in a single transaction and returns the outcome row after
    ''' COMMIT. The statement order below is required: the band is collected, the journals' old
    ''' levels are snapshotted, the parent is updated, then the children, then the journals are
    ''' recomputed, the final level is re-read, and the history row is written.
    ''' </summary>
    Friend Shared Function BuildBatch(identity As VelratoDocumentClassificationIdentity,
                                      info As FamilyInfo,
                                      schema As HashSet(Of String)) As String
        ' For example, invoice with sheet 3 gives "FatoraID=@id AND DocumentType=@sheet", while
        ' journal gives "QaidID=@id".
        Dim keyWhere As String = info.Key & "=@id" &
            If(info.SheetColumn <> "" AndAlso identity.Sheet > 0, " AND " & info.SheetColumn & "=@sheet", "")

        Dim sb As New System.Text.StringBuilder()
        ' With XACT_ABORT ON, any THROW or runtime error rolls back the whole transaction. The
        ' 8000 ms lock timeout shows up as error 1222, which FromSql maps to BUSY.
        sb.AppendLine("SET NOCOUNT ON; SET XACT_ABORT ON; SET LOCK_TIMEOUT 8000;")
        ' @floor starts at 0, so when FloorSql returns an empty string the stored level is simply
        ' the requested one.
        sb.AppendLine("DECLARE @old tinyint,@stored tinyint,@floor tinyint=0,@followers int=0,@htype bigint=0,@n int;")
        ' The journal band travels as a table variable so that EVERY
        ' recalculation below reuses the SAME set (the product term is
        ' "journal band", and the level union already runs over many
        ' source tables). Old = pre-change level of a journal,
        ' captured BEFORE any rewrite.
        sb.AppendLine("DECLARE @j TABLE(QaidID bigint PRIMARY KEY, Old tinyint NULL);")
        ' The archive check is the first statement inside the transaction. On an archived database
        ' it aborts before any row is read.
        sb.AppendLine("BEGIN TRAN;")
        ' -- Archive safety, first (the level-change check primitive is
        ' -- the secondary line of defense when journals are involved).
        sb.AppendLine("IF OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblFiscalYearDatabaseState WHERE StateID=1 AND StateCode=2) THROW 51000,N'SILA_CLASSIFY_ARCHIVED',1;")

        ' -- T-F2: history type. The document's own type column is used
        ' -- when the table has it, with the sheet as the fallback.
        ' -- One decision, read right from the rows.
        Dim htypeExpr As String = If(info.HistoryTypeColumn <> "" AndAlso schema.Contains(info.Table & "." & info.HistoryTypeColumn),
            "ISNULL(CONVERT(bigint," & info.HistoryTypeColumn & "),0)",
            "CONVERT(bigint,@sheet)")

        ' -- Old level + the document must really exist (lesson #2).
        sb.AppendLine("SELECT @n=COUNT(*) FROM dbo." & info.Table & " WITH(UPDLOCK,HOLDLOCK) WHERE " & keyWhere & ";")
        ' Zero rows or several rows both end as NOT_FOUND. UPDLOCK with HOLDLOCK keeps the matched
        ' rows locked until COMMIT, so they cannot change between this check and the update.
        sb.AppendLine("IF @n<>1 THROW 51000,N'SILA_CLASSIFY_NOT_FOUND',1;")
        ' @htype is captured here, before any rewrite, and is used only by the history insert at
        ' the end.
        sb.AppendLine("SELECT @old=ISNULL(DocumentClassification,0),@htype=" & htypeExpr & " FROM dbo." & info.Table & " WHERE " & keyWhere & ";")
        ' A document already above the actor's clearance cannot be changed at all, not even
        ' lowered.
        sb.AppendLine("IF @old>@clear THROW 51000,N'SILA_CLASSIFY_ABOVE',1;")

        ' -- Floor: the union of the document's sources (F-F5): a
        ' -- lower level than the sources have is RAISED to that.
        sb.AppendLine(FloorSql(identity, info, schema, keyWhere))
        ' Raises the request to the floor. For example, new 0 with floor 2 stores 2. If clearance
        ' is 1, the next check then throws ABOVE.
        sb.AppendLine("SET @stored=CASE WHEN @new>@floor THEN @new ELSE @floor END;")

        sb.AppendLine("IF @stored>@clear THROW 51000,N'SILA_CLASSIFY_ABOVE',1;")

        ' -- Journal band (T-F4): every journal band whose set this
        ' -- document touches; the journal itself when it is a journal.
        For Each col As String In info.JournalColumns
            ' The NOT EXISTS guard protects the primary key on @j. A work order whose cost and
            ' close columns point to the same journal adds that journal only once.
            If schema.Contains(info.Table & "." & col) Then
                sb.AppendLine("INSERT @j(QaidID) SELECT DISTINCT " & col & " FROM dbo." & info.Table & " WHERE " & keyWhere &
                    " AND ISNULL(" & col & ",0)>0 AND NOT EXISTS(SELECT 1 FROM @j x WHERE x.QaidID=" & col & ");")
            End If
        Next
        ' @j is still empty for a journal, because the journal family has no JournalColumns, so
        ' this insert cannot collide.
        If identity.Family = "journal" Then sb.AppendLine("INSERT @j(QaidID) VALUES(@id);")

        ' -- Children (the admin consents to both). Each statement is
        ' -- split off its own line so the journal band collects the
        ' -- QaidID of the rows the statement actually rewrites.
        Dim children As String() = ChildrenSql(identity, info, schema).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each stmt As String In children
            ' The child journals are collected before the parent update so that their Old snapshot
            ' below covers them too.
            If stmt.StartsWith("INSERT @j", StringComparison.Ordinal) Then sb.AppendLine(stmt)
        Next

        ' -- Before-snapshots of the band's journals, then the parent,
        ' -- then the children, then the whole band (marginal journals
        ' -- included, T-F4) is recomputed.
        If schema.Contains("TblQaidNo.DocumentClassification") Then
            ' Journal ids with no TblQaidNo row keep Old as NULL. The followers count ignores
            ' them.
            sb.AppendLine("UPDATE j SET Old=ISNULL(q.DocumentClassification,0) FROM @j j JOIN dbo.TblQaidNo q ON q.QaidID=j.QaidID;")
        End If
        ' The parent is written before the children because the children's UPDATE lines read the
        ' parent's new level through their source subquery.
        sb.AppendLine("IF @stored<>@old UPDATE dbo." & info.Table & " SET DocumentClassification=@stored WHERE " & keyWhere & ";")
        ' Each child UPDATE stays on one line with its SET @followers+=@@ROWCOUNT, so @@ROWCOUNT
        ' refers to that UPDATE.
        For Each stmt As String In children
            If Not stmt.StartsWith("INSERT @j", StringComparison.Ordinal) Then sb.AppendLine(stmt)
        Next
        ' Runs after the children, because the journal sources include the child rows that were
        ' just rewritten.
        sb.AppendLine(JournalRecomputeSql(schema))
        ' -- Followers = band journals whose level actually moved
        ' -- (a journal document does not count itself).
        If schema.Contains("TblQaidNo.DocumentClassification") Then
            ' Only journals whose level really moved are counted. These are added to the child
            ' rows already counted by the child UPDATE lines.
            sb.AppendLine("SELECT @followers+=COUNT(*) FROM @j j JOIN dbo.TblQaidNo q ON q.QaidID=j.QaidID WHERE j.Old IS NOT NULL AND ISNULL(q.DocumentClassification,0)<>j.Old" &
                If(identity.Family = "journal", " AND j.QaidID<>@id", "") & ";")
        End If

        ' -- Explicit change history (lesson: the level-change
        ' -- operation journal carries the old and the new level).
        sb.AppendLine("SELECT @stored=ISNULL(DocumentClassification,0) FROM dbo." & info.Table & " WHERE " & keyWhere & ";")
        ' @stored was re-read from the row because the recompute can rewrite a journal document
        ' itself. The history row is written only when that final level differs from @old, and
        ' only when the history table exists.
        sb.AppendLine("IF @stored<>@old AND OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NOT NULL INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@htype,@id,N'تغيير السرية',@date,@time,N'من '+CASE @old WHEN 1 THEN N'سري' WHEN 2 THEN N'سري للغاية' ELSE N'عادي' END+N' إلى '+CASE @stored WHEN 1 THEN N'سري' WHEN 2 THEN N'سري للغاية' ELSE N'عادي' END,@user,@pc);")
        sb.AppendLine("COMMIT;")
        ' Runs after COMMIT and is the result set that Execute looks for.
        sb.AppendLine("SELECT @old AS OldLevel,@stored AS StoredLevel,@followers AS Followers;")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns scalar subquery text giving the highest level among a receipt row's sources. The
    ''' value is NULL when no source row matches, which callers wrap in ISNULL(...,0). It returns ""
    ''' when neither source has the required columns.
    ''' </summary>
    Private Shared Function ReceiptSourceLevelSql(rowAlias As String, schema As HashSet(Of String)) As String
        ' original source level of a receipt-form financial memo.
        ' Two sources only: the invoice/password memo (FatoraType +
        ' FatoraID / FatoraMasrofID) and the work-order memo (the
        ' direct GarmetraAmalID + the receipt itself being the work-order
        ' settlement). A receipt owned by work order 0 with a work-order
        ' document type is an ORDINARY receipt, not a memo -- that
        ' companion rule belongs to its own unit and is not built here.
        Dim parts As New List(Of String)
        ' The FatoraMasrofID branch is added only when that column exists, so older schemas still
        ' match through FatoraID alone.
        If schema.Contains("TblFatora.DocumentClassification") AndAlso schema.Contains("TblEsal.FatoraType") Then
            parts.Add("SELECT ISNULL(f.DocumentClassification,0) L FROM dbo.TblFatora f WHERE f.DocumentType=" & rowAlias & ".FatoraType AND ((f.FatoraID=" & rowAlias & ".FatoraID AND " & rowAlias & ".FatoraID>0)" &
                If(schema.Contains("TblEsal.FatoraMasrofID"), " OR (f.FatoraID=" & rowAlias & ".FatoraMasrofID AND " & rowAlias & ".FatoraMasrofID>0)", "") & ")")
        End If
        If schema.Contains("TblGarmetraAmal.DocumentClassification") AndAlso schema.Contains("TblEsal.GarmetraAmalID") Then
            ' Work-order sources count only when the work order's DocumentType is 7777, which
            ' matches the @sheet=7777 test in the work-order children.
            parts.Add("SELECT ISNULL(a.DocumentClassification,0) L FROM dbo.TblGarmetraAmal a WHERE a.GarmetraAmalID=" & rowAlias & ".GarmetraAmalID AND " & rowAlias & ".GarmetraAmalID>0 AND a.DocumentType=7777")
        End If
        If parts.Count = 0 Then Return ""
        ' For example, an invoice source at 1 and a work-order source at 2 give MAX 2.
        Return "(SELECT MAX(L) FROM (" & String.Join(" UNION ALL ", parts) & ") s)"
    End Function

    Private Shared Function FloorSql(identity As VelratoDocumentClassificationIdentity, info As FamilyInfo,
                                     schema As HashSet(Of String), keyWhere As String) As String
        Select Case identity.Family

            ' The receipt's floor is the level of its own sources.
            Case "receipt"
                Dim src As String = ReceiptSourceLevelSql("e", schema)
                If src = "" Then Return ""
                ' The replacement prefixes the alias for the sheet column. For example,
                ' "EsalID=@id AND DocumentType=@sheet" becomes "e.EsalID=@id AND
                ' e.DocumentType=@sheet".
                Return "SELECT @floor=ISNULL(" & src & ",0) FROM dbo.TblEsal e WHERE e." &
                    keyWhere.Replace("EsalID=", "EsalID=").Replace(" AND DocumentType=", " AND e.DocumentType=") & ";"

            ' An invoice cannot fall below the highest count-memo row that points to it. The sheet
            ' filter applies only for a positive sheet.
            Case "invoice"
                If Not schema.Contains("TblItemJardMemo.DocumentClassification") Then Return ""
                ' T-F1/T-F3: the touching count-memo headers. Each is
                ' normalized to its own source journals' union in the
                ' statements that follow (they are recomputed along with
                ' the rest of the band).
                Return "SELECT @floor=ISNULL(MAX(ISNULL(m.DocumentClassification,0)),0) FROM dbo.TblItemJardMemo m WHERE m.FatoraID=@id AND m.FatoraID>0" &
                    If(identity.Sheet > 0, " AND m.SheetID=@sheet", "") & ";"

            Case "journal"
                Dim src As String = JournalSourceUnion(schema)
                If src = "" Then Return ""
                ' A journal's floor is the highest level among every source row that points to it.
                ' With no source rows, ISNULL gives 0.
                Return "SELECT @floor=ISNULL(MAX(L),0) FROM (" & src & ") s WHERE s.QaidID=@id;"

            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the statements that rewrite dependent rows, one per line, as BuildBatch expects.
    ''' Families not listed here return "".
    ''' </summary>
    Private Shared Function ChildrenSql(identity As VelratoDocumentClassificationIdentity, info As FamilyInfo,
                                        schema As HashSet(Of String)) As String
        Dim sb As New System.Text.StringBuilder()
        ' The receipt source expression is built once and reused by both the invoice case and the
        ' work-order case.
        Dim src As String = ReceiptSourceLevelSql("e", schema)
        Select Case identity.Family

            Case "invoice"
                ' the receipt follows the invoice head. The receipt's level
                ' is ALWAYS its source level (never an invented standalone
                ' "اتبع مستند آخر" label). Journal touches are handled by
                ' the invoice journal band above,
                ' the financial/token memos capture it forward when answered.
                If src <> "" AndAlso schema.Contains("TblEsal.DocumentClassification") Then
                    ' Matches receipts linked to this invoice and sheet, either directly or
                    ' through FatoraMasrofID when that column exists.
                    Dim cond As String = "e.FatoraType=@sheet AND (e.FatoraID=@id" & If(schema.Contains("TblEsal.FatoraMasrofID"), " OR e.FatoraMasrofID=@id", "") & ")"
                    ' Without a sheet, the receipt's own FatoraType must match an existing invoice
                    ' with this id.
                    If identity.Sheet <= 0 Then
                        cond = "EXISTS(SELECT 1 FROM dbo.TblFatora f0 WHERE f0.FatoraID=@id AND f0.DocumentType=e.FatoraType) AND (e.FatoraID=@id" & If(schema.Contains("TblEsal.FatoraMasrofID"), " OR e.FatoraMasrofID=@id", "") & ")"
                    End If
                    ' The receipt is set to its source level, not copied from the invoice. The
                    ' invoice was already updated, so the subquery sees its new level.
                    sb.AppendLine("UPDATE e SET DocumentClassification=ISNULL(" & src & ",0) FROM dbo.TblEsal e WHERE " & cond &
                        " AND ISNULL(e.DocumentClassification,0)<>ISNULL(" & src & ",0); SET @followers+=@@ROWCOUNT;")
                    ' Only positive journal ids are collected, and each one only once.
                    sb.AppendLine("INSERT @j(QaidID) SELECT DISTINCT e.QaidID FROM dbo.TblEsal e WHERE " & cond & " AND e.QaidID>0 AND NOT EXISTS(SELECT 1 FROM @j x WHERE x.QaidID=e.QaidID);")
                End If

            Case "workorder"
                ' existing memos follow the work order (GarmetraAmalID is a direct
                ' receipt-to-work-order link, never a predetermined header).
                If src <> "" AndAlso schema.Contains("TblEsal.DocumentClassification") AndAlso schema.Contains("TblEsal.GarmetraAmalID") Then
                    ' Runs only when the document's sheet is 7777 and the id is positive.
                    sb.AppendLine("UPDATE e SET DocumentClassification=ISNULL(" & src & ",0) FROM dbo.TblEsal e WHERE e.GarmetraAmalID=@id AND @id>0 AND @sheet=7777 AND ISNULL(e.DocumentClassification,0)<>ISNULL(" & src & ",0); SET @followers+=@@ROWCOUNT;")
                    sb.AppendLine("INSERT @j(QaidID) SELECT DISTINCT e.QaidID FROM dbo.TblEsal e WHERE e.GarmetraAmalID=@id AND @sheet=7777 AND e.QaidID>0 AND NOT EXISTS(SELECT 1 FROM @j x WHERE x.QaidID=e.QaidID);")
                End If

            Case "countmemo"
                ' the touching invoices are content-adopted; a touching
                ' invoice's own journals then arrive through the journal
                ' band (which must follow the children).
                If schema.Contains("TblFatora.DocumentClassification") AndAlso schema.Contains("TblItemJardMemo.FatoraID") Then
                    ' Each invoice touched by this session is set to the highest level over every
                    ' count-memo row for that invoice and sheet, not just the rows of this
                    ' session.
                    sb.AppendLine("UPDATE f SET DocumentClassification=x.L FROM dbo.TblFatora f JOIN dbo.TblItemJardMemo me ON me.FatoraID=f.FatoraID AND me.SheetID=f.DocumentType AND me.JardSessionID=@id AND me.FatoraID>0 CROSS APPLY(SELECT MAX(ISNULL(m.DocumentClassification,0)) L FROM dbo.TblItemJardMemo m WHERE m.FatoraID=f.FatoraID AND m.SheetID=f.DocumentType) x WHERE ISNULL(f.DocumentClassification,0)<>x.L; SET @followers+=@@ROWCOUNT;")
                    sb.AppendLine("INSERT @j(QaidID) SELECT DISTINCT f.QaidID FROM dbo.TblFatora f JOIN dbo.TblItemJardMemo me ON me.FatoraID=f.FatoraID AND me.SheetID=f.DocumentType AND me.JardSessionID=@id AND me.FatoraID>0 WHERE f.QaidID>0 AND NOT EXISTS(SELECT 1 FROM @j x WHERE x.QaidID=f.QaidID);")
                End If

        End Select
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds a UNION ALL that lists every source row as a pair of journal id and level, using only
    ''' the tables that have both columns. TblGarmetraAmal contributes two arms, one per journal
    ''' column.
    ''' </summary>
    Private Shared Function JournalSourceUnion(schema As HashSet(Of String)) As String
        Dim parts As New List(Of String)
        For Each c As String() In JournalSourceCandidates
            If schema.Contains(c(0) & ".DocumentClassification") AndAlso schema.Contains(c(0) & "." & c(1)) Then
                parts.Add("SELECT " & c(1) & " QaidID,ISNULL(DocumentClassification,0) L FROM dbo." & c(0) & " WHERE " & c(1) & ">0")
            End If
        Next
        Return String.Join(" UNION ALL ", parts)
    End Function

    ''' <summary>
    ''' Sets each band journal to the highest level of its sources. For example, sources at 1 and 2
    ''' give 2. A journal with no remaining source keeps its level, because s.L is NULL.
    ''' </summary>
    Private Shared Function JournalRecomputeSql(schema As HashSet(Of String)) As String
        If Not schema.Contains("TblQaidNo.DocumentClassification") Then Return ""
        Dim src As String = JournalSourceUnion(schema)
        If src = "" Then Return ""
        ' A journal keeps its pre-change level when no source remains
        ' (unpaid invoice, concept password).
        Return "UPDATE q SET DocumentClassification=s.L FROM dbo.TblQaidNo q " &
            "JOIN @j j ON j.QaidID=q.QaidID CROSS APPLY(SELECT MAX(u.L) L FROM (" & src & ") u WHERE u.QaidID=q.QaidID) s " &
            "WHERE s.L IS NOT NULL AND ISNULL(q.DocumentClassification,0)<>s.L;"
    End Function

    ''' <summary>
    ''' Returns the set of "table.column" names for every table this class touches, read from
    ''' sys.tables and sys.columns in the dbo schema.
    ''' </summary>
    Private Shared Function ProbeSchema(con As SqlConnection) As HashSet(Of String)
        Dim key As String = con.DataSource & "|" & con.Database
        SyncLock ProbeLock
            Dim cached As HashSet(Of String) = Nothing
            ' A cached set is reused only if it already has the journal level column. Databases
            ' not yet upgraded are probed again on every call, so the column is picked up as soon
            ' as it is added.
            If ProbedSchemas.TryGetValue(key, cached) AndAlso cached.Contains("TblQaidNo.DocumentClassification") Then Return cached
        End SyncLock
        ' Comparison ignores case, so lookups such as "TblEsal.FatoraType" match whatever case the
        ' catalog uses.
        Dim found As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim tables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each f As FamilyInfo In Families.Values
            tables.Add(f.Table)
        Next
        For Each c As String() In JournalSourceCandidates
            tables.Add(c(0))
        Next
        tables.Add("TblQaidNo")
        tables.Add("TblEsal")
        tables.Add("TblFatora")
        Dim names As New List(Of String)
        For Each t As String In tables
            names.Add("N'" & t.Replace("'", "''") & "'")
        Next
        ' Table names come from the fixed maps, and they are still quoted with doubled apostrophes
        ' as N-literals.
        Using cmd As New SqlCommand("SELECT t.name,c.name FROM sys.tables t JOIN sys.columns c ON c.object_id=t.object_id WHERE t.schema_id=SCHEMA_ID(N'dbo') AND t.name IN (" & String.Join(",", names) & ")", con)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                While dr.Read()
                    found.Add(dr.GetString(0) & "." & dr.GetString(1))
                End While
            End Using
        End Using
        ' Two concurrent probes may both run, and the later one overwrites the cached entry.
        SyncLock ProbeLock
            ProbedSchemas(key) = found
        End SyncLock
        Return found
    End Function

    ''' <summary>
    ''' Builds the success message from the stored level, adding notes when it differs from the
    ''' requested level and when linked documents changed.
    ''' </summary>
    Private Shared Function SuccessText(result As VelratoDocumentClassificationChangeResult,
                                        requested As SilaDocumentClassificationLevel) As String
        Dim text As String = "صار المستند: " & SilaDocumentClassification.Caption(result.StoredLevel)
        ' For example, a request of 0 with a source floor of 2 stores 2 and adds this note.
        If CInt(result.StoredLevel) > CInt(requested) Then
            text &= " (لا ينزل عن درجة المستند الذي جاء منه)"
        End If
        ' This happens for a journal. For example, a request of 2 with sources at most 1 gives
        ' floor 1, the journal is stored as 2, the recompute then sets it to 1, and the re-read
        ' returns 1.
        If CInt(result.StoredLevel) < CInt(requested) Then
            text &= " (درجته تتبع المستند الذي جاء منه)"
        End If
        If result.FollowersChanged > 0 Then
            text &= "، ومعه " & result.FollowersChanged.ToString(CultureInfo.InvariantCulture) & " مستند مرتبط"
        End If
        Return text & "."
    End Function

    ''' <summary>
    ''' Matches the THROW marker text in the message first, and falls back to the error number.
    ''' </summary>
    Private Shared Function FromSql(ex As SqlException) As VelratoDocumentClassificationChangeResult
        Dim message As String = If(ex.Message, "")
        If message.Contains("SILA_CLASSIFY_ARCHIVED") Then
            Return Fail("ARCHIVED", "هذه سنة مؤرشفة؛ لا تتغير سرية مستنداتها.")
        End If
        If message.Contains("SILA_CLASSIFY_NOT_FOUND") Then
            Return Fail("NOT_FOUND", "لم يُعثر على المستند. أعد تحميله.")
        End If
        If message.Contains("SILA_CLASSIFY_ABOVE") Then
            Return Fail("ABOVE_CLEARANCE", "لا تملك صلاحية هذه الدرجة من السرية.")
        End If
        ' These are the well-known SQL Server numbers for lock timeout (1222, from SET
        ' LOCK_TIMEOUT) and deadlock victim (1205), plus -2 for a client command timeout
        ' (CommandTimeout 60).
        If ex.Number = 1222 OrElse ex.Number = 1205 OrElse ex.Number = -2 Then
            Return Fail("BUSY", "المستند مشغول الآن عند مستخدم آخر. أعد المحاولة بعد لحظة.")
        End If
        ' These two numbers get their own FAILED message.
        If ex.Number = 51279 OrElse ex.Number = 51071 Then
            Return Fail("FAILED", "هذا المستند محمي من التعديل؛ لم تتغير سريته. حدّث البرنامج ثم أعد المحاولة.")
        End If
        Return Fail("FAILED", "لم تُحفظ درجة السرية. أعد المحاولة.")
    End Function

    ''' <summary>
    ''' Only Ok, Code and Message are set. The level fields and FollowersChanged keep their
    ''' defaults.
    ''' </summary>
    Private Shared Function Fail(code As String, message As String) As VelratoDocumentClassificationChangeResult
        Return New VelratoDocumentClassificationChangeResult With {.Ok = False, .Code = code, .Message = message}
    End Function

    ''' <summary>
    ''' Turns the current user into a number. A missing context, an exception or a non-numeric value
    ''' gives 0, which is then recorded as UserNo in the change history.
    ''' </summary>
    Private Shared Function CurrentActor() As Long
        Try
            Dim value As Long
            ' Parsing with NumberStyles.Integer and the invariant culture accepts plain integer
            ' text only.
            If Long.TryParse(Convert.ToString(SilaExecutionUserContext.Current.User, CultureInfo.InvariantCulture),
                             NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                Return value
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function
End Class
