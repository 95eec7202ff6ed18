' Lists financial documents for project allocation and writes a chosen project, and optionally a
' project item, back to them. ReadDocuments builds one SELECT per document kind, each producing
' the same thirteen columns. It joins them with UNION ALL, returns the newest rows first and adds
' an unticked Selected column. Common supplies the shared date, TreeCost and project conditions,
' and the command binds only the parameters those conditions emit. Assign takes items by kind
' code, ID and sheet type, checks the target project and item inside one transaction, then updates
' each document's rows through Execute, using Scalar for the checks.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class SilaProjectAllocationService
    ''' <summary>
    ''' Values for filter.Kind: 0 takes all four kinds, and 1 to 4 take one kind each.
    ''' </summary>
    Public Const KindAll As Integer = 0
    Public Const KindInvoices As Integer = 1
    Public Const KindReceipts As Integer = 2
    Public Const KindJournals As Integer = 3
    Public Const KindWorkOrders As Integer = 4
    Private Const ExcludedInvoiceTypes As String = "6,7"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Kind must be one of the constants above; any other value adds no branch to the UNION, and
    ''' SQL Server cannot run the resulting query. A Nothing filter is replaced by a default one.
    ''' </summary>
    Public Shared Function ReadDocuments(ByVal cs As String, ByVal filter As VelratoProjectAllocationFilter) As DataTable
        If filter Is Nothing Then filter = New VelratoProjectAllocationFilter()
        Dim selectSql = New List(Of String)()

        ' Approved is 0 only while DocumentWait is 1, and 1 otherwise, including when DocumentWait
        ' is NULL.
        If filter.Kind = KindAll OrElse filter.Kind = KindInvoices Then
            ' توحيد المصدر مع تقرير دفتر اليومية: الفواتير والمشتريات المعتمدة، مع استبعاد
            ' الوارد المخزني (6) والصادر المخزني (7).
            selectSql.Add("SELECT N'F' AS Kind,N'فاتورة' AS KindName,s.SheetName,f.FatoraID AS DocumentID,f.DocumentType,CONVERT(nvarchar(100),f.DocumentNo) AS DocumentNo,f.DocumentDate,ISNULL(t.TreeName,N'') AS PartyName,ISNULL(f.FatoraAlsafy,0) AS Amount,ISNULL(c.TreeCostName,N'') AS TreeCostName,ISNULL(f.ProjectID,0) AS ProjectID,ISNULL(p.ProjectName,N'') AS ProjectName,CONVERT(int,CASE WHEN ISNULL(f.DocumentWait,0)=1 THEN 0 ELSE 1 END) AS Approved FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=f.TreeCostID LEFT JOIN dbo.TblProject p ON p.ProjectID=f.ProjectID WHERE ISNULL(f.Del,0)=0 AND s.DocumentType NOT IN (6,7)" & Common("f.DocumentDate", "f.TreeCostID", "f.ProjectID", filter))
        End If

        If filter.Kind = KindAll OrElse filter.Kind = KindReceipts Then
            ' The party name comes from the TreeID_da account when the sheet's DocumentType is 8
            ' or 12, and from TreeID_ma otherwise; TreeCost display and filtering use
            ' TreeCostID_ma.
            selectSql.Add("SELECT N'E',N'إيصال',s.SheetName,e.EsalID,e.DocumentType,CONVERT(nvarchar(100),e.DocumentNo),e.DocumentDate,ISNULL(CASE WHEN s.DocumentType IN (8,12) THEN td.TreeName ELSE tm.TreeName END,N''),ISNULL(e.EsalAlQema,0),ISNULL(c.TreeCostName,N''),ISNULL(e.ProjectID,0),ISNULL(p.ProjectName,N''),CONVERT(int,CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN 0 ELSE 1 END) FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN dbo.TblTree td ON td.TreeID=e.TreeID_da LEFT JOIN dbo.TblTree tm ON tm.TreeID=e.TreeID_ma LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=e.TreeCostID_ma LEFT JOIN dbo.TblProject p ON p.ProjectID=e.ProjectID WHERE ISNULL(e.Del,0)=0" & Common("e.DocumentDate", "e.TreeCostID_ma", "e.ProjectID", filter))
        End If

        If filter.Kind = KindAll OrElse filter.Kind = KindJournals Then
            ' A journal has many TblQaid lines, so Amount is the sum of their ma values and the
            ' project is reduced to MIN and MAX over the lines. MAX is the project shown and
            ' filtered, and the name switches to the multiple label when MIN differs. Example:
            ' lines with projects 0, 3 and 3 give MaxProject 3 and MinProject 0, so the multiple
            ' label appears. With ProjectFilter 0, the extra MinProject test keeps only journals
            ' whose every line is unallocated. The cost filter is an EXISTS over lines because
            ' Common gets no cost column here.
            selectSql.Add("SELECT N'Q',N'قيد',s.SheetName,n.DocumentID,n.DocumentType,CONVERT(nvarchar(100),n.DocumentNo),n.DocumentDate,ISNULL(n.QaidNote,N''),ISNULL((SELECT SUM(ISNULL(q.ma,0)) FROM dbo.TblQaid q WHERE q.QaidID=n.QaidID),0),N'',ISNULL(j.MaxProject,0),CASE WHEN ISNULL(j.MinProject,0)<>ISNULL(j.MaxProject,0) THEN N'متعدد' ELSE ISNULL(p.ProjectName,N'') END,CONVERT(int,CASE WHEN ISNULL(n.DocumentWait,0)=1 THEN 0 ELSE 1 END) FROM dbo.TblQaidNo n JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType OUTER APPLY (SELECT MIN(ISNULL(q.ProjectID,0)) AS MinProject,MAX(ISNULL(q.ProjectID,0)) AS MaxProject FROM dbo.TblQaid q WHERE q.QaidID=n.QaidID) j LEFT JOIN dbo.TblProject p ON p.ProjectID=j.MaxProject WHERE ISNULL(n.Del,0)=0 AND s.DocumentType=11" & Common("n.DocumentDate", "", "j.MaxProject", filter) & If(filter.ProjectFilter = 0, " AND ISNULL(j.MinProject,0)=0", "") & If(filter.TreeCostID > 0, " AND EXISTS(SELECT 1 FROM dbo.TblQaid qc WHERE qc.QaidID=n.QaidID AND qc.TreeCostID=@cost)", ""))
        End If

        If filter.Kind = KindAll OrElse filter.Kind = KindWorkOrders Then
            ' Work orders have no sheet join or wait flag. The sheet name is fixed, DocumentType
            ' defaults to 7777, DocumentNo falls back to the ID when it is NULL or empty, and
            ' Approved is always 1.
            selectSql.Add("SELECT N'A',N'أمر عمل',N'أوامر العمل',a.GarmetraAmalID,ISNULL(a.DocumentType,7777),CONVERT(nvarchar(100),ISNULL(NULLIF(CONVERT(nvarchar(100),a.DocumentNo),N''),CONVERT(nvarchar(100),a.GarmetraAmalID))),a.DocumentDate,ISNULL(a.GarmetraAmalName,N''),ISNULL(a.GarmetraAmalCost,0),ISNULL(c.TreeCostName,N''),ISNULL(a.ProjectID,0),ISNULL(p.ProjectName,N''),CONVERT(int,1) FROM dbo.TblGarmetraAmal a LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=a.TreeCostID LEFT JOIN dbo.TblProject p ON p.ProjectID=a.ProjectID WHERE ISNULL(a.Del,0)=0" & Common("a.DocumentDate", "a.TreeCostID", "a.ProjectID", filter))
        End If

        ' The column list on d names all thirteen columns, so every branch must keep the same
        ' order and count. TOP is applied to the merged, ordered set, so the newest MaxRows
        ' documents across all kinds are kept, with DocumentID breaking ties on the same date.
        Dim sql = "SELECT TOP(@max) * FROM (" & String.Join(" UNION ALL ", selectSql) & ") d(Kind,KindName,SheetName,DocumentID,DocumentType,DocumentNo,DocumentDate,PartyName,Amount,TreeCostName,ProjectID,ProjectName,Approved) ORDER BY d.DocumentDate DESC, d.DocumentID DESC"
        Using connection = New SqlConnection(cs)
            Using command = New SqlCommand(sql, connection)
                command.CommandTimeout = 120
                ' A MaxRows of 0 or below still asks for one row.
                command.Parameters.Add("@max", SqlDbType.Int).Value = Math.Max(1, filter.MaxRows)
                ' Each parameter is added under the same condition that makes Common or the
                ' journal branch emit its placeholder, so no placeholder is left unbound.
                If filter.DateFrom.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = filter.DateFrom.Value.Date
                ' The upper bound is exclusive at the next midnight, so documents at any time on
                ' the DateTo day are included.
                If filter.DateTo.HasValue Then command.Parameters.Add("@toNext", SqlDbType.Date).Value = filter.DateTo.Value.Date.AddDays(1)
                If filter.TreeCostID > 0 Then command.Parameters.Add("@cost", SqlDbType.BigInt).Value = filter.TreeCostID
                ' ProjectFilter 0 needs no parameter because Common writes a literal unallocated
                ' test; a negative value adds no project condition at all.
                If filter.ProjectFilter > 0 Then command.Parameters.Add("@project", SqlDbType.BigInt).Value = filter.ProjectFilter

                Dim table As New DataTable()
                Using adapter = New SqlDataAdapter(command)
                    connection.Open()
                    adapter.Fill(table)
                End Using
                ' Setting Selected on rows that Fill left Unchanged marks them Modified;
                ' AcceptChanges resets them, so only later ticks show up as changes.
                table.Columns.Add("Selected", GetType(Boolean)).DefaultValue = False
                For Each row As DataRow In table.Rows
                    row("Selected") = False
                Next
                table.AcceptChanges()
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns how many documents had at least one row actually changed. A projectId of 0 or less
    ''' clears the allocation by writing NULL and forces the item to 0. Nothing for items throws,
    ''' and an empty sequence returns 0 without opening a connection.
    ''' </summary>
    Public Shared Function Assign(ByVal cs As String, ByVal items As IEnumerable(Of SilaProjectAllocationItem), ByVal projectId As Long, Optional ByVal projectItemId As Long = 0) As Integer
        If items Is Nothing Then Throw New ArgumentNullException(NameOf(items))
        ' The sequence is enumerated once, into a list.
        Dim work = New List(Of SilaProjectAllocationItem)(items)
        If work.Count = 0 Then Return 0
        Dim changed As Integer = 0
        Using connection = New SqlConnection(cs)
            connection.Open()
            ' Every update shares this transaction. Any exception before Commit leaves the Using
            ' block with the transaction uncommitted, so a bad project, bad item or unknown kind
            ' rolls back every document in the batch.
            Using tx = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If projectId > 0 AndAlso Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProject WHERE ProjectID=@p AND Del=0", projectId, 0, 0) = 0 Then Throw New InvalidOperationException("المشروع المختار غير موجود أو محذوف.")
                ' Project items are written only when TblProjectItem exists and TblQaid has a
                ' ProjectItemID column; otherwise only ProjectID changes.
                Dim hasProjectItems As Boolean = Scalar(connection, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NULL OR COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NULL THEN 0 ELSE 1 END", 0, 0, 0) = 1
                Dim itemId As Long = If(projectId > 0, projectItemId, 0)
                ' A positive item must belong to the chosen project and not be deleted. Asking for
                ' an item when the schema lacks item support throws rather than dropping the item.
                If itemId > 0 AndAlso (Not hasProjectItems OrElse Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblProjectItem WHERE ProjectItemID=" & itemId.ToString(CultureInfo.InvariantCulture) & " AND ProjectID=@p AND Del=0", projectId, 0, 0) = 0) Then
                    Throw New InvalidOperationException("بند المشروع المختار لم يعد صالحًا لهذا المشروع.")
                End If
                For Each item In work
                    ' Nothing items and IDs of 0 or less are skipped without counting.
                    If item Is Nothing OrElse item.DocumentID <= 0 Then Continue For
                    Dim sql As String
                    ' These codes match the Kind values ReadDocuments emits and are compared
                    ' case-sensitively; a new item's empty Kind lands in Case Else.
                    Select Case item.Kind
                        Case "F"
                            ' An invoice's header, its TblFatoraHaraka lines and its journal rows,
                            ' matched by DocumentID and DocumentType, all move together. The
                            ' ISNULL guard skips rows already at the target; for example,
                            ' re-assigning a document already in project 5 to project 5 changes
                            ' nothing, so it is not counted.
                            sql = "UPDATE dbo.TblFatora SET ProjectID=@value WHERE FatoraID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblFatoraHaraka SET ProjectID=@value WHERE FatoraID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblQaid SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblQaidNo SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p;"
                        Case "E"
                            sql = "UPDATE dbo.TblEsal SET ProjectID=@value WHERE EsalID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblQaid SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblQaidNo SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p;"
                        Case "Q"
                            sql = "UPDATE dbo.TblQaid SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p; UPDATE dbo.TblQaidNo SET ProjectID=@value WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(ProjectID,0)<>@p;"
                        Case "A"
                            ' Work orders are matched by ID alone; @sheet is bound but not
                            ' referenced.
                            sql = "UPDATE dbo.TblGarmetraAmal SET ProjectID=@value WHERE GarmetraAmalID=@id AND ISNULL(ProjectID,0)<>@p;"
                        Case Else
                            Throw New ArgumentException("نوع مستند غير معروف: " & item.Kind)
                    End Select
                    ' ExecuteNonQuery totals rows across every statement in the batch, so a result
                    ' above 0 means at least one table changed.
                    Dim rows As Boolean = Execute(connection, tx, sql, projectId, item.DocumentID, item.DocumentType) > 0
                    ' The same batch, with ProjectID renamed to ProjectItemID, writes itemId
                    ' through @value and @p. Single quotes are doubled so the text is a valid N''
                    ' literal for sp_executesql, and the outer parameters are passed through by
                    ' name. A change from either batch counts the document once.
                    If hasProjectItems AndAlso Execute(connection, tx, "EXEC sp_executesql N'" & sql.Replace("ProjectID", "ProjectItemID").Replace("'", "''") & "',N'@value bigint,@p bigint,@id bigint,@sheet bigint',@value,@p,@id,@sheet", itemId, item.DocumentID, item.DocumentType) > 0 Then rows = True
                    If rows Then changed += 1
                Next
                tx.Commit()
            End Using
        End Using
        Return changed
    End Function

    ''' <summary>
    ''' Returns a string of AND conditions appended after each branch's WHERE. An empty costColumn
    ''' suppresses the cost test. ProjectFilter 0 keeps unallocated rows, a positive value keeps
    ''' that project, and a negative value adds nothing.
    ''' </summary>
    Private Shared Function Common(ByVal dateColumn As String, ByVal costColumn As String, ByVal projectColumn As String, ByVal filter As VelratoProjectAllocationFilter) As String
        Dim text As New StringBuilder()
        If filter.DateFrom.HasValue Then text.Append(" AND " & dateColumn & ">=@from")
        If filter.DateTo.HasValue Then text.Append(" AND " & dateColumn & "<@toNext")
        If filter.TreeCostID > 0 AndAlso costColumn <> "" Then text.Append(" AND " & costColumn & "=@cost")
        If filter.ProjectFilter = 0 Then text.Append(" AND ISNULL(" & projectColumn & ",0)=0")
        If filter.ProjectFilter > 0 Then text.Append(" AND " & projectColumn & "=@project")
        Return text.ToString()
    End Function

    Private Shared Function Execute(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal projectId As Long, ByVal documentId As Long, ByVal documentType As Long) As Integer
        Using command = New SqlCommand(sql, connection, tx)
            command.CommandTimeout = 120
            command.Parameters.Add("@value", SqlDbType.BigInt).Value = If(projectId > 0, CObj(projectId), DBNull.Value)
            ' Example: a projectId of -1 gives @value NULL and @p 0, so the guard updates only
            ' rows that currently hold a non-zero project.
            command.Parameters.Add("@p", SqlDbType.BigInt).Value = Math.Max(0L, projectId)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = documentId
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = documentType
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function Scalar(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal projectId As Long, ByVal documentId As Long, ByVal documentType As Long) As Integer
        Using command = New SqlCommand(sql, connection, tx)
            command.Parameters.Add("@p", SqlDbType.BigInt).Value = projectId
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return System.Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Using
    End Function
End Class
