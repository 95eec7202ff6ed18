' Turns loaded database rows into VelratoPermissionContext objects for editing a work order or
' printing an invoice. Each row field is checked against the identifiers the caller expected, and
' any mismatch returns False with a Nothing context. The work-order path has two steps:
' BuildReadQuery produces the SELECT, and TryCreate checks the row it returns, including a
' computed legacy column. The remaining classes hold role-evaluation data: role inputs,
' per-resource decisions, and a row predicate built from per-role scope branches that decides
' visibility by viewer, owner and book. The evidence and prior-policy fact classes only carry
' captured answers and read nothing themselves.
Option Strict On

''' <summary>
''' Builds the permission context for editing a saved work order from its loaded row.
''' </summary>
Public NotInheritable Class SilaWorkOrderEditRecordContext
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rejects zero or negative ids before building any SQL. The computed legacy column is 1 only
    ''' when the order has a TreeID and a settings row with ProgGroupNo 0 has SystemEdit_Resturant
    ''' set to 1; TryCreate reads that column back.
    ''' </summary>
    Public Shared Function BuildReadQuery(orderID As Long) As String
        If orderID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(orderID))

        ' The id is formatted with InvariantCulture so the text is plain digits whatever the
        ' thread culture is. The DocumentType 7777 filter matches the check TryCreate applies to
        ' the returned row.
        Return "SELECT a.GarmetraAmalID,a.DocumentType,a.SaveUser,a.GarmetraAmalState,a.TreeID, " &
            "CASE WHEN a.TreeID IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblProgSetting p " &
            "WHERE p.ProgGroupNo=0 AND p.SystemEdit_Resturant=1) THEN 1 ELSE 0 END AS " &
            "__SilaLegacyWorkOrderNonNullTree" &
            " FROM dbo.TblGarmetraAmal a WHERE a.GarmetraAmalID=" &
            orderID.ToString(System.Globalization.CultureInfo.InvariantCulture) &
            " AND a.DocumentType=7777"
    End Function

    Public Shared Function TryCreate(row As DataRow,
                                     expectedOrderID As Long,
                                     ByRef context As VelratoPermissionContext) As Boolean
        ' The context is cleared first so that no False return can leave a value from an earlier
        ' call in the caller's variable.
        context = Nothing
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse expectedOrderID <= 0 Then Return False
        ' A missing or null required column makes the method return False instead of throwing when
        ' the column is read later.
        For Each column In {"GarmetraAmalID", "DocumentType", "SaveUser"}
            If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return False
        Next

        Dim orderID As Long
        Dim documentType As Long
        Dim saveUser As Long
        ' Values go through invariant text, so integer, decimal or string columns all parse, but
        ' any text with a decimal point or fraction fails under NumberStyles.Integer. OrElse stops
        ' at the first failure.
        If Not Long.TryParse(Convert.ToString(row("GarmetraAmalID"), System.Globalization.CultureInfo.InvariantCulture),
                              Globalization.NumberStyles.Integer,
                              System.Globalization.CultureInfo.InvariantCulture,
                              orderID) OrElse
           Not Long.TryParse(Convert.ToString(row("DocumentType"), System.Globalization.CultureInfo.InvariantCulture),
                              Globalization.NumberStyles.Integer,
                              System.Globalization.CultureInfo.InvariantCulture,
                              documentType) OrElse
           Not Long.TryParse(Convert.ToString(row("SaveUser"), System.Globalization.CultureInfo.InvariantCulture),
                              Globalization.NumberStyles.Integer,
                              System.Globalization.CultureInfo.InvariantCulture,
                              saveUser) Then
            Return False
        End If
        ' The row must be the requested order and of type 7777. A SaveUser of 0 passes; only
        ' negative owners are refused. For example, expected 42 with a row id of 43 returns False.
        If orderID <> expectedOrderID OrElse documentType <> 7777 OrElse saveUser < 0 Then Return False

        ' Without a catalog entry for the edit key there is no resource key to bind, so creation
        ' fails rather than building a context with an empty key.
        Dim definition = SilaPermissionCatalog.Find("workorders.order.edit")
        If definition Is Nothing Then Return False
        Dim legacyWorkOrderNonNullTreeAccess As Long = 0
        ' The legacy column is optional, and when it is absent the flag stays 0. When it is
        ' present it must be exactly 0 or 1; a null or a value such as 2 rejects the row rather
        ' than falling back to 0.
        If row.Table.Columns.Contains("__SilaLegacyWorkOrderNonNullTree") Then
            Dim legacyBit As Long
            If row.IsNull("__SilaLegacyWorkOrderNonNullTree") OrElse
               Not Long.TryParse(Convert.ToString(row("__SilaLegacyWorkOrderNonNullTree"), System.Globalization.CultureInfo.InvariantCulture),
                                  Globalization.NumberStyles.Integer,
                                  System.Globalization.CultureInfo.InvariantCulture,
                                  legacyBit) OrElse
               (legacyBit <> 0 AndAlso legacyBit <> 1) Then
                Return False
            End If
            legacyWorkOrderNonNullTreeAccess = legacyBit
            ' A bit of 1 also needs a parseable, non-negative TreeID, which agrees with the query
            ' producing 1 only for a non-null TreeID. A row that claims 1 with no TreeID is
            ' rejected.
            If legacyBit = 1 Then
                Dim legacyTreeID As Long
                If Not row.Table.Columns.Contains("TreeID") OrElse row.IsNull("TreeID") OrElse
                   Not Long.TryParse(Convert.ToString(row("TreeID"), System.Globalization.CultureInfo.InvariantCulture),
                                      Globalization.NumberStyles.Integer,
                                      System.Globalization.CultureInfo.InvariantCulture,
                                      legacyTreeID) OrElse
                   legacyTreeID < 0 Then
                    Return False
                End If
            End If
        End If
        ' In the initializer the first = assigns and the second compares, so the Long bit becomes
        ' True only when it equals 1.
        context = New VelratoPermissionContext With {
            .ResourceKey = definition.ResourceKey,
            .OwnerUserNo = saveUser,
            .LegacyWorkOrderNonNullTreeAccess = legacyWorkOrderNonNullTreeAccess = 1}
        Return True
    End Function
End Class

''' <summary>
''' Builds the permission context for printing a saved invoice from its loaded row.
''' It binds the invoice heading, owner and store only.
''' </summary>
Public NotInheritable Class SilaInvoicePrintRecordContext
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The mapping is crossed by name: the row's DocumentType is compared with expectedSheetID and
    ''' stored as SheetID, while __SilaInvoiceType is compared with expectedDocumentType and selects
    ''' the Print permission key.
    ''' </summary>
    Public Shared Function TryCreate(row As DataRow,
                                     expectedInvoiceID As Long,
                                     expectedSheetID As Long,
                                     expectedDocumentType As Long,
                                     ByRef context As VelratoPermissionContext) As Boolean
        context = Nothing
        ' expectedDocumentType has no range check here; it only has to equal the row's invoice
        ' type.
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse
           expectedInvoiceID <= 0 OrElse expectedSheetID <= 0 Then Return False

        Dim invoiceID As Long
        Dim documentType As Long
        Dim invoiceType As Long
        Dim owner As Long
        ' Every required column goes through ReadInteger, so a missing, null or unparseable column
        ' returns False before any equality check runs. A SaveUser of 0 is accepted.
        If Not ReadInteger(row, "FatoraID", invoiceID) OrElse
           Not ReadInteger(row, "DocumentType", documentType) OrElse
           Not ReadInteger(row, "__SilaInvoiceType", invoiceType) OrElse
           Not ReadInteger(row, "SaveUser", owner) OrElse
           invoiceID <> expectedInvoiceID OrElse documentType <> expectedSheetID OrElse
           invoiceType <> expectedDocumentType OrElse owner < 0 Then Return False

        ' The permission key comes from the invoice type, so each invoice type needs its own Print
        ' definition in the catalog, or creation fails.
        Dim definition = SilaPermissionCatalog.Find(
            SilaPermissionCatalog.DocumentPermissionKey(invoiceType, "Print"))
        If definition Is Nothing Then Return False

        context = New VelratoPermissionContext With {
            .ResourceKey = definition.ResourceKey,
            .OwnerUserNo = owner,
            .SheetID = documentType
        }
        ' StoreID is optional. When it is absent or null, the context keeps no store. When it is
        ' present but unparseable or negative, the half-built context is cleared, so a caller
        ' never receives a context missing a store the row actually carried.
        If row.Table.Columns.Contains("StoreID") AndAlso Not row.IsNull("StoreID") Then
            Dim storeID As Long
            If Not ReadInteger(row, "StoreID", storeID) OrElse storeID < 0 Then
                context = Nothing
                Return False
            End If
            context.StoreID = storeID
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the column exists, is not null, and its invariant text parses as an
    ''' integer. The checks run in that order, so a missing column is never indexed.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow,
                                        column As String,
                                        ByRef value As Long) As Boolean
        Return row.Table.Columns.Contains(column) AndAlso
               Not row.IsNull(column) AndAlso
               Long.TryParse(Convert.ToString(row(column), System.Globalization.CultureInfo.InvariantCulture),
                             Globalization.NumberStyles.Integer,
                             System.Globalization.CultureInfo.InvariantCulture,
                             value)
    End Function
End Class

''' <summary>
''' Frozen role payload consumed by admin dialog evaluation. Role-history and legacy rows
''' retain their group number, primary flag and legacy compatibility answer.
''' </summary>
Public NotInheritable Class SilaRoleResourceInput
    Public Property GroupNo As Long
    Public Property IsPrimary As Boolean
    ''' <summary>
    ''' Every string-keyed collection here uses OrdinalIgnoreCase, so "Workorders.Order.Edit" and
    ''' "workorders.order.edit" address the same entry.
    ''' </summary>
    Public Property GrantedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property ReviewedResources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property ScopeByResource As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
    Public Property AssignedBooks As New HashSet(Of Long)
    ''' <summary>
    ''' The nullable result lets a caller tell "no legacy answer" (Nothing) apart from an explicit
    ''' False.
    ''' </summary>
    Public Property LegacyAllowed As Func(Of String, Boolean?)
    Public Property LegacyShowAllDocuments As Boolean
    ''' <summary>
    ''' Marks a role whose direct grants and resource scopes in the frozen
    ''' payload were persisted under enforced grant authority. The flag is
    ''' supplied by the frozen payload rather than inferred here.
    ''' </summary>
    Public Property EnforcedGrantAuthority As Boolean
    ''' <summary>
    ''' Only the outer lookup ignores case; the comparer of each inner dictionary is whatever the
    ''' code that fills it chooses.
    ''' </summary>
    Public Property FrozenCompat As New Dictionary(Of String, Dictionary(Of String, Boolean))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Provides, for the native admin dialog, the historical role-ceiling
    ''' capacity of the current actor for a target's legacy permission key.
    ''' Returning Nothing means no native capacity was proven.
    ''' </summary>
    Public Property NativeLegacyCapacity As Func(Of VelratoPermissionDefinition, Boolean, Boolean?)

    ''' <summary>
    ''' Legacy screen keys that this role's admin screen selected or declined
    ''' for replacement in the single-screen UI.
    ''' </summary>
    Public Property ReplacementKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Frozen action-contract version per definition for role-history.
    ''' </summary>
    Public Property ActionContractVersions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
End Class

''' <summary>Result of evaluating one resource against the assigned roles.</summary>
Public NotInheritable Class SilaRoleResourceDecision
    Public Property PermissionKey As String = String.Empty
    Public Property Allowed As Boolean
    Public Property ExecuteAllowed As Boolean
    ''' <summary>
    ''' A newly created decision denies: Allowed and ExecuteAllowed start False and the scope starts
    ''' at Own, until an evaluator sets them.
    ''' </summary>
    Public Property DataScope As SilaPermissionDataScope = SilaPermissionDataScope.Own
    Public Property QualifyingGroupNo As Long
    Public Property Reason As String = String.Empty
    Public Property CheckedGroupNos As New List(Of Long)
End Class

''' <summary>Persistence-free predicate for one role bound to a concrete acting user.</summary>
Public NotInheritable Class SilaResourceScopeBranch
    ''' <summary>
    ''' The branch owns a private copy of the books, so later changes to the caller's sequence do
    ''' not affect it, and duplicate book ids collapse into one entry.
    ''' </summary>
    Private ReadOnly assignedBookSet As New HashSet(Of Long)

    ''' <summary>
    ''' The public constructor always passes False for the legacy flag; only code inside the
    ''' assembly can build a branch with it set.
    ''' </summary>
    Public Sub New(groupNo As Long, isPrimary As Boolean, ownRowsOnly As Boolean, books As IEnumerable(Of Long))
        Me.New(groupNo, isPrimary, ownRowsOnly, books, False)
    End Sub

    Friend Sub New(groupNo As Long, isPrimary As Boolean, ownRowsOnly As Boolean, books As IEnumerable(Of Long),
                   legacyWorkOrderNonNullTree As Boolean)
        Me.LegacyWorkOrderNonNullTree = legacyWorkOrderNonNullTree
        Me.GroupNo = groupNo
        Me.IsPrimary = isPrimary
        Me.OwnRowsOnly = ownRowsOnly
        ' A Nothing book list leaves the set empty, so ContainsBook returns False for every sheet.
        If books IsNot Nothing Then
            For Each book In books
                assignedBookSet.Add(book)
            Next
        End If
    End Sub

    Public ReadOnly Property GroupNo As Long
    Public ReadOnly Property IsPrimary As Boolean
    Public ReadOnly Property OwnRowsOnly As Boolean
    Friend ReadOnly Property LegacyWorkOrderNonNullTree As Boolean
    ''' <summary>
    ''' Each read returns a fresh copy, so callers cannot change the branch's set, and every call
    ''' allocates a new one.
    ''' </summary>
    Public ReadOnly Property AssignedBooks As IReadOnlyCollection(Of Long)
        Get
            Return New HashSet(Of Long)(assignedBookSet)
        End Get
    End Property

    Friend Function ContainsBook(sheetID As Long) As Boolean
        Return assignedBookSet.Contains(sheetID)
    End Function
End Class

''' <summary>
''' Acting-user row predicate built from the assigned role branches.
''' </summary>
Public NotInheritable Class SilaResourceScopePredicate
    ''' <summary>
    ''' The failure, unrestricted and bound-user state can be changed only through Friend members,
    ''' so code outside the assembly can read a predicate but not alter it.
    ''' </summary>
    Private ReadOnly branchList As New List(Of SilaResourceScopeBranch)
    Private boundUserFieldValue As Long
    Private failedFieldValue As Boolean
    Private failureReasonFieldValue As String = String.Empty
    Private unrestrictedFieldValue As Boolean

    Public ReadOnly Property BoundUserNo As Long
        Get
            Return boundUserFieldValue
        End Get
    End Property

    ''' <summary>
    ''' Until this is called the bound user is 0, and MatchesRow rejects every viewer except 0.
    ''' </summary>
    Friend Sub SetBoundUser(userNo As Long)
        boundUserFieldValue = userNo
    End Sub

    Public ReadOnly Property Branches As IReadOnlyList(Of SilaResourceScopeBranch)
        Get
            Return branchList.AsReadOnly()
        End Get
    End Property

    Public Property Failed As Boolean
        Get
            Return failedFieldValue
        End Get
        Friend Set(value As Boolean)
            failedFieldValue = value
        End Set
    End Property

    Public Property FailureReason As String
        Get
            Return failureReasonFieldValue
        End Get
        Friend Set(value As String)
            failureReasonFieldValue = value
        End Set
    End Property

    Public Property Unrestricted As Boolean
        Get
            Return unrestrictedFieldValue
        End Get
        Friend Set(value As Boolean)
            unrestrictedFieldValue = value
        End Set
    End Property

    ''' <summary>True when at least one assigned role exposes other users' document rows.</summary>
    Public ReadOnly Property SeesOtherUsersDocuments As Boolean
        Get
            ' Returns False when there are no branches.
            Return branchList.Any(Function(branch) Not branch.OwnRowsOnly)
        End Get
    End Property

    ''' <summary>
    ''' True when every assigned branch is own-row-only.
    ''' </summary>
    Public ReadOnly Property SeesOnlyOwn As Boolean
        Get
            ' The Count check is needed because All returns True on an empty list; without it a
            ' predicate with no roles would report that it sees only its own rows.
            Return branchList.Count > 0 AndAlso branchList.All(Function(branch) branch.OwnRowsOnly)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new union set on each read from each branch's copy, so changing the result does not
    ''' touch the branches.
    ''' </summary>
    Public ReadOnly Property AssignedBooks As HashSet(Of Long)
        Get
            Dim result As New HashSet(Of Long)
            For Each branch In branchList
                result.UnionWith(branch.AssignedBooks)
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property QualifyingGroupNos As List(Of Long)
        Get
            Dim result As New List(Of Long)
            For Each branch In branchList
                ' Keeps the order in which branches were added and drops repeated group numbers.
                ' For example, branches for groups 4, 7 and 4 give [4, 7].
                If Not result.Contains(branch.GroupNo) Then result.Add(branch.GroupNo)
            Next
            Return result
        End Get
    End Property

    Friend Sub AddBranch(branch As SilaResourceScopeBranch)
        ' Nothing is ignored, so the branch list never holds a null entry.
        If branch IsNot Nothing Then branchList.Add(branch)
    End Sub

    ''' <summary>
    ''' Checks run in this order: viewer binding, then the failure flag and row validity, then
    ''' Unrestricted. A failed predicate or a sheet of 0 is therefore denied even when the predicate
    ''' is unrestricted.
    ''' </summary>
    Public Function MatchesRow(viewerUserNo As Long, ownerUserNo As Long, sheetID As Long) As Boolean
        If viewerUserNo <> BoundUserNo Then Return False
        If Failed OrElse sheetID <= 0 OrElse ownerUserNo < 0 Then Return False
        If Unrestricted Then Return True
        If branchList.Count = 0 Then Return False

        ' The first branch that holds the sheet and is either not own-only or owned by the viewer
        ' grants access. Example with viewer 10 bound as 10, branch A with books {3} own-only and
        ' branch B with books {5} not own-only: owner 11 on sheet 3 gives False, and owner 11 on
        ' sheet 5 gives True.
        For Each branch In branchList
            If branch.ContainsBook(sheetID) Then
                If Not branch.OwnRowsOnly OrElse ownerUserNo = viewerUserNo Then Return True
            End If
        Next
        Return False
    End Function
End Class

''' <summary>
''' Persistence-free admin evidence subject consumed by the product PermissionService.
''' The application adapter owns database reads.
''' </summary>
Public NotInheritable Class SilaPermissionSubjectEvidence
    Public Property UserNo As Long
    Public Property CompanyValid As Boolean
    Public Property Roles As New List(Of SilaRoleResourceInput)
    ''' <summary>
    ''' Overrides are keyed case-insensitively, like the role collections, so keys from both sources
    ''' line up.
    ''' </summary>
    Public Property UserOverrides As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Resources that remain own-row-only for the user after overrides.
    ''' </summary>
    Public Property UserOwnOnlyResources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property LoadFailed As Boolean
    Public Property StoreUnavailable As Boolean
    Public Property EnforcementReady As Boolean
    ''' <summary>Captured enforcement gate.</summary>
    Public Property EnforcementEnabled As Boolean = True
    ''' <summary>
    ''' These gates start True, while LoadFailed, StoreUnavailable and EnforcementReady start False.
    ''' An object built without setting them reports allowed gates, not loaded and not ready.
    ''' </summary>
    Public Property AvailabilityAllowed As Boolean = True
    Public Property LicenceAllowed As Boolean = True
    ''' <summary>Captured legacy role answer; the model stays persistence- and UI-free.</summary>
    Public Property LegacySubjectFallback As Func(Of VelratoPermissionDefinition, Boolean)
    ''' <summary>Per-(user, resource) proof for the gradual prior-true migration.</summary>
    Public Property PriorPolicyEvidence As VelratoPriorPolicyEvidence
End Class

''' <summary>
''' Role definition history facts keyed by group number.
''' </summary>
Public NotInheritable Class SilaPriorPolicyRoleFacts
    ''' <summary>
    ''' The nullable facts keep "unknown" (Nothing) separate from a recorded False.
    ''' </summary>
    Public Property GroupNo As Long
    Public Property PriorHasAnyGrantOrScopeRow As Boolean?
    Public Property HistoricalScreenAudit As Boolean?
End Class
