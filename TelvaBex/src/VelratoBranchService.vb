' Manages branch records and each user's allowed branches in a SQL Server database, either on a
' connection opened from a connection string or inside a caller's connection and transaction.
' Public methods open a connection, start a transaction when they write, and hand off to the
' Friend "Within" methods or to the private Scalar, ScalarObject, ScalarText and Execute helpers,
' which bind SqlParameter objects built by Param. The rules kept across methods are at most one
' live main branch (Del=0, IsMainBranch nonzero), unique live names and codes, and no deletion of
' the main branch or of a branch still referenced by TaggedTables or TblUserBranch. The code here
' issues no DELETE: removal sets Del=1 with audit columns, and reads filter on Del=0.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only Shared members. The length limits below are applied both in ValidateRecord and as
''' SqlParameter sizes, so the same bounds reach the database.
''' </summary>
Public NotInheritable Class VelratoBranchService
    Public Const MaxNameLength As Integer = 200
    Public Const MaxNoLength As Integer = 50
    Public Const MaxAddressLength As Integer = 400
    Public Const MaxPhoneLength As Integer = 100
    Public Const MaxLogoLength As Integer = 400
    ''' <summary>
    ''' Used as the name of a seeded main branch; when a live branch already has it,
    ''' EnsureMainBranch and SaveBranchWithin choose a different name.
    ''' </summary>
    Public Const MainBranchDefaultName As String = "الفرع الرئيسي"
    ''' <summary>
    ''' Code given to a seeded main branch only while no other live branch already uses it.
    ''' </summary>
    Public Const MainBranchCode As String = "MAIN"

    ''' <summary>
    ''' Tables that IsUsedWithin searches for rows with a given BranchID. A table without a BranchID
    ''' column is skipped. The names are concatenated into SQL text, so entries must stay fixed
    ''' identifiers.
    ''' </summary>
    Private Shared ReadOnly TaggedTables() As String = {
        "TblFatora", "TblFatoraHaraka", "TblEsal", "TblQaidNo",
        "TblQaid", "TblGarmetraAmal", "TblUser", "TblSheet",
        "TblStore", "TblProject", "TblUserShift"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Seeds a main branch when TblBranch exists but holds no live main branch, and does nothing
    ''' when the table is missing. Serializable isolation plus UPDLOCK,HOLDLOCK on the count keep
    ''' two concurrent callers from both seeing zero and both inserting. A blank companyName stores
    ''' NULL in BranchDetails; otherwise it is trimmed and cut to 400 characters.
    ''' </summary>
    Public Shared Sub EnsureMainBranch(connectionString As String, Optional companyName As String = "")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Runs before the transaction starts. OBJECT_ID is NULL for a missing table, so 1
            ' means there is nothing to seed.
            If Scalar(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL THEN 1 ELSE 0 END") = 1 Then Exit Sub
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' All of the lookups and the insert below run only when no live main branch
                ' exists.
                If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0") = 0 Then
                    ' Use the MAIN code when free.
                    Dim code As Object = If(Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND BranchNo=N'MAIN'") <> 0, DirectCast(DBNull.Value, Object), MainBranchCode)
                    Dim displayName = MainBranchDefaultName
                    ' On a name clash the suffixed name is used without a second uniqueness check.
                    If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND BranchName=@name",
                              Param("@name", SqlDbType.NVarChar, displayName, MaxNameLength)) > 0 Then displayName = "الفرع الرئيسي MAIN"
                    ' SaveUser is written as 0 because this path receives no user. BranchNo is
                    ' NULL when MAIN was already taken.
                    Execute(connection, tx, "INSERT dbo.TblBranch(BranchNo,BranchName,IsMainBranch,HideBranch,BranchDetails,SaveUser,SaveDate,SaveTime,Del) VALUES(@no,@name,1,0,@details,0,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)",
                            Param("@no", SqlDbType.NVarChar, code, MaxNoLength),
                            Param("@name", SqlDbType.NVarChar, displayName, MaxNameLength),
                            Param("@details", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(companyName), DirectCast(Left(companyName.Trim(), 400), Object), DBNull.Value), -1))
                End If
                ' Commits even when nothing was inserted, which releases the range locks taken by
                ' the count.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when both TblBranch and TblUserBranch exist. Any exception, including a
    ''' failed connection, yields False, so callers cannot tell an unreachable server from a missing
    ''' table.
    ''' </summary>
    Public Shared Function SchemaReady(cs As String) As Boolean
        Try
            Using connection As New SqlConnection(cs), command As New SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL OR OBJECT_ID(N'dbo.TblUserBranch',N'U') IS NULL THEN 0 ELSE 1 END",
                connection)
                connection.Open()
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function ReadBranches(cs As String, includeHidden As Boolean) As DataTable
        Using connection As New SqlConnection(cs),
            command As New SqlCommand(
            "SELECT b.BranchID,ISNULL(b.BranchNo,N'') BranchNo,b.BranchName,ISNULL(b.BranchAddress,N'') BranchAddress," &
            "ISNULL(b.BranchPhone,N'') BranchPhone,ISNULL(b.BranchLogoPath,N'') BranchLogoPath," &
            "ISNULL(b.DefaultStoreID,0) DefaultStoreID,ISNULL(st.StoreName,N'') StoreName," &
            "ISNULL(b.DefaultTreeCostID,0) DefaultTreeCostID,ISNULL(c.TreeCostName,N'') TreeCostName," &
            "ISNULL(b.DefaultKhazenaTreeID,0) DefaultKhazenaTreeID,ISNULL(k.TreeNum+N'-'+k.TreeName,N'') KhazenaName," &
            "ISNULL(b.InterBranchTreeID,0) InterBranchTreeID,ISNULL(j.TreeNum+N'-'+j.TreeName,N'') InterBranchName," &
            "CONVERT(bit,CASE WHEN ISNULL(b.IsMainBranch,0)<>0 THEN 1 ELSE 0 END) IsMainBranch," &
            "CONVERT(bit,CASE WHEN ISNULL(b.HideBranch,0)<>0 THEN 1 ELSE 0 END) HideBranch,ISNULL(b.BranchDetails,N'') BranchDetails " &
            "FROM dbo.TblBranch b LEFT JOIN dbo.TblStore st ON st.StoreID=b.DefaultStoreID " &
            "LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=b.DefaultTreeCostID " &
            "LEFT JOIN dbo.TblTree k ON k.TreeID=b.DefaultKhazenaTreeID " &
            "LEFT JOIN dbo.TblTree j ON j.TreeID=b.InterBranchTreeID " &
            "WHERE b.Del=0 AND (@hidden=1 OR ISNULL(b.HideBranch,0)=0) " &
            "ORDER BY CASE WHEN ISNULL(b.IsMainBranch,0)<>0 THEN 0 ELSE 1 END, b.BranchID", connection)
            ' The bit decides the "@hidden=1 OR ..." test inside the WHERE clause, so one
            ' statement text serves both modes.
            command.Parameters.Add("@hidden", SqlDbType.Bit).Value = includeHidden
            Dim table As New DataTable()
            Using adapter As New SqlDataAdapter(command) : adapter.Fill(table) : End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Validates the record, then runs SaveBranchWithin in its own Serializable transaction, so the
    ''' uniqueness counts and the later insert or update see a stable range. If any step throws,
    ''' Commit is skipped and disposing the transaction rolls it back. enableOnFirst keeps its
    ''' default of True here.
    ''' </summary>
    Public Shared Function SaveBranch(cs As String, record As VelratoBranchRecord, user As Long) As VelratoBranchSaveResult
        ValidateRecord(record)
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim result = SaveBranchWithin(connection, tx, record, user)
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ' Structural checks only (shape/required/length). Uniqueness and the single-main-branch
    ' rule are checked in SaveBranchWithin, inside the caller's transaction.
    Private Shared Sub ValidateRecord(record As VelratoBranchRecord)
        If record Is Nothing Then Throw New ArgumentNullException(NameOf(record))
        Dim name = Clean(record.BranchName)
        Dim no = Clean(record.BranchNo)
        Dim address = Clean(record.BranchAddress)
        Dim phone = Clean(record.BranchPhone)
        Dim logo = Clean(record.BranchLogoPath)
        Dim details = Clean(record.BranchDetails)
        ' Lengths are measured after Clean trims, so padding does not count. For example, a
        ' 210-character name that has 10 spaces of padding passes at 200.
        If name.Length = 0 Then Throw New ArgumentException("أدخل اسم الفرع.")
        If name.Length > MaxNameLength Then Throw New ArgumentException("اسم الفرع بحد أقصى " & MaxNameLength & " حرفًا.")
        If no.Length > MaxNoLength Then Throw New ArgumentException("كود الفرع بحد أقصى " & MaxNoLength & " حرفًا.")
        If address.Length > MaxAddressLength Then Throw New ArgumentException("عنوان الفرع بحد أقصى " & MaxAddressLength & " حرفًا.")
        If phone.Length > MaxPhoneLength Then Throw New ArgumentException("هاتف الفرع بحد أقصى " & MaxPhoneLength & " حرفًا.")
        If logo.Length > MaxLogoLength Then Throw New ArgumentException("اسم ملف الشعار طويل جدًا.")
        ' A main branch may not also be hidden. This combination is rejected before any database
        ' access.
        If record.IsMainBranch AndAlso record.HideBranch Then Throw New ArgumentException("الفرع الرئيسي لا يُخفى.")
    End Sub

    ''' <summary>
    ''' Saves a branch on the caller's connection and transaction; the caller owns commit and
    ''' rollback. In order, it validates, rejects a duplicate live name or code, refuses to unset
    ''' the only main branch, creates a main branch if none is live, demotes other mains, derives a
    ''' code for a new branch, inserts or updates, falls back to the id as the code, and can switch
    ''' the branches setting on. A BranchID of 0 inserts; any other value updates that live row.
    ''' </summary>
    Friend Shared Function SaveBranchWithin(connection As SqlConnection, tx As SqlTransaction, record As VelratoBranchRecord,
                                            user As Long, Optional enableOnFirst As Boolean = True) As VelratoBranchSaveResult
        ' Repeated here because Friend callers reach this method without going through SaveBranch.
        ValidateRecord(record)
        Dim name = Clean(record.BranchName)
        Dim no = Clean(record.BranchNo)
        Dim address = Clean(record.BranchAddress)
        Dim phone = Clean(record.BranchPhone)
        Dim logo = Clean(record.BranchLogoPath)
        Dim details = Clean(record.BranchDetails)
        Dim result As New VelratoBranchSaveResult()
        ' BranchID<>@id excludes the record's own row; for a new record @id is 0. UPDLOCK,HOLDLOCK
        ' hold the scanned range until the transaction ends.
        If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND BranchName=@name AND BranchID<>@id",
                  Param("@name", SqlDbType.NVarChar, name, MaxNameLength), Param("@id", SqlDbType.BigInt, record.BranchID)) > 0 Then
            Throw New ArgumentException("يوجد فرع آخر بالاسم نفسه.")
        End If
        ' An empty code skips this check. Codes are optional, and an empty one is filled in later
        ' in this method.
        If no.Length > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND BranchNo=@no AND BranchID<>@id",
                  Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, record.BranchID)) > 0 Then
            Throw New ArgumentException("يوجد فرع آخر بالكود نفسه.")
        End If
        ' Stops an edit from turning the only live main branch into a non-main one. Example:
        ' branch 5 is the sole main; saving it with IsMainBranch False gives a first count of 1
        ' and a second of 0, so the method throws.
        If record.BranchID > 0 AndAlso Not record.IsMainBranch AndAlso
           Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE BranchID=@id AND Del=0 AND ISNULL(IsMainBranch,0)<>0",
                  Param("@id", SqlDbType.BigInt, record.BranchID)) > 0 AndAlso
           Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 AND BranchID<>@id",
                  Param("@id", SqlDbType.BigInt, record.BranchID)) = 0 Then
            Throw New ArgumentException("لا بد من فرع رئيسي واحد؛ اجعل فرعًا آخر رئيسيًا أولًا.")
        End If
        ' True for a new, non-main record when no row at all has IsMainBranch zero. Deleted rows
        ' are counted too, since the query has no Del filter. The value later decides whether
        ' UseBranches is switched on.
        Dim firstBranch = record.BranchID = 0 AndAlso Not record.IsMainBranch AndAlso
            Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(IsMainBranch,0)=0") = 0
        ' Self-heal: no live main branch (never created, or deleted) -> create one first
        ' instead of erroring, so branches work without reopening the company.
        If Not record.IsMainBranch AndAlso
           Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0") = 0 Then
            ' Starts from the same default name as EnsureMainBranch. On a clash it appends a
            ' yyyyMMddHHmm timestamp in parentheses.
            Dim mainDisplayName = MainBranchDefaultName
            If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND BranchName=@name",
                      Param("@name", SqlDbType.NVarChar, mainDisplayName, MaxNameLength)) > 0 Then
                mainDisplayName = "الفرع الرئيسي (" & DateTime.Now.ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture) & ")"
            End If
            ' Reads the first TblInfo Adress value when that table and column exist. EXEC defers
            ' compiling the inner SELECT, so the batch still compiles when the column is absent.
            ' In that case an empty string comes back and the address is stored as NULL.
            Dim mainAddress = ScalarText(connection, tx,
                "IF OBJECT_ID(N'dbo.TblInfo',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblInfo',N'Adress') IS NOT NULL " &
                "EXEC(N'SELECT TOP(1) ISNULL(Adress,N'''') FROM dbo.TblInfo') ELSE SELECT N''")
            ' OUTPUT INTO a table variable returns the new BranchID from the same batch. BranchNo
            ' is left NULL so the next statement can assign it.
            Dim mainId = Convert.ToInt64(ScalarObject(connection, tx,
                "DECLARE @created TABLE(BranchID bigint); INSERT dbo.TblBranch(BranchName,BranchAddress,IsMainBranch,HideBranch,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.BranchID INTO @created VALUES(@name,@address,1,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT TOP(1) BranchID FROM @created;",
                Param("@name", SqlDbType.NVarChar, mainDisplayName, MaxNameLength),
                Param("@address", SqlDbType.NVarChar, If(mainAddress.Length <> 0, DirectCast(Left(mainAddress, MaxAddressLength), Object), DBNull.Value), MaxAddressLength),
                Param("@user", SqlDbType.BigInt, user)), CultureInfo.InvariantCulture)
            ' Sets the new main branch's code to MAIN when no other live branch holds it,
            ' otherwise to its own id as text. The BranchNo IS NULL guard limits the change to a
            ' row that has no code yet.
            Execute(connection, tx, "UPDATE dbo.TblBranch SET BranchNo=CASE WHEN NOT EXISTS(SELECT 1 FROM dbo.TblBranch o WHERE o.Del=0 AND o.BranchNo=N'MAIN' AND o.BranchID<>@id) THEN N'MAIN' ELSE CONVERT(nvarchar(50),BranchID) END WHERE BranchID=@id AND BranchNo IS NULL",
                    Param("@id", SqlDbType.BigInt, mainId))
            ' Lets the caller know that a main branch was created as a side effect of saving a
            ' non-main record.
            result.CreatedMainBranch = True
        End If
        ' Saving a main branch first demotes every other live main branch. For a new record @id is
        ' 0, which matches no row, so all current mains are demoted.
        If record.IsMainBranch Then
            Execute(connection, tx, "UPDATE dbo.TblBranch SET IsMainBranch=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 AND BranchID<>@id",
                    Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, record.BranchID))
        End If

        ' A new branch saved without a code continues the series of the last branch's code;
        ' the result is used only when it fits and is still free.
        If record.BranchID = 0 AndAlso no.Length = 0 Then
            ' Reads the code of the highest BranchID, including deleted rows. A row with no code
            ' yields an empty string, and then no candidate is derived.
            Dim lastNo = ScalarText(connection, tx,
                "SELECT TOP(1) ISNULL(BranchNo,N'') FROM dbo.TblBranch ORDER BY BranchID DESC")
            If lastNo.Length > 0 Then no = GetNextSerial(lastNo)
            ' A candidate that is too long, or already held by a live branch, is reset to empty.
            ' The record then receives the id fallback after it is saved.
            If no.Length > MaxNoLength OrElse
               (no.Length > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND BranchNo=@no",
                    Param("@no", SqlDbType.NVarChar, no, MaxNoLength)) > 0) Then no = ""
        End If

        ' One batch either inserts (@id=0) or updates the live row with that id. OUTPUT captures
        ' the BranchID in @saved, and the batch returns it. Updating a missing or deleted row
        ' captures nothing, so the final SELECT returns no row.
        Using command As New SqlCommand(
            "DECLARE @saved TABLE(BranchID bigint); IF @id=0 INSERT dbo.TblBranch(BranchNo,BranchName,BranchAddress,BranchPhone,BranchLogoPath,DefaultStoreID,DefaultTreeCostID,DefaultKhazenaTreeID,InterBranchTreeID,IsMainBranch,HideBranch,BranchDetails,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.BranchID INTO @saved VALUES(@no,@name,@address,@phone,@logo,@store,@cost,@cash,@inter,@main,@hide,@details,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
            "ELSE UPDATE dbo.TblBranch SET BranchNo=@no,BranchName=@name,BranchAddress=@address,BranchPhone=@phone,BranchLogoPath=@logo,DefaultStoreID=@store,DefaultTreeCostID=@cost,DefaultKhazenaTreeID=@cash,InterBranchTreeID=@inter,IsMainBranch=@main,HideBranch=@hide,BranchDetails=@details,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) OUTPUT INSERTED.BranchID INTO @saved WHERE BranchID=@id AND Del=0; SELECT TOP(1) BranchID FROM @saved;",
            connection, tx)
            command.Parameters.Add(Param("@id", SqlDbType.BigInt, record.BranchID))
            ' Empty strings here, and non-positive ids below, are sent as NULL, so this statement
            ' never stores an empty code or a zero reference.
            command.Parameters.Add(Param("@no", SqlDbType.NVarChar, NullIfEmpty(no), MaxNoLength))
            command.Parameters.Add(Param("@name", SqlDbType.NVarChar, name, MaxNameLength))
            command.Parameters.Add(Param("@address", SqlDbType.NVarChar, NullIfEmpty(address), MaxAddressLength))
            command.Parameters.Add(Param("@phone", SqlDbType.NVarChar, NullIfEmpty(phone), MaxPhoneLength))
            command.Parameters.Add(Param("@logo", SqlDbType.NVarChar, NullIfEmpty(logo), MaxLogoLength))
            command.Parameters.Add(Param("@store", SqlDbType.BigInt, NullIfZero(record.DefaultStoreID)))
            command.Parameters.Add(Param("@cost", SqlDbType.BigInt, NullIfZero(record.DefaultTreeCostID)))
            command.Parameters.Add(Param("@cash", SqlDbType.BigInt, NullIfZero(record.DefaultKhazenaTreeID)))
            command.Parameters.Add(Param("@inter", SqlDbType.BigInt, NullIfZero(record.InterBranchTreeID)))
            ' Flags are written as integer 1 or 0. The readers in this class treat any nonzero
            ' value as set.
            command.Parameters.Add(Param("@main", SqlDbType.Int, If(record.IsMainBranch, 1, 0)))
            command.Parameters.Add(Param("@hide", SqlDbType.Int, If(record.HideBranch, 1, 0)))
            ' A size of -1 makes this parameter nvarchar(max); ValidateRecord sets no limit on
            ' details.
            command.Parameters.Add(Param("@details", SqlDbType.NVarChar, NullIfEmpty(details), -1))
            command.Parameters.Add(Param("@user", SqlDbType.BigInt, user))
            Dim id = command.ExecuteScalar()
            ' A missing id means the row was deleted or never existed. The DBConcurrencyException
            ' signals that the list should be reloaded rather than reporting a validation error.
            If id Is Nothing OrElse IsDBNull(id) Then Throw New DBConcurrencyException("الفرع لم يعد متاحًا؛ أعد تحميل القائمة.")
            result.BranchID = Convert.ToInt64(id, CultureInfo.InvariantCulture)
        End Using

        ' Fall back to the branch id as its code when the branch was saved without one.
        If no.Length = 0 Then
            ' Example: a new branch saved as id 12 with no code gets BranchNo '12'. If another
            ' live branch already uses '12', BranchNo stays NULL and the result reports an empty
            ' code.
            no = result.BranchID.ToString(CultureInfo.InvariantCulture)
            If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE Del=0 AND BranchNo=@no AND BranchID<>@id",
                      Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, result.BranchID)) = 0 Then
                Execute(connection, tx, "UPDATE dbo.TblBranch SET BranchNo=@no WHERE BranchID=@id",
                        Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, result.BranchID))
            Else
                no = ""
            End If
        End If
        ' Reports the code actually stored, which may be empty.
        result.BranchNo = no
        ' Passing False lets Friend callers save a branch without touching the program settings.
        If enableOnFirst Then
            ' Turn the branches feature on in the program settings when the first branch is created.
            If firstBranch AndAlso
               Scalar(connection, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseBranches') IS NULL THEN 0 ELSE 1 END") = 1 Then
                ' Without a licence for branches, only report that enabling was blocked.
                If VelratoModuleAccessService.ScopeAvailable("Branches") Then
                    ' Enables rows whose ProgGroupNo is 0 or NULL and that are not already on. The
                    ' result is True only if at least one row changed.
                    result.EnabledBranches = Execute(connection, tx,
                            "UPDATE dbo.TblProgSetting SET UseBranches=1 WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseBranches,0)=0") > 0
                Else
                    ' Reports a block only when some settings row would have been enabled, so an
                    ' already-enabled setting reports nothing.
                    result.LicenceBlockedEnable = Scalar(connection, tx,
                            "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseBranches,0)=0") > 0
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Checks usage without a transaction, so each HOLDLOCK lasts only for its own statement.
    ''' </summary>
    Public Shared Function IsUsed(cs As String, branchId As Long) As Boolean
        Using connection As New SqlConnection(cs) : connection.Open() : Return IsUsedWithin(connection, Nothing, branchId) : End Using
    End Function

    ' HOLDLOCK keeps the checked ranges locked until the surrounding transaction ends.
    Private Shared Function IsUsedWithin(connection As SqlConnection, tx As SqlTransaction, branchId As Long) As Boolean
        ' Returns as soon as one tagged table holds a row with this BranchID. TblUserBranch is
        ' checked only after every tagged table is clear.
        For Each table In TaggedTables
            ' COL_LENGTH is NULL for a missing table or column, so such tables are skipped rather
            ' than failing the query.
            If Scalar(connection, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo." & table & "',N'BranchID') IS NULL THEN 0 ELSE 1 END") = 0 Then Continue For
            If Scalar(connection, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo." & table & " WITH(HOLDLOCK) WHERE BranchID=@id) THEN 1 ELSE 0 END",
                      Param("@id", SqlDbType.BigInt, branchId)) = 1 Then Return True
        Next
        ' Only live assignments count; soft-deleted TblUserBranch rows do not block deletion.
        Return Scalar(connection, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUserBranch WITH(HOLDLOCK) WHERE BranchID=@id AND Del=0) THEN 1 ELSE 0 END",
                      Param("@id", SqlDbType.BigInt, branchId)) = 1
    End Function

    ''' <summary>
    ''' Soft-deletes a branch after refusing ids of 0 or less, the main branch, and any branch in
    ''' use. Inside the transaction the isolation is ReadCommitted, but UPDLOCK and HOLDLOCK keep
    ''' the rows read by the checks locked until commit, so the checked state holds up to the
    ''' update.
    ''' </summary>
    Public Shared Sub DeleteBranch(cs As String, branchId As Long, user As Long)
        If branchId <= 0 Then Throw New ArgumentException("اختر فرعًا.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' This check runs without a transaction, so its result is not held; the transaction
            ' below repeats it under locks.
            If Scalar(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblBranch WHERE BranchID=@id AND Del=0 AND ISNULL(IsMainBranch,0)<>0",
                      Param("@id", SqlDbType.BigInt, branchId)) > 0 Then
                Throw New InvalidOperationException("الفرع الرئيسي لا يُحذف.")
            End If
        End Using
        ' Main and usage checks run first on separate connections, and again inside the
        ' deleting transaction.
        If IsUsed(cs, branchId) Then
            Throw New InvalidOperationException("لا يمكن حذف فرع عليه مستندات أو مستخدمون أو دفاتر أو مخازن؛ فعّل «مخفي» بدل الحذف.")
        End If
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE BranchID=@id AND Del=0 AND ISNULL(IsMainBranch,0)<>0",
                          Param("@id", SqlDbType.BigInt, branchId)) > 0 Then
                    Throw New InvalidOperationException("الفرع الرئيسي لا يُحذف.")
                End If
                If IsUsedWithin(connection, tx, branchId) Then
                    Throw New InvalidOperationException("لا يمكن حذف فرع عليه مستندات أو مستخدمون أو دفاتر أو مخازن؛ فعّل «مخفي» بدل الحذف.")
                End If
                ' Zero rows means the branch was already deleted or does not exist, and this is
                ' reported as a concurrency error. The Del=0 guard stops a second delete from
                ' overwriting the first one's audit columns.
                If Execute(connection, tx, "UPDATE dbo.TblBranch SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE BranchID=@id AND Del=0",
                           Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, branchId)) = 0 Then
                    Throw New DBConcurrencyException("الفرع لم يعد متاحًا؛ أعد تحميل القائمة.")
                End If
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Lists every live, visible branch with an Allowed bit that is 1 when the user has a live
    ''' TblUserBranch row for it, with the main branch first. Hidden branches are left out even when
    ''' assigned. Throws ArgumentException for a non-positive or unknown user number.
    ''' </summary>
    Public Shared Function ReadUserBranches(cs As String, userNo As Long) As DataTable
        If userNo <= 0 Then Throw New ArgumentException("اختر مستخدمًا محفوظًا أولًا.")
        Using connection As New SqlConnection(cs),
            command As New SqlCommand(
            "SELECT b.BranchID,ISNULL(b.BranchNo,N'') BranchNo,b.BranchName," &
            "CONVERT(bit,CASE WHEN ISNULL(b.IsMainBranch,0)<>0 THEN 1 ELSE 0 END) IsMainBranch," &
            "CONVERT(bit,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUserBranch ub WHERE ub.UserNo=@user AND ub.BranchID=b.BranchID AND ub.Del=0) THEN 1 ELSE 0 END) Allowed " &
            "FROM dbo.TblBranch b WHERE b.Del=0 AND ISNULL(b.HideBranch,0)=0 " &
            "ORDER BY CASE WHEN ISNULL(b.IsMainBranch,0)<>0 THEN 0 ELSE 1 END, b.BranchID", connection)
            connection.Open()
            ' Confirm the user exists before listing the allowed branches.
            RequirePersistedUser(connection, Nothing, userNo)
            ' The parameter is added after the user check, which runs its own command, and before
            ' Fill executes this one.
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Dim table As New DataTable()
            Using adapter As New SqlDataAdapter(command) : adapter.Fill(table) : End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Throws when no TblUser row has this number. Inside a transaction, HOLDLOCK keeps the checked
    ''' range locked until the transaction ends.
    ''' </summary>
    Private Shared Sub RequirePersistedUser(connection As SqlConnection, tx As SqlTransaction, userNo As Long)
        If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@user",
                  Param("@user", SqlDbType.BigInt, userNo)) = 0 Then
            Throw New ArgumentException("اختر مستخدمًا محفوظًا أولًا.")
        End If
    End Sub

    ''' <summary>
    ''' Replaces a user's live branch assignments with the wanted set. Rows present now but not
    ''' wanted are soft-deleted, wanted ids not present are inserted, and ids in both are left
    ''' untouched. Returns the total rows affected. Example: current {1,2} and wanted {2,3}
    ''' soft-delete 1, insert 3 and return 2.
    ''' </summary>
    Friend Shared Function SaveUserBranchesWithin(connection As SqlConnection, tx As SqlTransaction, userNo As Long,
                                                  wanted As HashSet(Of Long), actor As Long) As Integer
        Dim affectedRows = 0
        RequirePersistedUser(connection, tx, userNo)
        Dim current As New HashSet(Of Long)()
        ' UPDLOCK,HOLDLOCK keep the current set stable until the caller's transaction ends, so the
        ' difference computed below stays valid.
        Using command As New SqlCommand("SELECT BranchID FROM dbo.TblUserBranch WITH(UPDLOCK,HOLDLOCK) WHERE UserNo=@user AND Del=0", connection, tx)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Using reader = command.ExecuteReader()
                While reader.Read() : current.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)) : End While
            End Using
        End Using
        ' ToList fixes each difference before any statement runs on the shared connection.
        For Each branchId In current.Where(Function(item) Not wanted.Contains(item)).ToList()
            affectedRows += Execute(connection, tx, "UPDATE dbo.TblUserBranch SET Del=1,DeleteUser=@actor,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE UserNo=@user AND BranchID=@branch AND Del=0",
                                    Param("@actor", SqlDbType.BigInt, actor), Param("@user", SqlDbType.BigInt, userNo), Param("@branch", SqlDbType.BigInt, branchId))
        Next
        ' A wanted id with no live branch aborts the call. Soft-deletes already made stay
        ' uncommitted and are undone if the caller rolls back.
        For Each branchId In wanted.Where(Function(item) Not current.Contains(item)).ToList()
            ' Refuse branches that no longer exist.
            If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE BranchID=@branch AND Del=0",
                      Param("@branch", SqlDbType.BigInt, branchId)) = 0 Then
                Throw New InvalidOperationException("أحد الفروع المختارة لم يعد متاحًا؛ أعد فتح الشاشة.")
            End If
            ' New assignments always start with IsDefault 0.
            affectedRows += Execute(connection, tx, "INSERT dbo.TblUserBranch(UserNo,BranchID,IsDefault,SaveUser,SaveDate,SaveTime,Del) VALUES(@user,@branch,0,@actor,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)",
                                    Param("@user", SqlDbType.BigInt, userNo), Param("@branch", SqlDbType.BigInt, branchId), Param("@actor", SqlDbType.BigInt, actor))
        Next
        Return affectedRows
    End Function

    ''' <summary>
    ''' Drops ids of 0 or less and treats Nothing as an empty list, which removes all assignments.
    ''' It then runs the replacement in a Serializable transaction.
    ''' </summary>
    Public Shared Function SaveUserBranches(cs As String, userNo As Long, branchIds As IEnumerable(Of Long), actor As Long) As Integer
        If userNo <= 0 Then Throw New ArgumentException("اختر مستخدمًا محفوظًا أولًا.")
        ' A replacement for an existing user can affect rows and then fail
        ' during COMMIT. In that narrow window only, never downgrade to an
        ' ordinary exception and make callers report an unchanged outcome.
        Dim mutated = False, committed = False
        ' The HashSet also removes duplicates. For example, {3, 0, 3, -1} becomes {3}.
        Dim wanted = New HashSet(Of Long)(If(branchIds, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0))
        Dim affectedRows = 0
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                    affectedRows = SaveUserBranchesWithin(connection, tx, userNo, wanted, actor)
                    mutated = True
                    tx.Commit()
                    committed = True
                End Using
            End Using
        Catch ex As Exception
            ' An exception raised after Commit succeeded, such as during disposal, still returns
            ' the committed count.
            If committed Then Return affectedRows
            If mutated Then Throw New VelratoUserBranchSaveOutcomeUnknownException(ex)
            ' Nothing had finished replacing, and the uncommitted transaction is rolled back on
            ' dispose, so the original exception passes through unchanged.
            Throw
        End Try
        Return affectedRows
    End Function

    ''' <summary>
    ''' Opens a connection and runs the Friend overload outside any transaction.
    ''' </summary>
    Public Shared Function AllowedBranchIds(cs As String, userNo As Long) As List(Of Long)
        Using connection As New SqlConnection(cs) : connection.Open() : Return AllowedBranchIds(connection, Nothing, userNo) : End Using
    End Function

    ''' <summary>
    ''' Returns the user's TblUser.BranchID when it is positive, together with live assignments to
    ''' live branches, with no duplicates. When neither exists, the result is exactly {0}. Example:
    ''' TblUser.BranchID 4 with assignments to 4 and 7 gives {4,7}, in the order the query returns
    ''' them, since it has no ORDER BY.
    ''' </summary>
    Friend Shared Function AllowedBranchIds(connection As SqlConnection, transaction As SqlTransaction, userNo As Long) As List(Of Long)
        Dim result As New List(Of Long)
        Using command As New SqlCommand(
            "SELECT x.BranchID FROM (" &
            "SELECT u.BranchID FROM dbo.TblUser u WITH(HOLDLOCK) WHERE u.UserNo=@user AND ISNULL(u.BranchID,0)>0 " &
            "UNION SELECT ub.BranchID FROM dbo.TblUserBranch ub WITH(HOLDLOCK) JOIN dbo.TblBranch b WITH(HOLDLOCK) ON b.BranchID=ub.BranchID AND b.Del=0 " &
            "WHERE ub.UserNo=@user AND ub.Del=0) x " &
            "UNION ALL SELECT CONVERT(bigint,0) WHERE NOT EXISTS(SELECT 1 FROM dbo.TblUser u WITH(HOLDLOCK) WHERE u.UserNo=@user AND ISNULL(u.BranchID,0)>0) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblUserBranch ub WITH(HOLDLOCK) JOIN dbo.TblBranch b WITH(HOLDLOCK) ON b.BranchID=ub.BranchID AND b.Del=0 WHERE ub.UserNo=@user AND ub.Del=0)",
            connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim branchId = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                    ' UNION already removes duplicates within x; this check also covers the
                    ' appended 0 row.
                    If Not result.Contains(branchId) Then result.Add(branchId)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the trimmed name, or an empty string for a non-positive id, an unknown id or a NULL
    ''' name. Deleted branches are not filtered out, so their names still resolve.
    ''' </summary>
    Public Shared Function BranchName(cs As String, branchId As Long) As String
        If branchId <= 0 Then Return ""
        Using connection As New SqlConnection(cs),
            command As New SqlCommand("SELECT TOP(1) BranchName FROM dbo.TblBranch WHERE BranchID=@id", connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = branchId
            connection.Open()
            Dim value = command.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.InvariantCulture).Trim())
        End Using
    End Function

    ''' <summary>
    ''' Maps Nothing to an empty string and trims, so later code can test Length without null
    ''' checks.
    ''' </summary>
    Private Shared Function Clean(value As String) As String
        Return (If(value, "")).Trim()
    End Function

    ''' <summary>
    ''' Returns at most length characters. The value must not be Nothing.
    ''' </summary>
    Private Shared Function Left(value As String, length As Integer) As String
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

    Private Shared Function NullIfEmpty(value As String) As Object
        Return If(String.IsNullOrEmpty(value), DirectCast(DBNull.Value, Object), value)
    End Function

    ''' <summary>
    ''' Negative ids are treated like zero and stored as NULL.
    ''' </summary>
    Private Shared Function NullIfZero(value As Long) As Object
        Return If(value <= 0, DirectCast(DBNull.Value, Object), value)
    End Function

    ''' <summary>
    ''' A size of 0 leaves Size unset, and -1 selects max length for NVarChar. A Nothing value
    ''' becomes DBNull, so SQL receives NULL.
    ''' </summary>
    Private Shared Function Param(name As String, type As SqlDbType, value As Object, Optional size As Integer = 0) As SqlParameter
        Dim parameter As New SqlParameter(name, type)
        If size <> 0 Then parameter.Size = size
        parameter.Value = If(value, DirectCast(DBNull.Value, Object))
        Return parameter
    End Function

    ''' <summary>
    ''' Returns the integer form of the first column of the first row. No row or a NULL gives 0,
    ''' which callers read as "none found" or "false".
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Integer
        Dim value = ScalarObject(connection, tx, sql, parameters)
        Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' tx may be Nothing for work outside a transaction. Because a SqlParameter can belong to only
    ''' one command's collection, each call needs freshly built parameters.
    ''' </summary>
    Private Shared Function ScalarObject(connection As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Object
        Using command As New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Returns the trimmed text of the first value, or an empty string for no row or NULL. It takes
    ''' no parameters, so only fixed SQL is passed.
    ''' </summary>
    Private Shared Function ScalarText(connection As SqlConnection, tx As SqlTransaction, sql As String) As String
        Dim value = ScalarObject(connection, tx, sql)
        Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.InvariantCulture).Trim())
    End Function

    ''' <summary>
    ''' Returns the affected-row count, which callers compare with 0 to detect missing rows or add
    ''' up for reporting.
    ''' </summary>
    Private Shared Function Execute(connection As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function
End Class
