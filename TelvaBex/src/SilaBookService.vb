' Clones book rows in dbo.TblSheet, gives each copy its own numbering table, moves books between
' branches, and plans which unbranched books can be moved to the main branch. Both CloneBook
' overloads and AssignBooksToBranch take the same exclusive application lock inside a serializable
' transaction, so clones and branch assignments run one at a time. NameWithBranch is the single
' naming rule, used both when planning and when assigning. The private Scalar and Exec helpers run
' every parameterised statement. Permission and branch caches are invalidated only after a
' successful commit.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaBookService
    Private Sub New()
    End Sub

#Region "Book service"

    Public Const BranchNameSeparator As String = " - "

    ''' <summary>
    ''' Maps a document type to the base name of its numbering table and sets identityColumn to that
    ''' table's identity column. The column defaults to FatoraID and is overridden to EsalID,
    ''' QaidMalyID or FinancialTxnID where a case sets it. For example, type 8 yields TblEsalQabdNo
    ''' with EsalID. An unmapped type, including 22 and 23, returns Nothing and also sets
    ''' identityColumn to Nothing, so callers must check the return value before using either.
    ''' </summary>
    Public Shared Function NumberingTableBase(documentType As Integer, ByRef identityColumn As String) As String
        identityColumn = "FatoraID"
        Select Case documentType
            Case 1 : Return "TblFatoraPayNo"
            Case 2 : Return "TblFatoraShraNo"
            Case 3 : Return "TblFatoraReturnPayNo"
            Case 4 : Return "TblFatoraReturnShraNo"
            Case 5 : Return "TblFatoraTempPayNo"
            Case 6 : Return "TblFatoraFirstNo"
            Case 7 : Return "TblFatoraJardNo"
            Case 10 : Return "TblFatoraStoreNo"
            Case 13 : Return "TblFatoraTempShraNo"
            Case 14 : Return "TblFatoraEntajNo"
            Case 15 : Return "TblFatoraSarfNo"
            Case 16 : Return "TblFatoraEstelamNo"
            Case 17 : Return "TblFatoraGarmetraPayNo"
            Case 18 : Return "TblFatoraGarmetraShraNo"
            Case 24 : Return "TblFatoraJardMemoNo"
            Case 26 : Return "TblFatoraRfqNo"
            Case 8 : identityColumn = "EsalID" : Return "TblEsalQabdNo"
            Case 9 : identityColumn = "EsalID" : Return "TblEsalSarfNo"
            Case 12 : identityColumn = "EsalID" : Return "TblEsalTahweelNo"
            Case 19 : identityColumn = "EsalID" : Return "TblCurrencyEsalShraNo"
            Case 20 : identityColumn = "EsalID" : Return "TblCurrencyEsalPayNo"
            Case 21 : identityColumn = "EsalID" : Return "TblEsalHajezNo"
            Case 11 : identityColumn = "QaidMalyID" : Return "TblQaidMalyNo"
            ' الحركات المالية لها جدول ترقيم منفصل.
            Case 25 : identityColumn = "FinancialTxnID" : Return "TblFinancialTxnNo"
            Case Else
                identityColumn = Nothing
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Standalone entry point that owns its connection and serializable transaction and passes no
    ''' extra groups. If the inner clone throws, the transaction is disposed without a commit and
    ''' rolls back, and the permission cache is left untouched.
    ''' </summary>
    Public Shared Function CloneBook(
        connectionString As String,
        sourceSheetId As Long,
        newName As String,
        columnValues As IDictionary(Of String, Object),
        actor As Long) As CloneResult

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim result = CloneBook(cn, tx, sourceSheetId, newName, columnValues, actor, Nothing)
                tx.Commit()
                ' Invalidation comes after Commit so the permission evaluator reloads only links
                ' that are actually persisted.
                SilaPermissionEvaluator.Invalidate()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Clones within a caller-owned connection and transaction; the caller must commit. A
    ''' transaction is required because the application lock below is owned by the transaction and
    ''' is released only when that transaction ends.
    ''' </summary>
    Public Shared Function CloneBook(
        connection As SqlConnection,
        transaction As SqlTransaction,
        sourceSheetId As Long,
        newName As String,
        columnValues As IDictionary(Of String, Object),
        actor As Long,
        extraGroups As IEnumerable(Of Long)) As CloneResult

        ' The name is trimmed before every check. The 200-character limit matches the
        ' NVarChar(200) @name parameter used in the insert.
        Dim boxedName = (If(newName, "")).Trim()
        If boxedName = "" Then Throw New InvalidOperationException("اكتب اسم الدفتر الجديد.")
        If boxedName.Length > 200 Then Throw New InvalidOperationException("اسم الدفتر أطول من المسموح.")
        ' sp_getapplock returns a negative code when it cannot get the lock within 15 seconds.
        ' That code is turned into error 51121, which aborts the clone.
        Exec(connection, transaction,
             "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='Sila:BookClone',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51121,'BOOK_CLONE_BUSY',1;")

        ' نوع الدفتر يُؤخذ من المصدر نفسه؛ لا ننشئ إلا دفتراً من نوع المصدر.
        Dim srcType = Scalar(connection, transaction,
                             "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@s AND ISNULL(Del,0)=0", "@s", sourceSheetId)
        ' Scalar maps a missing row to DBNull, so this rejects a source that does not exist or
        ' whose Del is set.
        If srcType Is Nothing OrElse IsDBNull(srcType) Then Throw New InvalidOperationException("الدفتر المصدر غير موجود أو محذوف.")
        Dim documentType = Convert.ToInt32(srcType, CultureInfo.InvariantCulture)
        ' The duplicate check counts every row whose Del is not 1, including rows where Del is
        ' NULL, so a new name clashes with any live book.
        If Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetName=@n AND ISNULL(Del,0)<>1", "@n", boxedName), CultureInfo.InvariantCulture) > 0 Then
            Throw New InvalidOperationException("يوجد دفتر باسم «" & boxedName & "»؛ اختر اسمًا آخر.")
        End If

        ' نسخ صف دفتر المصدر؛ الاسم وبقية الأعمدة المسموحة تُعيَّن من القيم المعطاة.
        Dim columns As New List(Of String)
        ' Collects only the columns an INSERT can accept: identity, computed and rowversion
        ' columns are skipped. Ordering by column_id keeps the column list and the select list
        ' aligned position by position.
        Using r = NewCommand(connection, transaction,
                             "SELECT c.name FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id " &
                             "WHERE c.object_id=OBJECT_ID(N'dbo.TblSheet') AND c.is_identity=0 AND c.is_computed=0 " &
                             "AND t.name NOT IN('timestamp','rowversion') ORDER BY c.column_id").ExecuteReader()
            While r.Read() : columns.Add(r.GetString(0)) : End While
        End Using
        ' A case-insensitive set of the real column names, used to drop caller keys that do not
        ' match a column.
        Dim real As New HashSet(Of String)(columns, StringComparer.OrdinalIgnoreCase)
        ' Maps a column to the SQL expression that replaces the source value. These entries give
        ' the copy its new name, clear the numbering and edit/delete audit fields, and stamp the
        ' actor and the current date and time. Entries for columns the table lacks are ignored
        ' because the select list is built only from the columns list.
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"SheetName", "@name"}, {"TblNoName", "NULL"}, {"Del", "0"},
            {"SaveUser", "@user"}, {"SaveDate", "CONVERT(date,SYSDATETIME())"}, {"SaveTime", "CONVERT(time(7),SYSDATETIME())"},
            {"EditUser", "NULL"}, {"EditDate", "NULL"}, {"EditTime", "NULL"},
            {"DeleteUser", "NULL"}, {"DeleteDate", "NULL"}, {"DeleteTime", "NULL"},
            {"NumberPrefix", "NULL"}, {"NextNumber", "NULL"}, {"NumberYear", "NULL"}}
        Dim params As New List(Of SqlParameter) From {
            New SqlParameter("@name", SqlDbType.NVarChar, 200) With {.Value = boxedName},
            New SqlParameter("@user", SqlDbType.BigInt) With {.Value = actor},
            New SqlParameter("@source", SqlDbType.BigInt) With {.Value = sourceSheetId}}
        ' القيم المعطاة تُكتب للأعمدة الموجودة فقط، عدا SheetID و DocumentType.
        If columnValues IsNot Nothing Then
            ' k numbers the caller parameters. For {BranchID: 5, Unknown: 1}, BranchID maps to @o0
            ' with value 5, and Unknown is dropped without consuming a number.
            Dim k = 0
            For Each pair In columnValues
                ' Caller keys become SQL text only through the matching sys.columns name, and
                ' unknown keys are dropped. SheetID, DocumentType and SheetName cannot be overridden,
                ' so the copy always keeps the source type and the checked new name.
                If real.Contains(pair.Key) AndAlso Not String.Equals(pair.Key, "SheetID", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pair.Key, "DocumentType", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pair.Key, "SheetName", StringComparison.OrdinalIgnoreCase) Then
                    Dim p = "@o" & k.ToString(CultureInfo.InvariantCulture)
                    values(pair.Key) = p
                    ' A Nothing value is sent as DBNull, which writes NULL into that column
                    ' instead of the source value.
                    params.Add(New SqlParameter(p, If(pair.Value, DBNull.Value)))
                    k += 1
                End If
            Next
        End If
        Dim columnList As String = String.Join(",", columns.Select(Function(column) "[" & column & "]"))
        ' Each column either takes its override expression or copies the source row's own value
        ' through its bracketed name.
        Dim selectList As String = String.Join(",", columns.Select(Function(column) If(values.ContainsKey(column), values(column), "[" & column & "]")))
        Dim sheetId As Long
        ' INSERT…SELECT copies the single source row. OUTPUT INTO a table variable captures the
        ' new identity, which is then returned as the command's scalar.
        Using cmd = NewCommand(connection, transaction,
                               "DECLARE @created TABLE(SheetID bigint); " &
                               "INSERT dbo.TblSheet(" & columnList & ") OUTPUT INSERTED.SheetID INTO @created " &
                               "SELECT " & selectList & " FROM dbo.TblSheet WHERE SheetID=@source; " &
                               "SELECT TOP(1) SheetID FROM @created;")
            cmd.Parameters.AddRange(params.ToArray())
            ' If the select produced no row, ExecuteScalar returns Nothing, which converts to 0
            ' and is rejected on the next line.
            sheetId = Convert.ToInt64(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        If sheetId <= 0 Then Throw New InvalidOperationException("تعذر إنشاء الدفتر الجديد.")

        Dim baseId As String = Nothing
        Dim numbersBase = NumberingTableBase(documentType, baseId)   ' جدول الترقيم لهذا النوع (أو NULL لدفتر لا يرقّم)
        Dim numbers As String = Nothing                              ' الاسم الذي سيُكتب في TblSheet.TblNoName
        ' Type 22 always points at the one shared table TblKhedmaNo and never gets a per-book
        ' table. Any other type without a mapping keeps TblNoName NULL from the values map.
        If documentType = 22 Then
            numbers = "TblKhedmaNo"
        ElseIf numbersBase IsNot Nothing Then
            ' The per-book table name is the base name plus the new id, e.g. type 1 with SheetID
            ' 57 gives TblFatoraPayNo_57. It is built only from the fixed names in
            ' NumberingTableBase and a number.
            numbers = numbersBase & "_" & sheetId.ToString(CultureInfo.InvariantCulture)
            ' OBJECT_ID returns NULL when the table is absent. In that case the table is created
            ' with a bigint IDENTITY(1,1) primary key named after identityColumn and a SaveUser
            ' column; an existing table of that name is reused as is.
            If IsDBNull(Scalar(connection, transaction, "SELECT OBJECT_ID(@t)", "@t", "dbo." & numbers)) Then
                Exec(connection, transaction,
                     "CREATE TABLE [dbo].[" & numbers & "](" &
                     "[" & baseId & "] [bigint] IDENTITY(1,1) NOT NULL," &
                     "[SaveUser] [bigint] NULL, " &
                     "CONSTRAINT [PK_" & numbers & "] PRIMARY KEY CLUSTERED ([" & baseId & "] ASC))")
            End If
        End If
        If numbers IsNot Nothing Then
            Exec(connection, transaction,
                 "UPDATE dbo.TblSheet SET TblNoName=@t WHERE SheetID=@id", "@t", numbers, "@id", sheetId)
        End If

        ' Copies the source book's group links. DISTINCT and NOT EXISTS stop duplicate (GroupNo,
        ' SheetID) pairs, and NULL groups are skipped.
        Exec(connection, transaction,
             "INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) " &
             "SELECT DISTINCT g.GroupNo,@id FROM dbo.TblGroupAndSheet g WHERE g.SheetID=@source AND g.GroupNo IS NOT NULL AND NOT EXISTS" &
             "(SELECT 1 FROM dbo.TblGroupAndSheet x WHERE x.GroupNo=g.GroupNo AND x.SheetID=@id)", "@id", sheetId, "@source", sourceSheetId)
        ' Also links the acting user's own group, if it is not NULL and not already linked.
        Exec(connection, transaction,
             "INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) " &
             "SELECT u.GroupNo,@id FROM dbo.TblUser u WHERE u.UserNo=@u AND u.GroupNo IS NOT NULL AND NOT EXISTS" &
             "(SELECT 1 FROM dbo.TblGroupAndSheet x WHERE x.GroupNo=u.GroupNo AND x.SheetID=@id)", "@id", sheetId, "@u", actor)

        ' المجاميع الإضافية (مثلاً المدير) تُربط بالدفتر الجديد إذا كانت لها صلاحيات معرّفة.
        If extraGroups IsNot Nothing Then
            ' Extra groups are de-duplicated, and values of 0 or less are ignored. A group is
            ' linked only if it has at least one TblSecurity row and is not already linked.
            For Each g In extraGroups.Distinct()
                If g > 0 Then
                    Exec(connection, transaction,
                        "IF EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=@g) AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet WHERE GroupNo=@g AND SheetID=@id) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@id)",
                        "@g", g, "@id", sheetId)
                End If
            Next
        End If

        ' تصنيفات الأصناف المرتبطة بدفتر المصدر تُربط بالدفتر الجديد.
        If Not IsDBNull(Scalar(connection, transaction, "SELECT OBJECT_ID(N'dbo.TblItemCategoryAndSheet')")) Then
            Exec(connection, transaction,
                 "INSERT dbo.TblItemCategoryAndSheet(ItemCategoryID,SheetID) " &
                 "SELECT s.ItemCategoryID,@id FROM dbo.TblItemCategoryAndSheet s WHERE s.SheetID=@source AND NOT EXISTS" &
                 "(SELECT 1 FROM dbo.TblItemCategoryAndSheet x WHERE x.SheetID=@id AND x.ItemCategoryID=s.ItemCategoryID)", "@id", sheetId, "@source", sourceSheetId)
        End If
        ' NumberingTable is an empty string for a book with no numbering table.
        Return New CloneResult With {.SheetID = sheetId, .SheetName = boxedName, .NumberingTable = If(numbers, "")}
    End Function

#End Region

#Region "Branch naming and documents"

    ' قاعدة الأسماء: "اسم الدفتر - اسم الفرع".
    Public Shared Function NameWithBranch(bookName As String, branchName As String) As String
        ' Null inputs are treated as empty strings and both inputs are trimmed. With an empty
        ' branch, the book name is returned unchanged.
        Dim book = (If(bookName, "")).Trim()
        Dim branch = (If(branchName, "")).Trim()
        If branch = "" Then Return book
        ' A name already ending in the branch after " - ", " – ", "-" or "–" is left alone, so
        ' "Sales-North" with branch "North" stays the same. The match is ordinal, so case must
        ' match.
        Dim separators() As String = {BranchNameSeparator & branch, " – " & branch, "-" & branch, "–" & branch}
        For Each suffix In separators
            If book.EndsWith(suffix, StringComparison.Ordinal) Then Return book
        Next
        ' "Sales" with "North" becomes "Sales - North". The result is cut to 200 characters, the
        ' name limit used when cloning.
        Return Left(book & BranchNameSeparator & branch, 200)
    End Function

    ''' الفرع الرئيسي الفعلي (بحسب IsMainBranch لا بترتيب الجدول). 0 إذا لم يُعرَّف فرع رئيسي.
    Public Shared Function MainBranchOf(connectionString As String, ByRef mainName As String) As Long
        ' mainName is reset first, so it is empty whenever 0 is returned.
        mainName = ""
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' If several live branches are flagged main, the lowest BranchID wins. The connection
            ' is separate and there is no transaction, so the answer is a snapshot.
            Using cmd = NewCommand(cn, Nothing,
                                   "SELECT TOP(1) BranchID, BranchName FROM dbo.TblBranch WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 ORDER BY BranchID")
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return 0
                    mainName = Convert.ToString(r("BranchName"), CultureInfo.InvariantCulture).Trim()
                    Return Convert.ToInt64(r("BranchID"), CultureInfo.InvariantCulture)
                End Using
            End Using
        End Using
    End Function

    ''' خطة "نقل دفاتر الفرع الرئيسي": كل دفتر بلا فرع له في كل فرع غير رئيسي دفتر من النوع نفسه،
    ''' مع اسمه الجديد (اسم الدفتر - اسم الفرع الرئيسي).
    Public Shared Function PlanMainBranchBooks(connectionString As String, ByRef mainBranchId As Long, ByRef mainName As String) As List(Of MainBookPlan)
        ' Read-only: the method returns a list and changes nothing. The list is empty when no main
        ' branch is flagged.
        Dim plan As New List(Of MainBookPlan)()
        mainBranchId = MainBranchOf(connectionString, mainName)
        If mainBranchId <= 0 Then Return plan
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim extra As String = ""
            ' COL_LENGTH is NULL when a column is absent. Each optional flag column adds a filter
            ' only on databases that have it, and books with that flag set are excluded from the
            ' plan.
            If Not IsDBNull(Scalar(cn, Nothing, "SELECT COL_LENGTH(N'dbo.TblSheet',N'Fatora_Resturant')")) Then extra &= " AND ISNULL(s.Fatora_Resturant,0)=0"
            If Not IsDBNull(Scalar(cn, Nothing, "SELECT COL_LENGTH(N'dbo.TblSheet',N'Fatora_Hotel')")) Then extra &= " AND ISNULL(s.Fatora_Hotel,0)=0"
            ' "ready" holds every live non-main branch that has at least one live book. An
            ' unbranched book qualifies only if at least one ready branch exists and each ready
            ' branch has a live book of the same type. For example, if branches A and B both hold
            ' type 1 but only A holds type 2, type 1 books qualify and type 2 books do not.
            ' Branches with no books do not block anything.
            Dim sql As String =
                ";WITH ready AS (" &
                "SELECT DISTINCT x.BranchID FROM dbo.TblSheet x JOIN dbo.TblBranch b ON b.BranchID=x.BranchID AND b.Del=0 AND ISNULL(b.IsMainBranch,0)=0 WHERE ISNULL(x.Del,0)<>1)" &
                " SELECT s.SheetID, s.DocumentType, ISNULL(s.SheetName,N'') SheetName" &
                " FROM dbo.TblSheet s" &
                " WHERE ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0 AND s.DocumentType NOT IN (22,23)" & extra &
                " AND EXISTS(SELECT 1 FROM ready)" &
                " AND NOT EXISTS(SELECT 1 FROM ready r WHERE NOT EXISTS(SELECT 1 FROM dbo.TblSheet b WHERE ISNULL(b.Del,0)<>1 AND b.BranchID=r.BranchID AND b.DocumentType=s.DocumentType))" &
                " ORDER BY s.DocumentType, s.SheetID"
            Using cmd = NewCommand(cn, Nothing, sql)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim nm = Convert.ToString(r("SheetName"), CultureInfo.InvariantCulture).Trim()
                        ' NewName appends the main branch's name, following the same rule
                        ' AssignBooksToBranch uses when renaming.
                        plan.Add(New MainBookPlan() With {
                            .SheetID = Convert.ToInt64(r("SheetID"), CultureInfo.InvariantCulture),
                            .DocumentType = Convert.ToInt32(r("DocumentType"), CultureInfo.InvariantCulture),
                            .Name = nm, .NewName = NameWithBranch(nm, mainName)})
                    End While
                End Using
            End Using
        End Using
        Return plan
    End Function

    ''' يعيّن الدفاتر إلى فرع (0 = بلا فرع). لا يلمس الترقيم.
    ''' دفتر يعمل الآن في جهاز فرع يُستبعد وتُذكر تسميته في القائمة.
    Public Shared Function AssignBooksToBranch(
        connectionString As String,
        sheetIds As IEnumerable(Of Long),
        branchId As Long,
        addBranchName As Boolean,
        actor As Long,
        problems As List(Of String)) As Integer

        ' Counts every book whose row was updated, including books whose branch or name ended up
        ' unchanged. Skipped books are not counted.
        Dim changed As Integer = 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                ' Takes the same lock resource as CloneBook, so assignments wait for clones in
                ' progress and clones wait for assignments.
                Exec(cn, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='Sila:BookClone',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51121,'BOOK_CLONE_BUSY',1;")
                Dim branchName As String = ""
                ' A branchId of 0 or less clears the branch: it is stored as NULL, and branchName
                ' stays empty, so no rename happens.
                If branchId > 0 Then
                    Dim bn = Scalar(cn, tx, "SELECT BranchName FROM dbo.TblBranch WHERE BranchID=@b AND Del=0", "@b", branchId)
                    If IsDBNull(bn) Then Throw New InvalidOperationException("الفرع غير موجود أو محذوف.")
                    branchName = Convert.ToString(bn, CultureInfo.InvariantCulture).Trim()
                End If
                ' LoanTo is checked only where the column exists; without it, no book is held
                ' back.
                Dim hasLoanTo As Boolean = Not IsDBNull(Scalar(cn, tx,
                    "SELECT COL_LENGTH(N'dbo.TblSheet',N'LoanTo')"))
                For Each oneId In sheetIds.Distinct()
                    ' UPDLOCK with HOLDLOCK keeps the row locked until commit. Missing or deleted
                    ' ids are skipped without a message.
                    Dim oneName = Scalar(cn, tx, "SELECT ISNULL(SheetName,N'') FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND ISNULL(Del,0)<>1", "@s", oneId)
                    If IsDBNull(oneName) Then Continue For
                    Dim currentName As String = Convert.ToString(oneName, CultureInfo.InvariantCulture).Trim()
                    ' دفتر يعمل الآن على جهاز فرع لا يُنقل.
                    If hasLoanTo Then
                        Dim lt = Convert.ToString(Scalar(cn, tx, "SELECT ISNULL(CONVERT(nvarchar(200),LoanTo),N'') FROM dbo.TblSheet WHERE SheetID=@s", "@s", oneId), CultureInfo.InvariantCulture).Trim()
                        ' Any non-empty LoanTo value keeps the book where it is and adds a message
                        ' to problems, when a list was supplied.
                        If lt <> "" Then
                            If problems IsNot Nothing Then problems.Add("«" & currentName & "» يعمل الآن في جهاز فرع منفصل؛ انقله بعد عودته.")
                            Continue For
                        End If
                    End If
                    Dim newName As String = currentName
                    If addBranchName AndAlso branchName <> "" Then
                        Dim nm = NameWithBranch(currentName, branchName)
                        ' The rename is kept only if no other live book already has the target
                        ' name. Otherwise the old name stays and the clash is reported.
                        If nm <> currentName Then
                            If Convert.ToInt32(Scalar(cn, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetName=@n AND SheetID<>@s AND ISNULL(Del,0)<>1", "@n", nm, "@s", oneId), CultureInfo.InvariantCulture) = 0 Then
                                newName = nm
                            ElseIf problems IsNot Nothing Then
                                problems.Add("«" & currentName & "» بقي باسمه لأن «" & nm & "» موجود.")
                            End If
                        End If
                    End If
                    ' Branch and name are written together with edit audit stamps. Numbering
                    ' tables and group links are not touched.
                    Exec(cn, tx,
                         "UPDATE dbo.TblSheet SET BranchID=@b, SheetName=@n, EditUser=@u, EditDate=CONVERT(date,SYSDATETIME()), EditTime=CONVERT(time(7),SYSDATETIME()) WHERE SheetID=@s",
                         "@b", If(branchId > 0, CType(branchId, Object), DBNull.Value), "@n", newName, "@u", actor, "@s", oneId)
                    changed += 1
                Next
                tx.Commit()
            End Using
        End Using
        ' Caches are cleared only after the commit succeeds. If the transaction throws, they
        ' remain as they were.
        SilaPermissionEvaluator.Invalidate()
        VelratoBranchScope.Invalidate()
        VelratoReadOnlyDataLoader.ClearSessionCache()
        VelratoWorkspaceReferenceCache.Invalidate()
        Return changed
    End Function

    Private Shared Function NewCommand(connection As SqlConnection, transaction As SqlTransaction, sql As String) As SqlCommand
        ' Every command in this class gets a 120-second timeout.
        Return New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
    End Function

    ''' <summary>
    ''' pairs alternate parameter name and value; an odd trailing element is ignored and Nothing
    ''' values become DBNull. Both "no row" and a NULL result come back as DBNull, so callers test
    ''' only with IsDBNull.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        Using cmd = NewCommand(connection, transaction, sql)
            For i As Integer = 0 To pairs.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
            Next
            Return If(cmd.ExecuteScalar(), DBNull.Value)
        End Using
    End Function

    ''' <summary>
    ''' Same parameter convention as Scalar; any result rows are discarded.
    ''' </summary>
    Private Shared Sub Exec(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object)
        Using cmd = NewCommand(connection, transaction, sql)
            For i As Integer = 0 To pairs.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

#End Region

#Region "Service result models"

    ''' <summary>
    ''' Returned by CloneBook: the new id, the trimmed name, and the numbering table name, or an
    ''' empty string.
    ''' </summary>
    Public NotInheritable Class CloneResult
        Public Property SheetID As Long
        Public Property SheetName As String = ""
        Public Property NumberingTable As String = ""
    End Class

    ''' <summary>
    ''' One row of PlanMainBranchBooks: the book's current name and the name NameWithBranch proposes
    ''' for it.
    ''' </summary>
    Public NotInheritable Class MainBookPlan
        Public Property SheetID As Long
        Public Property DocumentType As Integer
        Public Property Name As String = ""
        Public Property NewName As String = ""
    End Class

#End Region

End Class
