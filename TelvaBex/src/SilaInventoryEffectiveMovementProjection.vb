' Builds the SQL text of a derived table over dbo.TblFatoraHaraka that callers embed as a row
' source, adding computed __Sila* columns that describe accepted effective-movement links.
' ReadSource enters a classified-cost read scope, gets the text from ReadSourceCore, and adds
' READCOMMITTED hints when SilaPostingLocks says version hints apply. ReadSourceCore probes the
' schema and falls back to OriginalSource when the link table or the needed movement columns are
' missing. Otherwise it validates every accepted link through AssertAcceptedNativeRows before
' returning the joined query. Positive probes are cached per server, database and probe,
' successful validations are remembered per transaction, and ReadSourceFresh clears that
' per-transaction memory.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices


''' <summary>مصدر قراءة واحد للحركة الفعالة لتعاملات المخزون، دون أن تغير المصادر التسويات أو تكلفة المخزون.</summary>
Public NotInheritable Class SilaInventoryEffectiveMovementProjection

    ''' <summary>
    ''' Returns the same extra column names and types as the joined query, so consumers see one
    ''' shape whether or not the link schema exists: every row is non-effective, with value 0, scale
    ''' 0, link id 0 and null dates.
    ''' </summary>
    Private Const OriginalSource As String =
        "(SELECT em.*,CAST(0 AS bit) AS __SilaEffective,CAST(0 AS decimal(38,6)) AS __SilaEffectiveValue,CAST(0 AS int) AS __SilaEffectiveValueScale,CAST(0 AS bit) AS __SilaEffectiveCostReceipt,CAST(0 AS bigint) AS __SilaEffectiveLinkID,CAST(NULL AS date) AS __SilaNominalDate,CAST(NULL AS date) AS __SilaEffectiveDate FROM dbo.TblFatoraHaraka em)"
    ''' <summary>
    ''' Keys are "DataSource|Database|probeName". Only positive results are stored, so a failing
    ''' probe runs again on every call and starts passing once the schema is upgraded. Entries are
    ''' never removed in this class.
    ''' </summary>
    Private Shared ReadOnly PositiveSchemaProbes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly PositiveSchemaLock As New Object
    ''' <summary>
    ''' Marks transactions whose accepted links already passed validation. Keys are held weakly, so
    ''' an entry goes away with its transaction object.
    ''' </summary>
    Private Shared ReadOnly AcceptedNativeAsserts As New ConditionalWeakTable(Of SqlTransaction, Object)

    ''' <summary>
    ''' As a Const, this value is compiled into every caller, so changing it means rebuilding the
    ''' code that reads it.
    ''' </summary>
    Public Const FinancialProducerReady As Boolean = False

    ''' <summary>
    ''' A private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs a scalar probe that returns 1 when the schema element exists. The lock is held only
    ''' around the set, not during the query, so two threads can both probe the same key at once.
    ''' That is harmless because adding an existing key to a HashSet does nothing.
    ''' </summary>
    Private Shared Function SchemaProbePositive(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal probeName As String, ByVal sql As String) As Boolean
        Dim connectionKey As String = Convert.ToString(con.DataSource, Globalization.CultureInfo.InvariantCulture) & "|" &
            Convert.ToString(con.Database, Globalization.CultureInfo.InvariantCulture) & "|" & probeName
        SyncLock PositiveSchemaLock
            If PositiveSchemaProbes.Contains(connectionKey) Then Return True
        End SyncLock
        Dim ready As Boolean
        Using cmd As New SqlCommand(sql, con, tx)
            ready = Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
        If ready Then
            SyncLock PositiveSchemaLock
                PositiveSchemaProbes.Add(connectionKey)
            End SyncLock
        End If
        Return ready
    End Function

    ''' <summary>
    ''' Opens its own connection with no transaction, so validation is not remembered and runs again
    ''' on every call. The returned text outlives this connection.
    ''' </summary>
    Public Shared Function ReadSource(ByVal connectionString As String) As String
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return ReadSource(con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' The read scope wraps both the schema probes and the validation queries. The hints are added
    ''' by exact substring replacement, so they match the FROM and JOIN text in ReadSourceCore and
    ''' OriginalSource. If that text is reworded, the hints silently stop applying.
    ''' </summary>
    Public Shared Function ReadSource(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As String
        Using SilaClassifiedCostReadScope.Enter(con, tx, False)
            Dim sql As String = ReadSourceCore(con, tx)
            If SilaPostingLocks.UseVersionHints(tx) Then
                sql = sql.Replace("FROM dbo.TblFatoraHaraka em)", "FROM dbo.TblFatoraHaraka em WITH(READCOMMITTED))") _
                    .Replace("FROM dbo.TblFatoraHaraka em LEFT JOIN dbo.TblInventoryEffectiveMovementLink el ON", "FROM dbo.TblFatoraHaraka em WITH(READCOMMITTED) LEFT JOIN dbo.TblInventoryEffectiveMovementLink el WITH(READCOMMITTED) ON") _
                    .Replace("LEFT JOIN dbo.TblFatoraHaraka om ON", "LEFT JOIN dbo.TblFatoraHaraka om WITH(READCOMMITTED) ON") _
                    .Replace("LEFT JOIN dbo.TblSheet os ON", "LEFT JOIN dbo.TblSheet os WITH(READCOMMITTED) ON") _
                    .Replace("LEFT JOIN dbo.TblItem oi ON", "LEFT JOIN dbo.TblItem oi WITH(READCOMMITTED) ON")
            End If
            Return sql
        End Using
    End Function

    Private Shared Function ReadSourceCore(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As String

        ' Requires an open connection, and any transaction must belong to that same connection,
        ' because every probe and validation command is bound to both.
        If con Is Nothing OrElse con.State <> ConnectionState.Open OrElse (tx IsNot Nothing AndAlso tx.Connection IsNot con) Then
            Throw New InvalidOperationException("اتصال قراءة الحركة الفعالة غير صالح.")
        End If
        ' With no link table, nothing can be effective, so the zeroed shape is returned.
        If Not SchemaProbePositive(con, tx, "EffectiveMovementLink", "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL THEN 0 ELSE 1 END") Then Return OriginalSource
        ' If the cost or expiry columns are missing but accepted links exist, the effective value
        ' cannot be computed, so the read fails instead of silently ignoring them. HOLDLOCK keeps
        ' the counted range locked for the rest of the transaction.
        If Not SchemaProbePositive(con, tx, "MovementCostShape", "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'InventoryCostTotal') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'SlahiaDate') IS NOT NULL THEN 1 ELSE 0 END") Then
            Using cmd As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE Accepted=1", con, tx)
                If Convert.ToInt64(cmd.ExecuteScalar()) <> 0 Then Throw New InvalidOperationException("مخطط الحركة لا يدعم قراءة أثر مقبول؛ يلزم تحديث قاعدة البيانات قبل الترصيد.")
            End Using
            Return OriginalSource
        End If
        ' Validation must succeed before the joined text is handed out, so accepted links are
        ' never read while inconsistent.
        AssertAcceptedNativeRows(con, tx)
        ' For the value column, ValueDirection 0 or no link gives 0, -1 negates the cost, and any
        ' other value keeps it: a cost of 125.50 with direction -1 gives -125.50. The scale comes
        ' from column metadata. A cost receipt needs EventKind 1, a source sheet type in the
        ' listed set, positive KmiaShra and zero KmiaPay on this row, and item type 3 when the
        ' sheet type is 16. Each matching accepted link adds a row, so the row count stays equal
        ' to the movement count only while each movement has at most one accepted link.
        Return "(SELECT em.*,CONVERT(bit,CASE WHEN el.EffectiveMovementLinkID IS NULL THEN 0 ELSE 1 END) AS __SilaEffective,CASE WHEN el.EffectiveMovementLinkID IS NULL OR el.ValueDirection=0 THEN 0 WHEN el.ValueDirection=-1 THEN -em.InventoryCostTotal ELSE em.InventoryCostTotal END AS __SilaEffectiveValue,CONVERT(int,COLUMNPROPERTY(OBJECT_ID(N'dbo.TblFatoraHaraka'),N'InventoryCostTotal',N'Scale')) AS __SilaEffectiveValueScale,CONVERT(bit,CASE WHEN el.EventKind=1 AND os.DocumentType IN(2,3,6,14,16) AND ISNULL(em.KmiaShra,0)>0 AND ISNULL(em.KmiaPay,0)=0 AND (os.DocumentType<>16 OR ISNULL(oi.ItemType,0)=3) THEN 1 ELSE 0 END) AS __SilaEffectiveCostReceipt,ISNULL(el.EffectiveMovementLinkID,CONVERT(bigint,0)) AS __SilaEffectiveLinkID,el.NominalDate AS __SilaNominalDate,el.EffectiveDate AS __SilaEffectiveDate FROM dbo.TblFatoraHaraka em LEFT JOIN dbo.TblInventoryEffectiveMovementLink el ON el.NativeMovementID=em.IDNumber AND el.Accepted=1 LEFT JOIN dbo.TblFatoraHaraka om ON om.IDNumber=el.SourceMovementID LEFT JOIN dbo.TblSheet os ON os.SheetID=om.DocumentType LEFT JOIN dbo.TblItem oi ON oi.ItemID=om.ItemID)"
    End Function

    ''' <summary>
    ''' Forgets this transaction's validation marker so the checks run again, for example after
    ''' links change inside the same transaction.
    ''' </summary>
    Public Shared Function ReadSourceFresh(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As String
        If tx IsNot Nothing Then AcceptedNativeAsserts.Remove(tx)
        Return ReadSource(con, tx)
    End Function

    ''' <summary>
    ''' Validation stops at the first accepted link that breaks any rule. If one is found, a
    ''' DBConcurrencyException is raised and no marker is recorded, so the next read in that
    ''' transaction checks again.
    ''' </summary>
    Private Shared Sub AssertAcceptedNativeRows(ByVal con As SqlConnection, ByVal tx As SqlTransaction)

        Dim marker As Object = Nothing
        ' A marker means this transaction already validated, so all the queries below are skipped.
        If tx IsNot Nothing AndAlso AcceptedNativeAsserts.TryGetValue(tx, marker) Then Return
        Dim acceptedCount As Long
        Using cmd As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE Accepted=1", con, tx)
            acceptedCount = Convert.ToInt64(cmd.ExecuteScalar())
        End Using
        ' Zero accepted links is also marked as valid. Links accepted later in the same
        ' transaction are not checked until ReadSourceFresh clears the marker.
        If acceptedCount = 0 Then
            If tx IsNot Nothing Then AcceptedNativeAsserts.GetValue(tx, Function(seed As SqlTransaction) New Object())
            Return
        End If
        Dim hasEffectiveZoneColumn As Boolean
        ' This column probe is not cached and runs on each validation. It chooses between the two
        ' rule sets below.
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink',N'SourceJardSessionLineID') IS NULL THEN 0 ELSE 1 END", con, tx)
            hasEffectiveZoneColumn = Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using

        ' A link fails unless all of these hold. Its native movement, invoice and journal exist,
        ' are not waiting (DocumentWait 0) and are not deleted. The effective date equals the
        ' invoice and journal dates and is not before the nominal date. Every journal line belongs
        ' to the native document, and the lines balance, meaning the sum of ma minus da is 0. The
        ' native sheet type is in the listed set and not StopFatoraHaraka. The origin sheet type
        ' is 14. Cost is non-negative, KmiaShra and KmiaPay are never both positive, and a nonzero
        ' cost needs a nonzero direction.
        Using cmd As New SqlCommand(If(hasEffectiveZoneColumn,
            "SELECT TOP(1) l.EffectiveMovementLinkID FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) LEFT JOIN dbo.TblFatoraHaraka m WITH(HOLDLOCK) ON m.IDNumber=l.NativeMovementID LEFT JOIN dbo.TblFatora f WITH(HOLDLOCK) ON f.FatoraID=l.NativeFatoraID AND f.DocumentType=l.NativeDocumentType LEFT JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=l.NativeDocumentType LEFT JOIN dbo.TblFatoraHaraka o WITH(HOLDLOCK) ON o.IDNumber=l.SourceMovementID AND l.SourceMovementID>0 LEFT JOIN dbo.TblFatora source WITH(HOLDLOCK) ON source.FatoraID=l.SourceFatoraID AND source.DocumentType=l.SourceDocumentType AND l.SourceFatoraID>0 LEFT JOIN dbo.TblFatora origin WITH(HOLDLOCK) ON origin.FatoraID=l.OriginFatoraID AND origin.DocumentType=l.OriginDocumentType LEFT JOIN dbo.TblSheet rootSheet WITH(HOLDLOCK) ON rootSheet.SheetID=origin.DocumentType LEFT JOIN dbo.TblQaidNo q WITH(HOLDLOCK) ON q.QaidID=l.NativeQaidID LEFT JOIN dbo.TblItemJardMemoLine zl WITH(HOLDLOCK) ON zl.JardSessionLineID=l.SourceJardSessionLineID AND l.SourceMovementID=0 AND l.SourceJardSessionLineID>0 LEFT JOIN dbo.TblItemJardMemo zm WITH(HOLDLOCK) ON zm.JardSessionID=zl.SessionID " &
            "WHERE l.Accepted=1 AND (m.IDNumber IS NULL OR origin.FatoraID IS NULL OR rootSheet.SheetID IS NULL OR rootSheet.DocumentType IS NULL OR rootSheet.DocumentType<>14 OR f.FatoraID IS NULL OR q.QaidID IS NULL OR m.FatoraID IS NULL OR m.DocumentType IS NULL OR m.ItemID IS NULL OR m.StoreID IS NULL OR m.KmiaShra IS NULL OR m.KmiaPay IS NULL OR f.DocumentDate IS NULL OR q.DocumentID IS NULL OR q.DocumentType IS NULL OR q.DocumentDate IS NULL OR m.FatoraID<>l.NativeFatoraID OR m.DocumentType<>l.NativeDocumentType OR (l.NativeFatoraID=l.SourceFatoraID AND l.NativeDocumentType=l.SourceDocumentType) OR (l.NativeFatoraID=l.OriginFatoraID AND l.NativeDocumentType=l.OriginDocumentType) OR ISNULL(f.DocumentWait,1)<>0 OR ISNULL(f.Del,0)<>0 OR CONVERT(date,f.DocumentDate)<>l.EffectiveDate OR l.EffectiveDate<l.NominalDate OR ISNULL(f.QaidID,0)<>l.NativeQaidID OR q.DocumentID<>l.NativeFatoraID OR q.DocumentType<>l.NativeDocumentType OR CONVERT(date,q.DocumentDate)<>l.EffectiveDate OR ISNULL(q.DocumentWait,1)<>0 OR ISNULL(q.Del,0)<>0 OR s.SheetID IS NULL OR s.DocumentType IS NULL OR ISNULL(s.StopFatoraHaraka,0)=1 OR s.DocumentType NOT IN(10,15,16) OR m.InventoryCostTotal IS NULL OR m.InventoryCostTotal<0 OR ISNULL(m.KmiaShra,0)<0 OR ISNULL(m.KmiaPay,0)<0 OR (ISNULL(m.KmiaShra,0)>0 AND ISNULL(m.KmiaPay,0)>0) OR (m.InventoryCostTotal<>0 AND l.ValueDirection=0) OR NOT EXISTS(SELECT 1 FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID AND z.DocumentID=l.NativeFatoraID AND z.DocumentType=l.NativeDocumentType AND ISNULL(z.DocumentWait,1)=0 AND ISNULL(z.Del,0)=0) OR EXISTS(SELECT 1 FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID AND (z.DocumentID IS NULL OR z.DocumentType IS NULL OR z.DocumentID<>l.NativeFatoraID OR z.DocumentType<>l.NativeDocumentType OR ISNULL(z.DocumentWait,1)<>0 OR ISNULL(z.Del,0)<>0)) OR (SELECT ISNULL(SUM(ISNULL(z.ma,0)-ISNULL(z.da,0)),0) FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID)<>0 OR (l.SourceMovementID>0 AND (o.IDNumber IS NULL OR source.FatoraID IS NULL OR o.FatoraID IS NULL OR o.DocumentType IS NULL OR o.ItemID IS NULL OR o.StoreID IS NULL OR o.FatoraID<>l.SourceFatoraID OR o.DocumentType<>l.SourceDocumentType OR source.DocumentDate IS NULL OR CONVERT(date,source.DocumentDate)<>l.NominalDate OR m.ItemID<>o.ItemID OR m.StoreID<>o.StoreID OR ISNULL(CONVERT(date,m.SlahiaDate),'00010101')<>ISNULL(CONVERT(date,o.SlahiaDate),'00010101'))) OR (l.SourceMovementID=0 AND (l.EventKind<>2 OR l.SourceFatoraID<>0 OR l.SourceJardSessionLineID<=0 OR zl.JardSessionLineID IS NULL OR zm.JardSessionID IS NULL OR zm.SheetID<>l.SourceDocumentType OR zl.ItemID IS NULL OR zl.StoreID IS NULL OR zl.ItemID<>m.ItemID OR zl.StoreID<>m.StoreID OR zl.CountDate IS NULL OR CONVERT(date,zl.CountDate)<>l.NominalDate OR ISNULL(CONVERT(date,m.SlahiaDate),'00010101')<>ISNULL(CONVERT(date,zl.SlahiaDate),'00010101'))))",
            "SELECT TOP(1) l.EffectiveMovementLinkID FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) LEFT JOIN dbo.TblFatoraHaraka m WITH(HOLDLOCK) ON m.IDNumber=l.NativeMovementID LEFT JOIN dbo.TblFatora f WITH(HOLDLOCK) ON f.FatoraID=l.NativeFatoraID AND f.DocumentType=l.NativeDocumentType LEFT JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=l.NativeDocumentType LEFT JOIN dbo.TblFatoraHaraka o WITH(HOLDLOCK) ON o.IDNumber=l.SourceMovementID LEFT JOIN dbo.TblFatora source WITH(HOLDLOCK) ON source.FatoraID=l.SourceFatoraID AND source.DocumentType=l.SourceDocumentType LEFT JOIN dbo.TblFatora origin WITH(HOLDLOCK) ON origin.FatoraID=l.OriginFatoraID AND origin.DocumentType=l.OriginDocumentType LEFT JOIN dbo.TblSheet rootSheet WITH(HOLDLOCK) ON rootSheet.SheetID=origin.DocumentType LEFT JOIN dbo.TblQaidNo q WITH(HOLDLOCK) ON q.QaidID=l.NativeQaidID " &
            "WHERE l.Accepted=1 AND (m.IDNumber IS NULL OR o.IDNumber IS NULL OR source.FatoraID IS NULL OR origin.FatoraID IS NULL OR rootSheet.SheetID IS NULL OR rootSheet.DocumentType IS NULL OR rootSheet.DocumentType<>14 OR f.FatoraID IS NULL OR q.QaidID IS NULL OR m.FatoraID IS NULL OR m.DocumentType IS NULL OR m.ItemID IS NULL OR m.StoreID IS NULL OR m.KmiaShra IS NULL OR m.KmiaPay IS NULL OR o.FatoraID IS NULL OR o.DocumentType IS NULL OR o.ItemID IS NULL OR o.StoreID IS NULL OR o.FatoraID<>l.SourceFatoraID OR o.DocumentType<>l.SourceDocumentType OR source.DocumentDate IS NULL OR CONVERT(date,source.DocumentDate)<>l.NominalDate OR f.DocumentDate IS NULL OR q.DocumentID IS NULL OR q.DocumentType IS NULL OR q.DocumentDate IS NULL OR m.FatoraID<>l.NativeFatoraID OR m.DocumentType<>l.NativeDocumentType OR m.ItemID<>o.ItemID OR m.StoreID<>o.StoreID OR ISNULL(CONVERT(date,m.SlahiaDate),'00010101')<>ISNULL(CONVERT(date,o.SlahiaDate),'00010101') OR (l.NativeFatoraID=l.SourceFatoraID AND l.NativeDocumentType=l.SourceDocumentType) OR (l.NativeFatoraID=l.OriginFatoraID AND l.NativeDocumentType=l.OriginDocumentType) OR ISNULL(f.DocumentWait,1)<>0 OR ISNULL(f.Del,0)<>0 OR CONVERT(date,f.DocumentDate)<>l.EffectiveDate OR l.EffectiveDate<l.NominalDate OR ISNULL(f.QaidID,0)<>l.NativeQaidID OR q.DocumentID<>l.NativeFatoraID OR q.DocumentType<>l.NativeDocumentType OR CONVERT(date,q.DocumentDate)<>l.EffectiveDate OR ISNULL(q.DocumentWait,1)<>0 OR ISNULL(q.Del,0)<>0 OR s.SheetID IS NULL OR s.DocumentType IS NULL OR ISNULL(s.StopFatoraHaraka,0)=1 OR s.DocumentType NOT IN(10,15,16) OR m.InventoryCostTotal IS NULL OR m.InventoryCostTotal<0 OR ISNULL(m.KmiaShra,0)<0 OR ISNULL(m.KmiaPay,0)<0 OR (ISNULL(m.KmiaShra,0)>0 AND ISNULL(m.KmiaPay,0)>0) OR (m.InventoryCostTotal<>0 AND l.ValueDirection=0) OR NOT EXISTS(SELECT 1 FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID AND z.DocumentID=l.NativeFatoraID AND z.DocumentType=l.NativeDocumentType AND ISNULL(z.DocumentWait,1)=0 AND ISNULL(z.Del,0)=0) OR EXISTS(SELECT 1 FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID AND (z.DocumentID IS NULL OR z.DocumentType IS NULL OR z.DocumentID<>l.NativeFatoraID OR z.DocumentType<>l.NativeDocumentType OR ISNULL(z.DocumentWait,1)<>0 OR ISNULL(z.Del,0)<>0)) OR (SELECT ISNULL(SUM(ISNULL(z.ma,0)-ISNULL(z.da,0)),0) FROM dbo.TblQaid z WITH(HOLDLOCK) WHERE z.QaidID=l.NativeQaidID)<>0)"), con, tx)
            ' With a source movement, its item, store and expiry must match the native row, and
            ' the source invoice date must equal the nominal date. Null expiries compare equal
            ' through a shared default. The wider variant also allows SourceMovementID 0, but only
            ' for EventKind 2 pointing at a count-session line whose item, store and expiry match
            ' and whose count date equals the nominal date.
            If cmd.ExecuteScalar() IsNot Nothing Then Throw New DBConcurrencyException("تغير ارتباط تصحيح مخزني مقبول أو قيده الأصلي؛ أعد قراءة المصدر للمراجعة. لم تُعَد كتابة الحركة التاريخية.")
        End Using
        ' The marker is recorded only after the failure query returns no row.
        If tx IsNot Nothing Then AcceptedNativeAsserts.GetValue(tx, Function(seed As SqlTransaction) New Object())
    End Sub

End Class

''' <summary>حالة خروج تحويل التشكيل قبل الترحيل وأثناء إعادة المطابقة.</summary>
Public NotInheritable Class SilaManufacturingBatchOutput

    Public Property OutputLineID As Long
    Public Property ItemID As Long
    Public Property ItemName As String = ""
    Public Property UnitID As Long
    ''' <summary>
    ''' Defaults to 1, so BaseQuantity equals Quantity rounded to three places unless a unit
    ''' conversion is set.
    ''' </summary>
    Public Property UnitFactor As Decimal = 1D
    Public Property Quantity As Decimal
    Public Property StoreID As Long
    Public Property SlahiaDate As Date?
    Public Property CostCenterID As Long
    Public Property SortOrder As Integer
    Public Property UseRelativeValueAllocation As Boolean
    Public Property EstimatedUnitPrice As Decimal?
    Public Property OverheadPercent As Decimal
    Public Property ManualOverheadAmount As Decimal?
    Public Property DirectMaterialCost As Decimal
    Public Property SharedMaterialCost As Decimal
    Public Property ExpenseAllocated As Decimal
    Public Property InventoryCostTotal As Decimal
    Public Property UnitCost As Decimal
    Public Property RecipeLoaded As Boolean
    ''' <summary>
    ''' This is a mutable byte array, so Copy gives each copy its own array.
    ''' </summary>
    Public Property RowVersion As Byte()

    ''' <summary>
    ''' Recomputed on each read and rounded to three places, with halves rounded away from zero. For
    ''' example, 2.5 × 12 gives 30.000, 0.3333 × 3 = 0.9999 gives 1.000, and 0.0005 gives 0.001.
    ''' </summary>
    Public ReadOnly Property BaseQuantity As Decimal
        Get
            Return Math.Round(Quantity * UnitFactor, 3, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>
    ''' Sums the direct and shared parts only; ExpenseAllocated is not included.
    ''' </summary>
    Public ReadOnly Property MaterialCost As Decimal
        Get
            Return DirectMaterialCost + SharedMaterialCost
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every field shallowly. Strings and nullable values are safe to share,
    ''' so only RowVersion needs its own array, which keeps byte edits on the copy from reaching the
    ''' original.
    ''' </summary>
    Public Function Copy() As SilaManufacturingBatchOutput
        Dim copied = DirectCast(MemberwiseClone(), SilaManufacturingBatchOutput)
        If RowVersion IsNot Nothing Then copied.RowVersion = CType(RowVersion.Clone(), Byte())
        Return copied
    End Function
End Class
