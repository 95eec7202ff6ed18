' Stores and reapplies saved column layouts for DevExpress GridView and TreeList controls, keyed
' by form, control, view name, view type and a document type read from the owning form. Layouts
' are captured as XML bytes through a temporary file and kept in dbo.TblScreenLayouts. Rows are
' soft-deleted with Del=1, and at most one live row per key is meant to carry IsDefault.
' Default-layout lookups go through a 120-second in-memory cache and a per-form bulk scan, both
' guarded by one lock and a revision counter. Every write bumps that revision, so any lookup that
' started earlier throws OperationCanceledException instead of caching stale data.
' RestoreAutomaticDefaultAsync runs the lookup on a background thread and applies the result back
' on the caller's thread only if nothing changed in the meantime.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns

Public Module VelratoScreenLayoutService

    ''' <summary>
    ''' Raised after a GridView or TreeList has been restored from bytes and the minimum column
    ''' widths have been reapplied. It is never raised for any other view type.
    ''' </summary>
    Public Event LayoutRestored(ByVal view As Object)

    ''' <summary>
    ''' The canonical default name. NormalizeLayoutName maps this name and the legacy spelling,
    ''' trimmed and compared case-insensitively, to this value before it is stored or compared.
    ''' </summary>
    Public Const DefaultLayoutName As String = "الإفتراضي"
    Private Const LegacyDefaultLayoutName As String = "الافتراضي"

    ''' <summary>
    ''' Holds one lock object per connection string, compared ignoring case. Threads preparing the
    ''' same database wait for each other, while threads working on different databases do not.
    ''' </summary>
    Private ReadOnly TableLocks As New Concurrent.ConcurrentDictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the connection keys whose schema batch has already succeeded. A HashSet is not
    ''' thread-safe, so every read and write takes its own SyncLock.
    ''' </summary>
    Private ReadOnly ReadyConnections As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' A cache entry for a default-layout lookup. A Nothing LayoutData is a deliberate negative
    ''' entry meaning "no default exists", so misses are cached too.
    ''' </summary>
    Private NotInheritable Class CachedDefaultLayout
        Public Property LayoutName As String
        Public Property LayoutData As Byte()
        Public Property LoadedAtUtc As DateTime
    End Class

    ''' <summary>
    ''' Sets the lifetime of cache and scan entries. An entry loaded at second 0 is served until it
    ''' is 120 seconds old, and after that the next lookup goes back to the database.
    ''' </summary>
    Private Const DefaultLayoutCacheSeconds As Integer = 120
    ''' <summary>
    ''' Guards DefaultLayoutCache, DefaultLayoutFormScans, ScannedDefaultLayouts and every
    ''' comparison against DefaultLayoutRevision that decides whether a result may be published.
    ''' </summary>
    Private ReadOnly DefaultLayoutCacheLock As New Object()
    ''' <summary>
    ''' The key is the connection key, a "|", and then CreateContextKey, so two databases never
    ''' share entries. The comparison is ordinal, so it is case-sensitive.
    ''' </summary>
    Private ReadOnly DefaultLayoutCache As New Dictionary(Of String, CachedDefaultLayout)(StringComparer.Ordinal)
    ''' <summary>
    ''' Maps "connection|FormName|DocumentType" to the UTC time of the last successful bulk scan for
    ''' that form. A recent entry lets ScanFormDefaultLayouts return True without a query.
    ''' </summary>
    Private ReadOnly DefaultLayoutFormScans As New Dictionary(Of String, DateTime)(StringComparer.Ordinal)
    ''' <summary>
    ''' Holds the per-view rows produced by a bulk scan, keyed like DefaultLayoutCache but compared
    ''' ignoring case. LoadDefaultLayoutBytes copies matching entries into DefaultLayoutCache.
    ''' </summary>
    Private ReadOnly ScannedDefaultLayouts As New Dictionary(Of String, CachedDefaultLayout)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Incremented under the cache lock by ForgetCachedDefaultLayouts. A loader records the value
    ''' before it starts and refuses to publish, throwing OperationCanceledException, if the value
    ''' has moved by the time it finishes.
    ''' </summary>
    Private DefaultLayoutRevision As Long

    Public Class ScreenLayoutInfo
        Public Property LayoutName As String
        Public Property IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Carries both the row key for one view and that view's restore state. The view is identified
    ''' by FormName, ControlName, ViewName, ViewType and DocumentType, which together match the
    ''' unique index columns apart from LayoutName.
    ''' </summary>
    Public Class ScreenLayoutContext
        Public Property OwnerForm As Form
        Public Property View As Object
        Public Property ViewType As String
        Public Property FormName As String
        Public Property ControlName As String
        Public Property ViewName As String
        Public Property DocumentType As Integer
        Public Property CurrentLayoutName As String = DefaultLayoutName
        ''' <summary>
        ''' Together with DefaultCheckedDocumentType and DefaultLayoutData, this memoises the last
        ''' default lookup. The memo is trusted only while DocumentType still equals
        ''' DefaultCheckedDocumentType, so a change of document type on the form forces a fresh
        ''' lookup.
        ''' </summary>
        Public Property DefaultChecked As Boolean
        Public Property DefaultCheckedDocumentType As Integer
        Public Property DefaultLayoutData As Byte()
        ''' <summary>
        ''' Set from ColumnsFingerprint right after a default restore and cleared whenever the
        ''' memoised default data is replaced or forgotten.
        ''' </summary>
        Public Property AppliedColumnsFingerprint As String

        ''' <summary>
        ''' Holds the marker object of the one in-flight RestoreAutomaticDefaultAsync call.
        ''' RestoreLayout clears it so that a manual choice wins over a background restore that has
        ''' not finished yet.
        ''' </summary>
        Friend Property PendingBranchRestore As Object
        Friend Property PendingBranchKey As String
        ''' <summary>
        ''' Stores the session generation for which the default was last resolved asynchronously.
        ''' The value -1 means it has never been resolved, so the first async call always goes to
        ''' the database.
        ''' </summary>
        Friend Property BranchRestoreGeneration As Long = -1
    End Class

    ''' <summary>
    ''' Returns Nothing when the form or view is missing. A blank control or view name is filled
    ''' from the other one: for example controlName "gcItems" with viewName "" gives both "gcItems".
    ''' The document type is read from the form when the context is created.
    ''' </summary>
    Public Function CreateContext(ByVal ownerForm As Form, ByVal view As Object, ByVal viewType As String, ByVal controlName As String, ByVal viewName As String) As ScreenLayoutContext
        If ownerForm Is Nothing OrElse view Is Nothing Then Return Nothing
        Dim context As New ScreenLayoutContext With {
            .OwnerForm = ownerForm,
            .View = view,
            .ViewType = viewType,
            .FormName = ownerForm.Name,
            .ControlName = If(String.IsNullOrWhiteSpace(controlName), viewName, controlName),
            .ViewName = If(String.IsNullOrWhiteSpace(viewName), controlName, viewName),
            .DocumentType = ResolveDocumentType(ownerForm)
        }
        Return context
    End Function

    ''' <summary>
    ''' Refreshes DocumentType first, so the key always reflects the form's current document type.
    ''' Null parts become empty, giving a key such as "FrmSales|gcItems|gvItems|Grid|3". Async
    ''' restores compare this key before and after their background work to detect that the view's
    ''' identity has changed.
    ''' </summary>
    Public Function CreateContextKey(ByVal context As ScreenLayoutContext) As String
        If context Is Nothing Then Return String.Empty
        RefreshContextDocumentType(context)
        Return String.Join("|", {
            If(context.FormName, String.Empty),
            If(context.ControlName, String.Empty),
            If(context.ViewName, String.Empty),
            If(context.ViewType, String.Empty),
            context.DocumentType.ToString()
        })
    End Function

    Public Sub RefreshContextDocumentType(ByVal context As ScreenLayoutContext)
        If context Is Nothing OrElse context.OwnerForm Is Nothing Then Return
        context.DocumentType = ResolveDocumentType(context.OwnerForm)
    End Sub

    ''' <summary>
    ''' Makes sure the table and its indexes exist on the connection the rest of the module is
    ''' currently using.
    ''' </summary>
    Public Sub EnsureTable()
        EnsureTableFor(CurrentConnectionKey())
    End Sub

    ''' <summary>
    ''' Hands the schema work to VelratoStartupSchemaGate.EnsureOnce under this operation name and
    ''' connection key. Inside, the per-connection lock serialises callers and the ready set skips
    ''' work that has already succeeded.
    ''' </summary>
    Private Sub EnsureTableFor(ByVal connectionKey As String)
        VelratoStartupSchemaGate.EnsureOnce("VelratoScreenLayoutService.EnsureTable", connectionKey,
            Sub()
                Dim tableLock = TableLocks.GetOrAdd(connectionKey, Function(unused) New Object())
                SyncLock tableLock
                    SyncLock ReadyConnections
                        ' This Return leaves only the lambda, which releases both locks. It does
                        ' so without running the schema batch again.
                        If ReadyConnections.Contains(connectionKey) Then Return
                    End SyncLock

                    ' Every statement in the batch is guarded by IF checks, so running it again
                    ' changes nothing. The unique index covers soft-deleted rows as well, which is
                    ' why SaveLayout revives a deleted row instead of inserting and RenameLayout
                    ' purges deleted rows holding the target name. A failure is rethrown by
                    ' ExecuteNonQuery before the key is marked ready, so the next call retries.
                    ExecuteNonQuery("IF OBJECT_ID(N'dbo.TblScreenLayouts', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.TblScreenLayouts
    (
        LayoutID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblScreenLayouts PRIMARY KEY,
        FormName NVARCHAR(150) NOT NULL,
        ControlName NVARCHAR(150) NOT NULL,
        ViewName NVARCHAR(150) NOT NULL,
        ViewType NVARCHAR(30) NOT NULL,
        DocumentType INT NOT NULL CONSTRAINT DF_TblScreenLayouts_DocumentType DEFAULT(0),
        LayoutName NVARCHAR(200) NOT NULL,
        IsDefault BIT NOT NULL CONSTRAINT DF_TblScreenLayouts_IsDefault DEFAULT(0),
        LayoutData VARBINARY(MAX) NOT NULL,
        Del BIT NOT NULL CONSTRAINT DF_TblScreenLayouts_Del DEFAULT(0),
        CreatedBy NVARCHAR(100) NULL,
        CreatedOn DATETIME2(0) NOT NULL CONSTRAINT DF_TblScreenLayouts_CreatedOn DEFAULT(SYSUTCDATETIME()),
        UpdatedBy NVARCHAR(100) NULL,
        UpdatedOn DATETIME2(0) NULL
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'UX_TblScreenLayouts_Key' AND object_id=OBJECT_ID(N'dbo.TblScreenLayouts'))
BEGIN
    CREATE UNIQUE INDEX UX_TblScreenLayouts_Key
        ON dbo.TblScreenLayouts(FormName, ControlName, ViewName, ViewType, DocumentType, LayoutName);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblScreenLayouts_Default' AND object_id=OBJECT_ID(N'dbo.TblScreenLayouts'))
BEGIN
    CREATE INDEX IX_TblScreenLayouts_Default
        ON dbo.TblScreenLayouts(FormName, ControlName, ViewName, ViewType, DocumentType, IsDefault, Del);
END;", connectionKey)

                    ' The key is added only after the batch succeeded, so a failed attempt is
                    ' never remembered as done.
                    SyncLock ReadyConnections
                        ReadyConnections.Add(connectionKey)
                    End SyncLock
                End SyncLock
            End Sub)
    End Sub

    ''' <summary>
    ''' Returns the trimmed connection string, or an empty string when no connection is set up. It
    ''' serves both as the cache-key prefix and as the connection string for background loads.
    ''' </summary>
    Private Function CurrentConnectionKey() As String
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return String.Empty

        Return If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()
    End Function

    ''' <summary>
    ''' The revision is bumped before the dictionaries are cleared, while the same lock is held. Any
    ''' lookup that began earlier, for any view or connection, then discards its result instead of
    ''' refilling the cache with old data.
    ''' </summary>
    Public Sub ForgetCachedDefaultLayouts()
        SyncLock DefaultLayoutCacheLock
            Interlocked.Increment(DefaultLayoutRevision)
            DefaultLayoutCache.Clear()
            DefaultLayoutFormScans.Clear()
            ScannedDefaultLayouts.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Resolve the automatic default layout. Callers normally reach this through
    ''' <see cref="RestoreAutomaticDefaultAsync(ScreenLayoutContext)"/> below, because the shared
    ''' cold path can require a database read and screen-layout bootstrap.
    ''' </summary>
    Public Function TryGetDefaultLayoutForContext(ByVal context As ScreenLayoutContext, ByRef layoutData As Byte()) As Boolean
        ' Clears the out parameter first, so every False return leaves layoutData as Nothing
        ' except the memo path, which hands back whatever bytes were remembered.
        layoutData = Nothing
        If context Is Nothing Then Return False
        RefreshContextDocumentType(context)
        ' Memo hit: this context was already resolved for the same document type. A remembered
        ' empty or Nothing result returns False without touching the database.
        If context.DefaultChecked AndAlso context.DefaultCheckedDocumentType = context.DocumentType Then
            layoutData = context.DefaultLayoutData
            Return layoutData IsNot Nothing AndAlso layoutData.Length > 0
        End If
        Dim layoutName As String = Nothing
        ' This can throw OperationCanceledException if a save, rename or delete bumps the revision
        ' while the lookup runs. In that case no memo is written.
        Dim resolvedLayoutData = LoadDefaultLayoutBytes(context, layoutName, Nothing)

        ' The result is memoised even when no default exists, so later calls with the same
        ' document type skip the database entirely.
        context.DefaultChecked = True
        context.DefaultCheckedDocumentType = context.DocumentType
        context.DefaultLayoutData = resolvedLayoutData
        context.AppliedColumnsFingerprint = Nothing
        If resolvedLayoutData IsNot Nothing AndAlso resolvedLayoutData.Length > 0 Then
            ' A blank stored name falls back to DefaultLayoutName, and the legacy spelling becomes
            ' the canonical one.
            context.CurrentLayoutName = NormalizeLayoutName(If(String.IsNullOrWhiteSpace(layoutName), DefaultLayoutName, layoutName))
            layoutData = resolvedLayoutData
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Null or empty data does nothing. Otherwise it goes through the same temp-file restore,
    ''' minimum-width pass and LayoutRestored event as the stored layouts.
    ''' </summary>
    Public Sub ApplyLayoutData(ByVal view As Object, ByVal layoutData As Byte())
        If layoutData Is Nothing OrElse layoutData.Length = 0 Then Return
        RestoreLayoutBytes(view, layoutData)
    End Sub

    ''' <summary>
    ''' Builds "G" or "T", then the column count, then "|identity:FieldName" for each column in
    ''' collection order, for example "G2|1234:Qty|5678:Price". RuntimeHelpers.GetHashCode hashes
    ''' object identity, so recreating a column with the same FieldName still changes the
    ''' fingerprint. Any other view type gives an empty string.
    ''' </summary>
    Public Function ColumnsFingerprint(ByVal view As Object) As String
        Dim sb As New StringBuilder()
        Dim gridView = TryCast(view, GridView)
        If gridView IsNot Nothing Then
            sb.Append("G").Append(gridView.Columns.Count)
            For Each column As GridColumn In gridView.Columns
                sb.Append("|").Append(RuntimeHelpers.GetHashCode(column)).Append(":").Append(column.FieldName)
            Next
            Return sb.ToString()
        End If

        Dim treeList = TryCast(view, TreeList)
        If treeList IsNot Nothing Then
            sb.Append("T").Append(treeList.Columns.Count)
            For Each column As TreeListColumn In treeList.Columns
                sb.Append("|").Append(RuntimeHelpers.GetHashCode(column)).Append(":").Append(column.FieldName)
            Next
            Return sb.ToString()
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the live layouts for this exact view, with the default first and then sorted by
    ''' name. Names are normalised, so a row with the legacy default spelling and a row with the
    ''' canonical spelling collapse into one entry. That entry is flagged default if either row is.
    ''' </summary>
    Public Function LoadLayouts(ByVal context As ScreenLayoutContext) As List(Of ScreenLayoutInfo)
        Dim result As New List(Of ScreenLayoutInfo)()
        If context Is Nothing Then Return result

        ' The table may not exist yet on a fresh database. Without this call the SELECT would fail
        ' instead of returning an empty list.
        EnsureTable()

        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using cmd As New SqlCommand("SELECT LayoutName, IsDefault
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND Del=0
  ORDER BY IsDefault DESC, LayoutName", conn)
                AddContextParameters(cmd, context)
                Using reader = cmd.ExecuteReader()
                    ' Deduplication ignores case under the current culture, the same comparison
                    ' NormalizeLayoutName uses for the default names. The first row seen keeps its
                    ' position in the list.
                    Dim seen As New Dictionary(Of String, ScreenLayoutInfo)(StringComparer.CurrentCultureIgnoreCase)
                    Do While reader.Read()
                        Dim name = NormalizeLayoutName(Convert.ToString(reader("LayoutName")))
                        ' Rows whose name is blank after trimming are left out, because an empty
                        ' name cannot be chosen or restored by name.
                        If name = "" Then Continue Do
                        Dim isDefault = SafeBool(reader("IsDefault"))
                        If Not seen.ContainsKey(name) Then
                            Dim info = New ScreenLayoutInfo() With {.LayoutName = name, .IsDefault = isDefault}
                            seen(name) = info
                            result.Add(info)
                        ElseIf isDefault Then
                            seen(name).IsDefault = True
                        End If
                    Loop
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns the same names in the same order as LoadLayouts, without the default flags.
    ''' </summary>
    Public Function LoadLayoutNames(ByVal context As ScreenLayoutContext) As List(Of String)
        Dim names As New List(Of String)()
        For Each info In LoadLayouts(context)
            names.Add(info.LayoutName)
        Next
        Return names
    End Function

    ''' <summary>
    ''' Runs the synchronous default lookup and applies it to the view. The fingerprint is recorded
    ''' afterwards so a caller can later tell whether the columns were rebuilt since this restore.
    ''' </summary>
    Public Function RestoreDefaultLayout(ByVal context As ScreenLayoutContext) As Boolean
        If context Is Nothing Then Return False

        Dim layoutData As Byte() = Nothing
        If Not TryGetDefaultLayoutForContext(context, layoutData) Then Return False
        RestoreLayoutBytes(context.View, layoutData)
        context.AppliedColumnsFingerprint = ColumnsFingerprint(context.View)
        Return True
    End Function

    ''' <summary>
    ''' Clears the shared caches for every view and connection, not just this one, and then this
    ''' context's memo. The next default lookup for any view therefore goes to the database.
    ''' </summary>
    Private Sub ForgetContextDefault(ByVal context As ScreenLayoutContext)
        ForgetCachedDefaultLayouts()
        If context Is Nothing Then Return
        context.DefaultChecked = False
        context.DefaultLayoutData = Nothing
        context.AppliedColumnsFingerprint = Nothing
    End Sub

    Public Function RestoreLayout(ByVal context As ScreenLayoutContext, ByVal layoutName As String) As Boolean
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(layoutName) Then Return False

        layoutName = NormalizeLayoutName(layoutName)
        ' Dropping the pending marker makes an in-flight RestoreAutomaticDefaultAsync fail its
        ' marker check and cancel, so it cannot overwrite the layout chosen here.
        context.PendingBranchRestore = Nothing

        ' Asking for the default name also matches rows stored with the legacy spelling. When no
        ' live row matches, the method returns False and leaves the view untouched.
        Dim layoutData = LoadLayoutBytes(context, layoutName.Trim())
        If layoutData Is Nothing OrElse layoutData.Length = 0 Then Return False
        RestoreLayoutBytes(context.View, layoutData)

        ' CurrentLayoutName changes only after a successful restore. The default memo is left
        ' alone, so automatic restore still knows which layout is the default.
        context.CurrentLayoutName = layoutName.Trim()
        Return True
    End Function

    Public Function CaptureCurrentLayout(ByVal view As Object) As Byte()
        Return CaptureLayoutBytes(view)
    End Function

    Public Sub RestoreCapturedLayout(ByVal view As Object, ByVal layoutData As Byte())
        If layoutData Is Nothing OrElse layoutData.Length = 0 Then Return
        RestoreLayoutBytes(view, layoutData)
    End Sub

    ''' <summary>
    ''' Reports whether any live row exists for this view, whatever its name or default flag.
    ''' </summary>
    Public Function HasActiveLayouts(ByVal context As ScreenLayoutContext) As Boolean
        If context Is Nothing Then Return False

        EnsureTable()
        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using tx = conn.BeginTransaction()
                Dim hasLayouts = HasActiveLayouts(conn, tx, context)
                tx.Commit()
                Return hasLayouts
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A blank name saves under DefaultLayoutName. The capture happens before any connection is
    ''' opened, and a view that is neither a GridView nor a TreeList yields no bytes, so nothing is
    ''' written.
    ''' </summary>
    Public Sub SaveLayout(ByVal context As ScreenLayoutContext, ByVal layoutName As String, ByVal isDefault As Boolean)
        If context Is Nothing Then Return
        If String.IsNullOrWhiteSpace(layoutName) Then layoutName = DefaultLayoutName
        layoutName = NormalizeLayoutName(layoutName)

        EnsureTable()

        Dim layoutData = CaptureLayoutBytes(context.View)
        If layoutData Is Nothing OrElse layoutData.Length = 0 Then Return

        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using tx = conn.BeginTransaction()
                ' Saving under the default name first merges any legacy-spelled rows, so the
                ' upsert below cannot meet two rows for the same default layout.
                If IsDefaultLayoutName(layoutName) Then NormalizeDefaultLayoutRows(conn, tx, context)
                ' Overwriting a layout that is already the default keeps it the default. For
                ' example, saving "Compact" with isDefault False while "Compact" is flagged still
                ' writes IsDefault=1.
                Dim shouldSetDefault = isDefault OrElse IsExistingLayoutDefault(conn, tx, context, layoutName)
                ' All existing flags are cleared before the upsert, so the row written next is the
                ' only live flagged row.
                If shouldSetDefault Then ClearDefaultLayoutFlags(conn, tx, context)

                ' The existence check ignores Del, so saving a name that was soft-deleted revives
                ' that row with Del=0. An INSERT there would break the unique index.
                Using cmd As New SqlCommand("IF EXISTS
(
    SELECT 1
      FROM dbo.TblScreenLayouts
     WHERE FormName=@FormName
       AND ControlName=@ControlName
       AND ViewName=@ViewName
       AND ViewType=@ViewType
       AND DocumentType=@DocumentType
       AND LayoutName=@LayoutName
)
BEGIN
    UPDATE dbo.TblScreenLayouts
       SET LayoutData=@LayoutData,
           IsDefault=@IsDefault,
           Del=0,
           UpdatedBy=@UserName,
           UpdatedOn=SYSUTCDATETIME()
     WHERE FormName=@FormName
       AND ControlName=@ControlName
       AND ViewName=@ViewName
       AND ViewType=@ViewType
       AND DocumentType=@DocumentType
       AND LayoutName=@LayoutName;
END
ELSE
BEGIN
    INSERT INTO dbo.TblScreenLayouts
        (FormName, ControlName, ViewName, ViewType, DocumentType, LayoutName, IsDefault, LayoutData, CreatedBy)
    VALUES
        (@FormName, @ControlName, @ViewName, @ViewType, @DocumentType, @LayoutName, @IsDefault, @LayoutData, @UserName);
END", conn, tx)
                    AddContextParameters(cmd, context)
                    cmd.Parameters.Add("@LayoutName", SqlDbType.NVarChar, 200).Value = layoutName.Trim()
                    cmd.Parameters.Add("@IsDefault", SqlDbType.Bit).Value = shouldSetDefault
                    cmd.Parameters.Add("@LayoutData", SqlDbType.VarBinary, -1).Value = layoutData
                    cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
                    cmd.ExecuteNonQuery()
                End Using

                ' Runs inside the same transaction, so any extra flagged rows are unflagged before
                ' commit, leaving at most one live default.
                HealDefaultLayouts(conn, tx, context)
                tx.Commit()
            End Using
        End Using
        ' The caches are cleared only after the commit. A lookup that raced the save then cancels
        ' instead of caching the previous default.
        ForgetContextDefault(context)

        context.CurrentLayoutName = layoutName.Trim()
    End Sub

    ''' <summary>
    ''' Returns True only when at least one live row was renamed. Blank names and a missing context
    ''' return False without touching the database.
    ''' </summary>
    Public Function RenameLayout(ByVal context As ScreenLayoutContext, ByVal oldName As String, ByVal newName As String) As Boolean
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(oldName) OrElse String.IsNullOrWhiteSpace(newName) Then Return False

        EnsureTable()
        oldName = NormalizeLayoutName(oldName)
        newName = NormalizeLayoutName(newName)
        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using tx = conn.BeginTransaction()
                ' When either name is a default spelling, legacy rows are folded first, so the
                ' rename works on at most one row per default layout.
                If IsDefaultLayoutName(oldName) OrElse IsDefaultLayoutName(newName) Then
                    NormalizeDefaultLayoutRows(conn, tx, context)
                End If
                ' Soft-deleted rows already holding the new name are removed for good, because the
                ' unique index would otherwise reject the rename.
                Using purgeCmd As New SqlCommand("DELETE FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND LayoutName=@NewName
    AND Del=1", conn, tx)
                    AddContextParameters(purgeCmd, context)
                    purgeCmd.Parameters.Add("@NewName", SqlDbType.NVarChar, 200).Value = newName.Trim()
                    purgeCmd.ExecuteNonQuery()
                End Using
                Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET LayoutName=@NewName, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND
    (
        LayoutName=@OldName
        OR (@UseDefaultAlias=1 AND LayoutName=@LegacyDefaultLayoutName)
    )
    AND Del=0", conn, tx)
                    AddContextParameters(cmd, context)
                    cmd.Parameters.Add("@OldName", SqlDbType.NVarChar, 200).Value = oldName.Trim()
                    cmd.Parameters.Add("@NewName", SqlDbType.NVarChar, 200).Value = newName.Trim()
                    ' When the old name is the default, rows stored under the legacy spelling are
                    ' renamed as well.
                    cmd.Parameters.Add("@UseDefaultAlias", SqlDbType.Bit).Value = IsDefaultLayoutName(oldName)
                    cmd.Parameters.Add("@LegacyDefaultLayoutName", SqlDbType.NVarChar, 200).Value = LegacyDefaultLayoutName
                    cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
                    Dim renamed = cmd.ExecuteNonQuery() > 0
                    ' Committing here covers the purge, the normalisation and the rename together.
                    ' The caches are cleared even when no row matched.
                    tx.Commit()
                    ForgetContextDefault(context)
                    Return renamed
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' This is a soft delete: Del=1 and IsDefault=0. The row stays and can be revived by
    ''' SaveLayout. Deleting the default name also matches the legacy spelling.
    ''' </summary>
    Public Function DeleteLayout(ByVal context As ScreenLayoutContext, ByVal layoutName As String) As Boolean
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(layoutName) Then Return False

        EnsureTable()
        layoutName = NormalizeLayoutName(layoutName)
        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET Del=1, IsDefault=0, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND
    (
        LayoutName=@LayoutName
        OR (@UseDefaultAlias=1 AND LayoutName=@LegacyDefaultLayoutName)
    )
    AND Del=0", conn)
                AddContextParameters(cmd, context)
                cmd.Parameters.Add("@LayoutName", SqlDbType.NVarChar, 200).Value = layoutName.Trim()
                cmd.Parameters.Add("@UseDefaultAlias", SqlDbType.Bit).Value = IsDefaultLayoutName(layoutName)
                cmd.Parameters.Add("@LegacyDefaultLayoutName", SqlDbType.NVarChar, 200).Value = LegacyDefaultLayoutName
                cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
                Dim deleted = cmd.ExecuteNonQuery() > 0
                ' The caches are forgotten before the result is returned, whether or not a row was
                ' affected.
                ForgetContextDefault(context)
                Return deleted
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Soft-deletes every live flagged row for this view, so the view has no default afterwards
    ''' until a new one is saved.
    ''' </summary>
    Public Sub DeleteDefaultLayout(ByVal context As ScreenLayoutContext)
        If context Is Nothing Then Return

        EnsureTable()
        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET Del=1, IsDefault=0, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND IsDefault=1
    AND Del=0", conn)
                AddContextParameters(cmd, context)
                cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ForgetContextDefault(context)
    End Sub

    ''' <summary>
    ''' Works through three tiers: a fresh cache entry, then a bulk scan of the whole form, then a
    ''' single-row query. capturedSource lets a background caller use the connection string read on
    ''' the calling thread instead of reading shared state again.
    ''' </summary>
    Private Function LoadDefaultLayoutBytes(ByVal context As ScreenLayoutContext, ByRef layoutName As String, Optional ByVal capturedSource As String = Nothing) As Byte()
        Dim source = If(capturedSource, CurrentConnectionKey())
        EnsureTableFor(source)
        Dim layoutData As Byte() = Nothing
        RefreshContextDocumentType(context)
        Dim key = source & "|" & CreateContextKey(context)
        ' The revision is read before any lookup, so a write anywhere during the load is detected
        ' when publishing.
        Dim startedRevision = Interlocked.Read(DefaultLayoutRevision)
        SyncLock DefaultLayoutCacheLock
            Dim cached As CachedDefaultLayout = Nothing
            ' A fresh hit is returned as it is, including a negative entry whose LayoutData is
            ' Nothing.
            If DefaultLayoutCache.TryGetValue(key, cached) AndAlso
               (DateTime.UtcNow - cached.LoadedAtUtc).TotalSeconds < DefaultLayoutCacheSeconds Then
                layoutName = cached.LayoutName
                Return cached.LayoutData
            End If
        End SyncLock

        If ScanFormDefaultLayouts(context, source, startedRevision) Then
            ' The guarded form scan has already populated both the current view
            ' entry and siblings atomically. It returns false only for stale work
            ' or database failure; avoid issuing a same-instant duplicate query.
            SyncLock DefaultLayoutCacheLock
                ' A write happened during the scan. Throwing stops this caller from publishing or
                ' returning data that may already be out of date.
                If startedRevision <> DefaultLayoutRevision Then Throw New OperationCanceledException()
                Dim scanned As CachedDefaultLayout = Nothing
                ' A missing scanned entry means the scan found no live default for this view. A
                ' negative entry is cached, and layoutName keeps whatever value the caller passed
                ' in.
                If ScannedDefaultLayouts.TryGetValue(key, scanned) AndAlso
                   (DateTime.UtcNow - scanned.LoadedAtUtc).TotalSeconds < DefaultLayoutCacheSeconds Then
                    DefaultLayoutCache(key) = scanned
                    layoutName = scanned.LayoutName
                    Return scanned.LayoutData
                End If
                DefaultLayoutCache(key) = New CachedDefaultLayout() With {
                    .LayoutName = layoutName,
                    .LayoutData = Nothing,
                    .LoadedAtUtc = DateTime.UtcNow
                }
            End SyncLock
            Return Nothing
        End If

        ' This runs only when the scan returned False, either because its results went stale or
        ' because the database call failed. The ORDER BY picks the most recently updated or
        ' created flagged row, with LayoutID breaking ties.
        Using conn As New SqlConnection(source)
            conn.Open()
            Using cmd As New SqlCommand("SELECT TOP(1) LayoutName, LayoutData
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
     AND IsDefault=1
     AND Del=0
   ORDER BY COALESCE(UpdatedOn, CreatedOn) DESC, CreatedOn DESC, LayoutID DESC", conn)
                AddContextParameters(cmd, context)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        layoutName = Convert.ToString(reader("LayoutName"))
                        ' LayoutData is NOT NULL in the schema, so a matched row always carries a
                        ' byte array.
                        layoutData = DirectCast(reader("LayoutData"), Byte())
                    End If
                End Using
            End Using
        End Using

        SyncLock DefaultLayoutCacheLock
            ' Even a single-row result is dropped if the caches were forgotten while the query
            ' ran.
            If startedRevision <> DefaultLayoutRevision Then Throw New OperationCanceledException()
            DefaultLayoutCache(key) = New CachedDefaultLayout() With {
                .LayoutName = layoutName,
                .LayoutData = layoutData,
                .LoadedAtUtc = DateTime.UtcNow
            }
        End SyncLock

        Return layoutData
    End Function

    ''' <summary>
    ''' Loads the newest live default of every view on the form for this document type in one query.
    ''' It returns True when a scan newer than 120 seconds exists or has just been published. It
    ''' returns False when the revision moved or on any exception, which is swallowed.
    ''' </summary>
    Private Function ScanFormDefaultLayouts(ByVal context As ScreenLayoutContext, ByVal connectionKey As String, ByVal revision As Long) As Boolean
        If context Is Nothing OrElse String.IsNullOrEmpty(context.FormName) Then Return False

        ' Views that share a form and document type share one scan, for example "conn|FrmSales|3".
        Dim formKey = connectionKey & "|" & context.FormName & "|" & context.DocumentType.ToString()
        SyncLock DefaultLayoutCacheLock
            Dim scannedAtUtc As DateTime
            ' A recent scan returns True without querying, so each view on the form then reads its
            ' entry from ScannedDefaultLayouts.
            If DefaultLayoutFormScans.TryGetValue(formKey, scannedAtUtc) AndAlso
               (DateTime.UtcNow - scannedAtUtc).TotalSeconds < DefaultLayoutCacheSeconds Then
                Return True
            End If
        End SyncLock

        Try
            ' The timestamp is taken before the query, so entries expire measured from when the
            ' read started.
            Dim loadedAtUtc As DateTime = DateTime.UtcNow
            Dim rows As New List(Of Tuple(Of String, CachedDefaultLayout))()
            Using conn As New SqlConnection(connectionKey)
                conn.Open()
                Using cmd As New SqlCommand("SELECT ControlName, ViewName, ViewType, LayoutName, LayoutData
   FROM (SELECT ControlName, ViewName, ViewType, LayoutName, LayoutData,
                ROW_NUMBER() OVER (PARTITION BY ControlName, ViewName, ViewType
                                   ORDER BY COALESCE(UpdatedOn, CreatedOn) DESC, CreatedOn DESC, LayoutID DESC) AS LayoutRank
           FROM dbo.TblScreenLayouts
          WHERE FormName=@FormName
            AND DocumentType=@DocumentType
            AND IsDefault=1
            AND Del=0) AS Ranked
  WHERE LayoutRank=1", conn)
                    cmd.Parameters.Add("@FormName", SqlDbType.NVarChar, 150).Value = context.FormName
                    cmd.Parameters.Add("@DocumentType", SqlDbType.Int).Value = context.DocumentType
                    Using reader = cmd.ExecuteReader()
                        Do While reader.Read()
                            ' The key is built exactly like CreateContextKey, with the connection
                            ' key in front. This lets LoadDefaultLayoutBytes find the row under
                            ' its own cache key.
                            Dim memberKey = String.Join("|", {
                                context.FormName,
                                Convert.ToString(reader("ControlName")),
                                Convert.ToString(reader("ViewName")),
                                Convert.ToString(reader("ViewType")),
                                context.DocumentType.ToString()})
                            rows.Add(Tuple.Create(connectionKey & "|" & memberKey, New CachedDefaultLayout() With {
                                .LayoutName = Convert.ToString(reader("LayoutName")),
                                .LayoutData = If(IsDBNull(reader("LayoutData")), Nothing, DirectCast(reader("LayoutData"), Byte())),
                                .LoadedAtUtc = loadedAtUtc
                            }))
                        Loop
                    End Using
                End Using
            End Using

            ' All rows and the scan time are published together under the lock, and only if no
            ' write happened meanwhile. Readers never see half a scan.
            SyncLock DefaultLayoutCacheLock
                If revision <> DefaultLayoutRevision Then Return False
                For Each row In rows
                    ScannedDefaultLayouts(row.Item1) = row.Item2
                Next
                DefaultLayoutFormScans(formKey) = loadedAtUtc
            End SyncLock
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the bytes of one named layout. For the default name it also matches the legacy
    ''' spelling, and ORDER BY prefers a flagged row, then the newest, when both spellings exist.
    ''' </summary>
    Private Function LoadLayoutBytes(ByVal context As ScreenLayoutContext, ByVal layoutName As String) As Byte()
        EnsureTable()
        layoutName = NormalizeLayoutName(layoutName)
        Using conn As SqlConnection = CreateConnection()
            conn.Open()
            Using cmd As New SqlCommand("SELECT TOP(1) LayoutData
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND Del=0
    AND
    (
        LayoutName=@LayoutName
        OR (@UseDefaultAlias=1 AND LayoutName=@LegacyDefaultLayoutName)
    )
  ORDER BY IsDefault DESC, UpdatedOn DESC, CreatedOn DESC", conn)
                AddContextParameters(cmd, context)
                cmd.Parameters.Add("@LayoutName", SqlDbType.NVarChar, 200).Value = layoutName
                cmd.Parameters.Add("@UseDefaultAlias", SqlDbType.Bit).Value = IsDefaultLayoutName(layoutName)
                cmd.Parameters.Add("@LegacyDefaultLayoutName", SqlDbType.NVarChar, 200).Value = LegacyDefaultLayoutName
                Dim value = cmd.ExecuteScalar()
                ' A missing row returns Nothing, which RestoreLayout treats as a failed restore.
                If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
                Return DirectCast(value, Byte())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' DevExpress writes layouts to a file path, so each capture uses a fresh GUID-named temp file
    ''' and reads it back. The Finally block deletes the file on every path and ignores delete
    ''' errors. Any other view type yields Nothing.
    ''' </summary>
    Private Function CaptureLayoutBytes(ByVal view As Object) As Byte()
        Dim tempPath = Path.Combine(Path.GetTempPath(), "VelratoScreenLayout_" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            Dim gridView = TryCast(view, GridView)
            If gridView IsNot Nothing Then
                ' The GridView save runs inside the NativeLayoutCapture scope, which is disposed
                ' only after the bytes have been read back.
                Using VelratoNumberDisplayHooks.NativeLayoutCapture(gridView)
                    gridView.SaveLayoutToXml(tempPath)
                    Return File.ReadAllBytes(tempPath)
                End Using
            End If

            Dim treeList = TryCast(view, TreeList)
            If treeList IsNot Nothing Then
                treeList.SaveLayoutToXml(tempPath)
                Return File.ReadAllBytes(tempPath)
            End If
        Finally
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the bytes to a fresh temp file and restores from it, then reapplies minimum column
    ''' widths and raises LayoutRestored. For any other view type the file is written and deleted
    ''' with no other effect.
    ''' </summary>
    Private Sub RestoreLayoutBytes(ByVal view As Object, ByVal layoutData As Byte())
        Dim tempPath = Path.Combine(Path.GetTempPath(), "VelratoScreenLayout_" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            File.WriteAllBytes(tempPath, layoutData)
            Dim gridView = TryCast(view, GridView)
            If gridView IsNot Nothing Then
                ' The restore runs inside the NativeLayoutRestore scope. The width helper and the
                ' event run after that scope has been disposed.
                Using VelratoNumberDisplayHooks.NativeLayoutRestore(gridView)
                    gridView.RestoreLayoutFromXml(tempPath)
                End Using
                SilaGridColumnMinWidthHelper.ApplyToView(view)
                RaiseEvent LayoutRestored(view)
                Return
            End If

            Dim treeList = TryCast(view, TreeList)
            If treeList IsNot Nothing Then
                treeList.RestoreLayoutFromXml(tempPath)
                SilaGridColumnMinWidthHelper.ApplyToView(view)
                RaiseEvent LayoutRestored(view)
            End If
        Finally
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the caller's connection and transaction. TOP(1) with a constant gives either 1 or no
    ''' row, so a missing row means no live layouts.
    ''' </summary>
    Private Function HasActiveLayouts(ByVal conn As SqlConnection, ByVal tx As SqlTransaction, ByVal context As ScreenLayoutContext) As Boolean
        Using cmd As New SqlCommand("SELECT TOP(1) 1
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND Del=0", conn, tx)
            AddContextParameters(cmd, context)
            Dim value = cmd.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    ''' <summary>
    ''' Matches the exact name only, with no legacy alias, among live rows. With no row,
    ''' ExecuteScalar returns Nothing and SafeBool turns that into False.
    ''' </summary>
    Private Function IsExistingLayoutDefault(ByVal conn As SqlConnection, ByVal tx As SqlTransaction, ByVal context As ScreenLayoutContext, ByVal layoutName As String) As Boolean
        Using cmd As New SqlCommand("SELECT TOP(1) IsDefault
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND LayoutName=@LayoutName
    AND Del=0", conn, tx)
            AddContextParameters(cmd, context)
            cmd.Parameters.Add("@LayoutName", SqlDbType.NVarChar, 200).Value = NormalizeLayoutName(layoutName)
            Return SafeBool(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Removes the default flag from every live row of this view, so the next flagged row written
    ''' becomes the only one.
    ''' </summary>
    Private Sub ClearDefaultLayoutFlags(ByVal conn As SqlConnection, ByVal tx As SqlTransaction, ByVal context As ScreenLayoutContext)
        Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET IsDefault=0, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND IsDefault=1
    AND Del=0", conn, tx)
            AddContextParameters(cmd, context)
            cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the most recently touched flagged row as the default and unflags the others. For
    ''' example, if rows 5 and 9 are both flagged and row 9 was updated later, row 5 becomes
    ''' IsDefault=0. With no flagged row, nothing changes.
    ''' </summary>
    Private Sub HealDefaultLayouts(ByVal conn As SqlConnection, ByVal tx As SqlTransaction, ByVal context As ScreenLayoutContext)
        Dim defaultLayoutID As Integer = 0
        Using findCmd As New SqlCommand("SELECT TOP(1) LayoutID
   FROM dbo.TblScreenLayouts
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND IsDefault=1
    AND Del=0
  ORDER BY
    COALESCE(UpdatedOn, CreatedOn) DESC,
    LayoutID DESC", conn, tx)
            AddContextParameters(findCmd, context)
            Dim value = findCmd.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return
            defaultLayoutID = SafeInt(value)
        End Using

        ' SafeInt returns 0 for an unusable value. IDENTITY starts at 1, so 0 never names a real
        ' row.
        If defaultLayoutID = 0 Then Return

        ' The final WHERE clause limits the update to flagged rows other than the winner. The
        ' winner's UpdatedOn is therefore left unchanged.
        Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET IsDefault=CASE WHEN LayoutID=@DefaultLayoutID THEN 1 ELSE 0 END,
        UpdatedBy=@UpdatedBy,
        UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND Del=0
    AND IsDefault=1
    AND IsDefault<>CASE WHEN LayoutID=@DefaultLayoutID THEN 1 ELSE 0 END", conn, tx)
            AddContextParameters(cmd, context)
            cmd.Parameters.Add("@DefaultLayoutID", SqlDbType.Int).Value = defaultLayoutID
            cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Folds the legacy spelling into the canonical name in two steps, chosen by whether a
    ''' canonical row exists. Deleted rows count in both checks, because the unique index counts
    ''' them too.
    ''' </summary>
    Private Sub NormalizeDefaultLayoutRows(ByVal conn As SqlConnection, ByVal tx As SqlTransaction, ByVal context As ScreenLayoutContext)
        ' When a canonical row exists, every legacy row is soft-deleted instead of renamed, since
        ' a rename would collide with the unique index.
        Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET Del=1, IsDefault=0, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND LayoutName=@LegacyDefaultLayoutName
    AND EXISTS
    (
        SELECT 1
          FROM dbo.TblScreenLayouts
         WHERE FormName=@FormName
           AND ControlName=@ControlName
           AND ViewName=@ViewName
           AND ViewType=@ViewType
           AND DocumentType=@DocumentType
           AND LayoutName=@DefaultLayoutName
    )", conn, tx)
            AddContextParameters(cmd, context)
            cmd.Parameters.Add("@LegacyDefaultLayoutName", SqlDbType.NVarChar, 200).Value = LegacyDefaultLayoutName
            cmd.Parameters.Add("@DefaultLayoutName", SqlDbType.NVarChar, 200).Value = DefaultLayoutName
            cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
            cmd.ExecuteNonQuery()
        End Using

        ' When no canonical row exists, legacy rows are renamed. Step one changes nothing in that
        ' case, so the two steps never act on the same key.
        Using cmd As New SqlCommand("UPDATE dbo.TblScreenLayouts
    SET LayoutName=@DefaultLayoutName, UpdatedBy=@UpdatedBy, UpdatedOn=SYSUTCDATETIME()
  WHERE FormName=@FormName
    AND ControlName=@ControlName
    AND ViewName=@ViewName
    AND ViewType=@ViewType
    AND DocumentType=@DocumentType
    AND LayoutName=@LegacyDefaultLayoutName
    AND NOT EXISTS
    (
        SELECT 1
          FROM dbo.TblScreenLayouts
         WHERE FormName=@FormName
           AND ControlName=@ControlName
           AND ViewName=@ViewName
           AND ViewType=@ViewType
           AND DocumentType=@DocumentType
           AND LayoutName=@DefaultLayoutName
    )", conn, tx)
            AddContextParameters(cmd, context)
            cmd.Parameters.Add("@LegacyDefaultLayoutName", SqlDbType.NVarChar, 200).Value = LegacyDefaultLayoutName
            cmd.Parameters.Add("@DefaultLayoutName", SqlDbType.NVarChar, 200).Value = DefaultLayoutName
            cmd.Parameters.Add("@UpdatedBy", SqlDbType.NVarChar, 100).Value = CurrentUserNameValue()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Re-reads DocumentType from the form before binding, so every query uses the form's current
    ''' value. A snapshot context without an OwnerForm keeps the value copied into it.
    ''' </summary>
    Private Sub AddContextParameters(ByVal cmd As SqlCommand, ByVal context As ScreenLayoutContext)
        If context.OwnerForm IsNot Nothing Then
            context.DocumentType = ResolveDocumentType(context.OwnerForm)
        End If
        cmd.Parameters.Add("@FormName", SqlDbType.NVarChar, 150).Value = context.FormName
        cmd.Parameters.Add("@ControlName", SqlDbType.NVarChar, 150).Value = context.ControlName
        cmd.Parameters.Add("@ViewName", SqlDbType.NVarChar, 150).Value = context.ViewName
        cmd.Parameters.Add("@ViewType", SqlDbType.NVarChar, 30).Value = context.ViewType
        cmd.Parameters.Add("@DocumentType", SqlDbType.Int).Value = context.DocumentType
    End Sub

    ''' <summary>
    ''' With no source, the shared connection from CreateConnection is used. Any error is rethrown
    ''' as InvalidOperationException with a user-facing message, keeping the original as the inner
    ''' exception.
    ''' </summary>
    Private Sub ExecuteNonQuery(ByVal sql As String, Optional ByVal source As String = Nothing)
        Try
            Using conn As SqlConnection = If(source Is Nothing, CreateConnection(), New SqlConnection(source))
                conn.Open()
                Using cmd As New SqlCommand(sql, conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw New InvalidOperationException(SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, unopened connection built from the trimmed shared connection string. It
    ''' throws InvalidOperationException when that connection or its string is missing or blank.
    ''' </summary>
    Private Function CreateConnection() As SqlConnection
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
            Throw New InvalidOperationException("SQL connection is not initialized.")
        End If
        Dim connectionString = If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()

        If connectionString = String.Empty Then
            Throw New InvalidOperationException("SQL connection string is empty.")
        End If

        Return New SqlConnection(connectionString)
    End Function

    ''' <summary>
    ''' Prefers a non-blank UserName column on UserDr, then the string form of User. Otherwise it
    ''' returns DBNull, so CreatedBy and UpdatedBy are stored as NULL. Errors from either probe are
    ''' ignored.
    ''' </summary>
    Private Function CurrentUserNameValue() As Object
        Try
            If Not IsNothing(UserDr) AndAlso UserDr.Table.Columns.Contains("UserName") Then
                Dim drName = Convert.ToString(UserDr("UserName")).Trim()
                If drName <> "" Then Return drName
            End If
        Catch
        End Try

        Try
            If Not IsNothing(User) Then
                Dim userName = Convert.ToString(User).Trim()
                If userName <> "" Then Return userName
            End If
        Catch
        End Try

        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Null or blank input gives "". Either default spelling, compared ignoring case under the
    ''' current culture, gives DefaultLayoutName. Any other name is returned trimmed.
    ''' </summary>
    Private Function NormalizeLayoutName(ByVal layoutName As String) As String
        If layoutName Is Nothing Then Return ""

        Dim value As String = layoutName.Trim()
        If value = "" Then Return ""

        If String.Equals(value, DefaultLayoutName, StringComparison.CurrentCultureIgnoreCase) Then
            Return DefaultLayoutName
        End If

        If String.Equals(value, LegacyDefaultLayoutName, StringComparison.CurrentCultureIgnoreCase) Then
            Return DefaultLayoutName
        End If

        Return value
    End Function

    ''' <summary>
    ''' Uses the same comparisons as NormalizeLayoutName. It drives both the default-alias SQL
    ''' parameter and the legacy-row folding.
    ''' </summary>
    Private Function IsDefaultLayoutName(ByVal layoutName As String) As Boolean
        Dim value = If(layoutName, String.Empty).Trim()
        Return String.Equals(value, DefaultLayoutName, StringComparison.CurrentCultureIgnoreCase) OrElse
               String.Equals(value, LegacyDefaultLayoutName, StringComparison.CurrentCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns the first non-zero value found, checking form members by reflection first and then
    ''' controls found by name. When nothing yields a non-zero number it returns 0, which is also
    ''' the column's database default.
    ''' </summary>
    Private Function ResolveDocumentType(ByVal ownerForm As Form) As Integer
        Dim documentTypeMember = {
            "DocumentType",
            "DocumentType_Number",
            "DocumentType_Sheet",
            "FormType_Number",
            "FormTypeNumber",
            "DocumentTypeNumber"
        }

        For Each memberName In documentTypeMember
            ' A member that is missing, unreadable or not numeric gives 0 through SafeInt, so the
            ' search moves on to the next candidate.
            Dim documentType = SafeInt(ReadMemberValue(ownerForm, memberName))
            If documentType <> 0 Then Return documentType
        Next

        Dim documentTypeControl = {
            "DocumentType",
            "DocumentType_Sheet",
            "FatoraDocumentType",
            "SheetID",
            "DocumentTypeID"
        }

        For Each controlName In documentTypeControl
            Dim documentType = SafeInt(ReadControlValue(FindControlRecursive(ownerForm, controlName)))
            If documentType <> 0 Then Return documentType
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Reads a public or non-public instance property that takes no index parameters, and falls
    ''' back to a field with the same name. An exception from a getter yields Nothing, or the field
    ''' value if there is one.
    ''' </summary>
    Private Function ReadMemberValue(ByVal target As Object, ByVal memberName As String) As Object
        If target Is Nothing Then Return Nothing
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Dim type = target.GetType()
        Dim prop = type.GetProperty(memberName, flags)
        If prop IsNot Nothing AndAlso prop.GetIndexParameters().Length = 0 Then
            Try
                Return prop.GetValue(target, Nothing)
            Catch
            End Try
        End If

        Dim field = type.GetField(memberName, flags)
        If field IsNot Nothing Then
            Try
                Return field.GetValue(target)
            Catch
            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Text boxes return Text directly. Other controls use a public Text property found by
    ''' reflection, and a failing getter gives Nothing.
    ''' </summary>
    Private Function ReadControlValue(ByVal control As Control) As Object
        If control Is Nothing Then Return Nothing
        Dim textBox = TryCast(control, TextBoxBase)
        If textBox IsNot Nothing Then Return textBox.Text
        Dim prop = control.GetType().GetProperty("Text")
        If prop IsNot Nothing Then
            Try
                Return prop.GetValue(control, Nothing)
            Catch
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches depth-first in pre-order and returns the first control whose Name matches ignoring
    ''' case, so a nested match can win over a later sibling at a shallower level.
    ''' </summary>
    Private Function FindControlRecursive(ByVal parent As Control, ByVal controlName As String) As Control
        If parent Is Nothing Then Return Nothing
        For Each child As Control In parent.Controls
            If String.Equals(child.Name, controlName, StringComparison.OrdinalIgnoreCase) Then Return child
            Dim found = FindControlRecursive(child, controlName)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses with the current culture and rounds half to even: "3.6" gives 4 and "2.5" gives 2.
    ''' Text that is not numeric gives 0, while a number outside the Int32 range makes
    ''' Convert.ToInt32 throw OverflowException.
    ''' </summary>
    Private Function SafeInt(ByVal value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim d As Decimal
        If Decimal.TryParse(Convert.ToString(value), d) Then Return Convert.ToInt32(d)
        Return 0
    End Function

    ''' <summary>
    ''' "True" and "False" parse directly, and a SQL bit read as Boolean converts to those strings.
    ''' Otherwise a non-zero integer counts as true, and anything else is false.
    ''' </summary>
    Private Function SafeBool(ByVal value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        Dim b As Boolean
        If Boolean.TryParse(Convert.ToString(value), b) Then Return b
        Dim i As Integer
        If Integer.TryParse(Convert.ToString(value), i) Then Return i <> 0
        Return False
    End Function

    ''' <summary>
    ''' Resolves the default off the calling thread and applies it back where the Await resumes,
    ''' which is the captured synchronization context. It can throw OperationCanceledException when
    ''' another restore for the same key is pending or when anything changes during the load, so
    ''' callers must handle that.
    ''' </summary>
    Friend Async Function RestoreAutomaticDefaultAsync(ByVal context As ScreenLayoutContext) As Task(Of Boolean)
        If context Is Nothing OrElse context.OwnerForm Is Nothing OrElse context.OwnerForm.IsDisposed Then Return False

        Dim session = VelratoSessionContext.Current
        ' With no connection object, or a token that cannot be cancelled, the method falls back to
        ' the synchronous RestoreDefaultLayout.
        Dim token As CancellationToken = If(OBJ Is Nothing, CancellationToken.None, SilaCompanyLinkState.TokenFor(OBJ.SQLconn))
        If Not token.CanBeCanceled Then Return RestoreDefaultLayout(context)

        SilaCompanyLinkState.GuardOperation(token)
        Dim contextKey = CreateContextKey(context)
        ' When this session generation was already resolved for the current document type, the
        ' memo is applied without any background work.
        If context.BranchRestoreGeneration = session.Generation AndAlso context.DefaultChecked AndAlso context.DefaultCheckedDocumentType = context.DocumentType Then
            Return RestoreDefaultLayout(context)
        End If
        If context.PendingBranchRestore IsNot Nothing AndAlso context.PendingBranchKey = contextKey Then
            Throw New OperationCanceledException()
        End If

        Dim startedRevision = Interlocked.Read(DefaultLayoutRevision)
        ' A fresh object marks this call. Only the call that still owns the marker may apply its
        ' result or clear it in the Finally block.
        Dim restoreMarker As New Object()
        context.PendingBranchKey = contextKey
        context.PendingBranchRestore = restoreMarker
        ' The connection string is read on the calling thread, so the background load targets the
        ' database that was current when the restore began.
        Dim source = CurrentConnectionKey()
        ' The snapshot has no OwnerForm, so the background thread never reads form members or
        ' controls, and AddContextParameters keeps its copied DocumentType.
        Dim snapshot As New ScreenLayoutContext() With {
            .FormName = context.FormName,
            .ControlName = context.ControlName,
            .ViewName = context.ViewName,
            .ViewType = context.ViewType,
            .DocumentType = context.DocumentType
        }

        Try
            Dim loaded As CachedDefaultLayout = Await Task.Run(Of CachedDefaultLayout)(
                Function()
                    ' The token is guarded before, inside and after the background work, so every
                    ' stage is checked against the company link state.
                    SilaCompanyLinkState.GuardOperation(token)
                    Dim loadedName As String = Nothing
                    Dim loadedData = LoadDefaultLayoutBytes(snapshot, loadedName, source)
                    Return New CachedDefaultLayout() With {.LayoutName = loadedName, .LayoutData = loadedData}
                End Function)

            SilaCompanyLinkState.GuardOperation(token)
            ' Any of these changes cancels the apply: a cache write, a newer restore or manual
            ' RestoreLayout, a closing form, a different session, or a changed view key such as a
            ' new document type.
            If startedRevision <> Interlocked.Read(DefaultLayoutRevision) OrElse
               context.PendingBranchRestore IsNot restoreMarker OrElse
               context.OwnerForm.IsDisposed OrElse
               context.OwnerForm.Disposing OrElse
               Not ReferenceEquals(session, VelratoSessionContext.Current) OrElse
               CreateContextKey(context) <> contextKey Then
                Throw New OperationCanceledException()
            End If

            ' The memo is filled from the loaded result, even an empty one, so the synchronous
            ' path reuses it instead of querying again.
            context.DefaultChecked = True
            context.DefaultCheckedDocumentType = snapshot.DocumentType
            context.BranchRestoreGeneration = session.Generation
            context.DefaultLayoutData = loaded.LayoutData
            context.AppliedColumnsFingerprint = Nothing
            If loaded.LayoutData Is Nothing OrElse loaded.LayoutData.Length = 0 Then Return False

            context.CurrentLayoutName = NormalizeLayoutName(If(String.IsNullOrWhiteSpace(loaded.LayoutName), DefaultLayoutName, loaded.LayoutName))
            ' The key check above guarantees DocumentType equals the snapshot's value.
            ' TryGetDefaultLayoutForContext therefore hits the memo, and only the restore and
            ' fingerprint steps run here.
            Return RestoreDefaultLayout(context)
        Finally
            If context.PendingBranchRestore Is restoreMarker Then
                context.PendingBranchRestore = Nothing
            End If
        End Try
    End Function

End Module
