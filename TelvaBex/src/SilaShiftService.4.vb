' Turns the per-account totals from a shift close into journal entries and supports that step with
' lookups. GetShiftSettlementMetadata checks in one query whether each requested settlement tree
' lies under the cash or bank root, and FindShiftSettlementMetadata finds a row's result in that
' table. BranchCloseNumbering can choose a journal sheet and reserve one document number per
' account under a "Type|TreeID" key, which CarriedSettlementNumber reads back with the same key.
' BuildSettlementSql writes a guarded T-SQL block per account, building each journal line through
' BuildQaidLineSql. RefreshSettlementTreeBalances then recomputes balances for the journals that
' were saved.
Imports System.Globalization
Imports System.Text

Partial Public Module SilaShiftService

    ''' <summary>
    ''' Returns a table with AccountType, SourceTreeID, SettlementTreeID, SettlementTreeName and
    ''' IsValid. For null input, for input with no settlement trees, or on any failure, that table
    ''' is the empty one built here; otherwise it is the query result, which has the same column
    ''' names.
    ''' </summary>
    Private Function GetShiftSettlementMetadata(accountRows As DataTable) As DataTable
        Dim metadata As New DataTable("ShiftSettlementMetadata")
        metadata.Columns.Add("AccountType", GetType(String))
        metadata.Columns.Add("SourceTreeID", GetType(Long))
        metadata.Columns.Add("SettlementTreeID", GetType(Long))
        metadata.Columns.Add("SettlementTreeName", GetType(String))
        metadata.Columns.Add("IsValid", GetType(Integer))

        If accountRows Is Nothing Then Return metadata

        Try
            Dim requestedSql As New List(Of String)
            ' Duplicate requests are skipped, and the account type is compared ignoring case, so
            ' "Cash|15|40" and "cash|15|40" produce one SELECT row.
            Dim requested As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each dr As DataRow In accountRows.Rows
                Dim accountType As String = Convert.ToString(dr("AccountType"))
                Dim sourceTreeID As Long = CLng(OBJ.ToDec(dr("TreeID")))
                Dim settlementTreeID As Long = If(dr.Table.Columns.Contains("SettlementTreeID"), CLng(OBJ.ToDec(dr("SettlementTreeID"))), 0L)
                ' Rows without a settlement tree produce no request, so
                ' FindShiftSettlementMetadata returns Nothing for them.
                If settlementTreeID <> 0 Then
                    Dim key As String = accountType & "|" & sourceTreeID.ToString() & "|" & settlementTreeID.ToString()
                    If requested.Add(key) Then
                        ' Each request becomes a one-row literal SELECT; these are joined with
                        ' UNION ALL into the Requested CTE below.
                        requestedSql.Add("SELECT N'" & SqlText(accountType) & "' AS AccountType, " & SqlNumber(sourceTreeID) & " AS SourceTreeID, " & SqlNumber(settlementTreeID) & " AS SettlementTreeID")
                    End If
                End If
            Next
            If requestedSql.Count = 0 Then Return metadata

            Dim cashRootTreeID As Long = GetSystemTreeID("TreeID_Khazena")
            Dim bankRootTreeID As Long = GetSystemTreeID("TreeID_Bank")
            ' The recursive CTEs collect each root and all of its descendants through
            ' TreeParentID. IsValid is 0 when the settlement equals the source, and 1 only when
            ' the settlement lies in the scope that matches the type. For example, Cash with
            ' source 15 and settlement 40 under the cash root gives 1, while Bank with the same 40
            ' gives 0. The LEFT JOIN and ISNULL give an empty name when the tree is missing, and
            ' MAXRECURSION raises the depth limit above the server default of 100.
            Dim sql As String = "
;WITH CashScope AS (
    SELECT TreeID FROM TblTree WHERE TreeID=" & SqlNumber(cashRootTreeID) & "
    UNION ALL
    SELECT c.TreeID FROM TblTree c JOIN CashScope p ON c.TreeParentID=p.TreeID
),
BankScope AS (
    SELECT TreeID FROM TblTree WHERE TreeID=" & SqlNumber(bankRootTreeID) & "
    UNION ALL
    SELECT c.TreeID FROM TblTree c JOIN BankScope p ON c.TreeParentID=p.TreeID
),
Requested AS (
    " & String.Join(vbCrLf & "    UNION ALL" & vbCrLf & "    ", requestedSql.ToArray()) & "
)
SELECT r.AccountType,
       r.SourceTreeID,
       r.SettlementTreeID,
       ISNULL(t.TreeNum + N'-' + t.TreeName,N'') AS SettlementTreeName,
       CASE
           WHEN r.SourceTreeID=r.SettlementTreeID THEN 0
           WHEN r.AccountType=N'Cash' AND EXISTS (SELECT 1 FROM CashScope c WHERE c.TreeID=r.SettlementTreeID) THEN 1
           WHEN r.AccountType=N'Bank' AND EXISTS (SELECT 1 FROM BankScope b WHERE b.TreeID=r.SettlementTreeID) THEN 1
           ELSE 0
       END AS IsValid
FROM Requested r
LEFT JOIN TblTree t ON t.TreeID=r.SettlementTreeID
OPTION (MAXRECURSION 32767)"

            Dim fetched As DataTable = OBJ.GetDataTable(sql)
            If fetched Is Nothing Then Return metadata
            Return fetched
        Catch ex As Exception
            ' The error is only traced, so the caller gets the same empty table as when nothing
            ' was requested.
            Trace.WriteLine("Shift settlement metadata failed. " & ex.ToString())
            Return metadata
        End Try
    End Function

    ''' <summary>
    ''' Scans the rows in order, matching the type ignoring case as the request set does, and
    ''' returns the first row that matches all three keys, or Nothing.
    ''' </summary>
    Private Function FindShiftSettlementMetadata(metadata As DataTable, accountType As String, sourceTreeID As Long, settlementTreeID As Long) As DataRow
        If metadata Is Nothing Then Return Nothing
        For Each dr As DataRow In metadata.Rows
            If String.Equals(Convert.ToString(dr("AccountType")), accountType, StringComparison.OrdinalIgnoreCase) AndAlso
               CLng(OBJ.ToDec(dr("SourceTreeID"))) = sourceTreeID AndAlso
               CLng(OBJ.ToDec(dr("SettlementTreeID"))) = settlementTreeID Then
                Return dr
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 0 when the system tree row is missing, lacks the column, or holds a value that fails
    ''' conversion.
    ''' </summary>
    Private Function GetSystemTreeID(columnName As String) As Long
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then
                Return CLng(OBJ.ToDec(TreeDr(columnName)))
            End If
        Catch
        End Try
        Return 0L
    End Function

    ''' <summary>
    ''' Falls back to 0 under the same conditions as GetSystemTreeID, here applied to the user row's
    ''' TreeCostID.
    ''' </summary>
    Private Function GetUserTreeCostID() As Long
        Try
            If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") Then
                Return CLng(OBJ.ToDec(UserDr("TreeCostID")))
            End If
        Catch
        End Try
        Return 0L
    End Function

    ''' <summary>
    ''' The stored value may carry a percent sign; for example "2.5%" becomes 2.5. The result is 0
    ''' when the value is absent or fails conversion.
    ''' </summary>
    Private Function GetCardMasrofPercent() As Decimal
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("CardMasrofNisba") Then
                Return CDec(OBJ.ToDec(Convert.ToString(ProgDr("CardMasrofNisba")).Replace("%", "")))
            End If
        Catch
        End Try
        Return 0D
    End Function

    Private Function CarriedSettlementNumber(carriedNumbers As IDictionary(Of String, String), accountType As String, sourceTreeID As Long) As String
        If carriedNumbers Is Nothing Then Return Nothing
        ' Any type other than exactly "Bank" (case-sensitive) maps to "Cash", which matches how
        ' BranchCloseNumbering builds its keys; for example ("Bank", 12) gives "Bank|12".
        Dim key As String = If(accountType = "Bank", "Bank", "Cash") & "|" & sourceTreeID.ToString(CultureInfo.InvariantCulture)
        Dim documentNo As String = Nothing
        If carriedNumbers.TryGetValue(key, documentNo) Then Return documentNo
        Return Nothing
    End Function

    ''' <summary>
    ''' Both ByRef arguments are assigned only at the end, so they stay unchanged when there is no
    ''' branch row, no sheet is found, or anything throws. carriedNumbers is replaced only if at
    ''' least one number was reserved.
    ''' </summary>
    Private Sub BranchCloseNumbering(accountRows As DataTable, ByRef journalSheetId As Long, ByRef carriedNumbers As IDictionary(Of String, String))
        Try
            Dim br As VelratoBranchServerRow = SilaBranchMode.Row
            If br Is Nothing OrElse br.BranchID <= 0 Then Return
            Using conn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                conn.Open()
                Dim sheetId As Long = 0L
                ' The COL_LENGTH check runs the branch-filtered query only when TblSheet has a
                ' BranchID column. Wrapping it in sp_executesql lets the batch compile on schemas
                ' without that column, and in that case no value comes back.
                Using cmd As New SqlClient.SqlCommand(
                    "IF COL_LENGTH(N'dbo.TblSheet', N'BranchID') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND BranchID=@b ORDER BY SheetID', N'@b bigint', @b=@b",
                    conn)
                    cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = br.BranchID
                    Dim sv As Object = cmd.ExecuteScalar()
                    If sv IsNot Nothing AndAlso Not IsDBNull(sv) Then
                        sheetId = Convert.ToInt64(sv, CultureInfo.InvariantCulture)
                    End If
                End Using
                ' Falls back to the lowest non-deleted DocumentType 11 sheet, which is the same
                ' rule BuildSettlementSql uses when it picks its own sheet.
                If sheetId <= 0 Then
                    Using cmd As New SqlClient.SqlCommand("SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 ORDER BY SheetID", conn)
                        Dim sv As Object = cmd.ExecuteScalar()
                        If sv IsNot Nothing AndAlso Not IsDBNull(sv) Then
                            sheetId = Convert.ToInt64(sv, CultureInfo.InvariantCulture)
                        End If
                    End Using
                End If
                If sheetId <= 0 Then Return

                Dim seededNumbers As New Dictionary(Of String, String)(StringComparer.Ordinal)
                ' Numbers are reserved only when the connection reports a branch or the sheet's
                ' numbering settings are enabled.
                If SilaBranchNumbering.BranchIdOf(conn) > 0 OrElse VelratoDocumentNumbering.ReadSettings(conn, Nothing, sheetId).Enabled Then
                    For Each dr As DataRow In accountRows.Rows
                        Dim settlementTreeID As Long = If(dr.Table.Columns.Contains("SettlementTreeID"), CLng(OBJ.ToDec(dr("SettlementTreeID"))), 0L)
                        ' A row gets a number only if it will post something: a nonzero actual
                        ' amount with a settlement tree, or a nonzero difference. This is the same
                        ' shape as the early return in BuildSettlementSql.
                        If Not ((OBJ.ToDec(dr("ActualAmount")) <> 0 AndAlso settlementTreeID <> 0) OrElse OBJ.ToDec(dr("DifferenceAmount")) <> 0) Then Continue For
                        Dim docNo As String = VelratoDocumentNumbering.TryAllocate(conn, Nothing, sheetId, Date.Today)
                        ' The first empty allocation stops the loop, so later accounts have no
                        ' carried number and take whatever numbering BuildSettlementSql applies.
                        If String.IsNullOrWhiteSpace(docNo) Then Exit For
                        Dim accountType As String = If(Convert.ToString(dr("AccountType")) = "Bank", "Bank", "Cash")
                        Dim sourceTreeID As Long = CLng(OBJ.ToDec(dr("TreeID")))
                        seededNumbers(accountType & "|" & sourceTreeID.ToString(CultureInfo.InvariantCulture)) = docNo
                    Next
                End If

                journalSheetId = sheetId
                If seededNumbers.Count > 0 Then carriedNumbers = seededNumbers
            End Using
        Catch ex As Exception
            Trace.WriteLine("Shift close branch book: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when there is neither a transfer nor a difference. The block runs only while
    ''' @&lt;prefix&gt;SettlementQaidID is 0, so the enclosing batch must declare that variable, and
    ''' the shared variables if they are passed. The block sets it to the new TblQaidNo identity.
    ''' The prefix keeps the variables of several accounts apart in one batch.
    ''' </summary>
    Private Function BuildSettlementSql(prefix As String, title As String, shiftID As Long, sourceTreeID As Long, incomeTreeID As Long, delivered As Decimal, difference As Decimal, isBank As Boolean, closeNote As String, Optional sharedQaidSheetVariable As String = "", Optional sharedNextDocumentNoVariable As String = "", Optional shiftNoDisplay As String = "", Optional carriedDocumentNo As String = Nothing) As String
        Dim hasTransfer As Object = OBJ.ToDec(delivered) <> 0 AndAlso OBJ.ToDec(incomeTreeID) <> 0
        If hasTransfer = False AndAlso OBJ.ToDec(difference) = 0 Then Return ""

        ' The signed difference is split into two non-negative amounts; for example, -7.5 gives a
        ' deficit of 7.5 and an increase of 0.
        Dim increaseAmount As Decimal = If(difference > 0D, difference, 0D)
        Dim deficitAmount As Decimal = If(difference < 0D, Math.Abs(difference), 0D)
        Dim cardExpenseAmount As Decimal = 0D
        Dim cardExpenseTreeID As Long = 0L
        ' A card expense applies only to bank transfers with a configured expense tree. For
        ' example, 1000 delivered at 2.5% gives 25.000 on the expense line and 975.000 on the
        ' settlement line.
        If isBank AndAlso hasTransfer Then
            cardExpenseTreeID = GetSystemTreeID("TreeID_CardMasrof")
            If cardExpenseTreeID <> 0L Then
                cardExpenseAmount = Math.Round((OBJ.ToDec(delivered) * GetCardMasrofPercent()) / 100D, 3)
            End If
        End If
        Dim incomeSettlementAmount As Decimal = delivered - cardExpenseAmount
        Dim ajezFaiedTreeID As Long = CLng(OBJ.ToDec(GetAjezFaiedTreeID()))
        Dim treeCostID As Long = GetUserTreeCostID()
        Dim currID As Object = OBJ.ToDec(SysCurrID)
        ' A system currency of 0 is replaced by 1.
        If currID = 0 Then currID = 1

        ' A non-blank shiftNoDisplay takes precedence over GetShiftNo. shiftNoDisplay and
        ' closeNote must not be Nothing, because Trim is called on them.
        Dim shiftNo As String = SqlText(If(shiftNoDisplay.Trim() <> "", shiftNoDisplay, GetShiftNo(shiftID)))
        Dim note As String = SqlText(title & " آلي من إقفال وردية رقم " & shiftNo & If(closeNote.Trim() <> "", " - " & closeNote.Trim(), ""))
        ' Shared numbering needs both variable names. Without them, the block declares its own
        ' sheet variable, selects the sheet, and raises an error if there is none.
        Dim useSharedNumbering As Boolean = sharedQaidSheetVariable.Trim() <> "" AndAlso sharedNextDocumentNoVariable.Trim() <> ""
        Dim qaidSheetVariable As String = If(useSharedNumbering, sharedQaidSheetVariable, "@" & prefix & "QaidSheetID")
        Dim sql As New StringBuilder
        sql.AppendLine("IF @" & prefix & "SettlementQaidID=0")
        sql.AppendLine("BEGIN")
        sql.AppendLine("DECLARE @" & prefix & "QaidMalyID bigint")
        sql.AppendLine("DECLARE @" & prefix & "DocumentNo nvarchar(50)")
        If useSharedNumbering = False Then
            sql.AppendLine("DECLARE @" & prefix & "QaidSheetID bigint")
            sql.AppendLine("SELECT TOP(1) @" & prefix & "QaidSheetID=SheetID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 ORDER BY SheetID")
            sql.AppendLine("IF ISNULL(@" & prefix & "QaidSheetID,0)=0 RAISERROR(N'لا يوجد دفتر قيد مالي لإنشاء تسوية الوردية.', 16, 1)")
        End If
        ' The TblQaidMalyNo identity becomes the DocumentID of both the header and every line.
        sql.AppendLine("INSERT INTO TblQaidMalyNo (SaveUser) VALUES (" & SqlNumber(User) & ")")
        sql.AppendLine("SET @" & prefix & "QaidMalyID=SCOPE_IDENTITY()")
        ' A carried number wins, then the shared counter, which is read and then incremented so
        ' the next account gets the next value. Otherwise the block takes the largest purely
        ' numeric DocumentNo in the sheet plus one; for example "7", "12" and "A3" give 13.
        If useSharedNumbering AndAlso Not String.IsNullOrWhiteSpace(carriedDocumentNo) Then
            sql.AppendLine("SET @" & prefix & "DocumentNo=N'" & SqlText(carriedDocumentNo.Trim()) & "'")
        ElseIf useSharedNumbering Then
            sql.AppendLine("SET @" & prefix & "DocumentNo=CONVERT(nvarchar(50), " & sharedNextDocumentNoVariable & ")")
            sql.AppendLine("SET " & sharedNextDocumentNoVariable & "=" & sharedNextDocumentNoVariable & "+1")
        Else
            Dim allocateSql As String = "SELECT @" & prefix & "DocumentNo=CONVERT(nvarchar(50), ISNULL(MAX(CASE WHEN LTRIM(RTRIM(DocumentNo))<>'' AND LTRIM(RTRIM(DocumentNo)) NOT LIKE '%[^0-9]%' THEN CONVERT(bigint, LTRIM(RTRIM(DocumentNo))) ELSE 0 END),0)+1) FROM TblQaidNo WHERE DocumentType=@" & prefix & "QaidSheetID"
            sql.AppendLine(allocateSql)
        End If

        ' The document and save dates come from the client clock through Now, not from the server.
        Dim qaidNumberSql As String = "INSERT INTO TblQaidNo (DocumentNo, DocumentType, DocumentID, DocumentDate, SaveUser, QaidNote, SaveDate, SaveTime, Del, DocumentWait, QaidDon, IsQaidFirst, ShiftID) VALUES (@" & prefix & "DocumentNo, " & qaidSheetVariable & ", @" & prefix & "QaidMalyID, '" & Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "', " & SqlNumber(User) & ", N'" & note & "', '" & Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "', '" & Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture) & "', 0, 0, 0, 0, " & SqlNumber(shiftID) & ")"
        sql.AppendLine(qaidNumberSql)
        sql.AppendLine("SET @" & prefix & "SettlementQaidID=SCOPE_IDENTITY()")
        ' The transfer moves the delivered amount out of the source account (da) and into the
        ' settlement and card-expense accounts (ma). The two sides always total the same, since
        ' 975 + 25 = 1000.
        If hasTransfer Then
            sql.AppendLine(BuildQaidLineSql(prefix, sourceTreeID, 0D, delivered, treeCostID, CDec(currID), title & " - مسلّم", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
            If incomeSettlementAmount <> 0D Then
                sql.AppendLine(BuildQaidLineSql(prefix, incomeTreeID, incomeSettlementAmount, 0D, treeCostID, CDec(currID), title & " - حساب التسوية", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
            End If
            If cardExpenseAmount <> 0D Then
                sql.AppendLine(BuildQaidLineSql(prefix, cardExpenseTreeID, cardExpenseAmount, 0D, treeCostID, CDec(currID), title & " - مصروف بطاقة", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
            End If
        End If
        ' An increase adds ma to the source and da to the tree from GetAjezFaiedTreeID; a deficit
        ' writes the mirror pair, so each pair balances.
        If increaseAmount <> 0D Then
            sql.AppendLine(BuildQaidLineSql(prefix, sourceTreeID, increaseAmount, 0D, treeCostID, CDec(currID), title & " - زيادة", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
            sql.AppendLine(BuildQaidLineSql(prefix, ajezFaiedTreeID, 0D, increaseAmount, treeCostID, CDec(currID), title & " - زيادة", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
        End If
        If deficitAmount <> 0D Then
            sql.AppendLine(BuildQaidLineSql(prefix, ajezFaiedTreeID, deficitAmount, 0D, treeCostID, CDec(currID), title & " - عجز", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
            sql.AppendLine(BuildQaidLineSql(prefix, sourceTreeID, 0D, deficitAmount, treeCostID, CDec(currID), title & " - عجز", qaidSheetVariable, "@" & prefix & "QaidMalyID"))
        End If
        sql.AppendLine("END")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' The currency columns repeat ma and da with rates of 1. The line links to the header through
    ''' @&lt;prefix&gt;SettlementQaidID, so this SQL is valid only inside the block that
    ''' BuildSettlementSql generates.
    ''' </summary>
    Private Function BuildQaidLineSql(prefix As String, treeID As Long, ma As Decimal, da As Decimal, treeCostID As Long, currID As Decimal, note As String, documentTypeVariable As String, documentIDVariable As String) As String
        Return "INSERT INTO TblQaid (QaidID, DocumentType, DocumentID, TreeID, TreeCostID, GarmetraAmalID, GarmetraAmalHarakaType, ma, da, Currma, Currda, Del, CurrID, CurrSarf, CurrCost, DocumentWait, Note) VALUES (@" & prefix & "SettlementQaidID, " & documentTypeVariable & ", " & documentIDVariable & ", " & SqlNumber(treeID) & ", " & SqlNumber(treeCostID) & ", 0, 0, " & SqlNumber(ma) & ", " & SqlNumber(da) & ", " & SqlNumber(ma) & ", " & SqlNumber(da) & ", 0, " & SqlNumber(currID) & ", 1, 1, 0, N'" & SqlText(note) & "')"
    End Function

    ''' <summary>
    ''' Recomputes balances for the cash and bank settlement IDs stored on the shift row and for
    ''' each distinct per-account settlement ID. Zero IDs are skipped, and errors are swallowed.
    ''' </summary>
    Private Sub RefreshSettlementTreeBalances(shiftID As Long)
        Try
            Dim shiftDr As DataRow = GetShiftRow(shiftID)
            If shiftDr Is Nothing Then Return
            If shiftDr.Table.Columns.Contains("CashSettlementQaidID") AndAlso OBJ.ToDec(shiftDr("CashSettlementQaidID")) <> 0 Then
                SetTreeMelsavelByQaid(CLng(OBJ.ToDec(shiftDr("CashSettlementQaidID"))))
            End If
            If shiftDr.Table.Columns.Contains("BankSettlementQaidID") AndAlso OBJ.ToDec(shiftDr("BankSettlementQaidID")) <> 0 Then
                SetTreeMelsavelByQaid(CLng(OBJ.ToDec(shiftDr("BankSettlementQaidID"))))
            End If
            Dim settlementDt As DataTable = OBJ.GetDataTable("SELECT DISTINCT SettlementQaidID FROM TblUserShiftAccountClose WHERE ShiftID=" & OBJ.ToDec(shiftID) & " AND ISNULL(SettlementQaidID,0)<>0")
            If settlementDt IsNot Nothing Then
                For Each dr As DataRow In settlementDt.Rows
                    SetTreeMelsavelByQaid(CLng(OBJ.ToDec(dr("SettlementQaidID"))))
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes for use inside N'...' literals and returns "" for Nothing or DBNull.
    ''' </summary>
    Public Function SqlText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Formats with the invariant culture, without grouping, and drops trailing zeros; for example
    ''' 975.000 gives "975" and 2.50 gives "2.5".
    ''' </summary>
    Private Function SqlNumber(value As Object) As String
        Return CDec(OBJ.ToDec(value)).ToString("0.############################", CultureInfo.InvariantCulture)
    End Function

End Module
