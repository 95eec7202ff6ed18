' Reads, validates, saves and soft-deletes project rows in SQL Server, and shapes each query
' around whether optional columns and tables exist in the connected database. ReadProjects probes
' the schema first, then builds one SELECT whose columns and filters follow those probes, and adds
' type and state labels afterwards. SaveProject opens a serializable transaction and hands it to
' SaveProjectWithin. That method checks name and code uniqueness under update locks, inserts or
' updates, assigns a code when none was given, writes optional branch and budget-alert columns,
' and may switch on the projects setting for the first project. DeleteProject refuses projects
' referenced from the tagged tables and otherwise marks the row deleted, and all SQL goes through
' the Param, Scalar, ScalarText and Execute helpers, which carry the caller's connection and
' transaction.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Plain data holder for a project item; its string properties start as empty text rather than
''' Nothing.
''' </summary>
Public NotInheritable Class SilaProjectItemRecord
    Public Property ProjectItemID As Long
    Public Property ProjectID As Long
    Public Property ItemNo As String = ""
    Public Property ItemName As String = ""
    Public Property PlannedCost As Decimal
    Public Property Note As String = ""
    Public Property SortOrder As Integer
    Public Property HideItem As Boolean
End Class

''' <summary>Business rules for projects: listing, validation, saving and deleting.
''' Every write validates first and runs inside a transaction.</summary>
Public NotInheritable Class SilaProjectService
    ''' <summary>
    ''' State codes form the contiguous range 0 to 4, which ValidateRecord checks as a range, so a
    ''' new state must stay within or extend it; ReadProjects uses StateCancelled to drop rows from
    ''' picker lists.
    ''' </summary>
    Public Const StatePlanned As Integer = 0
    Public Const StateActive As Integer = 1
    Public Const StateOnHold As Integer = 2
    Public Const StateCompleted As Integer = 3
    Public Const StateCancelled As Integer = 4
    ''' <summary>
    ''' ValidateRecord accepts only these two type codes, but TypeName labels any value other than
    ''' TypeCustomerContract as internal.
    ''' </summary>
    Public Const TypeInternal As Integer = 0
    Public Const TypeCustomerContract As Integer = 1
    ''' <summary>
    ''' Limits apply to trimmed text in ValidateRecord and also serve as the NVarChar parameter
    ''' sizes for name and code.
    ''' </summary>
    Public Const MaxNameLength As Integer = 200
    Public Const MaxNoLength As Integer = 50

    ' Transaction tables that may carry a ProjectID.
    Private Shared ReadOnly TaggedTables As String() = {
        "TblFatora", "TblFatoraHaraka", "TblEsal", "TblQaidNo", "TblQaid", "TblGarmetraAmal"
    }

    ''' <summary>
    ''' Private constructor: the class only exposes shared members and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a state code to its display label; an unknown code yields an empty string instead of an
    ''' exception.
    ''' </summary>
    Public Shared Function StateName(state As Integer) As String
        Select Case state
            Case StatePlanned : Return "مخطط"
            Case StateActive : Return "جارٍ"
            Case StateOnHold : Return "متوقف"
            Case StateCompleted : Return "مكتمل"
            Case StateCancelled : Return "ملغى"
            Case Else : Return ""
        End Select
    End Function

    Public Shared Function TypeName(projectType As Integer) As String
        Return If(projectType = TypeCustomerContract, "عقد عميل", "داخلي")
    End Function

    ''' <summary>
    ''' True only when dbo.TblProject exists as a user table; any exception, including a failed
    ''' connection, also yields False, so a missing table and an unreachable server look the same.
    ''' </summary>
    Public Shared Function SchemaReady(cs As String) As Boolean
        Try
            Using connection As New SqlConnection(cs)
                Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblProject',N'U') IS NULL THEN 0 ELSE 1 END", connection)
                    connection.Open()
                    Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns non-deleted projects, newest ProjectID first. includeHidden keeps rows with
    ''' HideProject set, and pickerOnly drops cancelled ones; branchId filters only when it is
    ''' positive and the branch schema exists.
    ''' </summary>
    Public Shared Function ReadProjects(cs As String, includeHidden As Boolean, pickerOnly As Boolean, Optional branchId As Long = 0) As DataTable
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Both probes run before the SQL is built; each optional block selects either real
            ' expressions or typed constants under the same column names, so callers get the same
            ' columns whatever the schema holds.
            Dim branchAware = BranchColumnExists(connection, Nothing)
            Dim itemAware = ItemsSchemaExists(connection, Nothing)
            Using command As New SqlCommand(
                "SELECT p.ProjectID,ISNULL(p.ProjectNo,N'') ProjectNo,p.ProjectName,p.ProjectType,p.ProjectState," &
                "ISNULL(p.CustomerTreeID,0) CustomerTreeID,ISNULL(t.TreeName,N'') CustomerName," &
                "ISNULL(p.DefaultTreeCostID,0) DefaultTreeCostID,ISNULL(c.TreeCostName,N'') TreeCostName," &
                "p.DateStart,p.DateFinish,p.ContractValue,p.EstimatedCost,ISNULL(p.ProjectDetails,N'') ProjectDetails," &
                "CONVERT(bit,CASE WHEN ISNULL(p.HideProject,0)<>0 THEN 1 ELSE 0 END) HideProject," &
                If(branchAware, "ISNULL(p.BranchID,0) BranchID,ISNULL((SELECT TOP(1) b.BranchName FROM dbo.TblBranch b WHERE b.BranchID=p.BranchID),N'') BranchName ", "CONVERT(bigint,0) BranchID,N'' BranchName ") &
                If(itemAware, ",p.BudgetAlertMode,(SELECT SUM(i.PlannedCost) FROM dbo.TblProjectItem i WHERE i.ProjectID=p.ProjectID AND i.Del=0) PlannedTotal," &
                "(SELECT COUNT(*) FROM dbo.TblProjectItem i WHERE i.ProjectID=p.ProjectID AND i.Del=0) ItemCount ",
                    ",CONVERT(int,NULL) BudgetAlertMode,CONVERT(decimal(18,3),NULL) PlannedTotal,0 ItemCount ") &
                "FROM dbo.TblProject p LEFT JOIN dbo.TblTree t ON t.TreeID=p.CustomerTreeID LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=p.DefaultTreeCostID " &
                "WHERE p.Del=0 AND (@hidden=1 OR ISNULL(p.HideProject,0)=0) AND (@picker=0 OR p.ProjectState<>@cancelled) " &
                If(branchAware AndAlso branchId > 0, "AND ISNULL(p.BranchID,0) IN (0," & branchId.ToString(CultureInfo.InvariantCulture) & ") ", "") &
                "ORDER BY p.ProjectID DESC", connection)
                ' With pickerOnly True and includeHidden False, only visible projects whose state
                ' is not 4 come back. A positive branchId is inlined as invariant digits, e.g. 7
                ' gives IN (0,7), so projects with no branch (0 or NULL) appear under every
                ' branch.
                command.Parameters.Add("@hidden", SqlDbType.Bit).Value = includeHidden
                command.Parameters.Add("@picker", SqlDbType.Bit).Value = pickerOnly
                command.Parameters.Add("@cancelled", SqlDbType.Int).Value = StateCancelled
                Dim table As New DataTable()
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                ' Label columns are added after Fill and computed from the numeric codes through
                ' TypeName and StateName.
                table.Columns.Add("ProjectTypeName", GetType(String))
                table.Columns.Add("ProjectStateName", GetType(String))
                For Each row As DataRow In table.Rows
                    row("ProjectTypeName") = TypeName(Convert.ToInt32(row("ProjectType"), CultureInfo.InvariantCulture))
                    row("ProjectStateName") = StateName(Convert.ToInt32(row("ProjectState"), CultureInfo.InvariantCulture))
                Next
                ' AcceptChanges clears the Modified state left by the label writes, so the
                ' returned table starts with no pending edits.
                table.AcceptChanges()
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' True only when TblProject has BranchID and TblBranch exists. tx may be Nothing outside a
    ''' transaction, but it must be the open transaction when one is active on the connection,
    ''' because SqlCommand requires it.
    ''' </summary>
    Private Shared Function BranchColumnExists(connection As SqlConnection, tx As SqlTransaction) As Boolean
        Return Scalar(connection, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProject',N'BranchID') IS NULL OR OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL THEN 0 ELSE 1 END") = 1
    End Function

    ''' <summary>
    ''' Requires both the BudgetAlertMode column and TblProjectItem, so the read and save paths
    ''' decide on the same pair.
    ''' </summary>
    Private Shared Function ItemsSchemaExists(connection As SqlConnection, tx As SqlTransaction) As Boolean
        Return Scalar(connection, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProject',N'BudgetAlertMode') IS NULL OR OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NULL THEN 0 ELSE 1 END") = 1
    End Function

    ''' <summary>
    ''' Validation runs before any connection opens. The whole save then runs in one Serializable
    ''' transaction, so the uniqueness checks and the write cannot interleave with another save. If
    ''' anything throws, tx is disposed without Commit and the work rolls back.
    ''' </summary>
    Public Shared Function SaveProject(cs As String, record As SilaProjectRecord, user As Long) As SilaProjectSaveResult
        ValidateRecord(record)
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim result = SaveProjectWithin(connection, tx, record, user, True)
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Throws ArgumentNullException for Nothing and ArgumentException with a user-facing message
    ''' for each broken rule. Text is trimmed before measuring, so an all-space name counts as
    ''' empty. Dates compare by day only, so start and finish on the same day pass. Nothing amounts
    ''' are allowed; only negative ones fail.
    ''' </summary>
    Private Shared Sub ValidateRecord(record As SilaProjectRecord)
        If record Is Nothing Then Throw New ArgumentNullException(NameOf(record))
        Dim name = If(record.ProjectName, "").Trim()
        Dim no = If(record.ProjectNo, "").Trim()
        Dim detail = If(record.ProjectDetails, "").Trim()
        If name.Length = 0 Then Throw New ArgumentException("أدخل اسم المشروع.")
        If name.Length > MaxNameLength Then Throw New ArgumentException("اسم المشروع بحد أقصى " & MaxNameLength & " حرفًا.")
        If no.Length > MaxNoLength Then Throw New ArgumentException("كود المشروع بحد أقصى " & MaxNoLength & " حرفًا.")
        If record.ProjectState < StatePlanned OrElse record.ProjectState > StateCancelled Then Throw New ArgumentException("اختر حالة المشروع.")
        If record.ProjectType <> TypeInternal AndAlso record.ProjectType <> TypeCustomerContract Then Throw New ArgumentException("اختر نوع المشروع.")
        If record.DateStart.HasValue AndAlso record.DateFinish.HasValue AndAlso record.DateFinish.Value.Date < record.DateStart.Value.Date Then Throw New ArgumentException("تاريخ نهاية المشروع قبل تاريخ بدايته.")
        If (record.ContractValue.HasValue AndAlso record.ContractValue.Value < 0D) OrElse
           (record.EstimatedCost.HasValue AndAlso record.EstimatedCost.Value < 0D) Then Throw New ArgumentException("قيمة العقد والتكلفة التقديرية لا تكونان بالسالب.")
    End Sub

    ''' <summary>
    ''' The caller owns the connection and transaction and must commit; this method never commits,
    ''' so it can join a larger transaction. ProjectID 0 means insert, any other value updates that
    ''' row. It validates again because it is reachable without going through SaveProject.
    ''' </summary>
    Friend Shared Function SaveProjectWithin(connection As SqlConnection, tx As SqlTransaction, record As SilaProjectRecord, user As Long, Optional enableOnFirst As Boolean = True) As SilaProjectSaveResult
        ValidateRecord(record)
        Dim name = If(record.ProjectName, "").Trim()
        Dim no As String = If(record.ProjectNo, "").Trim()
        Dim detail = If(record.ProjectDetails, "").Trim()
        Dim result As New SilaProjectSaveResult()

        ' Name must be unique among non-deleted rows other than this record; on insert @id is 0.
        ' UPDLOCK with HOLDLOCK keeps the checked range locked until commit, so a concurrent save
        ' of the same name waits rather than slipping through.
        If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ProjectName=@name AND ProjectID<>@id",
           Param("@name", SqlDbType.NVarChar, name, MaxNameLength), Param("@id", SqlDbType.BigInt, record.ProjectID, 0)) > 0 Then
            Throw New ArgumentException("يوجد مشروع آخر بالاسم نفسه.")
        End If
        ' A blank code skips this check, since the code is optional and may be filled in later.
        If no.Length > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND ProjectNo=@no AND ProjectID<>@id",
           Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, record.ProjectID, 0)) > 0 Then
            Throw New ArgumentException("يوجد مشروع آخر بالكود نفسه.")
        End If

        ' Detect the first project record inside the same write transaction.
        Dim firstProject = False
        ' firstProject counts every row, deleted ones included, so after deleting the only project
        ' the next insert is not treated as the first.
        If record.ProjectID = 0 Then
            firstProject = Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WITH(UPDLOCK,HOLDLOCK)") = 0
            If no.Length = 0 Then
                ' With no code given, the newest row's code (by highest ProjectID, deleted rows
                ' included) is passed to GetNextSerial. The result is dropped when it is too long
                ' or already used by a live row; no then stays empty and the ID fallback below
                ' applies.
                Dim lastNo = ScalarText(connection, tx, "SELECT TOP(1) ISNULL(ProjectNo,N'') FROM dbo.TblProject ORDER BY ProjectID DESC")
                If lastNo.Length > 0 Then no = GetNextSerial(lastNo)
                If no.Length > MaxNoLength OrElse (no.Length > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WHERE Del=0 AND ProjectNo=@no", Param("@no", SqlDbType.NVarChar, no, MaxNoLength)) > 0) Then no = ""
            End If
        End If

        ' The audit dates are written as calendar dates, the times separately.
        Using command As New SqlCommand(
            "DECLARE @saved TABLE(ID bigint); " &
            "IF @id=0 INSERT dbo.TblProject(ProjectNo,ProjectName,ProjectType,ProjectState,CustomerTreeID,DefaultTreeCostID,DateStart,DateFinish,ContractValue,EstimatedCost,ProjectDetails,HideProject,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.ProjectID INTO @saved VALUES(@no,@name,@type,@state,@customer,@cost,@start,@finish,@contract,@estimated,@details,@hide,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
            "ELSE UPDATE dbo.TblProject SET ProjectNo=@no,ProjectName=@name,ProjectType=@type,ProjectState=@state,CustomerTreeID=@customer,DefaultTreeCostID=@cost,DateStart=@start,DateFinish=@finish,ContractValue=@contract,EstimatedCost=@estimated,ProjectDetails=@details,HideProject=@hide,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " &
            "OUTPUT INSERTED.ProjectID INTO @saved WHERE ProjectID=@id AND Del=0; SELECT ID FROM @saved;", connection, tx)
            ' The batch inserts when @id is 0, otherwise updates only a non-deleted row; OUTPUT
            ' puts the ID into @saved either way, so an update that matches nothing returns no
            ' row.
            command.Parameters.Add(Param("@id", SqlDbType.BigInt, record.ProjectID, 0))
            ' An empty code is stored as NULL so uncoded projects do not collide on an empty code
            ' before the fallback runs.
            command.Parameters.Add(Param("@no", SqlDbType.NVarChar, If(no.Length = 0, CType(DBNull.Value, Object), no), MaxNoLength))
            command.Parameters.Add(Param("@name", SqlDbType.NVarChar, name, MaxNameLength))
            command.Parameters.Add(Param("@type", SqlDbType.Int, record.ProjectType, 0))
            command.Parameters.Add(Param("@state", SqlDbType.Int, record.ProjectState, 0))
            ' IDs of zero or less mean no link and are stored as NULL.
            command.Parameters.Add(Param("@customer", SqlDbType.BigInt, If(record.CustomerTreeID > 0, CType(record.CustomerTreeID, Object), DBNull.Value), 0))
            command.Parameters.Add(Param("@cost", SqlDbType.BigInt, If(record.DefaultTreeCostID > 0, CType(record.DefaultTreeCostID, Object), DBNull.Value), 0))
            command.Parameters.Add(Param("@start", SqlDbType.Date, If(record.DateStart.HasValue, CType(record.DateStart.Value.Date, Object), DBNull.Value), 0))
            command.Parameters.Add(Param("@finish", SqlDbType.Date, If(record.DateFinish.HasValue, CType(record.DateFinish.Value.Date, Object), DBNull.Value), 0))
            Dim contract = Param("@contract", SqlDbType.Decimal, If(record.ContractValue.HasValue, CType(record.ContractValue.Value, Object), DBNull.Value), 0)
            ' Precision and scale are set explicitly so the value is sent as decimal(18,3) instead
            ' of being inferred from the value itself.
            contract.Precision = 18 : contract.Scale = 3 : command.Parameters.Add(contract)
            Dim estimated = Param("@estimated", SqlDbType.Decimal, If(record.EstimatedCost.HasValue, CType(record.EstimatedCost.Value, Object), DBNull.Value), 0)
            estimated.Precision = 18 : estimated.Scale = 3 : command.Parameters.Add(estimated)
            ' Size -1 sends nvarchar(max); empty details are stored as NULL.
            command.Parameters.Add(Param("@details", SqlDbType.NVarChar, If(detail.Length = 0, CType(DBNull.Value, Object), detail), -1))
            command.Parameters.Add(Param("@hide", SqlDbType.Int, If(record.HideProject, 1, 0), 0))
            command.Parameters.Add(Param("@user", SqlDbType.BigInt, user, 0))
            Dim saved = command.ExecuteScalar()
            ' No ID back means the row to update was missing or already deleted; the exception
            ' leaves the caller's transaction uncommitted.
            If saved Is Nothing OrElse IsDBNull(saved) Then Throw New DBConcurrencyException("المشروع لم يعد متاحًا؛ أعد تحميل القائمة.")
            result.ProjectID = Convert.ToInt64(saved, CultureInfo.InvariantCulture)
        End Using

        ' Fallback code is the ID as text, e.g. ProjectID 42 gives "42". It is written only if no
        ' other live project already uses "42"; otherwise the column stays NULL and
        ' result.ProjectNo is empty. This also runs on updates saved with a blank code.
        If no.Length = 0 Then
            no = result.ProjectID.ToString(CultureInfo.InvariantCulture)
            If Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WHERE Del=0 AND ProjectNo=@no AND ProjectID<>@id",
               Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, result.ProjectID, 0)) = 0 Then
                Execute(connection, tx, "UPDATE dbo.TblProject SET ProjectNo=@no WHERE ProjectID=@id",
                       Param("@no", SqlDbType.NVarChar, no, MaxNoLength), Param("@id", SqlDbType.BigInt, result.ProjectID, 0))
            Else
                no = ""
            End If
        End If
        result.ProjectNo = no

        ' Optional columns, written only where the schema has them.
        If record.BranchID.HasValue AndAlso BranchColumnExists(connection, tx) Then
            Dim branchId = record.BranchID.Value
            If branchId > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE BranchID=@branch AND Del=0",
               Param("@branch", SqlDbType.BigInt, branchId, 0)) = 0 Then Throw New ArgumentException("الفرع المحدد للمشروع لم يعد موجودًا.")
            Execute(connection, tx, "UPDATE dbo.TblProject SET BranchID=@branch WHERE ProjectID=@id",
                   Param("@branch", SqlDbType.BigInt, If(branchId > 0, CType(branchId, Object), DBNull.Value), 0),
                   Param("@id", SqlDbType.BigInt, result.ProjectID, 0))
        End If
        ' Written only when SaveBudgetAlertMode is set; Nothing stores NULL, and only values 0 to
        ' 2 are accepted.
        If record.SaveBudgetAlertMode AndAlso ItemsSchemaExists(connection, tx) Then
            Dim mode = record.BudgetAlertMode
            If mode.HasValue AndAlso (mode.Value < 0 OrElse mode.Value > 2) Then Throw New ArgumentException("اختر وضع تنبيه تجاوز البنود.")
            Execute(connection, tx, "UPDATE dbo.TblProject SET BudgetAlertMode=@mode WHERE ProjectID=@id",
                   Param("@mode", SqlDbType.Int, If(mode.HasValue, CType(mode.Value, Object), DBNull.Value), 0),
                   Param("@id", SqlDbType.BigInt, result.ProjectID, 0))
        End If

        ' Runs only for the first project, when enableOnFirst is set and TblProgSetting has
        ' UseProjects. If ScopeAvailable allows Projects, settings rows with group 0 or NULL that
        ' are still off are switched on, and EnabledProjects reports whether any changed.
        ' Otherwise nothing is written and LicenceBlockedEnable reports whether such rows exist.
        If enableOnFirst AndAlso firstProject AndAlso
           Scalar(connection, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'UseProjects') IS NULL THEN 0 ELSE 1 END") = 1 Then
            If VelratoModuleAccessService.ScopeAvailable("Projects") Then
                result.EnabledProjects = Execute(connection, tx, "UPDATE dbo.TblProgSetting SET UseProjects=1 WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseProjects,0)=0") > 0
            Else
                result.LicenceBlockedEnable = Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseProjects,0)=0") > 0
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tables from TaggedTables that lack a ProjectID column are skipped. The first table holding
    ''' any row with this ProjectID returns True, whatever that row's own delete flag. This runs on
    ''' its own connection, outside any transaction.
    ''' </summary>
    Public Shared Function IsUsed(cs As String, projectId As Long) As Boolean
        Using connection As New SqlConnection(cs)
            connection.Open()
            For Each tableName In TaggedTables
                If Scalar(connection, Nothing, "SELECT CASE WHEN COL_LENGTH(N'dbo." & tableName & "',N'ProjectID') IS NULL THEN 0 ELSE 1 END") = 0 Then Continue For
                If Scalar(connection, Nothing, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo." & tableName & " WHERE ProjectID=@id) THEN 1 ELSE 0 END",
                          Param("@id", SqlDbType.BigInt, projectId, 0)) = 1 Then Return True
            Next
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Soft delete: it sets Del and the delete audit fields and keeps the row. Zero rows updated
    ''' means the project was already deleted or never existed, and the transaction is then left
    ''' uncommitted.
    ''' </summary>
    Public Shared Sub DeleteProject(cs As String, projectId As Long, user As Long)
        If projectId <= 0 Then Throw New ArgumentException("اختر مشروعًا.")
        If IsUsed(cs, projectId) Then Throw New InvalidOperationException("لا يمكن حذف مشروع عليه مستندات؛ فعّل «مخفي» بدل الحذف.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Execute(connection, tx, "UPDATE dbo.TblProject SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE ProjectID=@id AND Del=0",
                           Param("@user", SqlDbType.BigInt, user, 0), Param("@id", SqlDbType.BigInt, projectId, 0)) = 0 Then Throw New DBConcurrencyException("المشروع لم يعد متاحًا؛ أعد تحميل القائمة.")
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Size 0 leaves the provider's default size; -1 means max. A Nothing value is sent as DBNull.
    ''' </summary>
    Private Shared Function Param(name As String, type As SqlDbType, value As Object, Optional size As Integer = 0) As SqlParameter
        Dim parameter As New SqlParameter(name, type)
        If size <> 0 Then parameter.Size = size
        parameter.Value = If(value, DBNull.Value)
        Return parameter
    End Function

    ''' <summary>
    ''' No row or NULL returns 0, so an empty result reads as a zero count or a false flag; non-null
    ''' values are converted to Int32.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' No row or NULL gives an empty string; other values are converted with the invariant culture
    ''' and trimmed.
    ''' </summary>
    Private Shared Function ScalarText(connection As SqlConnection, tx As SqlTransaction, sql As String) As String
        Using command As New SqlCommand(sql, connection, tx)
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        End Using
    End Function

    ''' <summary>
    ''' Returns the affected-row count, which callers use to detect updates that matched nothing.
    ''' </summary>
    Private Shared Function Execute(connection As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function
End Class
