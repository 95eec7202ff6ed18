' Renumbers account rows in dbo.TblTree in one of three ways: it gives an anchor's direct children
' consecutive numbers, gives one account a new number, or moves an account under a new parent. In
' each case every descendant's number is rebuilt by swapping its old prefix for the new one. Each
' preview reads the anchor's subtree with ReadScope, builds the change list with BuildPlan, and
' runs CheckAndApply in check-only mode to reject numbers already held by other rows. Apply takes
' that preview and first takes application locks. It then rereads the subtree inside a
' serializable transaction and insists it still matches the preview snapshot. Finally it rebuilds
' the plan and updates the rows, committing only when every planned row was updated. Moves also
' pass through ReadMoveDestination, which validates the new parent and collects notes about side
' effects.
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' A holder of shared members only; the private constructor keeps callers from creating instances.
''' </summary>
Friend NotInheritable Class SilaTreeRenumberService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Keeps parsed numbers within the nvarchar(38) column and decimal(38,0) conversion used by
    ''' CheckAndApply's SQL, so any number that ParseNumber accepts fits there.
    ''' </summary>
    Private Const MaxNumberLength As Integer = 38
    ''' <summary>
    ''' Levels count from 0 at the root, so this allows ten levels. ReadScope, ValidateLevels,
    ''' ValidateParentPath and AppendChange all check against it.
    ''' </summary>
    Private Const MaxLevel As Integer = 9
    ''' <summary>
    ''' Thrown by RequireCompatibleNumber when a number parses correctly but is larger than
    ''' Long.MaxValue.
    ''' </summary>
    Friend Const CompatibilityMessage As String =
    "يتجاوز الرقم المقترح الحد الذي تدعمه شاشات الحسابات الحالية. اختر رقمًا أقصر."
    ''' <summary>
    ''' Apply raises this through DBConcurrencyException whenever the live rows, server or database
    ''' differ from what the preview captured.
    ''' </summary>
    Private Const ChangedMessage As String =
    "تغيّرت الحسابات منذ المعاينة. أعد المعاينة ثم أكّد العملية."
    ''' <summary>
    ''' Used when the plan itself holds two equal numbers. The SQL in CheckAndApply raises its own
    ''' copy of this text when another row already holds a planned number.
    ''' </summary>
    Private Const DuplicateMessage As String =
    "يوجد رقم مكرر ضمن الأرقام المقترحة أو مستخدم في حساب آخر."
    Friend Const BranchUnavailableMessage As String =
    "إعادة ترقيم الحسابات متاحة من قاعدة الشركة الرئيسية."
    Friend Const BranchGuardSql As String =
        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql N'IF EXISTS(SELECT 1 FROM dbo.TblSilaBranchServer WITH (HOLDLOCK) WHERE Id=1) " &
        "THROW 50001,@message,1;', N'@message nvarchar(2048)',@message=@branchMessage; "
    ''' <summary>
    ''' Seven columns in the fixed order that TreeNode's constructor reads by ordinals 0 to 6. NULLs
    ''' become 0, -1 or empty strings, and Del is reduced to a bit. Any query that uses this must
    ''' add the card override column at ordinal 7.
    ''' </summary>
    Private Const ScopeProjection As String =
        " t.TreeID,CAST(ISNULL(t.TreeParentID,0) AS bigint),CAST(ISNULL(t.TreeLevel,-1) AS int), " &
        "CAST(CASE WHEN t.Del=1 THEN 1 ELSE 0 END AS bit), " &
        "ISNULL(t.TreeNum,N''),ISNULL(t.TreeNumDoted,N''),ISNULL(t.TreeName,N'') "
    ''' <summary>
    ''' Parsing and formatting numbers and times with the invariant culture keeps digits and
    ''' separators the same on every machine.
    ''' </summary>
    Private Shared ReadOnly Invariant As Globalization.CultureInfo =
    Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' The largest value a renumbered account may take, so numbers still fit into a 64-bit integer.
    ''' </summary>
    Private Shared ReadOnly MaxCompatibleNumber As Numerics.BigInteger =
    New Numerics.BigInteger(Long.MaxValue)

    ''' <summary>
    ''' An immutable snapshot of one account row, read from a reader positioned on a row shaped as
    ''' ScopeProjection plus the override column. Only the two settable properties change later, and
    ''' only on the destination node that ReadMoveDestination returns.
    ''' </summary>
    Friend NotInheritable Class TreeNode
        Friend Sub New(reader As SqlClient.SqlDataReader)
            _ID = reader.GetInt64(0)
            _ParentID = reader.GetInt64(1)
            _Level = reader.GetInt32(2)
            _Deleted = reader.GetBoolean(3)
            _Number = reader.GetString(4)
            _DottedNumber = reader.GetString(5)
            _Name = reader.GetString(6)
            ' A NULL override stays Nothing, and SameNode compares it with Object.Equals, so a
            ' change from NULL to a value counts as a difference.
            If Not reader.IsDBNull(7) Then _CardParentOverride = reader.GetInt64(7)
        End Sub

        Friend ReadOnly Property ID As Long
        Friend ReadOnly Property ParentID As Long
        Friend ReadOnly Property Level As Integer
        Friend ReadOnly Property Deleted As Boolean
        Friend ReadOnly Property Number As String
        Friend ReadOnly Property DottedNumber As String
        Friend ReadOnly Property CardParentOverride As Long?
        Friend ReadOnly Property Name As String
        ''' <summary>
        ''' Set by ReadMoveDestination when the moved account had a fixed-list ancestor or an
        ''' existing override. Apply uses it to decide whether CardParentOverrideID is written.
        ''' </summary>
        Friend Property MovedAccountHadCardIdentity As Boolean
        ''' <summary>
        ''' Read-only list of the notes for a move, with duplicates removed. Set only on the
        ''' destination node.
        ''' </summary>
        Friend Property MoveNotes As IReadOnlyList(Of String)
    End Class

    ''' <summary>
    ''' Holds the anchor's subtree ordered by TreeID, the anchor's parent row (Nothing for a root),
    ''' and whether the card override column was actually read. SameScope depends on that order.
    ''' </summary>
    Friend NotInheritable Class TreeScope
        Friend Sub New(nodes As List(Of TreeNode), anchorParent As TreeNode, cardHierarchy As Boolean)
            _HasCardHierarchy = cardHierarchy
            _Nodes = nodes.AsReadOnly()
            _AnchorParent = anchorParent
        End Sub

        Friend ReadOnly Property Nodes As IReadOnlyList(Of TreeNode)
        Friend ReadOnly Property AnchorParent As TreeNode
        Friend ReadOnly Property HasCardHierarchy As Boolean
    End Class

    ''' <summary>
    ''' Keeps the parent's own number and renumbers its live direct children from firstNumber
    ''' upward. Their descendants follow the new prefixes.
    ''' </summary>
    Public Shared Function PreviewChildren(connectionString As String,
                                           parentID As Long,
                                           firstNumber As String) As SilaTreeRenumberPreview
        Return Preview(connectionString, parentID, firstNumber, False)
    End Function

    ''' <summary>
    ''' Gives treeID the number newNumber, which must extend its parent's number, and carries every
    ''' descendant along with the new prefix.
    ''' </summary>
    Public Shared Function PreviewChangeNumber(connectionString As String,
                                               treeID As Long,
                                               newNumber As String) As SilaTreeRenumberPreview
        Return Preview(connectionString, treeID, newNumber, True)
    End Function

    ''' <summary>
    ''' A cost scope of 0 disables the cost filter, and True lets hidden accounts take part.
    ''' </summary>
    Public Shared Function PreviewMove(connectionString As String,
                                       anchorID As Long,
                                       destinationID As Long) As SilaTreeRenumberPreview
        Return PreviewMoveInScope(connectionString, anchorID, destinationID, 0, True)
    End Function

    ''' <summary>
    ''' Builds a move preview. costScope limits the accounts to one cost scope unless it is 0, and
    ''' includeHidden False rejects hidden accounts.
    ''' </summary>
    Friend Shared Function PreviewMoveInScope(connectionString As String,
                                              anchorID As Long,
                                              destinationID As Long,
                                              costScope As Long,
                                              includeHidden As Boolean) As SilaTreeRenumberPreview
        ' A cost scope of 0 is allowed and means no filter. Negative values and non-positive IDs
        ' are rejected before any connection is opened.
        If anchorID <= 0 OrElse destinationID <= 0 OrElse costScope < 0 Then
            Throw New ArgumentException("معرّف الحساب أو نطاقه غير صالح.")
        End If
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Reading the override column here (when it exists) must match how Apply rereads the
            ' subtree. Apply passes Destination IsNot Nothing, so the HasCardHierarchy flags
            ' compared by SameScope agree.
            Dim scope = ReadScope(connection, Nothing, anchorID, True)
            Dim destination = ReadMoveDestination(connection, Nothing, scope, anchorID, destinationID,
                                                  costScope, includeHidden)
            ' The moved account's number is not chosen by the caller. It is the next free number
            ' under the destination as given by SilaTreeNumbering, and Apply reuses this value
            ' from the preview rather than asking again.
            Dim newNumber = SilaTreeNumbering.ComputeNextFreeNumber(
                connection, Nothing, destination.ID, destination.Number).TreeNum
            ' With a destination, BuildPlan takes the destination's number as the required prefix
            ' and shifts every level by the difference in depth.
            Dim changes = BuildPlan(scope, anchorID, newNumber, True, destination)
            ' With apply False and no transaction, only the duplicate-number check runs: no locks
            ' are taken and no rows change.
            CheckAndApply(connection, Nothing, changes, False, 0, Nothing, 0, 0, False)
            ' The server and database are recorded so that Apply can refuse to run the preview
            ' against a different database.
            Return New SilaTreeRenumberPreview(anchorID, newNumber, True,
                                               connection.DataSource, connection.Database,
                                               scope, changes, destination, costScope, includeHidden)
        End Using
    End Function

    ''' <summary>
    ''' Shared path for the two renumbering previews. changeAnchor picks between giving the anchor a
    ''' new number and renumbering its children.
    ''' </summary>
    Private Shared Function Preview(connectionString As String,
                                    anchorID As Long,
                                    requestedNumber As String,
                                    changeAnchor As Boolean) As SilaTreeRenumberPreview
        If anchorID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(anchorID))
        ' A Nothing request becomes an empty string, which ParseNumber rejects with its message
        ' instead of a null reference error.
        Dim newNumber = If(requestedNumber, "").Trim()
        ' Rejects a malformed or oversized request before any connection is opened.
        RequireCompatibleNumber(newNumber)
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Without inspectCardParent the override column is projected as NULL and
            ' HasCardHierarchy is False, which is what Apply's reread produces when Destination is
            ' Nothing.
            Dim scope = ReadScope(connection, Nothing, anchorID)
            Dim changes = BuildPlan(scope, anchorID, newNumber, changeAnchor)
            CheckAndApply(connection, Nothing, changes, False, 0, Nothing)
            ' No destination, cost scope 0 and includeHidden True mark this preview as a renumber
            ' rather than a move.
            Return New SilaTreeRenumberPreview(anchorID, newNumber, changeAnchor,
                                               connection.DataSource, connection.Database, scope, changes,
                                               Nothing, 0, True)
        End Using
    End Function

    ''' <summary>
    ''' Returns the number of rows updated, which always equals the plan's length, because any other
    ''' count aborts the transaction.
    ''' </summary>
    Public Shared Function Apply(connectionString As String,
                                 preview As SilaTreeRenumberPreview,
                                 editUser As Long,
                                 editAt As Date) As Integer
        If preview Is Nothing Then Throw New ArgumentNullException(NameOf(preview))
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' A preview made on another server or database is treated as stale, just like changed
            ' data.
            If Not String.Equals(preview.Server, connection.DataSource,
                                 StringComparison.OrdinalIgnoreCase) OrElse
               Not String.Equals(preview.Database, connection.Database,
                                 StringComparison.OrdinalIgnoreCase) Then
                Throw New DBConcurrencyException(ChangedMessage)
            End If

            ' Serializable isolation, together with the UPDLOCK and HOLDLOCK hints in the rereads,
            ' keeps the validated rows and ranges unchanged until commit.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Checked again inside the transaction, because the database's mode may have
                ' changed since the preview.
                If SilaBranchMode.IsOpenDatabase(connection) Then
                    Throw New InvalidOperationException(BranchUnavailableMessage)
                End If
                ' Locks are taken before the subtree is reread, so a concurrent renumber cannot
                ' slip in between the reread and the update. The locks belong to the transaction
                ' and are released when it commits or rolls back.
                AcquireLocks(connection, transaction, preview)
                Dim liveScope = ReadScope(connection, transaction, preview.AnchorID, preview.Destination IsNot Nothing)
                ' Any difference in count, order, fields or the anchor's parent means the preview
                ' is stale, and the user must preview again.
                If Not SameScope(preview.Scope, liveScope) Then
                    Throw New DBConcurrencyException(ChangedMessage)
                End If

                Dim destination = preview.Destination
                Dim preserveCardParent = False
                If destination IsNot Nothing Then
                    ' Reruns every move rule against live data. A rule that now fails raises its
                    ' own error before the equality check.
                    Dim currentDestination = ReadMoveDestination(connection, transaction, liveScope,
                                                                preview.AnchorID, destination.ID,
                                                                preview.CostScope, preview.IncludeHidden)
                    ' Only row fields are compared, so notes that would now read differently do
                    ' not by themselves abort the apply.
                    If Not SameNode(currentDestination, destination) Then
                        Throw New DBConcurrencyException(ChangedMessage)
                    End If
                    ' Whether the card parent is kept comes from the live destination reading, not
                    ' from the preview.
                    preserveCardParent = currentDestination.MovedAccountHadCardIdentity
                End If

                ' The live scope equals the preview scope at this point, so the rebuilt plan
                ' matches the previewed one. Rebuilding avoids trusting the change list carried in
                ' the preview object.
                Dim changes = BuildPlan(liveScope, preview.AnchorID, preview.RequestedNumber,
                                        preview.ChangeAnchor, destination)
                ' The card parent is only written when the override column exists, because
                ' otherwise the UPDATE would name a missing column.
                Dim affected = CheckAndApply(connection, transaction, changes, True,
                                             editUser, editAt, preview.AnchorID,
                                             If(destination Is Nothing, 0, destination.ID),
                                             liveScope.HasCardHierarchy AndAlso preserveCardParent)
                ' A smaller count means a planned row was deleted or marked deleted in the
                ' meantime. Throwing here leaves the transaction uncommitted, so disposing it
                ' rolls everything back.
                If affected <> changes.Count Then Throw New DBConcurrencyException(ChangedMessage)
                transaction.Commit()
                ' Runs only after a successful commit, so a failed apply never reaches this call.
                SilaAccountCardMembership.Invalidate()
                Return affected
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the anchor and all its descendants up to ten levels deep, plus the anchor's parent.
    ''' It rejects branch databases, cycles and subtrees deeper than MaxLevel.
    ''' </summary>
    Private Shared Function ReadScope(connection As SqlClient.SqlConnection,
                                      transaction As SqlClient.SqlTransaction,
                                      anchorID As Long,
                                      Optional inspectCardParent As Boolean = False) As TreeScope
        If SilaBranchMode.IsOpenDatabase(connection) Then
            Throw New InvalidOperationException(BranchUnavailableMessage)
        End If
        ' Rows are only locked when reading inside Apply's transaction. Preview reads take no
        ' update locks.
        Dim lock = If(transaction Is Nothing, "", " WITH (UPDLOCK,HOLDLOCK)")
        ' The override column is used only when the caller asks for it and
        ' SilaAccountCardMembership reports it available. Otherwise a typed NULL keeps ordinal 7
        ' in place.
        Dim hasCardColumn = inspectCardParent AndAlso
                            SilaAccountCardMembership.IsAvailable(connection, transaction)
        Dim projection = ScopeProjection &
                         If(hasCardColumn, ",t.CardParentOverrideID ", ",CAST(NULL AS bigint) ")
        ' The recursive CTE walks child links from the anchor while Depth is below 10. A row at
        ' depth 10 is still returned, so a subtree that is too deep is detected rather than
        ' silently cut off, and the MAXRECURSION hint stays above that bound. Rows are ordered by
        ' TreeID for SameScope. The second result set is the anchor's parent row, which is empty
        ' for a root.
        Dim sql =
        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql N'IF EXISTS(SELECT 1 FROM dbo.TblSilaBranchServer WITH (HOLDLOCK) WHERE Id=1) " &
        "THROW 50001,@message,1;', N'@message nvarchar(2048)',@message=@branchMessage; " &
        ";WITH Subtree AS (" &
        " SELECT TreeID,0 AS Depth FROM dbo.TblTree" & lock & " WHERE TreeID=@anchor" &
        " UNION ALL" &
        " SELECT c.TreeID, s.Depth+1 FROM dbo.TblTree c" & lock &
        " INNER JOIN Subtree s ON c.TreeParentID=s.TreeID WHERE s.Depth<10) " &
        "SELECT" & projection & ",s.Depth FROM Subtree s JOIN dbo.TblTree t" & lock &
        " ON t.TreeID=s.TreeID ORDER BY t.TreeID OPTION (MAXRECURSION 11); " &
        "SELECT" & projection &
        "FROM dbo.TblTree a" & lock & " JOIN dbo.TblTree t" & lock &
        " ON t.TreeID=a.TreeParentID WHERE a.TreeID=@anchor;"
        Dim nodes As New List(Of TreeNode)
        Dim anchorParent As TreeNode = Nothing
        ' In a cycle the recursion meets the same TreeID again at a greater depth, so a repeated
        ' ID is the signal for a loop.
        Dim seen As New HashSet(Of Long)
        Using command As New SqlClient.SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@anchor", SqlDbType.BigInt).Value = anchorID
            command.Parameters.Add("@branchMessage", SqlDbType.NVarChar, 2048).Value =
            BranchUnavailableMessage
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim node As New TreeNode(reader)
                    If Not seen.Add(node.ID) Then
                        Throw New InvalidOperationException(
                        "تعذر إعادة الترقيم لوجود حلقة في فروع الحساب.")
                    End If
                    ' Ordinal 8 is Depth. For example, a great-great-…-grandchild at depth 10
                    ' exceeds MaxLevel 9 and rejects the whole subtree.
                    If reader.GetInt32(8) > MaxLevel Then
                        Throw New InvalidOperationException("تتجاوز فروع الحساب العمق المدعوم.")
                    End If
                    nodes.Add(node)
                End While
                ' anchorParent stays Nothing when the anchor is a root or its parent row is
                ' missing. BuildPlan and ValidateParentPath each deal with that case.
                If reader.NextResult() AndAlso reader.Read() Then anchorParent = New TreeNode(reader)
            End Using
        End Using
        Return New TreeScope(nodes, anchorParent, hasCardColumn)
    End Function

    ''' <summary>
    ''' Validates a move of the anchor's subtree under destinationID and returns the destination
    ''' row, with the move's notes and card flag attached. It throws when the move would create a
    ''' cycle, is a no-op, includes deleted rows, leaves the visible or cost scope, or targets an
    ''' account that has entries or an opening balance.
    ''' </summary>
    Private Shared Function ReadMoveDestination(connection As SqlClient.SqlConnection,
                                                 transaction As SqlClient.SqlTransaction,
                                                 scope As TreeScope,
                                                 anchorID As Long,
                                                 destinationID As Long,
                                                 costScope As Long,
                                                 includeHidden As Boolean) As TreeNode
        Dim anchor = scope.Nodes.FirstOrDefault(Function(node) node.ID = anchorID)
        If anchor Is Nothing OrElse anchor.Deleted Then
            Throw New InvalidOperationException("الحساب المطلوب نقله غير متاح.")
        End If
        ' The destination lies inside the moved subtree, so the move would make an account its own
        ' ancestor.
        If scope.Nodes.Any(Function(node) node.ID = destinationID) Then
            Throw New InvalidOperationException("لا يمكن نقل الحساب إلى نفسه أو إلى أحد فروعه.")
        End If
        If anchor.ParentID = destinationID Then
            Throw New InvalidOperationException("الحساب موجود تحت هذا الأب بالفعل.")
        End If
        ' Any deleted row in the subtree blocks the move, although renumbering would simply skip
        ' it.
        If scope.Nodes.Any(Function(node) node.Deleted) Then
            Throw New InvalidOperationException(
            "توجد حسابات محذوفة في هذه الشجرة. تعذّر نقلها مع الحفاظ على سجلها.")
        End If
        Dim anchorPath As New List(Of TreeNode)
        Dim destinationPath As New List(Of TreeNode)
        Dim referencedIDs As New HashSet(Of Long)
        Dim fixedListParents As New HashSet(Of Long)
        Dim statementIDs As New HashSet(Of Long)
        Dim subLedgerIDs As New HashSet(Of Long)
        Dim accountTypeParents As New HashSet(Of Long)
        Dim partyControlIDs As New HashSet(Of Long)
        ' The subtree IDs are sent as an XML list so the SQL can test the whole subtree in one
        ' parameter.
        Dim treeIDs As New HashSet(Of Long)(scope.Nodes.Select(Function(node) node.ID))
        Dim treeParameter = New XElement("ids", treeIDs.Select(Function(id) New XElement("id", id)))
        ' The result sets arrive in a fixed order, which the reader below follows exactly. First
        ' come the parent chains from the old parent and from the destination, tagged by StartID.
        ' Next come all of TblTreeStatic, the sub-ledger control IDs, the TblSheet references and
        ' the confirmed statement-map IDs. Then comes one row of four flags. Two THROW checks
        ' follow: a subtree or destination row outside the visible or cost scope, and a
        ' destination with TblQaid rows or opening balances. Last comes whether any subtree row's
        ' TreeType differs from the destination's. Optional tables yield empty sets of the same
        ' shape.
        Dim pathAndReferences =
        ";WITH parents AS (" &
        "SELECT t.TreeID,t.TreeParentID, t.TreeID AS StartID,0 AS Depth FROM dbo.TblTree t " &
        "WHERE t.TreeID IN (@oldParent,@destination) UNION ALL " &
        "SELECT t.TreeID,t.TreeParentID,p.StartID,p.Depth+1 " &
        "FROM dbo.TblTree t JOIN parents p ON t.TreeID=p.TreeParentID WHERE p.Depth<10) " &
        "SELECT " & ScopeProjection &
        If(scope.HasCardHierarchy, ",t.CardParentOverrideID", ",CAST(NULL AS bigint)") &
        ",p.StartID FROM parents p JOIN dbo.TblTree t ON t.TreeID=p.TreeID " &
        "ORDER BY p.StartID,p.Depth OPTION(MAXRECURSION 11); " &
        "SELECT * FROM dbo.TblTreeStatic; " &
        "IF OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL " &
         "EXEC sys.sp_executesql N'SELECT TreeID FROM dbo.TblSubLedgerControl WHERE ISNULL(Del,0)=0' " &
        "ELSE SELECT CAST(NULL AS bigint) WHERE 1=0;" &
        ReadSheetReferencesSql(connection, transaction) &
        " IF OBJECT_ID(N'dbo.TblFinancialStatementAccountMap',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT DISTINCT TreeID FROM " &
        "dbo.TblFinancialStatementAccountMap WHERE ISNULL(Del,0)=0 AND IsConfirmed=1 AND TreeID>0' " &
        "ELSE SELECT CAST(NULL AS bigint) WHERE 1=0; " &
        "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(TreeType,0)<>2) " &
        "OR NOT EXISTS(SELECT 1 FROM dbo.TblProgSetting) THEN 1 ELSE 0 END, " &
        "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE TreeType=2) THEN 1 ELSE 0 END, " &
        "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree WHERE TreeParentID=@destination AND " &
        "ISNULL(Del,0)=0) THEN 1 ELSE 0 END, " &
        "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree WHERE TreeParentID=@oldParent AND " &
        "TreeID<>@anchor AND ISNULL(Del,0)=0) THEN 1 ELSE 0 END; " &
        "IF EXISTS (SELECT 1 FROM dbo.TblTree t " &
        "WHERE (t.TreeID=@destination OR t.TreeID IN (SELECT n.value('(text())[1]','bigint') " &
        "FROM @ids.nodes('/ids/id') AS x(n))) " &
        "AND ((@visibleOnly=1 AND ISNULL(t.HideTree,0)<>0) OR " &
        "(@cost<>0 AND ISNULL(t.TreeCostID,0)<>@cost AND ISNULL(t.ChShowInAllTreeCost,0)<>1))) " &
        "THROW 50001,N'تتضمن العملية حسابًا خارج نطاق العرض المسموح.',1; " &
        "IF EXISTS (SELECT 1 FROM dbo.TblQaid WHERE TreeID=@destination) " &
        "OR EXISTS (SELECT 1 FROM dbo.TblTree WHERE TreeID=@destination AND " &
        "(ISNULL(MelsavelFirstMa,0)<>0 OR ISNULL(MelsavelFirstDa,0)<>0)) " &
        "THROW 50001,N'للحساب الرئيسي الجديد حركة أو رصيد افتتاحي. اختر حسابًا تجميعيًا.',1; " &
        "SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.TblTree a JOIN dbo.TblTree d " &
        "ON d.TreeID=@destination WHERE a.TreeID IN (SELECT n.value('(text())[1]','bigint') " &
        "FROM @ids.nodes('/ids/id') AS x(n)) AND " &
        "ISNULL(a.TreeType,N'')<>ISNULL(d.TreeType,N'')) THEN 1 ELSE 0 END;"
        Dim effectiveAnchorLists As Boolean
        Dim effectiveAnchorInventory As Boolean
        Dim destinationInventory As Boolean
        Dim oldParentAlreadyHasRemaining As Boolean
        Dim referencedAccountTypesDiffer As Boolean
        Using command As New SqlClient.SqlCommand(pathAndReferences, connection, transaction)
            command.Parameters.Add("@anchor", SqlDbType.BigInt).Value = anchorID
            command.Parameters.Add("@oldParent", SqlDbType.BigInt).Value = anchor.ParentID
            command.Parameters.Add("@destination", SqlDbType.BigInt).Value = destinationID
            command.Parameters.Add("@cost", SqlDbType.BigInt).Value = costScope
            ' The parameter is the inverse of includeHidden: 1 makes hidden rows fail the scope
            ' check.
            command.Parameters.Add("@visibleOnly", SqlDbType.Bit).Value = Not includeHidden
            command.Parameters.Add("@ids", SqlDbType.Xml).Value = treeParameter.ToString(SaveOptions.DisableFormatting)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Ordinal 8 is StartID. Rows are ordered by Depth, so each path starts at its
                    ' own start node and ends at the root. A root old parent (ID 0) matches no row
                    ' and leaves anchorPath empty.
                    If reader.GetInt64(8) = destinationID Then
                        destinationPath.Add(New TreeNode(reader))
                    Else
                        anchorPath.Add(New TreeNode(reader))
                    End If
                End While
                ' Column names of the card kinds. A TblTreeStatic column with one of these names
                ' marks its account as a fixed-list parent.
                Dim treeKinds = SilaAccountQuickActions.CardKinds.Select(
                    Function(kind) kind.RootColumn).ToHashSet(StringComparer.OrdinalIgnoreCase)
                ' TblTreeStatic is scanned by column name. Every non-null positive TreeID_* value
                ' counts as a referenced account, whatever its row.
                reader.NextResult()
                While reader.Read()
                    For index = 0 To reader.FieldCount - 1
                        Dim columnName = reader.GetName(index)
                        If Not reader.IsDBNull(index) AndAlso
                           columnName.StartsWith("TreeID_", StringComparison.OrdinalIgnoreCase) Then
                            Dim treeID = Convert.ToInt64(reader(index), Invariant)
                            If treeID <= 0 Then Continue For
                            referencedIDs.Add(treeID)
                            ' Card-kind columns and TreeID_Hospital* columns both make the
                            ' referenced account a fixed-list parent.
                            If treeKinds.Contains(columnName) OrElse
                               columnName.StartsWith("TreeID_Hospital", StringComparison.OrdinalIgnoreCase) Then
                                fixedListParents.Add(treeID)
                            End If
                            If columnName.StartsWith("TreeID_Hospital", StringComparison.OrdinalIgnoreCase) Then
                                accountTypeParents.Add(treeID)
                            End If
                            ' Only TreeID_Khazena and TreeID_Bank feed the control set that drives
                            ' the notes about joining or leaving the list.
                            If columnName.Equals("TreeID_Khazena", StringComparison.OrdinalIgnoreCase) OrElse
                               columnName.Equals("TreeID_Bank", StringComparison.OrdinalIgnoreCase) Then
                                partyControlIDs.Add(treeID)
                            End If
                        End If
                    Next
                End While
                ' Every live sub-ledger control account is a referenced account, a fixed-list
                ' parent and a sheet root.
                reader.NextResult()
                While reader.Read()
                    Dim treeID = Convert.ToInt64(reader(0), Invariant)
                    referencedIDs.Add(treeID)
                    fixedListParents.Add(treeID)
                    subLedgerIDs.Add(treeID)
                End While
                ' The columns are TreeID, IsParty and IsCashSide, as built by
                ' ReadSheetReferencesSql. IsParty adds a fixed-list parent and IsCashSide adds a
                ' control account.
                reader.NextResult()
                While reader.Read()
                    Dim treeID = Convert.ToInt64(reader(0), Invariant)
                    referencedIDs.Add(treeID)
                    If reader.GetInt32(1) = 1 Then fixedListParents.Add(treeID)
                    If reader.GetInt32(2) = 1 Then partyControlIDs.Add(treeID)
                End While
                reader.NextResult()
                While reader.Read()
                    Dim treeID = Convert.ToInt64(reader(0), Invariant)
                    referencedIDs.Add(treeID)
                    statementIDs.Add(treeID)
                End While
                ' If the flag row is missing, all four flags stay False.
                reader.NextResult()
                If reader.Read() Then
                    effectiveAnchorLists = reader.GetInt32(0) <> 0
                    effectiveAnchorInventory = reader.GetInt32(1) <> 0
                    destinationInventory = reader.GetInt32(2) <> 0
                    oldParentAlreadyHasRemaining = reader.GetInt32(3) <> 0
                End If
                If reader.NextResult() AndAlso reader.Read() Then
                    referencedAccountTypesDiffer = reader.GetInt32(0) <> 0
                End If
            End Using
        End Using
        ' A root old parent (ID 0) skips validation. The destination's path must always be
        ' complete, so destinationPath(0) exists further down.
        ValidateParentPath(anchorPath, anchor.ParentID)
        ValidateParentPath(destinationPath, destinationID)
        ' The anchor's level must be one more than its parent's, or 0 at the root. For example, a
        ' parent at level 2 requires the anchor at level 3.
        If anchor.Level <> If(anchorPath.Count = 0, 0, anchorPath(0).Level + 1) Then
            Throw New InvalidOperationException("مستوى الحساب المنقول لا يتسق مع مستوى أبيه.")
        End If
        Dim notes As New List(Of String)
        If referencedAccountTypesDiffer Then
            notes.Add("سيأخذ الحساب نوع الحساب الرئيسي الجديد.")
        End If
        ' Compares the statement-mapped ancestors before and after the move, in order from nearest
        ' to root. A different sequence adds the note about financial statements.
        Dim oldListStructure = anchorPath.Select(Function(node) node.ID).
                Where(AddressOf statementIDs.Contains)
        If Not oldListStructure.SequenceEqual(
                destinationPath.Select(Function(node) node.ID).
                Where(AddressOf statementIDs.Contains)) Then
            notes.Add("سيتغير مكان الحساب في القوائم المالية.")
        End If
        If referencedIDs.Overlaps(treeIDs) Then
            notes.Add("الحساب أو أحد فروعه مستعمل في إعدادات النظام أو الدفاتر، " &
      "وسيبقى مرتبطًا بها بعد النقل.")
        End If
        Dim oldControlStates = anchorPath.Select(Function(node) node.ID).
                        Where(AddressOf partyControlIDs.Contains).ToArray()
        Dim destinationControlStates = destinationPath.Select(Function(node) node.ID).
                             Where(AddressOf partyControlIDs.Contains).ToArray()
        ' A single-account subtree that sits directly under a control account, or is moved
        ' directly under one, changes its own membership even when the ancestor sets look equal.
        Dim anchorMarksSingle = treeIDs.Count = 1 AndAlso
                                (partyControlIDs.Contains(anchor.ParentID) OrElse
                                 partyControlIDs.Contains(destinationID))
        ' When the old path had a control ancestor and the old parent keeps no other live child,
        ' the old parent itself becomes a leaf. That produces its own note.
        Dim makesDestinationLeaf = oldControlStates.Length > 0 AndAlso Not oldParentAlreadyHasRemaining
        If destinationControlStates.Except(oldControlStates).Any() OrElse
           (anchorMarksSingle AndAlso partyControlIDs.Contains(destinationID)) Then
            notes.Add("سيصير الحساب ضمن الخزائن والمصارف ويظهر في التحصيل والسداد.")
        End If
        If oldControlStates.Except(destinationControlStates).Any() OrElse
           (anchorMarksSingle AndAlso partyControlIDs.Contains(anchor.ParentID)) Then
            notes.Add("سيخرج الحساب من الخزائن والمصارف ولن يظهر في التحصيل والسداد.")
        End If
        If makesDestinationLeaf Then
            notes.Add("سيصير الحساب الرئيسي الحالي حسابًا نهائيًا ضمن الخزائن والمصارف " &
             "ويظهر في التحصيل والسداد.")
        End If
        Dim oldFixedListStates = anchorPath.Select(Function(node) node.ID).
                           Where(AddressOf fixedListParents.Contains)
        Dim newFixedListStates = destinationPath.Select(Function(node) node.ID).
                           Where(AddressOf fixedListParents.Contains)
        ' Moving a subtree whose lists apply directly beside a fixed-list parent (old or new)
        ' cannot be judged from ancestor sets alone.
        Dim fixedListAmbiguous = effectiveAnchorLists AndAlso
                     (fixedListParents.Contains(anchor.ParentID) OrElse
                      fixedListParents.Contains(destinationID))
        ' The old parent may lose its last child while it is not itself a fixed-list parent but
        ' has one above it.
        Dim fixedListMayDisappear = effectiveAnchorInventory AndAlso
                           oldFixedListStates.Any() AndAlso
                           Not oldParentAlreadyHasRemaining AndAlso
                           Not fixedListParents.Contains(anchor.ParentID)
        Dim invalidatesFixedList = Not oldFixedListStates.SequenceEqual(newFixedListStates) OrElse
                          fixedListAmbiguous OrElse fixedListMayDisappear
        ' The account counts as card-bound if any old ancestor was a fixed-list parent or it
        ' already has an override. Apply then keeps its card parent through CardParentOverrideID.
        Dim destinationCardBound = oldFixedListStates.Any() OrElse anchor.CardParentOverride.HasValue
        If invalidatesFixedList Then
            ' Without the override column such a move cannot keep the card parent, so it is
            ' refused instead of silently changing card membership.
            If Not scope.HasCardHierarchy Then
                Throw New InvalidOperationException(
            "يغيّر النقل ارتباط الحساب ببطاقة. يلزم تحديث قاعدة الشركة قبل نقلها.")
            End If
            If destinationCardBound Then
                notes.Add("سيبقى الحساب بطاقة في مكانه الحالي (عملاء أو موردين أو غيرهم) رغم نقله.")
            ElseIf newFixedListStates.Any() OrElse fixedListAmbiguous Then
                notes.Add("سيظهر الحساب ضمن بطاقات الحساب الرئيسي الجديد.")
            End If
            If fixedListMayDisappear Then
                notes.Add("لن يبقى للحساب الرئيسي الحالي فروع، وسيظهر كبطاقة.")
            End If
            Dim oldSheetStates = anchorPath.Select(Function(n) n.ID).Where(AddressOf subLedgerIDs.Contains)
            Dim newSheetStates = destinationPath.Select(Function(n) n.ID).Where(AddressOf subLedgerIDs.Contains)
            ' HasLinkedParty is queried only when the sub-ledger ancestors differ, because AndAlso
            ' skips the extra round trip otherwise.
            If Not oldSheetStates.SequenceEqual(newSheetStates) AndAlso HasLinkedParty(connection, transaction, treeParameter) Then
                notes.Add("الحساب مرتبط ببطاقة أستاذ مساعد، وسيبقى مرتبطًا بها بعد النقل.")
            End If
            ' Refuses the move when one view in the sila_web schema exists but the other is
            ' missing.
            Using command As New SqlClient.SqlCommand(
        "SELECT CASE WHEN OBJECT_ID(N'sila_web.v1_accounts',N'V') IS NOT NULL AND " &
        "OBJECT_ID(N'sila_web.v1_core_document_account_parents',N'V') IS NULL THEN 1 ELSE 0 END",
        connection, transaction)
                If CInt(command.ExecuteScalar()) = 1 Then
                    Throw New InvalidOperationException(
                "يلزم تحديث ربط سيلا ويب لهذه الشركة قبل نقل حساب بين مجموعات البطاقات. " &
                "حدّث الربط ثم أعد معاينة النقل.")
                End If
            End Using
        End If
        If Not destinationInventory Then
            notes.Add("الحساب الرئيسي الجديد ليس له فروع الآن، وسيصير مجموعة بعد النقل.")
        End If
        ' The destination node carries the results back to the caller. Distinct drops notes that
        ' several conditions added twice.
        destinationPath(0).MoveNotes = notes.Distinct().ToList().AsReadOnly()
        destinationPath(0).MovedAccountHadCardIdentity = destinationCardBound
        Return destinationPath(0)
    End Function

    ''' <summary>
    ''' Reports whether any of the given account IDs is linked in TblPartyLink or used as
    ''' CustomerTreeID or SupplierTreeID in TblParty, counting only rows where Del is 0. Each probe
    ''' runs through sp_executesql so the batch compiles when the table or columns are absent. The
    ''' OUTPUT parameter carries the flag, and the second probe is skipped once it is set.
    ''' </summary>
    Private Shared Function HasLinkedParty(connection As SqlClient.SqlConnection,
                                   transaction As SqlClient.SqlTransaction,
                                   ids As XElement) As Boolean
        Dim sql = "DECLARE @linked bit=0; " &
                  "IF OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NOT NULL EXEC sys.sp_executesql " &
                  "N'IF EXISTS(SELECT 1 FROM dbo.TblPartyLink WHERE Del=0 AND TreeID IN " &
                  "(SELECT n.value(''(text())[1]'',''bigint'') FROM @ids.nodes(''/ids/id'') " &
                  "AS x(n))) SET @linked=1',N'@ids xml,@linked bit OUTPUT',@ids,@linked OUTPUT; " &
                  "IF @linked=0 AND COL_LENGTH(N'dbo.TblParty',N'CustomerTreeID') IS NOT NULL AND " &
                  "COL_LENGTH(N'dbo.TblParty',N'SupplierTreeID') IS NOT NULL EXEC sys.sp_executesql " &
                  "N'IF EXISTS(SELECT 1 FROM dbo.TblParty WHERE Del=0 AND (CustomerTreeID IN " &
                  "(SELECT n.value(''(text())[1]'',''bigint'') FROM @ids.nodes(''/ids/id'') AS x(n)) OR " &
                  "SupplierTreeID IN " &
                  "(SELECT n.value(''(text())[1]'',''bigint'') FROM @ids.nodes(''/ids/id'') AS x(n)))) " &
                  "SET @linked=1',N'@ids xml,@linked bit OUTPUT',@ids,@linked OUTPUT; " &
                  "SELECT @linked;"
        Using command As New SqlClient.SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@ids", SqlDbType.Xml).Value = ids.ToString(SaveOptions.DisableFormatting)
            Return CBool(command.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Builds the SQL for the TblSheet result set: one unpivoted row per referenced account, with
    ''' IsParty and IsCashSide flags. Only candidate columns that actually exist in TblSheet are
    ''' included, so the bracketed names always come from this code and sys.columns.
    ''' </summary>
    Private Shared Function ReadSheetReferencesSql(connection As SqlClient.SqlConnection,
                                               transaction As SqlClient.SqlTransaction) As String
        Dim alwaysParty = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From
                          {"TreeID_Customer", "TreeID_Supplier", "TreeID_FatoraTree", "TreeID_FatoraTree2",
                           "EsalTreeID_ma", "EsalTreeID_ma2", "EsalTreeID_da", "EsalTreeID_da2"}
        ' The candidates are the eight fixed party columns plus the keys of
        ' VelratoAccountClassifier.SheetRootCodes. A key that is also a party column keeps IsParty
        ' 1.
        Dim candidates = alwaysParty.Union(VelratoAccountClassifier.SheetRootCodes.Keys,
                                           StringComparer.OrdinalIgnoreCase)
        Dim columns = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlClient.SqlCommand(
         "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSheet');",
         connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    columns.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Dim selected As New List(Of String)
        For Each column In candidates.Where(AddressOf columns.Contains)
            Dim cashExpression = "0"
            ' The cash flag depends on DocumentType only when that column exists. Without it every
            ' row reports 0.
            If columns.Contains("DocumentType") Then
                If column = "EsalTreeID_ma" OrElse column = "EsalTreeID_ma2" Then
                    cashExpression = "CASE WHEN s.DocumentType IN (8,12) THEN 1 ELSE 0 END"
                ElseIf column = "EsalTreeID_da" OrElse column = "EsalTreeID_da2" Then
                    cashExpression = "CASE WHEN s.DocumentType IN (9,12) THEN 1 ELSE 0 END"
                End If
            End If
            ' For example, with TreeID_Customer and EsalTreeID_ma present along with DocumentType,
            ' the rows are (s.[TreeID_Customer],1,0) and (s.[EsalTreeID_ma],1,CASE…).
            selected.Add("(s.[" & column & "]," & If(alwaysParty.Contains(column), "1", "0") & "," & cashExpression & ")")
        Next
        ' An empty set with the same three columns keeps the reader's NextResult sequence in
        ' ReadMoveDestination aligned.
        If selected.Count = 0 Then Return " SELECT CAST(NULL AS bigint),0,0 WHERE 1=0;"
        Return " SELECT DISTINCT v.TreeID,v.IsParty,v.IsCashSide FROM dbo.TblSheet s CROSS APPLY (VALUES" &
        String.Join(",", selected) & ") v(TreeID,IsParty,IsCashSide) WHERE ISNULL(s.Del,0)=0 AND v.TreeID>0;"
    End Function

    ''' <summary>
    ''' Checks a parent chain that starts at expectedID and ends at the root: no more than ten
    ''' nodes, none deleted, and the last node's ParentID is 0. A chain cut off by the ten-step
    ''' limit fails the last test.
    ''' </summary>
    Private Shared Sub ValidateParentPath(path As List(Of TreeNode), expectedID As Long)
        If expectedID = 0 Then Return
        If path.Count = 0 OrElse path(0).ID <> expectedID OrElse path.Count > MaxLevel + 1 OrElse
           path.Last().ParentID <> 0 OrElse path.Any(Function(node) node.Deleted) Then
            Throw New InvalidOperationException("الحساب الرئيسي غير موجود أو أن مساره في الدليل غير صالح.")
        End If
        For index = 0 To path.Count - 1
            ' Levels must count down to 0. For example, a three-node path must read 2, 1, 0.
            If path(index).Level <> path.Count - index - 1 Then
                Throw New InvalidOperationException("مستويات الحساب الرئيسي غير متسقة.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the ordered change list: the anchor (or each child) followed by its live descendants
    ''' in preorder. Each entry holds a new number, a dotted number and a level. Numbers are checked
    ''' for format, prefix, range and duplicates within the plan, but not against other rows.
    ''' </summary>
    Private Shared Function BuildPlan(scope As TreeScope,
                                      anchorID As Long,
                                      requestedNumber As String,
                                      changeAnchor As Boolean,
                                      Optional destination As TreeNode = Nothing) As List(Of SilaTreeRenumberChange)
        Dim anchor = scope.Nodes.FirstOrDefault(Function(row) row.ID = anchorID)
        If anchor Is Nothing OrElse anchor.Deleted Then
            Throw New InvalidOperationException("الحساب المحدد غير موجود أو محذوف.")
        End If
        ValidateLevels(scope, anchor)
        ' Groups non-anchor rows by parent ID, so the walk can fetch a node's children. The anchor
        ' is reached only as the starting point.
        Dim children = scope.Nodes.
              Where(Function(row) row.ID <> anchorID).
              ToLookup(Function(row) row.ParentID)
        Dim changes As New List(Of SilaTreeRenumberChange)
        If changeAnchor Then
            Dim parentNumber = ""
            ' A root anchor without a destination has no parent prefix. Its number is then
            ' unconstrained, and its dotted number equals the number.
            If anchor.ParentID <> 0 OrElse destination IsNot Nothing Then
                ' The destination wins over the current parent, so a moved anchor must extend the
                ' destination's number.
                Dim parent = If(destination, scope.AnchorParent)
                If parent Is Nothing OrElse parent.Deleted Then
                    Throw New InvalidOperationException("الحساب الأب غير موجود أو محذوف.")
                End If
                parentNumber = parent.Number.Trim()
                ParseNumber(parentNumber, "رقم الحساب الأب غير صالح.")
                ' For example, parent "12" accepts "1205" but rejects "12" and "1305".
                RequirePrefix(parentNumber, requestedNumber)
            End If
            ' For example, an anchor at level 3 moved under a level-1 destination gets delta -1,
            ' which every descendant also receives.
            Dim levelDelta = If(destination Is Nothing, 0, destination.Level + 1 - anchor.Level)
            AppendChange(anchor, parentNumber, requestedNumber, children, changes, levelDelta)
        Else
            ' In this mode the anchor keeps its number and serves as the prefix for its children.
            Dim parentNumber = anchor.Number.Trim()
            ParseNumber(parentNumber, "رقم الحساب الأب غير صالح.")
            RequirePrefix(parentNumber, requestedNumber)
            Dim firstNumber = ParseNumber(requestedNumber, "رقم البداية غير صالح.")
            Dim orderedChildren = ChildrenInNumberOrder(children(anchorID))
            If orderedChildren.Count = 0 Then
                Throw New InvalidOperationException("لا توجد حسابات فرعية نشطة لإعادة ترقيمها.")
            End If
            For index = 0 To orderedChildren.Count - 1
                ' For example, request "1201" with three children gives 1201, 1202 and 1203.
                ' Padding keeps leading zeros, so "0501" followed by index 1 gives "0502". Running
                ' past "1299" gives "1300", which fails the parent "12" prefix check below.
                Dim value = firstNumber + index
                Dim number = value.ToString(Invariant).PadLeft(requestedNumber.Length, "0"c)
                RequirePrefix(parentNumber, number)
                AppendChange(orderedChildren(index), parentNumber, number, children, changes)
            Next
        End If
        ' Compared as numbers, not strings, so "105" and "0105" collide just as they would in
        ' CheckAndApply's decimal comparison.
        Dim seen As New HashSet(Of Numerics.BigInteger)
        For Each change In changes
            If Not seen.Add(ParseNumber(change.NewNumber, "الرقم الجديد خارج النطاق المدعوم.")) Then
                Throw New InvalidOperationException(DuplicateMessage)
            End If
        Next
        Return changes
    End Function

    ''' <summary>
    ''' Every live non-anchor row must sit under a live parent inside the scope, at exactly one
    ''' level deeper, and no deeper than MaxLevel. Deleted rows are skipped, but a live row under a
    ''' deleted one fails.
    ''' </summary>
    Private Shared Sub ValidateLevels(scope As TreeScope, anchor As TreeNode)
        Dim byID = scope.Nodes.ToDictionary(Function(row) row.ID)
        If anchor.Level < 0 OrElse anchor.Level > MaxLevel Then
            Throw New InvalidOperationException("مستوى الحساب المحدد غير صالح.")
        End If
        For Each node In scope.Nodes
            If node.ID = anchor.ID OrElse node.Deleted Then Continue For
            Dim parent As TreeNode = Nothing
            If Not byID.TryGetValue(node.ParentID, parent) OrElse parent.Deleted Then
                Throw New InvalidOperationException(
                "يوجد حساب نشط تحت حساب محذوف أو غير موجود.")
            End If
            If node.Level <> parent.Level + 1 OrElse node.Level > MaxLevel Then
                Throw New InvalidOperationException("مستويات فروع الحساب غير متسقة.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deleted rows are dropped before sorting, so their numbers are never parsed or renumbered.
    ''' Equal numeric values are ordered by ID so the order is stable.
    ''' </summary>
    Private Shared Function ChildrenInNumberOrder(
    rows As IEnumerable(Of TreeNode)) As List(Of TreeNode)
        Return rows.Where(Function(row) Not row.Deleted).
            OrderBy(Function(row) ParseNumber(
                row.Number.Trim(),
                "أحد الحسابات الفرعية يحمل رقمًا غير صالح.")).
            ThenBy(Function(row) row.ID).
            ToList()
    End Function

    ''' <summary>
    ''' Adds the row and then, recursively, its live children in number order. Each child's new
    ''' number is the parent's new number plus the child's old suffix: old "1201" with child
    ''' "120103", renumbered to "1305", gives "130503". The dotted form splits at the parent prefix,
    ''' so "1305" under "13" becomes "13-05".
    ''' </summary>
    Private Shared Sub AppendChange(row As TreeNode,
                            rowParentNumber As String,
                            newNumber As String,
                            children As ILookup(Of Long, TreeNode),
                            changes As List(Of SilaTreeRenumberChange),
                            Optional levelDelta As Integer = 0)
        Dim oldNumber = row.Number.Trim()
        ' The old number must be valid because its length marks where each child's suffix starts.
        ParseNumber(oldNumber, "أحد الحسابات يحمل رقمًا غير صالح.")
        RequireCompatibleNumber(newNumber)
        Dim dotted = If(rowParentNumber = "", newNumber,
                    rowParentNumber & "-" & newNumber.Substring(rowParentNumber.Length))
        Dim newLevel = row.Level + levelDelta
        If newLevel < 0 OrElse newLevel > MaxLevel Then
            Throw New InvalidOperationException("يتجاوز نقل فروع الحساب المستوى الأقصى.")
        End If
        changes.Add(New SilaTreeRenumberChange(row.ID, row.Name, row.Number,
                                    newNumber, dotted, row.Level, newLevel))
        For Each child In ChildrenInNumberOrder(children(row.ID))
            Dim childNumber = child.Number.Trim()
            ' A child whose number does not extend its parent's old number cannot be carried over,
            ' so the whole plan fails.
            RequirePrefix(oldNumber, childNumber)
            AppendChange(child, newNumber, newNumber & childNumber.Substring(oldNumber.Length),
                 children, changes, levelDelta)
        Next
    End Sub

    ''' <summary>
    ''' Accepts only 1 to 38 characters between '0' and '9' with a value above zero.
    ''' NumberStyles.None also refuses signs and spaces, and "0" or "000" is rejected.
    ''' </summary>
    Private Shared Function ParseNumber(value As String, message As String) As Numerics.BigInteger
        Dim number As Numerics.BigInteger
        If value.Length = 0 OrElse value.Length > MaxNumberLength OrElse
           value.Any(Function(digit) digit < "0"c OrElse digit > "9"c) OrElse
           Not Numerics.BigInteger.TryParse(value, Globalization.NumberStyles.None,
                                            Invariant, number) OrElse number <= Numerics.BigInteger.Zero Then
            Throw New InvalidOperationException(message)
        End If
        Return number
    End Function

    ''' <summary>
    ''' Numbers of up to 38 digits parse, but anything above Long.MaxValue, such as
    ''' "9223372036854775808", gets the compatibility message.
    ''' </summary>
    Friend Shared Sub RequireCompatibleNumber(value As String)
        If ParseNumber(value, "الرقم الجديد خارج النطاق المدعوم.") > MaxCompatibleNumber Then
            Throw New InvalidOperationException(CompatibilityMessage)
        End If
    End Sub

    ''' <summary>
    ''' The number must start with the parent's number by ordinal comparison and be strictly longer,
    ''' so a child always has a suffix.
    ''' </summary>
    Private Shared Sub RequirePrefix(parentNumber As String, number As String)
        If number.Length <= parentNumber.Length OrElse
           Not number.StartsWith(parentNumber, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("لا يبدأ رقم الحساب الفرعي برقم أبيه أو لا يحتوي على لاحقة.")
        End If
    End Sub

    ''' <summary>
    ''' Compares nodes pairwise by index, which is valid only because both scopes come from
    ''' ReadScope ordered by TreeID.
    ''' </summary>
    Private Shared Function SameScope(expected As TreeScope, current As TreeScope) As Boolean
        If expected.HasCardHierarchy <> current.HasCardHierarchy OrElse
           expected.Nodes.Count <> current.Nodes.Count OrElse
           Not SameNode(expected.AnchorParent, current.AnchorParent) Then
            Return False
        End If
        For index = 0 To expected.Nodes.Count - 1
            If Not SameNode(expected.Nodes(index), current.Nodes(index)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Two Nothing values are equal, and Nothing against a node is not. Strings are compared
    ''' untrimmed and ordinally, so even added whitespace counts as a change. Notes and the card
    ''' flag are not compared.
    ''' </summary>
    Private Shared Function SameNode(expected As TreeNode, current As TreeNode) As Boolean
        If expected Is Nothing OrElse current Is Nothing Then
            Return expected Is current
        End If
        Return expected.ID = current.ID AndAlso
               expected.ParentID = current.ParentID AndAlso
               expected.Level = current.Level AndAlso
               Object.Equals(expected.CardParentOverride, current.CardParentOverride) AndAlso
               expected.Deleted = current.Deleted AndAlso
               String.Equals(expected.Number, current.Number, StringComparison.Ordinal) AndAlso
               String.Equals(expected.DottedNumber, current.DottedNumber, StringComparison.Ordinal) AndAlso
               String.Equals(expected.Name, current.Name, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Takes one global exclusive lock for renumbering, then one lock per affected ID in ascending
    ''' order, with all waits sharing a five-second deadline. Every caller takes the locks in the
    ''' same order, which avoids lock-order deadlocks. Owner Transaction releases them at commit or
    ''' rollback.
    ''' </summary>
    Private Shared Sub AcquireLocks(connection As SqlClient.SqlConnection,
                                    transaction As SqlClient.SqlTransaction,
                                    preview As SilaTreeRenumberPreview)
        ' Despite the name, the set holds every changed row, the anchor and the destination. It
        ' also holds the anchor's parent (0 for a root) when the anchor itself is renumbered.
        Dim parents As New HashSet(Of Long)(preview.Changes.Select(Function(change) change.TreeID))
        parents.Add(preview.AnchorID)
        If preview.Destination IsNot Nothing Then parents.Add(preview.Destination.ID)
        If preview.ChangeAnchor Then _
            parents.Add(If(preview.Scope.AnchorParent Is Nothing, 0, preview.Scope.AnchorParent.ID))
        Dim reservation = New XElement(
        "parents",
        parents.Select(Function(parentID) New XElement("id", parentID)))
        Using command As New SqlClient.SqlCommand(
        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql N'IF EXISTS(SELECT 1 FROM dbo.TblSilaBranchServer WITH (HOLDLOCK) WHERE Id=1) " &
        "THROW 50001,@message,1;', N'@message nvarchar(2048)',@message=@branchMessage; " &
        "DECLARE @result int,@resource nvarchar(255),@parentID bigint,@remaining int; " &
        "DECLARE @deadline datetime2=DATEADD(millisecond,5000,SYSUTCDATETIME()); " &
        "EXEC @result=sys.sp_getapplock @Resource=N'TelvaBex:TblTree:Renumber',@LockMode='Exclusive'," &
        "@LockOwner='Transaction',@LockTimeout=5000; IF @result<0 " &
        "THROW 50001,N'إعادة ترقيم أخرى قيد التنفيذ. أعد المحاولة.',1; " &
        "DECLARE reservation CURSOR LOCAL FAST_FORWARD FOR " &
        "SELECT x.n.value('(text())[1]','bigint') AS ParentID " &
        "FROM @parents.nodes('/parents/id') x(n) ORDER BY ParentID; " &
        "OPEN reservation; FETCH NEXT FROM reservation INTO @parentID; " &
        "WHILE @@FETCH_STATUS=0 BEGIN SET @resource=N'Sila.TreeNum.'+CONVERT(nvarchar(20),@parentID); " &
        "SET @remaining=DATEDIFF(millisecond,SYSUTCDATETIME(),@deadline); " &
        "IF @remaining<0 SET @remaining=0; " &
        "EXEC @result=sys.sp_getapplock @Resource=@resource,@LockMode='Exclusive'," &
        "@LockOwner='Transaction',@LockTimeout=@remaining; " &
        "IF @result<0 THROW 50001,N'أحد فروع الحساب قيد التعديل. أعد المحاولة.',1; " &
        "FETCH NEXT FROM reservation INTO @parentID; END; CLOSE reservation; DEALLOCATE reservation;",
        connection, transaction)
            command.Parameters.Add("@parents", SqlDbType.Xml).Value =
            reservation.ToString(SaveOptions.DisableFormatting)
            command.Parameters.Add("@branchMessage", SqlDbType.NVarChar, 2048).Value =
            BranchUnavailableMessage
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the plan as one SQL batch. It rejects any number already held by a row outside the
    ''' plan, then returns 0 when apply is False. Otherwise it updates the planned rows and returns
    ''' how many rows changed. Move columns are added only when destinationID is positive.
    ''' </summary>
    Private Shared Function CheckAndApply(connection As SqlClient.SqlConnection,
                                          transaction As SqlClient.SqlTransaction,
                                          changes As List(Of SilaTreeRenumberChange),
                                          apply As Boolean,
                                          editUser As Long,
                                          editAt As Date,
                                          Optional anchorID As Long = 0,
                                          Optional destinationID As Long = 0,
                                           Optional preserveCardParent As Boolean = False) As Integer
        Dim plan = New XElement(
        "changes",
        changes.Select(Function(change) New XElement("row",
        New XAttribute("id", change.TreeID), New XAttribute("num", change.NewNumber),
        New XAttribute("dotted", change.NewDottedNumber), New XAttribute("level", change.NewLevel))))
        ' Update locks on the occupied-number scan hold those rows during Apply, so no other
        ' transaction can take a planned number before the update.
        Dim lock = If(apply, " WITH (UPDLOCK,HOLDLOCK)", "")
        ' For a move, only the anchor's parent changes, while every planned row takes its planned
        ' level. TreeType is copied from the destination to all planned rows.
        Dim moveAssignments =
        If(destinationID = 0, "",
       "TreeParentID=CASE WHEN t.TreeID=@anchor THEN @destination ELSE t.TreeParentID END,TreeLevel=p.NewLevel,")
        If destinationID > 0 Then
            moveAssignments &= "TreeType=(SELECT d.TreeType FROM dbo.TblTree AS d WHERE d.TreeID=@destination),"
        End If
        ' The right side of a T-SQL SET sees the values from before the update. So the anchor
        ' keeps an existing override, otherwise records its old parent, otherwise 0.
        If destinationID > 0 AndAlso preserveCardParent Then
            moveAssignments &=
            "CardParentOverrideID=CASE WHEN t.TreeID=@anchor THEN COALESCE(t.CardParentOverrideID," &
            "t.TreeParentID,0) ELSE t.CardParentOverrideID END,"
        End If
        ' Rows inside the plan are left out of the duplicate scan, so numbers can be swapped
        ' within one plan. TRY_CONVERT turns a non-numeric TreeNum into NULL, which never matches.
        ' Deleted rows still count as holding their numbers, but the UPDATE skips them, so the
        ' returned @@ROWCOUNT drops below the plan size.
        Dim sql =
        "SET NOCOUNT ON; DECLARE @changes TABLE (TreeID bigint PRIMARY KEY, NewNumber nvarchar(38), " &
        "NewDottedNumber nvarchar(39), NewLevel int); INSERT @changes " &
        "(TreeID,NewNumber,NewDottedNumber,NewLevel) SELECT x.n.value('(@id)[1]','bigint')," &
        "x.n.value('(@num)[1]','nvarchar(38)'),x.n.value('(@dotted)[1]','nvarchar(39)')," &
        "x.n.value('(@level)[1]','int') FROM @plan.nodes('/changes/row') AS x(n); " &
        "IF EXISTS (SELECT 1 FROM dbo.TblTree AS occupied" & lock & " WHERE " &
        "NOT EXISTS (SELECT 1 FROM @changes AS target WHERE target.TreeID=occupied.TreeID) AND " &
        "EXISTS (SELECT 1 FROM @changes AS p WHERE " &
        "TRY_CONVERT(decimal(38,0),LTRIM(RTRIM(occupied.TreeNum)))=" &
        "CONVERT(decimal(38,0),p.NewNumber))) " &
        "THROW 50001,N'يوجد رقم مكرر ضمن الأرقام المقترحة أو مستخدم في حساب آخر.',1; " &
        "IF @apply=0 BEGIN SELECT 0; RETURN; END; " &
        "UPDATE t SET " & moveAssignments &
        "TreeNum=p.NewNumber,TreeNumDoted=p.NewDottedNumber,EditUser=@user,EditDate=@date," &
        "EditTime=@time FROM dbo.TblTree AS t JOIN @changes AS p ON p.TreeID=t.TreeID " &
        "WHERE ISNULL(t.Del,0)<>1; SELECT @@ROWCOUNT;"
        Using command As New SqlClient.SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@plan", SqlDbType.Xml).Value = plan.ToString(SaveOptions.DisableFormatting)
            command.Parameters.Add("@apply", SqlDbType.Bit).Value = apply
            command.Parameters.Add("@anchor", SqlDbType.BigInt).Value = anchorID
            command.Parameters.Add("@destination", SqlDbType.BigInt).Value = destinationID
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = editUser
            ' The edit timestamp is stored as a date column plus an HH:mm:ss text column.
            command.Parameters.Add("@date", SqlDbType.Date).Value = editAt.Date
            command.Parameters.Add("@time", SqlDbType.NVarChar, 8).Value = editAt.ToString("HH:mm:ss", Invariant)
            Return Convert.ToInt32(command.ExecuteScalar(), Invariant)
        End Using
    End Function
End Class
