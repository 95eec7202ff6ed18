' Stores and reads per-group workspace shortcuts in the TblWorkspaceGroupShortcut table. Save
' replaces one group's rows inside the caller's transaction and writes each route's list position
' as DisplayOrder. Load reads one group back in that order, while LoadForSessionAsync merges the
' session's group with the user's role groups. Both readers build route descriptors through
' ReadRoute, and they return an empty list when the table does not exist, because the guarded
' SELECT then yields no rows.
Imports System.Data.SqlClient

Public NotInheritable Class SilaWorkspaceGroupShortcutService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Joins module key, source command, document type and sheet id with "|" and lowercases the
    ''' result, so keys that differ only by case are equal. For example, module "Sales", command
    ''' "NewInvoice", type 3 and sheet 0 give "sales|newinvoice|3|0". Invariant culture keeps the
    ''' numbers free of locale formatting.
    ''' </summary>
    Public Shared Function WorkflowKey(shortcut As SilaWorkspaceShortcutDefinition) As String
        With shortcut.Route
            Return String.Join("|", .ModuleKey, .SourceCommandName, .DocumentType.ToString(System.Globalization.CultureInfo.InvariantCulture),
                               .SheetID.ToString(System.Globalization.CultureInfo.InvariantCulture)).ToLowerInvariant()
        End With
    End Function

    Public Shared Function Load(connectionString As String, groupNo As Long) As List(Of SilaWorkspaceRouteDescriptor)
        Dim result As New List(Of SilaWorkspaceRouteDescriptor)()
        Using db As New SqlConnection(connectionString)
            db.Open()
            ' Sorts by DisplayOrder and then by command name, which gives back the positions Save
            ' wrote.
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblWorkspaceGroupShortcut',N'U') IS NOT NULL SELECT ModuleKey,SourceCommandName,DocumentType FROM dbo.TblWorkspaceGroupShortcut WHERE GroupNo=@group ORDER BY DisplayOrder,SourceCommandName", db)
                cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        result.Add(ReadRoute(rd))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Shared Sub Save(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long,
                           routes As IEnumerable(Of SilaWorkspaceRouteDescriptor))
        ' Drops null and invalid routes, then keeps only the first route for each source command
        ' name, ignoring case. So "Print" followed by "PRINT" stores only the earlier one, and the
        ' order of first appearance is kept.
        Dim normalizedRoutes As List(Of SilaWorkspaceRouteDescriptor) =
            routes.Where(Function(route) route IsNot Nothing AndAlso route.IsValid) _
                  .GroupBy(Function(route) route.SourceCommandName, StringComparer.OrdinalIgnoreCase) _
                  .Select(Function(group) group.First()).ToList()

        ' Deleting and then reinserting makes Save a full replacement of the group. Both steps run
        ' in the caller's transaction, so the caller's commit or rollback decides whether the
        ' group is left empty after a failed insert.
        Using cmd As New SqlCommand("DELETE FROM dbo.TblWorkspaceGroupShortcut WHERE GroupNo=@group", connection, transaction)
            cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
            cmd.ExecuteNonQuery()
        End Using
        For index As Integer = 0 To normalizedRoutes.Count - 1
            Dim route As SilaWorkspaceRouteDescriptor = normalizedRoutes(index)
            Using cmd As New SqlCommand("INSERT dbo.TblWorkspaceGroupShortcut(GroupNo,SourceCommandName,ModuleKey,DocumentType,DisplayOrder) VALUES(@group,@command,@module,@type,@order)",
                                        connection, transaction)
                cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                cmd.Parameters.Add("@command", SqlDbType.NVarChar, 128).Value = route.SourceCommandName
                cmd.Parameters.Add("@module", SqlDbType.NVarChar, 128).Value = route.ModuleKey
                cmd.Parameters.Add("@type", SqlDbType.Int).Value = route.DocumentType
                ' The index is taken after deduplication, so the stored orders run 0, 1, 2 with no
                ' gaps.
                cmd.Parameters.Add("@order", SqlDbType.Int).Value = index
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Every row becomes a RibbonCommand target. SheetID is not read, so it keeps the descriptor's
    ''' default value.
    ''' </summary>
    Private Shared Function ReadRoute(reader As SqlDataReader) As SilaWorkspaceRouteDescriptor
        Return New SilaWorkspaceRouteDescriptor With {
            .TargetKind = SilaWorkspaceShortcutTargetKind.RibbonCommand,
            .ModuleKey = Convert.ToString(reader("ModuleKey")),
            .SourceCommandName = Convert.ToString(reader("SourceCommandName")),
            .DocumentType = Convert.ToInt32(reader("DocumentType"))}
    End Function

    Public Shared Async Function LoadForSessionAsync(session As VelratoWorkspaceShortcutSessionKey) _
        As Task(Of List(Of SilaWorkspaceShortcutDefinition))
        ' The session is checked both before and after the query. A result is never returned for a
        ' session that changed while the query was awaited.
        If session Is Nothing OrElse Not session.IsCurrent() Then
            Throw New InvalidOperationException("Shortcut session changed.")
        End If

        Dim shortcuts As New List(Of SilaWorkspaceShortcutDefinition)()
        Using connection As New SqlConnection(session.ConnectionStringValue)
            Await connection.OpenAsync().ConfigureAwait(False)
            ' The inner join keeps only groups present in TblSecurity. GROUP BY merges a route
            ' that appears in several groups into one row, and MIN takes that route's earliest
            ' DisplayOrder.
            Using cmd As New SqlCommand(
                "IF OBJECT_ID(N'dbo.TblWorkspaceGroupShortcut',N'U') IS NOT NULL " &
                "SELECT p.ModuleKey,p.SourceCommandName,p.DocumentType,MIN(p.DisplayOrder) DisplayOrder " &
                "FROM dbo.TblWorkspaceGroupShortcut p INNER JOIN dbo.TblSecurity g ON g.GroupNo=p.GroupNo " &
                "WHERE p.GroupNo=@group OR p.GroupNo IN (SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user) " &
                "GROUP BY p.ModuleKey,p.SourceCommandName,p.DocumentType " &
                "ORDER BY MIN(p.DisplayOrder),p.SourceCommandName",
                connection)
                cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = session.GroupNo
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = session.UserNo
                Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync().ConfigureAwait(False)
                    While Await reader.ReadAsync().ConfigureAwait(False)
                        shortcuts.Add(New SilaWorkspaceShortcutDefinition With {
                            .IsGroupShortcut = True,
                            .UserNo = session.UserNo,
                            .DisplayOrder = Convert.ToInt32(reader("DisplayOrder")),
                            .Route = ReadRoute(reader)})
                    End While
                End Using
            End Using
        End Using
        If Not session.IsCurrent() Then
            Throw New InvalidOperationException("Shortcut session changed.")
        End If
        Return shortcuts
    End Function
End Class
