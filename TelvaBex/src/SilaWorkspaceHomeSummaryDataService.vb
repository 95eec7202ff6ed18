' Loads the home pane summary with one batched SQL query. LoadAsync keeps only the families whose
' keys the caller allows. BuildSummarySql emits a pending-count arm and a most-recent-document arm
' for each of those families. CopySummaryRows reduces the raw rows to the result table. The SQL
' text is assembled from the shared family definitions and constants, while the user number and
' cutoff date travel as parameters. All members are shared and the class cannot be instantiated,
' so nothing is kept between calls.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text.Json
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Builds the compact read-only summary used by the company home pane without
''' materializing complete document histories on the UI thread.
''' </summary>
Public NotInheritable Class SilaWorkspaceHomeSummaryDataService
    ''' <summary>
    ''' Values of the Kind column; they are written into the SQL as literals and matched again in
    ''' CopySummaryRows, so both ends change together.
    ''' </summary>
    Public Const KindPending As String = "pending"
    Public Const KindLast As String = "last"

    Private Const PendingDays As Integer = 90
    Private Const CommandTimeoutSeconds As Integer = 30

    ''' <summary>
    ''' Each family maps a module key to its source table and the sheet document types it covers;
    ''' this order, not the order of the caller's keys, sets the order of SQL arms and of pending
    ''' rows in the result.
    ''' </summary>
    Private Shared ReadOnly Families As SummaryFamily() = New SummaryFamily() {
        New SummaryFamily("Sales", "TblFatora", New Integer() {1, 3, 5, 17}),
        New SummaryFamily("Purchases", "TblFatora", New Integer() {2, 4, 13, 18}),
        New SummaryFamily("StockDocuments", "TblFatora", New Integer() {10, 6}),
        New SummaryFamily("Inventory", "TblFatora", New Integer() {15, 16}),
        New SummaryFamily("Manufacturing", "TblFatora", New Integer() {14}),
        New SummaryFamily("Collections", "TblEsal", New Integer() {8}),
        New SummaryFamily("Payments", "TblEsal", New Integer() {9}),
        New SummaryFamily("Settlements", "TblEsal", New Integer() {12}),
        New SummaryFamily("Accounting", "TblQaidNo", New Integer() {11})
    }

    Private Sub New()
    End Sub

    Public Shared Async Function LoadAsync(
        allowedModuleKeys As IEnumerable(Of String),
        cancellationToken As CancellationToken
    ) As Task(Of DataTable)
        cancellationToken.ThrowIfCancellationRequested()
        Dim result = CreateResultTable()

        Dim currentUser = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' A negative user number yields the empty but fully shaped table instead of running the
        ' query.
        If currentUser < 0 Then
            Return result
        End If

        ' A null key list is treated as empty, blank keys are dropped, and matching ignores case,
        ' so "sales" selects the Sales family.
        Dim allowedKeys As IEnumerable(Of String) = If(
            allowedModuleKeys,
            Enumerable.Empty(Of String)())
        Dim allowed = New HashSet(Of String)(
            allowedKeys.Where(Function(candidate) Not String.IsNullOrWhiteSpace(candidate)),
            StringComparer.OrdinalIgnoreCase)
        Dim selected = New List(Of SummaryFamily)()
        For Each family In Families
            If allowed.Contains(family.Key) Then
                selected.Add(family)
            End If
        Next
        ' With no allowed family no query is sent, and the caller still gets the column layout.
        If selected.Count = 0 Then
            Return result
        End If

        Dim SQL = BuildSummarySql(selected)
        Dim params() As SqlParameter = {
            New SqlParameter("@user", SqlDbType.BigInt) With {.Value = currentUser},
            New SqlParameter("@since", SqlDbType.Date) With {.Value = Date.Today.AddDays(-PendingDays)}
        }
        ' ConfigureAwait(False) lets the row copying continue without returning to the caller's
        ' context, keeping that work off the UI thread.
        Dim raw = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
            SQL,
            params,
            CommandTimeoutSeconds,
            cancellationToken).ConfigureAwait(False)

        cancellationToken.ThrowIfCancellationRequested()
        ' A Nothing result from the loader becomes an empty table, so no rows are copied.
        If raw Is Nothing Then
            raw = New DataTable()
        End If
        CopySummaryRows(raw, result)
        Return result
    End Function

    ''' <summary>
    ''' Two arms per family are joined by UNION ALL; with Sales and Payments selected this gives
    ''' four SELECTs: Sales pending, Sales last, Payments pending, Payments last.
    ''' </summary>
    Private Shared Function BuildSummarySql(selected As IList(Of SummaryFamily)) As String
        Dim arms As New List(Of String)
        For Each family In selected
            arms.Add(BuildPendingArm(family))
            arms.Add(BuildLastArm(family))
        Next
        Return String.Join(" " & Environment.NewLine & "UNION ALL" & Environment.NewLine & " ", arms.ToArray())
    End Function

    ''' <summary>
    ''' COUNT without GROUP BY returns one row even when nothing matches, so each selected family
    ''' always contributes a pending row, possibly with Total 0. The placeholder columns keep the
    ''' names, order and types of the last arm, which UNION ALL requires.
    ''' </summary>
    Private Shared Function BuildPendingArm(family As SummaryFamily) As String
        Return "SELECT '" & KindPending & "' AS Kind," &
            "'" & family.Key & "' AS ModuleKey," &
            "CONVERT(nvarchar(20),N'') AS Caption," &
            "CAST(COUNT(1) AS int) AS Total," &
            "CAST(0 AS int) AS DocumentType," &
            "CAST(0 AS bigint) AS DocumentID," &
            "CAST(0 AS bigint) AS SheetID," &
            "CAST(NULL AS datetime) AS LastTouch" &
            BuildSourceJoin(family) &
            " WHERE ISNULL(d.DocumentWait,0)=1" &
            " AND d.SaveUser=@user" &
            " AND ISNULL(d.Del,0)<>1" &
            " AND ISNULL(s.Del,0)<>1" &
            BuildTypeFilter(family, "s") &
            " AND d.DocumentDate>=@since"
    End Function

    ''' <summary>
    ''' The document's DocumentType column holds a sheet id: it joins to TblSheet.SheetID, while the
    ''' type filter tests the sheet's own DocumentType.
    ''' </summary>
    Private Shared Function BuildSourceJoin(family As SummaryFamily) As String
        Return " FROM " & family.Source & " d JOIN TblSheet s ON s.SheetID=d.DocumentType"
    End Function

    Private Shared Function BuildLastArm(family As SummaryFamily) As String
        ' The id column follows the source table: EsalID for TblEsal, QaidID for TblQaidNo,
        ' FatoraID for anything else.
        Dim idExpression = If(
            String.Equals(family.Source, "TblEsal", StringComparison.Ordinal),
            "d.EsalID",
            If(String.Equals(family.Source, "TblQaidNo", StringComparison.Ordinal),
            "d.QaidID",
            "d.FatoraID"))

        ' TOP(1) ordered by LastTouch gives at most one newest document per family that the user
        ' saved or edited. With no match the derived table is empty and the family adds no last
        ' row. Caption falls back to the id when DocumentNo is null or empty.
        Return "SELECT '" & KindLast & "' AS Kind," &
            "'" & family.Key & "' AS ModuleKey," &
            "x.Caption,CAST(0 AS int) AS Total,x.DocumentType,x.DocumentID,x.SheetID,x.LastTouch" &
            " FROM (" &
            "SELECT TOP(1)" &
            " ISNULL(NULLIF(CONVERT(nvarchar(50),d.DocumentNo),N''),CONVERT(nvarchar(50)," & idExpression & "))" &
            " AS Caption," &
            "CAST(s.DocumentType AS int) AS DocumentType," &
            "CAST(" & idExpression & " AS bigint) AS DocumentID," &
            "CAST(d.DocumentType AS bigint) AS SheetID," &
            BuildLastTouchExpression("d") &
            BuildSourceJoin(family) &
            " WHERE (d.SaveUser=@user OR d.EditUser=@user)" &
            " AND ISNULL(d.Del,0)<>1 AND ISNULL(s.Del,0)<>1" &
            BuildTypeFilter(family, "s") &
            " AND d.DocumentDate>=@since" &
            " ORDER BY LastTouch DESC) x"
    End Function

    ''' <summary>
    ''' Builds an IN list with invariant digits. For example, Sales with alias s gives " AND
    ''' s.DocumentType IN (1,3,5,17)". A null or empty type array adds no filter.
    ''' </summary>
    Private Shared Function BuildTypeFilter(family As SummaryFamily, tableAlias As String) As String
        If family.DocumentTypes Is Nothing OrElse family.DocumentTypes.Length = 0 Then
            Return String.Empty
        End If
        Dim values = family.DocumentTypes.
            Select(Function(value) value.ToString(CultureInfo.InvariantCulture)).
            ToArray()
        Return " AND " & tableAlias & ".DocumentType IN (" & String.Join(",", values) & ")"
    End Function

    ''' <summary>
    ''' Date and time are added as datetimes. Null dates become a fixed constant date and null times
    ''' become midnight, so neither side is NULL. The save moment is used when the user saved the
    ''' document and either did not edit it or saved no earlier than the edit; otherwise the edit
    ''' moment is used. Example: saved by the user at 10:00 and edited by someone else at 11:00
    ''' gives 10:00; edited by the user at 11:00 gives 11:00.
    ''' </summary>
    Private Shared Function BuildLastTouchExpression(tableAlias As String) As String
        Dim saveExpression = "CAST(ISNULL(" & tableAlias & ".SaveDate,CAST('19000102' AS date)) AS datetime)" &
            "+CAST(ISNULL(" & tableAlias & ".SaveTime,'00:00:00') AS datetime)"
        Dim editExpression = "CAST(ISNULL(" & tableAlias & ".EditDate,CAST('19000102' AS date)) AS datetime)" &
            "+CAST(ISNULL(" & tableAlias & ".EditTime,'00:00:00') AS datetime)"
        Return "CASE WHEN ISNULL(" & tableAlias & ".SaveUser,-1)=@user" &
            " AND (ISNULL(" & tableAlias & ".EditUser,-1)<>@user OR " & saveExpression & ">=" & editExpression & ")" &
            " THEN " & saveExpression & " ELSE " & editExpression & " END AS LastTouch"
    End Function

    ''' <summary>
    ''' Pending rows are copied one to one, but only a single last row survives across all families:
    ''' the one with the greatest LastTouch.
    ''' </summary>
    Private Shared Sub CopySummaryRows(raw As DataTable, result As DataTable)
        Dim newestLast As DataRow = Nothing
        Dim newestTouch = Date.MinValue
        For Each row As DataRow In raw.Rows
            Dim kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture).Trim()
            If String.Equals(kind, KindLast, StringComparison.OrdinalIgnoreCase) Then
                Dim rowTouch = If(
                    row("LastTouch") Is DBNull.Value,
                    Date.MinValue,
                    Convert.ToDateTime(row("LastTouch"), CultureInfo.InvariantCulture))
                ' With >=, a later row wins a tie; a null LastTouch counts as Date.MinValue, so
                ' such a row is still chosen when no other last row beats it.
                If rowTouch >= newestTouch Then
                    newestTouch = rowTouch
                    newestLast = row
                End If
            ElseIf String.Equals(kind, KindPending, StringComparison.OrdinalIgnoreCase) Then
                AddResultRow(
                    result,
                    KindPending,
                    Convert.ToString(row("ModuleKey"), CultureInfo.InvariantCulture),
                    Convert.ToString(row("Caption"), CultureInfo.InvariantCulture),
                    Convert.ToInt32(TelvaBexModule.OBJ.ToDec(row("Total"), Nothing), CultureInfo.InvariantCulture),
                    Convert.ToInt32(TelvaBexModule.OBJ.ToDec(row("DocumentType"), Nothing), CultureInfo.InvariantCulture),
                    Convert.ToInt64(TelvaBexModule.OBJ.ToDec(row("DocumentID"), Nothing), CultureInfo.InvariantCulture),
                    Convert.ToInt64(TelvaBexModule.OBJ.ToDec(row("SheetID"), Nothing), CultureInfo.InvariantCulture))
            End If
        Next
        If Not newestLast Is Nothing Then
            ' Total is fixed at 0 for the last row, and LastTouch is dropped because the result
            ' table has no column for it.
            AddResultRow(
                result,
                KindLast,
                Convert.ToString(newestLast("ModuleKey"), CultureInfo.InvariantCulture),
                Convert.ToString(newestLast("Caption"), CultureInfo.InvariantCulture),
                0,
                Convert.ToInt32(TelvaBexModule.OBJ.ToDec(newestLast("DocumentType"), Nothing), CultureInfo.InvariantCulture),
                Convert.ToInt64(TelvaBexModule.OBJ.ToDec(newestLast("DocumentID"), Nothing), CultureInfo.InvariantCulture),
                Convert.ToInt64(TelvaBexModule.OBJ.ToDec(newestLast("SheetID"), Nothing), CultureInfo.InvariantCulture))
        End If
    End Sub

    Private Shared Sub AddResultRow(
        result As DataTable,
        kind As String,
        moduleKey As String,
        caption As String,
        total As Integer,
        documentType As Integer,
        documentId As Long,
        sheetId As Long
    )
        Dim row = result.NewRow()
        row("Kind") = kind
        row("ModuleKey") = moduleKey
        ' A null caption is stored as an empty string.
        row("Caption") = If(caption, String.Empty)
        row("Total") = total
        row("DocumentType") = documentType
        row("DocumentID") = documentId
        row("SheetID") = sheetId
        result.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Every return path of LoadAsync uses this column set, including the early empty returns.
    ''' </summary>
    Private Shared Function CreateResultTable() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("Kind", GetType(String))
        table.Columns.Add("ModuleKey", GetType(String))
        table.Columns.Add("Caption", GetType(String))
        table.Columns.Add("Total", GetType(Integer))
        table.Columns.Add("DocumentType", GetType(Integer))
        table.Columns.Add("DocumentID", GetType(Long))
        table.Columns.Add("SheetID", GetType(Long))
        Return table
    End Function

    ''' <summary>
    ''' Immutable definition of one family; Source also selects the id column in BuildLastArm.
    ''' </summary>
    Private Structure SummaryFamily
        Public ReadOnly Key As String
        Public ReadOnly Source As String
        Public ReadOnly DocumentTypes As Integer()

        Public Sub New(key As String, source As String, documentTypes As Integer())
            Me.Key = key
            Me.Source = source
            Me.DocumentTypes = documentTypes
        End Sub
    End Structure
End Class
