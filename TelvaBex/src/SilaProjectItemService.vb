' Manages a project's planned cost items and measures the actual cost booked against each item
' from invoice lines and journal lines. Items live in TblProjectItem and are soft-deleted through
' Del. Each save or delete re-syncs the project's EstimatedCost inside the same transaction.
' ActualSql builds the cost query, ActualCostByItem runs it into a dictionary keyed by item id,
' and BuildVariance joins that dictionary to the item list; OverPlannedItems runs BuildVariance
' once per active project. Budget checks read the item and its effective alert mode, then Decide
' adds the new amount to the current actual and compares the result with the 25/50/75/100 percent
' thresholds; LastAlertThreshold keeps the highest level already warned. Many readers call
' SchemaReady first and return empty or zero results on databases without the item schema.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Globalization
Imports System.Linq

''' <summary>بنود المشروع الداخلية والفعلي الناتج منها دون أي ربط خارجي.</summary>
Public NotInheritable Class SilaProjectItemService
    ''' <summary>
    ''' Alert mode values as stored in the settings and project columns. Decide blocks only for
    ''' AlertBlock, and any mode other than AlertNone can produce a warning.
    ''' </summary>
    Public Const AlertNone As Integer = 0
    Public Const AlertWarnOnce As Integer = 1
    Public Const AlertBlock As Integer = 2
    ''' <summary>
    ''' Limits checked by SaveItem against the trimmed name and number. The same values also size
    ''' the NVarChar parameters.
    ''' </summary>
    Public Const MaxNameLength As Integer = 200
    Public Const MaxNoLength As Integer = 50
    ''' <summary>
    ''' Captions for the synthetic variance rows that carry ProjectItemID 0. NoItemCaption labels
    ''' cost that has no item; WholeProjectCaption labels the single row BuildVariance returns for a
    ''' project without items.
    ''' </summary>
    Public Const NoItemCaption As String = "بلا بند"
    Public Const WholeProjectCaption As String = "المشروع كله (بلا بنود)"

    ''' <summary>عتبات التنبيه (بالمائة) المدعومة عند عبور كل منها.</summary>
    Private Shared ReadOnly Thresholds As Integer() = {25, 50, 75, 100}

    ''' <summary>أنواع المستندات المُطبَّق عليها وسم البند إن وُجد لديها عمود ProjectItemID.</summary>
    Private Shared ReadOnly TaggedTables As String() = {
        "TblFatora", "TblFatoraHaraka", "TblEsal",
        "TblQaidNo", "TblQaid", "TblGarmetraAmal"}

    ''' <summary>
    ''' The private constructor means the class is never instantiated and is used only through its
    ''' Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any value not listed, Normal included, shows the normal caption.
    ''' </summary>
    Public Shared Function StatusName(status As SilaProjectItemStatus) As String
        Select Case status
            Case SilaProjectItemStatus.Quarter : Return "ربع"
            Case SilaProjectItemStatus.Half : Return "نصف"
            Case SilaProjectItemStatus.ThreeQuarters : Return "ثلاثة أرباع"
            Case SilaProjectItemStatus.Over : Return "تجاوز"
            Case Else : Return "طبيعي"
        End Select
    End Function

    ''' <summary>
    ''' Mode numbers other than 0 and 2 fall to the Else branch and show the warn-once caption. This
    ''' matches the default of 1 used by CompanyAlertMode and EffectiveAlertMode.
    ''' </summary>
    Public Shared Function AlertModeName(mode As Integer) As String
        Select Case mode
            Case AlertNone : Return "بلا تنبيه"
            Case AlertBlock : Return "منع التجاوز إلا بصلاحية"
            Case Else : Return "تنبيه مرة لكل حد"
        End Select
    End Function

    ''' <summary>لون الحالة بحسب النسبة المئوية؛ Nothing أو 0 = طبيعي، >100 = تجاوز.</summary>
    Public Shared Function StatusFor(percent As Decimal?) As SilaProjectItemStatus
        ' No percent means the plan is not positive (MakeVariance leaves it Nothing), so the row
        ' stays Normal.
        If Not percent.HasValue Then Return SilaProjectItemStatus.Normal

        ' Cases are tested from the top, so each band runs from its bound up to the next one. A
        ' value of 80 gives ThreeQuarters, exactly 100 still gives ThreeQuarters, and only values
        ' strictly above 100, such as 100.1, are Over. Values below 25, negatives included, are
        ' Normal.
        Select Case percent.Value
            Case Is > 100D : Return SilaProjectItemStatus.Over
            Case Is >= 75D : Return SilaProjectItemStatus.ThreeQuarters
            Case Is >= 50D : Return SilaProjectItemStatus.Half
            Case Is >= 25D : Return SilaProjectItemStatus.Quarter
            Case Else : Return SilaProjectItemStatus.Normal
        End Select
    End Function

    ''' <summary>
    ''' Opens its own connection, and any failure, an unreachable server included, returns False
    ''' instead of throwing.
    ''' </summary>
    Public Shared Function SchemaReady(cs As String) As Boolean
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                Return SchemaReady(connection, Nothing)
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The schema counts as ready only when the item table exists and TblQaid already has its
    ''' ProjectItemID column. Both checks use metadata functions, so the query never touches objects
    ''' that may not exist.
    ''' </summary>
    Private Shared Function SchemaReady(connection As SqlConnection, tx As SqlTransaction) As Boolean
        Return Scalar(connection, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NULL OR " &
            "COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NULL THEN 0 ELSE 1 END") = 1
    End Function

    ''' <summary>قراءة بنود مشروع؛ المخفي يُدرج فقط عند includeHidden=True.</summary>
    Public Shared Function ReadItems(cs As String, projectId As Long, includeHidden As Boolean) As DataTable
        Dim result As New DataTable()
        ' Non-positive ids get an empty table with the same columns as the query, so callers such
        ' as BuildVariance can always read rows by column name.
        If projectId <= 0 Then Return EmptyItems()

        Using connection = New SqlConnection(cs)
            connection.Open()
            ' An unready schema also gets the empty shape. There is no Try here, so connection and
            ' query errors reach the caller.
            If Not SchemaReady(connection, Nothing) Then Return EmptyItems()

            Using command = New SqlCommand(
                "SELECT ProjectItemID,ProjectID,ISNULL(ItemNo,N'') ItemNo,ItemName," &
                "PlannedCost,ISNULL(Note,N'') Note,SortOrder," &
                "CONVERT(bit,CASE WHEN ISNULL(HideItem,0)<>0 THEN 1 ELSE 0 END) HideItem," &
                "LastAlertThreshold " &
                "FROM dbo.TblProjectItem " &
                "WHERE ProjectID=@project AND Del=0 " &
                "AND (@hidden=1 OR ISNULL(HideItem,0)=0) " &
                "ORDER BY SortOrder,ProjectItemID", connection)
                ' @hidden=1 turns off the hide filter in the WHERE clause; with False, only rows
                ' whose HideItem is NULL or 0 are returned. HideItem is normalised to a bit so the
                ' column reads as Boolean either way.
                command.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
                command.Parameters.Add("@hidden", SqlDbType.Bit).Value = includeHidden
                Using adapter = New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Column names and types mirror the ReadItems select list, and both must change together when
    ''' a column is added.
    ''' </summary>
    Private Shared Function EmptyItems() As DataTable
        Dim result As New DataTable()
        result.Columns.Add("ProjectItemID", GetType(Long))
        result.Columns.Add("ProjectID", GetType(Long))
        result.Columns.Add("ItemNo", GetType(String))
        result.Columns.Add("ItemName", GetType(String))
        result.Columns.Add("PlannedCost", GetType(Decimal))
        result.Columns.Add("Note", GetType(String))
        result.Columns.Add("SortOrder", GetType(Integer))
        result.Columns.Add("HideItem", GetType(Boolean))
        result.Columns.Add("LastAlertThreshold", GetType(Integer))
        Return result
    End Function

    ''' <summary>
    ''' True only when the project has at least one live, visible item; hidden items don't count.
    ''' Errors and an unready schema both give False.
    ''' </summary>
    Public Shared Function HasItems(cs As String, projectId As Long) As Boolean
        If projectId <= 0 Then Return False
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return False

                Return Scalar(connection, Nothing,
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProjectItem " &
                    "WHERE ProjectID=@project AND Del=0 AND ISNULL(HideItem,0)=0) " &
                    "THEN 1 ELSE 0 END",
                    Param("@project", SqlDbType.BigInt, projectId)) = 1
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The lookup is by id alone with no Del filter, so a soft-deleted item still returns its name.
    ''' A missing row, a non-positive id or any error gives an empty string.
    ''' </summary>
    Public Shared Function ItemName(cs As String, projectItemId As Long) As String
        If projectItemId <= 0 Then Return ""
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return ""

                Return ScalarText(connection, Nothing,
                    "SELECT TOP(1) ISNULL(ItemName,N'') FROM dbo.TblProjectItem " &
                    "WHERE ProjectItemID=@id",
                    Param("@id", SqlDbType.BigInt, projectItemId))
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' An id of 0 or below means no item and is accepted for any project. A real item must be live
    ''' and belong to the given project. There is no Try, so database errors propagate.
    ''' </summary>
    Public Shared Function BelongsTo(cs As String, projectItemId As Long, projectId As Long) As Boolean
        If projectItemId <= 0 Then Return True
        If projectId <= 0 Then Return False

        Using connection = New SqlConnection(cs)
            connection.Open()
            If Not SchemaReady(connection, Nothing) Then Return False

            Return Scalar(connection, Nothing,
                "SELECT COUNT(*) FROM dbo.TblProjectItem " &
                "WHERE ProjectItemID=@id AND ProjectID=@project AND Del=0",
                Param("@id", SqlDbType.BigInt, projectItemId),
                Param("@project", SqlDbType.BigInt, projectId)) = 1
        End Using
    End Function

    ''' <summary>
    ''' Inserts the item when ProjectItemID is 0, otherwise updates it, and returns its id. Input is
    ''' validated before any connection opens. The existence and name checks, the defaults, the
    ''' write and the estimate sync then run in one Serializable transaction. The record receives
    ''' the final id, number and sort only after commit.
    ''' </summary>
    Public Shared Function SaveItem(cs As String, record As SilaProjectItemRecord, user As Long) As Long
        If record Is Nothing Then Throw New ArgumentNullException(NameOf(record))

        ' Null text fields become empty and are trimmed, so the length limits and the
        ' duplicate-name check apply to the form that is stored.
        Dim cleanName = If(record.ItemName, "").Trim()
        Dim itemNo = If(record.ItemNo, "").Trim()
        Dim note = If(record.Note, "").Trim()
        If record.ProjectID <= 0 Then Throw New ArgumentException("احفظ المشروع أولًا ثم أضف بنوده.")
        If cleanName.Length = 0 Then Throw New ArgumentException("أدخل اسم البند.")
        If cleanName.Length > MaxNameLength Then Throw New ArgumentException("اسم البند بحد أقصى " & MaxNameLength & " حرفًا.")
        If itemNo.Length > MaxNoLength Then Throw New ArgumentException("كود البند بحد أقصى " & MaxNoLength & " حرفًا.")
        ' A planned cost of zero is allowed; only negative values are rejected.
        If record.PlannedCost < 0D Then Throw New ArgumentException("التكلفة المخططة للبند لا تكون بالسالب.")

        Dim id As Long
        Using connection = New SqlConnection(cs)
            connection.Open()
            ' Refuses to write when the item schema is not in place.
            If Not SchemaReady(connection, Nothing) Then Throw New InvalidOperationException("قاعدة البيانات تحتاج تحديث البنية لبنود المشاريع؛ أعد تسجيل الدخول.")
            ' Serializable isolation combined with the UPDLOCK,HOLDLOCK hint below keeps this
            ' project's name range locked until commit. Two concurrent saves of the same name
            ' therefore cannot both pass the duplicate check.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' The project must still exist and not be soft-deleted. Throwing here rolls the
                ' transaction back when the Using block disposes it.
                If Scalar(connection, tx,
                    "SELECT COUNT(*) FROM dbo.TblProject WHERE ProjectID=@project AND Del=0",
                    Param("@project", SqlDbType.BigInt, record.ProjectID)) = 0 Then
                    Throw New ArgumentException("المشروع لم يعد موجودًا.")
                End If
                ' ProjectItemID<>@id excludes the item itself on update. On insert @id is 0, so
                ' every live item with that name counts.
                If Scalar(connection, tx,
                    "SELECT COUNT(*) FROM dbo.TblProjectItem WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE ProjectID=@project AND Del=0 AND ItemName=@name AND ProjectItemID<>@id",
                    Param("@project", SqlDbType.BigInt, record.ProjectID),
                    Param("@name", SqlDbType.NVarChar, cleanName, MaxNameLength),
                    Param("@id", SqlDbType.BigInt, record.ProjectItemID)) > 0 Then
                    Throw New ArgumentException("يوجد بند آخر بالاسم نفسه في هذا المشروع.")
                End If

                ' An empty number is derived from the live item with the highest id in the
                ' project, other than this one, through GetNextSerial. With no previous number the
                ' first item gets "1". A generated value longer than MaxNoLength is dropped, and
                ' the item is then stored with a NULL number.
                If itemNo.Length = 0 Then
                    Dim previous = ScalarText(connection, tx,
                        "SELECT TOP(1) ISNULL(ItemNo,N'') FROM dbo.TblProjectItem " &
                        "WHERE ProjectID=@project AND Del=0 AND ProjectItemID<>@id " &
                        "ORDER BY ProjectItemID DESC",
                        Param("@project", SqlDbType.BigInt, record.ProjectID),
                        Param("@id", SqlDbType.BigInt, record.ProjectItemID))
                    itemNo = If(previous.Length > 0, TelvaBexModule.GetNextSerial(previous), "1")
                    If itemNo.Length > MaxNoLength Then itemNo = ""
                End If

                Dim sort = record.SortOrder
                ' Only new items without an explicit order are appended, using MAX(SortOrder)+1
                ' over live items: 1 for the first item, 6 after items sorted 1 to 5. Updates keep
                ' whatever sort the record carries, 0 included.
                If record.ProjectItemID = 0 AndAlso sort = 0 Then
                    sort = Scalar(connection, tx,
                        "SELECT ISNULL(MAX(SortOrder),0)+1 FROM dbo.TblProjectItem " &
                        "WHERE ProjectID=@project AND Del=0",
                        Param("@project", SqlDbType.BigInt, record.ProjectID))
                End If

                ' One batch serves both paths, and OUTPUT returns the id from either branch. The
                ' update is limited to a live row of the same project, so an item that was deleted
                ' or moved outputs nothing. Raising the planned cost resets LastAlertThreshold to
                ' 0 so thresholds can warn again against the larger plan; the CASE compares with
                ' the old PlannedCost because SET expressions read pre-update values.
                Using command = New SqlCommand(
                    "IF @id=0 INSERT dbo.TblProjectItem(ProjectID,ItemNo,ItemName,PlannedCost," &
                    "Note,SortOrder,HideItem,LastAlertThreshold,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.ProjectItemID " &
                    "VALUES(@project,@no,@name,@planned,@note,@sort,@hide,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
                    "ELSE UPDATE dbo.TblProjectItem SET ItemNo=@no,ItemName=@name,Note=@note," &
                    "SortOrder=@sort,HideItem=@hide," &
                    "LastAlertThreshold=CASE WHEN @planned>PlannedCost THEN 0 ELSE LastAlertThreshold END," &
                    "PlannedCost=@planned,EditUser=@user," &
                    "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " &
                    "OUTPUT INSERTED.ProjectItemID WHERE ProjectItemID=@id AND ProjectID=@project AND Del=0", connection, tx)
                    command.Parameters.Add(Param("@id", SqlDbType.BigInt, record.ProjectItemID))
                    command.Parameters.Add(Param("@project", SqlDbType.BigInt, record.ProjectID))
                    ' An empty number or note is stored as NULL, not as an empty string.
                    command.Parameters.Add(Param("@no", SqlDbType.NVarChar, If(itemNo.Length <> 0, CObj(itemNo), DBNull.Value), MaxNoLength))
                    command.Parameters.Add(Param("@name", SqlDbType.NVarChar, cleanName, MaxNameLength))
                    ' Planned cost is rounded half away from zero to 3 decimals and sent as
                    ' decimal(18,3); for example, 12.3455 is stored as 12.346.
                    Dim planned = Param("@planned", SqlDbType.Decimal,
                        Decimal.Round(record.PlannedCost, 3, MidpointRounding.AwayFromZero))
                    planned.Precision = 18
                    planned.Scale = 3
                    command.Parameters.Add(planned)
                    ' A size of -1 sends the note as nvarchar(max).
                    command.Parameters.Add(Param("@note", SqlDbType.NVarChar, If(note.Length <> 0, CObj(note), DBNull.Value), -1))
                    command.Parameters.Add(Param("@sort", SqlDbType.Int, sort))
                    ' HideItem is written as an int 0/1; ReadItems treats any non-zero value as
                    ' hidden.
                    command.Parameters.Add(Param("@hide", SqlDbType.Int, If(record.HideItem, 1, 0)))
                    command.Parameters.Add(Param("@user", SqlDbType.BigInt, user))
                    Dim value = command.ExecuteScalar()
                    ' No output row means the update matched nothing. This is reported as a
                    ' concurrency conflict so the caller reloads the items.
                    If value Is Nothing OrElse IsDBNull(value) Then
                        Throw New DBConcurrencyException("البند لم يعد متاحًا؛ أعد تحميل البنود.")
                    End If
                    id = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                End Using
                ' Runs inside the same transaction, so the project's estimate commits or rolls
                ' back together with the item.
                SyncEstimatedCost(connection, tx, record.ProjectID)
                tx.Commit()
                ' The record changes only after a successful commit; on failure it keeps its
                ' original values.
                record.ProjectItemID = id
                record.ItemNo = itemNo
                record.SortOrder = sort
            End Using
        End Using
        Return id
    End Function

    ''' <summary>يجعل التكلفة التقديرية للمشروع مجموع مخطط بنوده غير المحذوفة.</summary>
    Private Shared Sub SyncEstimatedCost(connection As SqlConnection, tx As SqlTransaction, projectId As Long)
        ' CROSS APPLY sums PlannedCost over the project's live items; for example, items planned
        ' at 400 and 600 set EstimatedCost to 1000. With no live items the sum is NULL and the row
        ' is skipped, so the estimate stays as it was. ISNULL(-1) makes a NULL estimate count as
        ' different so it gets filled. An equal value is not rewritten.
        Execute(connection, tx,
            "UPDATE p SET EstimatedCost=i.Total " &
            "FROM dbo.TblProject p CROSS APPLY (" &
            "SELECT SUM(PlannedCost) Total FROM dbo.TblProjectItem " &
            "WHERE ProjectID=p.ProjectID AND Del=0) i " &
            "WHERE p.ProjectID=@project AND i.Total IS NOT NULL " &
            "AND ISNULL(p.EstimatedCost,-1)<>i.Total",
            Param("@project", SqlDbType.BigInt, projectId))
    End Sub

    ''' <summary>
    ''' Returns True as soon as any table in TaggedTables has a row pointing at the item, with
    ''' tables probed in array order. A table without a ProjectItemID column is skipped. Rows match
    ''' whatever their own deletion flag says.
    ''' </summary>
    Public Shared Function IsItemUsed(cs As String, projectItemId As Long) As Boolean
        Using connection = New SqlConnection(cs)
            connection.Open()
            For Each tableName In TaggedTables
                If Scalar(connection, Nothing,
                    "SELECT CASE WHEN COL_LENGTH(N'dbo." & tableName & "',N'ProjectItemID') IS NULL " &
                    "THEN 0 ELSE 1 END") = 0 Then Continue For

                If Scalar(connection, Nothing,
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo." & tableName & " " &
                    "WHERE ProjectItemID=@id) THEN 1 ELSE 0 END",
                    Param("@id", SqlDbType.BigInt, projectItemId)) = 1 Then
                    Return True
                End If
            Next

            Return False
        End Using
    End Function

    Public Shared Sub DeleteItem(cs As String, projectItemId As Long, user As Long)
        ' Usage is checked on a separate connection before the transaction starts. An item with
        ' tagged documents must be hidden instead of deleted.
        If projectItemId <= 0 Then Throw New ArgumentException("اختر بندًا.")
        If IsItemUsed(cs, projectItemId) Then
            Throw New InvalidOperationException("لا يمكن حذف بند عليه مستندات؛ فعّل «مخفي» بدل الحذف.")
        End If

        Using connection = New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' Reads the owning project of the live item. A result of 0 means the item is
                ' missing or already deleted, which is reported as a concurrency conflict.
                Dim projectId = ScalarLong(connection, tx,
                    "SELECT TOP(1) ProjectID FROM dbo.TblProjectItem " &
                    "WHERE ProjectItemID=@id AND Del=0",
                    Param("@id", SqlDbType.BigInt, projectItemId))
                If projectId = 0 Then Throw New DBConcurrencyException("البند لم يعد متاحًا؛ أعد تحميل البنود.")

                ' Soft delete: the row stays in the table with Del=1 and the delete audit fields
                ' set, and queries filtering on Del=0 no longer see it.
                Execute(connection, tx,
                    "UPDATE dbo.TblProjectItem SET Del=1,DeleteUser=@user," &
                    "DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) " &
                    "WHERE ProjectItemID=@id AND Del=0",
                    Param("@user", SqlDbType.BigInt, user),
                    Param("@id", SqlDbType.BigInt, projectItemId))
                ' Re-syncs the estimate inside the transaction. If the deleted item was the
                ' project's only live item, the sum is NULL and EstimatedCost is left unchanged.
                SyncEstimatedCost(connection, tx, projectId)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>فعلي كل بند من الفواتير وقيود المصروف؛ المفتاح 0 لما ليس له بند.</summary>
    Public Shared Function ActualCostByItem(cs As String, projectId As Long,
            Optional periodFrom As Date? = Nothing, Optional periodTo As Date? = Nothing,
            Optional branchId As Long = 0L, Optional includeDrafts As Boolean = False) As Dictionary(Of Long, Decimal)
        ' Opens a connection and asks for every item (item filter 0). Keys are item ids, with 0
        ' collecting cost that has no item.
        Using connection = New SqlConnection(cs)
            connection.Open()
            Return ActualCostByItem(connection, Nothing, cs, projectId, 0L, periodFrom, periodTo, branchId, includeDrafts)
        End Using
    End Function

    Private Shared Function ActualCostByItem(connection As SqlConnection,
                                             tx As SqlTransaction,
                                             cs As String,
                                             projectId As Long,
                                             itemFilter As Long,
                                             periodFrom As Date?,
                                             periodTo As Date?,
                                             Optional branchId As Long = 0L,
                                             Optional includeDrafts As Boolean = False) As Dictionary(Of Long, Decimal)
        Dim result As New Dictionary(Of Long, Decimal)
        ' A non-positive project or an unready schema gives an empty dictionary, which callers
        ' treat as zero actual cost.
        If projectId <= 0 OrElse Not SchemaReady(connection, tx) Then Return result

        ' The project's classified cost account ids are fetched first and passed in as
        ' extraCostIds. An itemFilter above 0 adds the @item condition to each source.
        Dim sql = ActualSql(connection, tx, itemFilter > 0, periodFrom, periodTo, branchId,
            SilaProjectCostAccounts.ClassifiedCostTreeIds(connection, tx, cs, projectId), includeDrafts)
        Using command = New SqlCommand(sql, connection, tx)
            command.CommandTimeout = 120
            command.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
            ' @item is always bound, even when the generated SQL does not use it.
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemFilter
            ' Both period ends are inclusive. The end is sent as the day after periodTo and
            ' compared with <, so documents carrying a time late on the last day still count.
            If periodFrom.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = periodFrom.Value.Date
            If periodTo.HasValue Then command.Parameters.Add(
                "@toNext", SqlDbType.Date).Value = periodTo.Value.Date.AddDays(1)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Each grouped key arrives once, and its amount is rounded half away from zero
                    ' to 3 decimals.
                    result(ToLong(reader(0))) = Decimal.Round(
                        ToDecimal(reader(1)), 3, MidpointRounding.AwayFromZero)
                End While
            End Using
        End Using
        Return result
    End Function

    Private Shared Function ActualSql(connection As SqlConnection,
                                      tx As SqlTransaction,
                                      singleItem As Boolean,
                                      periodFrom As Date?,
                                      periodTo As Date?,
                                      Optional branchId As Long = 0L,
                                      Optional extraCostIds As IList(Of Long) = Nothing,
                                      Optional includeDrafts As Boolean = False) As String
        ' Branch filtering is left out entirely when branchId is 0 or below.
        Dim invoiceBranchFilter = If(branchId > 0L,
            VelratoBranchScope.ReportFilter("f.BranchID", branchId), "")
        Dim qaidBranchFilter = If(branchId > 0L,
            VelratoBranchScope.ReportFilter("n.BranchID", branchId), "")
        Dim expenseRoot As Long = 0
        Dim transferInExpense As Long = 0
        Dim transferOutExpense As Long = 0
        ' Reads the root expense account and two further account ids from the first static row; a
        ' missing row or NULL columns leave them at 0. A root of 0 removes the expense-tree part
        ' of the journal source.
        Using command = New SqlCommand(
            "SELECT TOP(1) ISNULL(TreeID_Masrof,0),ISNULL(TreeID_MandobMasrof,0)," &
            "ISNULL(TreeID_AlKhasmAlMasmoh,0) FROM dbo.TblTreeStatic", connection, tx)
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    expenseRoot = ToLong(reader(0))
                    transferInExpense = ToLong(reader(1))
                    transferOutExpense = ToLong(reader(2))
                End If
            End Using
        End Using
        Dim periodCondition = DateFilter("f.DocumentDate", periodFrom, periodTo)
        ' Line cost prefers the stored InventoryCostTotal and otherwise falls back to ItemCost
        ' times Kmia, treating NULL parts as 0.
        Dim haraka = "ISNULL(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0))"
        ' The line's own item wins over the invoice header's item; when neither is set, the cost
        ' lands on key 0.
        Dim itemKey = "COALESCE(h.ProjectItemID,f.ProjectItemID,0)"
        Dim itemCondition = If(singleItem, " AND " & itemKey & "=@item", "")
        Dim sources As New List(Of String)
        ' Reads live, non-waiting invoices of the project joined to their sheets and lines,
        ' leaving out hidden lines. Only sheet types 1, 22, 3, 15 and 16 are read: types 1, 22 and
        ' 15 add the line cost, while 3 and 16 subtract it.
        sources.Add(
            "SELECT " & itemKey & " ItemKey," &
            "CASE WHEN s.DocumentType IN (1,22,15) THEN " & haraka & " ELSE -" & haraka & " END Amount " &
            "FROM dbo.TblFatora f " &
            "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID " &
            "AND h.DocumentType=f.DocumentType " &
            "WHERE f.ProjectID=@project AND ISNULL(f.Del,0)=0 " &
            "AND ISNULL(f.DocumentWait,0)=0 AND ISNULL(h.HideRow,0)<>1 " &
            "AND s.DocumentType IN (1,22,3,15,16)" & periodCondition & invoiceBranchFilter & itemCondition)

        ' costPrefix holds the recursive CTE. It begins with ';' so WITH cannot be read as part of
        ' a preceding statement.
        Dim costPrefix = ""
        Dim classificationCondition = SilaProjectCostAccounts.ExtraCondition(extraCostIds, "q")
        ' The journal source is added only when an expense root exists or a classification
        ' condition is present; otherwise actual cost comes from invoices alone.
        If expenseRoot > 0 OrElse classificationCondition <> "" Then
            Dim accountCondition As String
            If expenseRoot > 0 Then
                ' ExpenseAccounts walks TblTree downward from the root and collects the root
                ' together with all its descendants.
                costPrefix = ";WITH ExpenseAccounts AS " &
                    "(SELECT TreeID FROM dbo.TblTree WHERE TreeID=" & expenseRoot.ToString(CultureInfo.InvariantCulture) &
                    " UNION ALL SELECT child.TreeID FROM dbo.TblTree child " &
                    "JOIN ExpenseAccounts parent ON child.TreeParentID=parent.TreeID) "
                accountCondition = " AND (q.TreeID IN (SELECT TreeID FROM ExpenseAccounts)" &
                    classificationCondition & ")"
            Else
                ' Without a root, 1=0 makes the tree test false, so only the classification
                ' condition can match lines.
                accountCondition = " AND (1=0" & classificationCondition & ")"
            End If
            ' Journal amount per line is ma minus da, under key 0 when the line has no item.
            ' Drafts are dropped unless includeDrafts is set, deleted lines are always dropped,
            ' and the period and branch filters use the header's date and branch. The two extra
            ' account ids go to BuildPeriodExpenseExclusion. Lines whose sheet type is 15 or 16
            ' are excluded; those types already enter through the invoice source.
            sources.Add(
                "SELECT ISNULL(q.ProjectItemID,0) ItemKey,ISNULL(q.ma,0)-ISNULL(q.da,0) Amount " &
                "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                "WHERE q.ProjectID=@project" & accountCondition &
                If(includeDrafts, "", " AND ISNULL(q.DocumentWait,0)<>1") &
                " AND ISNULL(q.Del,0)<>1" & DateFilter("n.DocumentDate", periodFrom, periodTo) & qaidBranchFilter &
                VelratoInvoiceProfitCalculationService.BuildPeriodExpenseExclusion(
                    "q", transferInExpense, transferOutExpense) &
                " AND NOT EXISTS(SELECT 1 FROM dbo.TblSheet materialSheet " &
                "WHERE materialSheet.SheetID=q.DocumentType AND materialSheet.DocumentType IN (15,16))" &
                If(singleItem, " AND ISNULL(q.ProjectItemID,0)=@item", ""))
        End If

        ' MAXRECURSION 200 is added only when the CTE exists, and it limits the downward tree walk
        ' to 200 levels.
        Return costPrefix & "SELECT ItemKey,SUM(Amount) Actual FROM (" &
            String.Join(" UNION ALL ", sources) & ") c GROUP BY ItemKey" &
            If(expenseRoot > 0, " OPTION (MAXRECURSION 200)", "")
    End Function

    ''' <summary>البنود المتجاوزة لمخططها في المشاريع النشطة، مرتبة بالنسبة تنازليًا.</summary>
    Public Shared Function OverPlannedItems(cs As String, top As Integer) As List(Of VelratoProjectItemOverPlan)
        ' Projects are read first on a connection that closes before the loop. BuildVariance then
        ' runs for each project with its own connections. Any failure is traced, and the rows
        ' gathered up to that point are still sorted and returned.
        Dim result As New List(Of VelratoProjectItemOverPlan)
        Try
            Dim projects As New List(Of KeyValuePair(Of Long, String))
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return result
                Using command = New SqlCommand(
                    "SELECT p.ProjectID,ISNULL(p.ProjectName,N'') " &
                    "FROM dbo.TblProject p WHERE p.Del=0 AND p.ProjectState=@active " &
                    "AND EXISTS(SELECT 1 FROM dbo.TblProjectItem i " &
                    "WHERE i.ProjectID=p.ProjectID AND i.Del=0 AND i.PlannedCost>0)", connection)
                    ' A project qualifies when ProjectState equals 1 and it has at least one live
                    ' item planned above zero.
                    command.Parameters.Add("@active", SqlDbType.Int).Value = 1
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            projects.Add(New KeyValuePair(Of Long, String)(
                                ToLong(reader(0)),
                                Convert.ToString(reader(1), CultureInfo.InvariantCulture)))
                        End While
                    End Using
                End Using
            End Using
            For Each item In projects
                For Each row In BuildVariance(cs, item.Key)
                    ' Only real items are listed. The no-item row has no plan, so MakeVariance
                    ' always marks it Normal.
                    If row.ProjectItemID > 0 AndAlso row.Status = SilaProjectItemStatus.Over Then
                        result.Add(New VelratoProjectItemOverPlan() With {
                            .ProjectID = item.Key,
                            .ProjectName = item.Value,
                            .ProjectItemID = row.ProjectItemID,
                            .ItemName = row.ItemName,
                            .Planned = row.Planned,
                            .Actual = row.Actual})
                    End If
                Next
            Next
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_ITEMS_OVER_FAILED " & ex.GetType().Name)
        End Try

        ' Rows are sorted by percent, highest first. A top below 1 still returns one row; for
        ' example, top 0 becomes Take(1).
        Return result.OrderByDescending(Function(row) row.Percent).Take(Math.Max(1, top)).ToList()
    End Function

    ''' <summary>الفعلي مقابل المخطط لكل بند؛ يضيف _بلا بند_ فقط عند وجود فعلي عليه.</summary>
    Public Shared Function BuildVariance(cs As String, projectId As Long,
            Optional periodFrom As Date? = Nothing, Optional periodTo As Date? = Nothing,
            Optional branchId As Long = 0L, Optional includeDrafts As Boolean = False,
            Optional wholeProjectWhenNoItems As Boolean = False) As List(Of VelratoProjectItemVariance)
        Dim result As New List(Of VelratoProjectItemVariance)()
        If projectId <= 0 Then Return result

        ' Hidden items are read too, because a hidden item that carries cost must still appear
        ' below.
        Dim items = ReadItems(cs, projectId, True)
        Dim actuals = ActualCostByItem(cs, projectId, periodFrom, periodTo, branchId, includeDrafts)

        ' بلا بنود: سطر واحد للمشروع كله مقابل تكلفته التقديرية.
        If wholeProjectWhenNoItems AndAlso items.Rows.Count = 0 Then
            ' Every actual amount, the no-item key 0 included, is credited to the whole project.
            Dim whole = actuals.Values.Sum()
            Dim planned As Decimal = 0D
            Using connection = New SqlConnection(cs)
                connection.Open()
                Using command = New SqlCommand(
                    "SELECT TOP(1) ISNULL(EstimatedCost,0) " &
                    "FROM dbo.TblProject WHERE ProjectID=@p", connection)
                    command.Parameters.Add("@p", SqlDbType.BigInt).Value = projectId
                    ' A missing project or a NULL estimate gives a plan of 0.
                    planned = ToDecimal(command.ExecuteScalar())
                End Using
            End Using
            ' The row is left out when there is neither a plan nor any actual, so an empty project
            ' returns an empty list.
            If planned > 0D OrElse whole <> 0D Then
                result.Add(MakeVariance(0, "", WholeProjectCaption, planned, whole))
            End If
            Return result
        End If

        For Each row As DataRow In items.Rows
            Dim id = ToLong(row("ProjectItemID"))
            Dim spent As Decimal = 0D
            ' An item with no actual cost keeps spent at 0.
            actuals.TryGetValue(id, spent)
            ' Hidden items appear only while they carry cost; a hidden item with zero actual is
            ' skipped.
            If Convert.ToBoolean(row("HideItem"), CultureInfo.InvariantCulture) AndAlso spent = 0D Then Continue For

            result.Add(MakeVariance(
                id,
                Convert.ToString(row("ItemNo"), CultureInfo.InvariantCulture),
                Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture),
                ToDecimal(row("PlannedCost")),
                spent))
        Next

        Dim noItem As Decimal = 0D
        ' Cost with no item is appended last and only when non-zero; a negative total qualifies as
        ' well.
        If actuals.TryGetValue(0, noItem) AndAlso noItem <> 0D Then
            result.Add(MakeVariance(0, "", NoItemCaption, 0D, noItem))
        End If

        Return result
    End Function

    Public Shared Function DraftLineCount(cs As String, projectId As Long,
            Optional periodFrom As Date? = Nothing, Optional periodTo As Date? = Nothing) As Integer
        ' Counts live draft journal lines of the project in the period, whatever their account or
        ' branch. The period bounds work as in ActualCostByItem, and any error gives 0.
        If projectId <= 0 Then Return 0
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                Using command = New SqlCommand(
                    "SELECT COUNT(*) FROM dbo.TblQaid q " &
                    "JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                    "WHERE q.ProjectID=@project AND ISNULL(q.DocumentWait,0)=1 " &
                    "AND ISNULL(q.Del,0)<>1" &
                    DateFilter("n.DocumentDate", periodFrom, periodTo), connection)
                    command.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
                    If periodFrom.HasValue Then command.Parameters.Add(
                        "@from", SqlDbType.Date).Value = periodFrom.Value.Date
                    If periodTo.HasValue Then command.Parameters.Add(
                        "@toNext", SqlDbType.Date).Value = periodTo.Value.Date.AddDays(1)
                    Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function MakeVariance(id As Long, number As String, name As String,
                                         planned As Decimal, spent As Decimal) As VelratoProjectItemVariance
        ' A percent exists only for a positive plan. For example, 1234.5 spent against a plan of
        ' 1000 gives 123.45, which rounds half away from zero to 123.5. With no plan the percent
        ' stays Nothing and the status is Normal, whatever was spent.
        Dim pct As Decimal? = Nothing
        If planned > 0D Then
            pct = Decimal.Round(spent / planned * 100D, 1, MidpointRounding.AwayFromZero)
        End If

        Return New VelratoProjectItemVariance() With {
            .ProjectItemID = id,
            .ItemNo = number,
            .ItemName = name,
            .Planned = planned,
            .Actual = spent,
            .Percent = pct,
            .Status = If(planned > 0D, StatusFor(pct), SilaProjectItemStatus.Normal)}
    End Function

    ''' <summary>وضع التنبيه الافتراضي للشركة؛ 0 احتياطيًا لقاعدة غير مرقّاة أو خطأ.</summary>
    Public Shared Function CompanyAlertMode(cs As String) As Integer
        ' The column is checked first, and the select runs through sp_executesql so the batch
        ' compiles on databases without that column. A missing column gives 0, a NULL setting
        ' gives 1, and no settings row returns no value, which Scalar turns into 0. Any error
        ' returns AlertNone.
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                Return Scalar(connection, Nothing,
                    "IF COL_LENGTH(N'dbo.TblProgSetting',N'ProjectBudgetAlertMode') IS NULL " &
                    "SELECT 0 ELSE " &
                    "EXEC sp_executesql N'SELECT TOP(1) ISNULL(ProjectBudgetAlertMode,1) " &
                    "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber'")
            End Using
        Catch
            Return AlertNone
        End Try
    End Function

    ''' <summary>يفحص عبور حدود التنبيه بقيد على البند؛ replacedAmount مبلغ القيد الأصلي المستبدل.</summary>
    Public Shared Function EvaluateThresholdCrossing(cs As String, projectItemId As Long,
            debitTreeId As Long, creditTreeId As Long,
            amount As Decimal,
            Optional replacedAmount As Decimal = 0D) As VelratoProjectBudgetAlert
        ' There is nothing to check without an item or a positive amount.
        If projectItemId <= 0 OrElse amount <= 0D Then Return VelratoProjectBudgetAlert.None

        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return VelratoProjectBudgetAlert.None

                ' A missing or deleted item, mode none, or a plan that is not positive ends the
                ' check without an alert.
                Dim alert = ReadAlertBase(connection, projectItemId)
                If alert Is Nothing OrElse alert.Mode = AlertNone OrElse alert.Planned <= 0D Then
                    Return VelratoProjectBudgetAlert.None
                End If

                Dim debitCost = IsCostAccount(connection, cs, debitTreeId)
                Dim creditCost = IsCostAccount(connection, cs, creditTreeId)
                ' Each side counts only when its account is a cost account. For example, a cost
                ' debit with a non-cost credit, amount 500 and replacedAmount 200 gives a net of
                ' 300. When both sides are cost accounts the net is -replacedAmount, which never
                ' alerts.
                Dim net As Decimal = If(debitCost, amount, 0D) - If(creditCost, amount, 0D) - replacedAmount
                If net <= 0D Then Return VelratoProjectBudgetAlert.None

                ' Journal checks count draft journal lines in the current actual; invoice checks
                ' do not.
                Return Decide(connection, cs, alert, net, True)
            End Using
        Catch ex As Exception
            ' Failures are traced and treated as no alert, so a failed check gives neither a
            ' warning nor a block.
            Trace.TraceWarning("PROJECT_BUDGET_CHECK_FAILED " & ex.GetType().Name)
            Return VelratoProjectBudgetAlert.None
        End Try
    End Function

    ''' <summary>صافي المستند للبند إذا كانت الحساب داخل شجرة المصروف.</summary>
    Public Shared Function DocumentItemAmount(cs As String, documentType As Long, documentId As Long,
                                              projectItemId As Long) As Decimal
        ' Opens a connection and delegates to the overload below; any error is traced and gives 0.
        If documentId <= 0 OrElse projectItemId <= 0 Then Return 0D

        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                Return DocumentItemAmount(connection, Nothing, cs, documentType, documentId, projectItemId)
            End Using
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_BUDGET_DOCUMENT_FAILED " & ex.GetType().Name)
            Return 0D
        End Try
    End Function

    Public Shared Function DocumentItemAmount(connection As SqlConnection,
                                              transaction As SqlTransaction,
                                              cs As String, documentType As Long,
                                              documentId As Long,
                                              projectItemId As Long) As Decimal
        ' Runs on the caller's connection and transaction, so it sees rows written but not yet
        ' committed in that transaction.
        If documentId <= 0 OrElse projectItemId <= 0 Then Return 0D

        Try
            If Not SchemaReady(connection, transaction) Then Return 0D
            ' The first pass collects each distinct account used by the document's live lines on
            ' this item, so each one can be tested against the cost classification.
            Dim accountIds As New List(Of Long)()
            Using command = New SqlCommand(
                "SELECT DISTINCT TreeID FROM dbo.TblQaid " &
                "WHERE DocumentType=@type AND DocumentID=@doc AND ProjectItemID=@item AND ISNULL(Del,0)=0",
                connection, transaction)
                command.Parameters.Add("@type", SqlDbType.BigInt).Value = documentType
                command.Parameters.Add("@doc", SqlDbType.BigInt).Value = documentId
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = projectItemId
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        accountIds.Add(ToLong(reader(0)))
                    End While
                End Using
            End Using
            ' IsCostClassAccount is called once per account and receives the connection string,
            ' not the transaction.
            Dim classifiedIds = accountIds.Where(
                Function(id) SilaProjectCostAccounts.IsCostClassAccount(cs, id)).ToList()
            ' Classified ids are formatted invariantly into an OR ... IN list. With none, the
            ' expense tree alone decides.
            Dim classifiedCondition =
                If(classifiedIds.Count = 0, "",
                " OR q.TreeID IN (" & String.Join(",",
                    classifiedIds.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) &
                ")")
            ' Sums ma minus da over the document's live lines on the item whose account lies under
            ' the expense root or is classified. MAXRECURSION 0 removes the recursion cap. A
            ' missing static row leaves @root NULL, and then the tree adds nothing.
            Using command = New SqlCommand(
                "DECLARE @root bigint=(SELECT TOP(1) ISNULL(TreeID_Masrof,0) FROM dbo.TblTreeStatic); " &
                "WITH Expense AS (SELECT TreeID FROM dbo.TblTree WHERE TreeID=@root UNION ALL " &
                "SELECT t.TreeID FROM dbo.TblTree t JOIN Expense e ON t.TreeParentID=e.TreeID) " &
                "SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) FROM dbo.TblQaid q " &
                "WHERE q.DocumentType=@type AND q.DocumentID=@doc AND q.ProjectItemID=@item AND ISNULL(q.Del,0)=0 " &
                "AND (q.TreeID IN (SELECT TreeID FROM Expense)" & classifiedCondition &
                ") OPTION(MAXRECURSION 0)", connection, transaction)
                command.Parameters.Add("@type", SqlDbType.BigInt).Value = documentType
                command.Parameters.Add("@doc", SqlDbType.BigInt).Value = documentId
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = projectItemId
                ' A negative net, meaning more credit than debit on cost accounts, is reported as
                ' 0.
                Return Math.Max(0D, ToDecimal(command.ExecuteScalar()))
            End Using
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_BUDGET_DOCUMENT_FAILED " & ex.GetType().Name)
            Return 0D
        End Try
    End Function

    ''' <summary>صافي سطر القيد المحفوظ للبند إن كان حسابه حساب تكلفة.</summary>
    Public Shared Function QaidLineItemAmount(cs As String, idNumber As Long, projectItemId As Long) As Decimal
        ' Reads one live journal line by IDNumber that carries this item; if there is none, the
        ' result is 0.
        If idNumber <= 0 OrElse projectItemId <= 0 Then Return 0D

        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return 0D
                Dim treeId As Long = 0
                Dim amount As Decimal = 0D
                Using command = New SqlCommand(
                    "SELECT TOP(1) TreeID,ISNULL(ma,0)-ISNULL(da,0) FROM dbo.TblQaid " &
                    "WHERE IDNumber=@id AND ProjectItemID=@item AND ISNULL(Del,0)=0", connection)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = idNumber
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = projectItemId
                    Using reader = command.ExecuteReader()
                        If Not reader.Read() Then Return 0D
                        treeId = ToLong(reader(0))
                        amount = ToDecimal(reader(1))
                    End Using
                End Using

                ' The line counts only when its account is a cost account, and its net is clamped
                ' at 0.
                If Not IsCostAccount(connection, cs, treeId) Then Return 0D
                Return Math.Max(0D, amount)
            End Using
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_BUDGET_LINE_FAILED " & ex.GetType().Name)
            Return 0D
        End Try
    End Function

    ''' <summary>تكلفة أسطر الفاتورة المحفوظة على البند.</summary>
    Public Shared Function PersistedInvoiceCost(cs As String, fatoraId As Long, sheetId As Long,
                                                projectItemId As Long) As Decimal
        ' Sums the saved lines of one live, non-waiting invoice that resolve to this item, with
        ' the line's item taking precedence over the header's as in ActualSql. Unlike ActualSql,
        ' lines of other sheet types add 0 instead of subtracting, and the total is clamped at 0.
        If fatoraId <= 0 OrElse sheetId <= 0 OrElse projectItemId <= 0 Then Return 0D
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return 0D
                Using command = New SqlCommand(
                    "SELECT ISNULL(SUM(CASE WHEN s.DocumentType IN (1,22,15) " &
                    "THEN ISNULL(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0)) " &
                    "ELSE 0 END),0) FROM dbo.TblFatora f " &
                    "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                    "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                    "WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.Del,0)=0 " &
                    "AND ISNULL(f.DocumentWait,0)=0 AND ISNULL(h.HideRow,0)<>1 " &
                    "AND COALESCE(h.ProjectItemID,f.ProjectItemID,0)=@item", connection)
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = fatoraId
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetId
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = projectItemId
                    Return Math.Max(0D, ToDecimal(command.ExecuteScalar()))
                End Using
            End Using
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_BUDGET_INVOICE_FAILED " & ex.GetType().Name)
            Return 0D
        End Try
    End Function

    ''' <summary>يفحص عبور حدود التنبيه بتكلفة فاتورة على البند.</summary>
    Public Shared Function EvaluateInvoiceCost(cs As String, projectItemId As Long,
                                               invoiceCost As Decimal) As VelratoProjectBudgetAlert
        ' Uses the same gate as the journal check, but the invoice cost is taken as-is and drafts
        ' are not counted in the current actual.
        If projectItemId <= 0 OrElse invoiceCost <= 0D Then Return VelratoProjectBudgetAlert.None
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                If Not SchemaReady(connection, Nothing) Then Return VelratoProjectBudgetAlert.None
                Dim alert = ReadAlertBase(connection, projectItemId)
                If alert Is Nothing OrElse alert.Mode = AlertNone OrElse alert.Planned <= 0D Then
                    Return VelratoProjectBudgetAlert.None
                End If
                Return Decide(connection, cs, alert, invoiceCost)
            End Using
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_BUDGET_CHECK_FAILED " & ex.GetType().Name)
            Return VelratoProjectBudgetAlert.None
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the item is missing or deleted, or when its project row is absent,
    ''' because of the inner join. The alert starts from the stored LastAlertThreshold, with 0 for
    ''' NULL.
    ''' </summary>
    Private Shared Function ReadAlertBase(connection As SqlConnection, projectItemId As Long) As VelratoProjectBudgetAlert
        Using command = New SqlCommand(
            "SELECT TOP(1) i.ProjectID,i.ItemName,ISNULL(p.ProjectName,N'') ProjectName," &
            "i.PlannedCost,i.LastAlertThreshold FROM dbo.TblProjectItem i " &
            "JOIN dbo.TblProject p ON p.ProjectID=i.ProjectID " &
            "WHERE i.ProjectItemID=@id AND i.Del=0", connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = projectItemId
            Dim alert = New VelratoProjectBudgetAlert() With {.ProjectItemID = projectItemId}
            Dim projectId As Long
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                projectId = ToLong(reader("ProjectID"))
                alert.ItemName = Convert.ToString(reader("ItemName"), CultureInfo.InvariantCulture)
                alert.ProjectName = Convert.ToString(reader("ProjectName"), CultureInfo.InvariantCulture)
                alert.Planned = ToDecimal(reader("PlannedCost"))
                alert.Threshold = CInt(ToLong(reader("LastAlertThreshold")))
            End Using
            ' The mode is read only after the reader is disposed, because a second command cannot
            ' run on the connection while a reader is open unless multiple active result sets are
            ' enabled.
            alert.Mode = EffectiveAlertMode(connection, projectId)
            Return alert
        End Using
    End Function

    ''' <summary>
    ''' Computes the actual before and after the added amount and the highest threshold reached. It
    ''' returns the alert only when it should warn or block. Threshold is set on the alert object
    ''' but nothing is written; MarkAlerted is what stores it.
    ''' </summary>
    Private Shared Function Decide(connection As SqlConnection, cs As String,
                                   alert As VelratoProjectBudgetAlert, added As Decimal,
                                   Optional includeJournalDrafts As Boolean = False) As VelratoProjectBudgetAlert
        ' The project id is read without a Del filter; it only scopes the ActualCostByItem call.
        Dim projectId = ScalarLong(connection, Nothing,
            "SELECT TOP(1) ProjectID FROM dbo.TblProjectItem WHERE ProjectItemID=@id",
            Param("@id", SqlDbType.BigInt, alert.ProjectItemID))
        Dim before As Decimal = 0D
        ' Actual is limited to this item, with no period or branch limit. When the key is absent,
        ' before stays 0.
        ActualCostByItem(connection, Nothing, cs, projectId, alert.ProjectItemID,
            Nothing, Nothing, 0L, includeJournalDrafts).TryGetValue(alert.ProjectItemID, before)
        Dim previous = alert.Threshold
        alert.ActualBefore = before
        alert.ActualAfter = before + added
        Dim current = 0
        ' Thresholds are ascending, so current ends as the highest one reached, and multiplying by
        ' 100 avoids division. For example, with a plan of 1000, before 400 and added 200, the
        ' after value of 600 passes 25 and 50, so current is 50. An after value of exactly 1000
        ' reaches 100 through the loop.
        For Each threshold In Thresholds
            If alert.ActualAfter * 100D >= alert.Planned * threshold Then current = threshold
        Next
        ' Any amount strictly above plan also forces 100.
        If alert.ActualAfter > alert.Planned Then current = 100
        alert.Threshold = current
        ' Warns only when a level higher than the stored one is reached. Stored 50 with current 50
        ' gives no warning; stored 25 with current 50 warns.
        alert.Warn = current > 0 AndAlso current > previous
        ' Blocking ignores the stored threshold. In block mode, every amount that leaves actual
        ' above plan blocks, even after the warning was already given.
        alert.Block = alert.Mode = AlertBlock AndAlso alert.ActualAfter > alert.Planned

        Return If(alert.Warn OrElse alert.Block, alert, VelratoProjectBudgetAlert.None)
    End Function

    ''' <summary>وضع التنبيه المحدد للمشروع، وإلا وضع الشركة.</summary>
    Private Shared Function EffectiveAlertMode(connection As SqlConnection, projectId As Long) As Integer
        ' Starts from a company default of 1 and replaces it with the settings value (NULL read as
        ' 1) when that column exists. It then uses the project's BudgetAlertMode when that column
        ' exists and holds a value, otherwise the company mode. Both selects run through
        ' sp_executesql so missing columns don't stop compilation.
        Return Scalar(connection, Nothing,
            "DECLARE @company int=1; IF COL_LENGTH(N'dbo.TblProgSetting',N'ProjectBudgetAlertMode') IS NOT NULL " &
            "EXEC sp_executesql " &
            "N'SELECT TOP(1) @c=ISNULL(ProjectBudgetAlertMode,1) FROM dbo.TblProgSetting " &
            "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@c int OUTPUT',@c=@company OUTPUT; " &
            "IF COL_LENGTH(N'dbo.TblProject',N'BudgetAlertMode') IS NULL SELECT @company " &
            "ELSE EXEC sp_executesql " &
            "N'SELECT ISNULL((SELECT TOP(1) BudgetAlertMode FROM dbo.TblProject WHERE ProjectID=@p),@c)'," &
            "N'@p bigint,@c int',@p=@project,@c=@company",
            Param("@project", SqlDbType.BigInt, projectId))
    End Function

    ''' <summary>
    ''' An account counts as cost when it lies under the expense root or belongs to the cost
    ''' classification; ids of 0 or below never do.
    ''' </summary>
    Private Shared Function IsCostAccount(connection As SqlConnection, cs As String, treeId As Long) As Boolean
        If treeId <= 0 Then Return False

        Return IsExpenseAccount(connection, treeId) OrElse
            SilaProjectCostAccounts.IsCostClassAccount(cs, treeId)
    End Function

    Private Shared Function IsExpenseAccount(connection As SqlConnection, treeId As Long) As Boolean
        If treeId <= 0 Then Return False

        ' Walks upward from the account through its parents, at most 20 steps, and checks whether
        ' the root appears on that chain; an account equal to the root counts. A missing or zero
        ' root gives False.
        Return Scalar(connection, Nothing,
            "DECLARE @root bigint=(SELECT TOP(1) ISNULL(TreeID_Masrof,0) " &
            "FROM dbo.TblTreeStatic); " &
            "WITH Chain AS (SELECT TreeID,TreeParentID,0 Depth FROM dbo.TblTree " &
            "WHERE TreeID=@tree UNION ALL SELECT p.TreeID,p.TreeParentID," &
            "c.Depth+1 FROM dbo.TblTree p JOIN Chain c ON p.TreeID=c.TreeParentID " &
            "WHERE c.Depth<20 AND ISNULL(c.TreeParentID,0)>0) SELECT CASE WHEN " &
            "ISNULL(@root,0)>0 AND EXISTS(SELECT 1 FROM Chain WHERE TreeID=@root) " &
            "THEN 1 ELSE 0 END OPTION(MAXRECURSION 20)",
            Param("@tree", SqlDbType.BigInt, treeId)) = 1
    End Function

    ''' <summary>
    ''' Clears the stored threshold on every live item of the project so each level can warn again,
    ''' and returns the number of rows changed.
    ''' </summary>
    Public Shared Function ResetAlerts(cs As String, projectId As Long) As Integer
        If projectId <= 0 Then Return 0
        Using connection = New SqlConnection(cs)
            connection.Open()
            If Not SchemaReady(connection, Nothing) Then Return 0
            Return Execute(connection, Nothing,
                "UPDATE dbo.TblProjectItem SET LastAlertThreshold=0 " &
                "WHERE ProjectID=@p AND Del=0 AND LastAlertThreshold<>0",
                Param("@p", SqlDbType.BigInt, projectId))
        End Using
    End Function

    Public Shared Sub MarkAlerted(cs As String, projectItemId As Long, threshold As Integer)
        If projectItemId <= 0 OrElse threshold <= 0 Then Return
        Try
            Using connection = New SqlConnection(cs)
                connection.Open()
                Execute(connection, Nothing,
                    "UPDATE dbo.TblProjectItem SET LastAlertThreshold=@t " &
                    "WHERE ProjectItemID=@id AND LastAlertThreshold<@t",
                    Param("@t", SqlDbType.Int, threshold),
                    Param("@id", SqlDbType.BigInt, projectItemId))
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>فلتر النطاق الزمني على تاريخ المستند؛ النهاية حصرية عند اليوم التالي.</summary>
    Private Shared Function DateFilter(column As String, periodFrom As Date?, periodTo As Date?) As String
        ' Uses the names @from and @toNext, which each caller must bind under the same HasValue
        ' checks.
        Dim result = ""
        If periodFrom.HasValue Then result &= " AND " & column & ">=@from"
        If periodTo.HasValue Then result &= " AND " & column & "<@toNext"
        Return result
    End Function

    Private Shared Function Param(name As String, type As SqlDbType, value As Object,
                                  Optional size As Integer = 0) As SqlParameter
        Dim result As New SqlParameter(name, type)
        ' A size of 0 keeps the provider default, and -1 selects the max-length form.
        If size <> 0 Then result.Size = size
        ' Nothing is sent as DBNull.
        result.Value = If(value, DBNull.Value)
        Return result
    End Function

    ''' <summary>
    ''' NULL or no row gives 0; any other value is converted to Int32, which is why callers use this
    ''' for counts and 0/1 flags.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, tx As SqlTransaction, sql As String,
                                   ParamArray parameters() As SqlParameter) As Integer
        Using command = New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function ScalarLong(connection As SqlConnection, tx As SqlTransaction, sql As String,
                                       ParamArray parameters() As SqlParameter) As Long
        Using command = New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            ' NULL or no row becomes 0, which callers read as "not found".
            Return ToLong(command.ExecuteScalar())
        End Using
    End Function

    Private Shared Function ScalarText(connection As SqlConnection, tx As SqlTransaction, sql As String,
                                       ParamArray parameters() As SqlParameter) As String
        Using command = New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            ' NULL or no row gives an empty string, and any other value is trimmed.
            Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        End Using
    End Function

    Private Shared Function Execute(connection As SqlConnection, tx As SqlTransaction, sql As String,
                                    ParamArray parameters() As SqlParameter) As Integer
        Using command = New SqlCommand(sql, connection, tx)
            command.Parameters.AddRange(parameters)
            ' Returns the number of rows affected, which ResetAlerts passes back to its caller.
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function ToDecimal(value As Object) As Decimal
        ' Nothing and DBNull become 0; other values convert with the invariant culture.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToLong(value As Object) As Long
        ' Nothing and DBNull become 0; other values convert with the invariant culture.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0L
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function
End Class
