''' <summary>
''' Provides the desktop entry points for the CRM module. It checks license, role and permission
''' flags before opening CRM forms, and builds SilaCrmService instances wired with callbacks back
''' into this class. It also guards account and document access with SQL checks against the current
''' database. DemandPermission is the shared gate; DemandAccount, DemandDocument and OpenDocument
''' add row-level scope checks before reaching it. Open also queues a background statement, once per
''' connection string per process, that can drop a schema extended property on the web view. Shared
''' state is the WebCrmChecked set plus the ambient user, connection and row values read from OBJ,
''' UserDr, TreeDr and ProgDr.
''' </summary>
Public NotInheritable Class SilaCrmDesktop
    ''' <summary>
    ''' Connection strings whose web view refresh has already been queued. TryAdd lets only the
    ''' first caller per distinct string queue it for the process lifetime, even when Open runs
    ''' concurrently. Only the keys matter here.
    ''' </summary>
    Shared ReadOnly WebCrmChecked As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Byte)
    ''' <summary>
    ''' Drops the SilaWebContractSha256 extended property from the sila_web schema only when four
    ''' conditions hold: the v1_crm_items view exists, dbo.TblCrmActivity exists, the view
    ''' definition contains WHERE 1=0, and the property is present. Otherwise the statement does
    ''' nothing, so repeated runs change nothing after the first drop.
    ''' </summary>
    Friend Const WebCrmRefreshSql As String = "IF OBJECT_ID(N'sila_web.v1_crm_items',N'V') IS NOT NULL AND OBJECT_ID(N'dbo.TblCrmActivity',N'U') IS NOT NULL AND OBJECT_DEFINITION(OBJECT_ID(N'sila_web.v1_crm_items')) LIKE N'%WHERE 1=0%' AND EXISTS(SELECT 1 FROM sys.extended_properties WHERE class=3 AND major_id=SCHEMA_ID(N'sila_web') AND name=N'SilaWebContractSha256') EXEC sys.sp_dropextendedproperty @name=N'SilaWebContractSha256',@level0type=N'SCHEMA',@level0name=N'sila_web';"
    Public Shared Sub DemandAccount(ByVal id As Long)
        ' Non-positive ids pass without any check, so a caller using this as a gate must reject
        ' zero itself.
        If id <= 0 Then Return
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            Dim costID As Long = 0
            ' A cost filter applies only when the program row has ShowTreeAsTreeCost equal to 1
            ' and the user row has a TreeCostID column. Otherwise costID stays 0, which the query
            ' below treats as no filter.
            If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("ShowTreeAsTreeCost") AndAlso OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1 AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") Then costID = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
            ' Parent expressions are built for alias t and alias child, so both queries follow
            ' whichever parent link SilaAccountCardMembership reports for this connection.
            Dim cardMembershipAvailable = SilaAccountCardMembership.IsAvailable(c, Nothing), parentExpression = SilaAccountCardMembership.ParentExpression(cardMembershipAvailable, "t"), childParentExpression = SilaAccountCardMembership.ParentExpression(cardMembershipAvailable, "child")
            ' Requires exactly one row: the account exists, is not deleted or hidden, matches the
            ' cost filter (or is shown in all), and has no child account. Only leaf accounts pass.
            ' Example: a group account with one child gives count 0 and throws.
            If Convert.ToInt32(SilaCrmService.Scalar(c, Nothing, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@id AND ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)<>1 AND (@cost=0 OR t.TreeCostID=@cost OR t.ChShowInAllTreeCost=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE " & childParentExpression & "=t.TreeID)", "@id", id, "@cost", costID)) <> 1 Then Throw New UnauthorizedAccessException("الحساب غير متاح أو ليس حسابًا فرعيًا ضمن نطاقك")
            ' The recursive CTE walks upward from the account through its parents, collecting the
            ' account and every ancestor. MAXRECURSION 100 caps the depth, and a deeper chain
            ' makes the query raise an error rather than return partial rows.
            Dim visibleCards = SilaCrmService.Table(c, Nothing, ";WITH parents AS(SELECT t.TreeID," & parentExpression & " AS ParentID FROM dbo.TblTree t WHERE t.TreeID=@id UNION ALL SELECT t.TreeID," & parentExpression & " FROM dbo.TblTree t JOIN parents p ON p.ParentID=t.TreeID) SELECT TreeID FROM parents OPTION(MAXRECURSION 100)", "@id", id)
            ' Categories are checked in this fixed order, and the first whose root is among the
            ' ancestors decides the permission. An account under several roots is therefore judged
            ' by the earliest one listed.
            For Each item As String In {"Customer", "Supplier", "Employee", "Masrof", "Khazena", "Bank", "Mandob", "OtherMaden", "OtherDaen"}
                If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_" & item) Then
                    Dim root As Long = CLng(OBJ.ToDec(TreeDr("TreeID_" & item), Nothing))
                    ' Example: if TreeID_Supplier is 40 and 40 is an ancestor of the account,
                    ' BarSupplier is demanded and the method returns without the BarTree check.
                    If root > 0 AndAlso visibleCards.AsEnumerable.Any(Function(r) CLng(r("TreeID")) = root) Then DemandPermission("Bar" & item) : Return
                End If
            Next
            ' Accounts under none of the configured roots fall back to the general BarTree
            ' permission.
            DemandPermission("BarTree")
        End Using
    End Sub
    ''' <summary>
    ''' Builds the caption as number, dash and name after running the full DemandAccount check. An
    ''' id of zero or less yields an empty string.
    ''' </summary>
    Public Shared Function AccountCaption(ByVal id As Long) As String
        If id <= 0 Then Return ""
        DemandAccount(id)
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            ' COL_LENGTH returns NULL when TblTree has no TreeNumDoted column, so the dotted
            ' number is used only when the column exists and is non-empty. Example: TreeNumDoted
            ' '1.2.5' gives '1.2.5 — name', while an empty value falls back to the TreeID text.
            Dim numberExpression = If(IsDBNull(SilaCrmService.Scalar(c, Nothing, "SELECT COL_LENGTH('dbo.TblTree','TreeNumDoted')")), "CONVERT(nvarchar(100),TreeID)", "COALESCE(NULLIF(TreeNumDoted,N''),CONVERT(nvarchar(100),TreeID))")
            ' In SQL a NULL TreeName makes the whole concatenated caption NULL.
            Return Convert.ToString(SilaCrmService.Scalar(c, Nothing, "SELECT " & numberExpression & "+N' — '+TreeName FROM dbo.TblTree WHERE TreeID=@id", "@id", id))
        End Using
    End Function
    ''' <summary>
    ''' Returns the account id chosen or created. Any positive result is re-checked with
    ''' DemandAccount, so an account outside the user's scope raises instead of being returned.
    ''' </summary>
    Public Shared Function ChooseAccount(ByVal owner As Form, ByVal name As String, ByVal create As Boolean) As Long
        Dim id As Long
        If create Then
            ' Creation is handed to FrmSearchTree together with the given name.
            id = FrmSearchTree.CreateAccount(owner, name)
        Else
            Using f As New FrmSearchTree
                ' The picker is limited to leaf accounts, matching the leaf rule in DemandAccount,
                ' and opens with the name as its search text.
                f.ChildOnly = True : f.RequireLeafAccount = True : f.InitialSearchText = name
                ' The customer root from TreeDr decides which card roots the picker offers.
                Dim tree As Long = CLng(OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing)) : f.UseCardRoots(FrmSearchTree.CardRootMatch.ParentOrThirdLevel, tree)
                ' Non-zero users get per-category root restrictions; user 0 skips this block and
                ' keeps only the customer-root setup.
                If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> 0 Then
                    Dim categoryRoots As New List(Of Long)
                    For Each item As String In {"Customer", "Supplier", "Employee", "Masrof", "Khazena", "Bank", "Mandob", "OtherMaden", "OtherDaen"}
                        ' Only categories the user may create accounts for add their root.
                        ' Distinct below removes roots shared by several categories.
                        If TreeDr.Table.Columns.Contains("TreeID_" & item) AndAlso FrmSearchTree.CanCreateAccountType("Bar" & item) Then
                            Dim cardRoot = CLng(OBJ.ToDec(TreeDr("TreeID_" & item), Nothing))
                            If cardRoot > 0 Then categoryRoots.Add(cardRoot)
                        End If
                    Next
                    f.UseCardCategoryPermissions(categoryRoots.Distinct.ToArray)
                End If
                ' Limits rows to accounts whose TreeID_3 or direct parent is the customer root.
                ' tree is a Long, so its text is digits only.
                f.SQLConditional = "WHERE (a.TreeID_3=" & tree.ToString & " OR a.TreeParentID=" & tree.ToString & ")"
                ' Unlike DemandAccount, the cost id is set here whenever the column exists,
                ' whatever ShowTreeAsTreeCost holds.
                If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") Then f.SelectedTreeCostID = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
                ' ShowDialog blocks until the picker closes, so TreeID is read after the user's
                ' choice.
                f.ShowDialog(owner) : id = f.TreeID
            End Using
        End If
        If id > 0 Then DemandAccount(id)
        Return id
    End Function
    ''' <summary>
    ''' Captures the connection string and user number at creation. The lambda throws if either
    ''' later differs, so a service built before a user or database switch can detect it when it
    ''' runs that check. The other delegates give the service this class's amount, document,
    ''' license, setup and account checks.
    ''' </summary>
    Public Shared Function CreateService() As SilaCrmService
        Dim expectedConnection As String = OBJ.SQLconn.ConnectionString, expectedUser As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Return New SilaCrmService(expectedConnection, expectedUser, Sub()
                                                                        ' Ordinal comparison means any textual change in the
                                                                        ' connection string, even letter case, counts as a
                                                                        ' different database.
                                                                        If expectedUser <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse Not String.Equals(expectedConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Throw New UnauthorizedAccessException("تغير المستخدم أو قاعدة البيانات؛ افتح CRM مجددًا")
                                                                    End Sub, AddressOf VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts, AddressOf DemandDocument, AddressOf HasLicense, AddressOf CanManageSetup, AddressOf DemandAccount)
    End Function
    Public Shared Function Available() As Boolean
        ' A negative user number blocks CRM outright. The license and role checks run only after
        ' that, in this order.
        Return VelratoWorkspaceAuthorizationService.CurrentUserNumber() >= 0 AndAlso HasLicense() AndAlso RoleAllowsCrm()
    End Function
    Private Shared Function RoleAllowsCrm() As Boolean
        ' User 0 bypasses the role flag, as it does in DemandPermission and CanManageSetup.
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then Return True
        ' Permissive by default: a missing user row, a missing BarCRM column or a NULL value
        ' allows CRM. Only an explicit 0 denies it.
        Return UserDr Is Nothing OrElse Not UserDr.Table.Columns.Contains("BarCRM") OrElse IsDBNull(UserDr("BarCRM")) OrElse Convert.ToInt64(UserDr("BarCRM")) <> 0
    End Function
    Public Shared Function HasLicense() As Boolean
        ' Passes False as the second argument, whereas DemandPermission passes True.
        Return VelratoModuleAccessService.PermissionLicenseAllowed("BarCRM", False)
    End Function
    Public Shared Function CanManageSetup() As Boolean
        ' User 0 may always manage setup and negative users never may. Others need their group to
        ' have a nonzero BarSecurity.
        Dim user = VelratoWorkspaceAuthorizationService.CurrentUserNumber() : If user = 0 Then Return True
        If user < 0 Then Return False
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            ' The count must be exactly 1, so more than one matching TblSecurity row for the group
            ' also returns False.
            Return Convert.ToInt32(SilaCrmService.Scalar(c, Nothing, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(s.BarSecurity,0)<>0", "@u", user)) = 1
        End Using
    End Function
    Public Shared Sub Open(ByVal owner As Form)
        ' Any failure, including access denials raised by the service checks, is shown in the
        ' error dialog rather than propagated.
        Try
            If Not Available() Then Return
            ' EnsureReadyForUse and GetAccess run before any form is built, so their failures
            ' surface here. The web view refresh runs on a pool thread once per connection string
            ' and does not delay opening. The local copy gives the task the connection string as
            ' it was when queued.
            Dim service = CreateService() : service.EnsureReadyForUse() : service.GetAccess() : Dim connection = OBJ.SQLconn.ConnectionString : If WebCrmChecked.TryAdd(connection, 0) Then System.Threading.Tasks.Task.Run(Sub() RefreshWebCrmViewIfNeeded(connection))
            ' Inside the main window the workspace hosts CRM; any other owner gets a standalone
            ' modeless FrmCrmToday.
            If TypeOf owner Is FrmMain Then
                DirectCast(owner, FrmMain).OpenCrmWorkspace(service)
            Else
                Dim f As New FrmCrmToday(service) : f.Show(owner)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "SilaCrmDesktop.Open", owner, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. Only SqlException is caught and traced with its error number; other
    ''' exception types end up in the task, which Open does not await.
    ''' </summary>
    Friend Shared Sub RefreshWebCrmViewIfNeeded(connectionString As String)
        Try
            Using c As New Data.SqlClient.SqlConnection(connectionString)
                c.Open()
                ' The 15 second timeout bounds how long the background statement can hold a
                ' connection.
                Using command As New Data.SqlClient.SqlCommand(WebCrmRefreshSql, c) With {.CommandTimeout = 15}
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Data.SqlClient.SqlException
            Trace.WriteLine("CRM web view refresh skipped: " & ex.Number.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same gating order as Open without the web view refresh, then shows the deals
    ''' form modeless and centered on the owner.
    ''' </summary>
    Public Shared Sub OpenDeals(ByVal owner As Form)
        Try
            If Not Available() Then Return
            Dim service = CreateService() : service.EnsureReadyForUse() : service.GetAccess()
            Dim f As Form = New FrmCrmDeals(service) : VelratoFormPlacement.CenterOnOwner(f, owner, False) : f.Show(owner)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "SilaCrmDesktop.OpenDeals", owner, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same gating order as OpenDeals, for the cases form.
    ''' </summary>
    Public Shared Sub OpenCases(ByVal owner As Form)
        Try
            If Not Available() Then Return
            Dim service = CreateService() : service.EnsureReadyForUse() : service.GetAccess()
            Dim f As Form = New FrmCrmCases(service) : VelratoFormPlacement.CenterOnOwner(f, owner, False) : f.Show(owner)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "SilaCrmDesktop.OpenCases", owner, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the caller's existing service, so its captured user and connection apply. Only managers
    ''' go on, and the modal dialog is disposed when closed.
    ''' </summary>
    Public Shared Sub OpenSettings(ByVal owner As Form, ByVal s As SilaCrmService)
        Try
            If Not s.GetAccess().IsManager Then Throw New UnauthorizedAccessException("إعدادات علاقات العملاء لمدير الفريق")
            Using f As New FrmCrmSettings(s) : f.ShowDialog(owner) : End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "SilaCrmDesktop.OpenSettings", owner, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' The license is checked first for every user, including 0; after that user 0 passes. Any
    ''' other user needs a non-NULL, nonzero user-row column named exactly after the permission.
    ''' Unlike RoleAllowsCrm, a missing column or NULL denies. Example: DemandPermission("BarBank")
    ''' throws when BarBank is 0 or DBNull.
    ''' </summary>
    Public Shared Sub DemandPermission(ByVal permission As String)
        If Not VelratoModuleAccessService.PermissionLicenseAllowed(permission, True) Then Throw New UnauthorizedAccessException("الميزة غير متاحة في الترخيص")
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then Return
        If UserDr Is Nothing OrElse Not UserDr.Table.Columns.Contains(permission) OrElse IsDBNull(UserDr(permission)) OrElse Convert.ToInt64(UserDr(permission)) = 0 Then Throw New UnauthorizedAccessException("لا تملك صلاحية المستند الأصلي")
    End Sub
    ''' <summary>
    ''' Maps a sheet's base DocumentType to the permission that governs it. Any other base type
    ''' throws, so DemandDocument rejects documents of unsupported types.
    ''' </summary>
    Private Shared Function DocumentPermission(ByVal baseType As Integer) As String
        Select Case baseType
            Case 5 : Return "BarFatoraTempPay"
            Case 1 : Return "BarFatoraPay"
            Case 17 : Return "BarFatoraGarmetraPayNo"
            Case Else : Throw New UnauthorizedAccessException("نوع المستند غير مدعوم في رابط CRM")
        End Select
    End Function
    ''' <summary>
    ''' documentType is the sheet id stored in TblFatora.DocumentType; the joined TblSheet row
    ''' supplies the base type that picks the permission.
    ''' </summary>
    Public Shared Sub DemandDocument(ByVal documentType As Integer, ByVal documentId As Long)
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            ' The related-invoice access filter is appended to the WHERE clause, so documents
            ' outside the user's data scope return no row.
            Dim t = SilaCrmService.Table(c, Nothing, "SELECT s.DocumentType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@id AND f.DocumentType=@type AND ISNULL(f.Del,0)<>1" & VelratoSalesWorkspaceDataService.RelatedInvoiceAccessFilter("f"), "@id", documentId, "@type", documentType)
            ' Missing, deleted, mismatched-type and filtered-out documents all throw the same
            ' error.
            If t.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("المستند خارج نطاق بياناتك أو غير متاح")
            DemandPermission(DocumentPermission(CInt(t.Rows(0)(0))))
        End Using
    End Sub
    ''' <summary>
    ''' Resolves the party for a record: the record itself when kind is Party, otherwise through its
    ''' PartyId. It then lists up to 500 of that party account's newest documents of the base types
    ''' the user may open.
    ''' </summary>
    Public Shared Function DocumentChoices(ByVal s As SilaCrmService, ByVal kind As String, ByVal id As Long) As Data.DataTable
        Dim r = s.Read(kind, id), pr = If(kind = "Party", r, s.Read("Party", CLng(r("PartyId"))))
        If IsDBNull(pr("TreeID")) Then Throw New InvalidOperationException("اربط حساب العميل في بطاقته أولًا")
        Dim allowed As New List(Of Integer)
        ' Each base type is probed through DemandPermission, and a license or permission denial
        ' just excludes that type. Example: a user with only BarFatoraPay gets allowed = {1}.
        For Each baseType As Integer In {1, 5, 17}
            Try : DemandPermission(DocumentPermission(baseType)) : allowed.Add(baseType)
            Catch ex As UnauthorizedAccessException
            End Try
        Next
        ' With no allowed types the IN list would be empty, so the method throws first.
        If allowed.Count = 0 Then Throw New UnauthorizedAccessException("لا تملك صلاحية مستندات البيع")
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            ' allowed holds only integers from the fixed list, so the IN clause becomes text such
            ' as 1,5,17.
            Return SilaCrmService.Table(c, Nothing, "SELECT TOP(500) f.FatoraID AS DocumentId,f.DocumentType,s.SheetName AS Caption,f.DocumentDate FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.TreeID=@tree AND ISNULL(f.Del,0)<>1 AND s.DocumentType IN(" & String.Join(",", allowed) & ")" & VelratoSalesWorkspaceDataService.RelatedInvoiceAccessFilter("f") & " ORDER BY f.DocumentDate DESC", "@tree", CLng(pr("TreeID")))
        End Using
    End Function
    ''' <summary>
    ''' Returns ID and Name choices for an editor field, or Nothing for an unknown field. partyId
    ''' narrows the deal and case lists and is ignored for other fields.
    ''' </summary>
    Public Shared Function ReferenceData(ByVal s As SilaCrmService, ByVal field As String, ByVal partyId As Long) As Data.DataTable
        Select Case field
            Case "PartyId" : Return s.List("Party", 0L, False, "")
            Case "DealId" : Return s.List("Deal", partyId, False, "")
            Case "CaseId" : Return s.List("Case", partyId, False, "")
            Case "OwnerUser"
                Dim u = s.Users(), t As New Data.DataTable : t.Columns.Add("ID", GetType(Long)) : t.Columns.Add("Name", GetType(String))
                ' The extra leading owner entry with ID 0 appears only when the current user is 0.
                If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then t.Rows.Add(0L, "مسؤول سيلا")
                For Each r As Data.DataRow In u.Rows : t.Rows.Add(CLng(r("UserNo")), CStr(r("UserName"))) : Next
                Return t
            Case "TreeID", "CurrencyId"
                ' Only the account list requires BarCustomer; currencies need no extra permission.
                If field = "TreeID" Then DemandPermission("BarCustomer")
                Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
                    If field = "CurrencyId" Then Return SilaCrmService.Table(c, Nothing, "SELECT CurrID AS ID,CurrName AS Name FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1")
                    Dim customerRoot = CLng(OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing)), costID As Long = 0
                    ' Uses the same cost-filter rule as DemandAccount.
                    If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("ShowTreeAsTreeCost") AndAlso OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1 AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") Then costID = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
                    Dim cardMembershipAvailable = SilaAccountCardMembership.IsAvailable(c, Nothing), parentExpression = SilaAccountCardMembership.ParentExpression(cardMembershipAvailable, "t"), childParentExpression = SilaAccountCardMembership.ParentExpression(cardMembershipAvailable, "child")
                    ' Walks downward from the customer root through its children, then keeps
                    ' visible, in-scope leaf accounts sorted by name. The root is part of the walk
                    ' but drops out unless it has no children. MAXRECURSION 100 caps the depth.
                    Return SilaCrmService.Table(c, Nothing, ";WITH customers AS(SELECT TreeID FROM dbo.TblTree WHERE TreeID=@root UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN customers p ON p.TreeID=" & parentExpression & ") SELECT t.TreeID AS ID,t.TreeName AS Name FROM dbo.TblTree t JOIN customers v ON v.TreeID=t.TreeID WHERE ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)<>1 AND (@cost=0 OR t.TreeCostID=@cost OR t.ChShowInAllTreeCost=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE " & childParentExpression & "=t.TreeID) ORDER BY t.TreeName OPTION(MAXRECURSION 100)", "@root", customerRoot, "@cost", costID)
                End Using
        End Select
        ' Maps lookup-backed fields to their Kind value in the shared Lookup list.
        Dim m As New Dictionary(Of String, String) From {{"StageId", "Stage"}, {"TagId", "DealTag"}, {"SourceId", "Source"}, {"ActivityTypeId", "Activity"}, {"CategoryId", "Category"}, {"TeamId", "Team"}}
        If Not m.ContainsKey(field) Then Return Nothing
        ' Filters the single Lookup list in memory by Kind and sorts it by SortOrder. The Kind
        ' text comes from the fixed map, so each field's filter is constant.
        Dim l = s.List("Lookup", 0L, False, ""), t2 = (New Data.DataView(l) With {.RowFilter = "Kind='" & m(field) & "'", .Sort = "SortOrder ASC"}).ToTable()
        If field = "TeamId" AndAlso VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then
            ' For user 0 a team with ID 0 is inserted at the top, matching the extra owner entry.
            Dim r = t2.NewRow() : r("ID") = 0L : r("Name") = "إدارة سيلا" : t2.Rows.InsertAt(r, 0)
        End If
        Return t2
    End Function
    Public Shared Sub NewQuotation(ByVal owner As Form, ByVal s As SilaCrmService, ByVal dealId As Long)
        ' Requires BarFatoraTempPay plus amount visibility in both the service and the workspace,
        ' and a party linked to an account, before opening a form of type 5.
        DemandPermission("BarFatoraTempPay")
        If Not s.GetAccess().CanAmounts OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Throw New UnauthorizedAccessException("إنشاء العرض يحتاج صلاحية المبالغ والمستند الأصلي")
        Dim d = s.Read("Deal", dealId), pr = s.Read("Party", CLng(d("PartyId")))
        If IsDBNull(pr("TreeID")) Then Throw New InvalidOperationException("اربط العميل بحسابه في بطاقة العميل أولًا؛ يمكنك إنشاء الحساب من بطاقات سيلا")
        Dim f As New FrmFatora With {.FormType_Number = 5, .Text = "عرض سعر — " & CStr(d("Name"))}
        ' Links the deal as soon as the header is saved. A failure here is reported but leaves the
        ' form open.
        AddHandler f.CrmHeaderSaved, Sub(sheetId, savedId)
                                         Try
                                             s.LinkDocument("Deal", dealId, sheetId, savedId, "عرض سعر " & CStr(savedId))
                                         Catch ex As Exception
                                             FrmVelratoErrorDetails.ShowFailureWithSeverity("حُفظ رأس المستند. تعذر ربطه بالفرصة.", ex, "SilaCrmDesktop.NewQuotation", owner, "حُفظ رأس المستند. تعذر ربطه بالفرصة: " & ex.Message, MessageBoxIcon.Error, "")
                                         End Try
                                     End Sub
        ' The party's account is written into the form when it is first shown.
        AddHandler f.Shown, Sub() f.TreeID.Text = CStr(pr("TreeID"))
        AddHandler f.FormClosed, Sub()
                                     Try
                                         Dim savedId As Long
                                         ' On close the link is tried again whenever the form
                                         ' holds a positive saved id, so a saved document is still
                                         ' linked if the header event did not fire.
                                         If Long.TryParse(f.FatoraID.Text, savedId) AndAlso savedId > 0 Then s.LinkDocument("Deal", dealId, CInt(f.DocumentType_Sheet), savedId, "عرض سعر " & CStr(savedId))
                                     Catch ex As Exception
                                         FrmVelratoErrorDetails.ShowFailureWithSeverity("حفظ المستند مستقل. تعذر ربطه بالفرصة. استخدم ربط مستند من بطاقة الفرصة.", ex, "SilaCrmDesktop.NewQuotation", owner, "حفظ المستند مستقل. تعذر ربطه بالفرصة: " & ex.Message & Environment.NewLine & "استخدم ربط مستند من بطاقة الفرصة.", MessageBoxIcon.Error, "")
                                     End Try
                                 End Sub
        ' Modeless: the method returns at once and linking happens later in the handlers.
        f.Show(owner)
    End Sub
    ''' <summary>
    ''' Maps each CRM record kind to a fixed integer archive type; any other kind throws
    ''' ArgumentException.
    ''' </summary>
    Public Shared Function ArchiveType(ByVal kind As String) As Integer
        Select Case kind
            Case "Party" : Return 91001
            Case "Deal" : Return 91002
            Case "Activity" : Return 91003
            Case "Case" : Return 91004
            Case Else : Throw New ArgumentException()
        End Select
    End Function
    ''' <summary>
    ''' Returns per-currency balances of the record's party account. It returns an empty table with
    ''' no columns when amounts are hidden, BarTreeHaraka is denied, or the party has no linked
    ''' account.
    ''' </summary>
    Public Shared Function FinancialSummary(ByVal s As SilaCrmService, ByVal kind As String, ByVal id As Long) As Data.DataTable
        Dim empty As New Data.DataTable
        If Not s.GetAccess().CanAmounts OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return empty
        Try
            DemandPermission("BarTreeHaraka")
        Catch ex As UnauthorizedAccessException
            Return empty
        End Try
        Dim d = s.Read(kind, id), pr = If(kind = "Party", d, s.Read("Party", CLng(d("PartyId")))) : If IsDBNull(pr("TreeID")) Then Return empty
        Dim costId As Long = 0
        ' The user's TreeCostID filters rows whenever the column exists, without the
        ' ShowTreeAsTreeCost condition; 0 means all rows.
        If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") Then costId = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
        Using c As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString) : c.Open()
            ' The LEFT JOIN keeps balances whose currency has no TblCurrency row, with a NULL
            ' name. Example: rows of 100 and -30 in currency 1 sum to one row with Balance 70.
            Return SilaCrmService.Table(c, Nothing, "SELECT r.CurrID,c.CurrName,SUM(r.TreeCurrMelsavel) AS Balance FROM dbo.TblTreeMelsavel r LEFT JOIN dbo.TblCurrency c ON c.CurrID=r.CurrID WHERE r.TreeID=@tree AND (@cost=0 OR r.TreeCostID=@cost) GROUP BY r.CurrID,c.CurrName", "@tree", CLng(pr("TreeID")), "@cost", costId)
        End Using
    End Function
    ''' <summary>
    ''' Opens a document linked to a CRM record, which may sit in another database on the same
    ''' server. Local documents open in the regular FrmFatora; others open in a read-only two-tab
    ''' viewer.
    ''' </summary>
    Public Shared Sub OpenDocument(ByVal owner As Form, ByVal s As SilaCrmService, ByVal kind As String, ByVal id As Long, ByVal linkId As Long)
        ' SingleOrDefault gives Nothing for an unknown link id and throws if two links share the
        ' id.
        Dim r = s.Documents(kind, id).AsEnumerable.SingleOrDefault(Function(x) CLng(x("ID")) = linkId)
        If r Is Nothing OrElse Not CBool(r("Available")) Then Throw New InvalidOperationException("المستند غير متاح؛ المرجع محفوظ للتوثيق")
        ' The link's DatabaseName replaces only the catalog of the current connection string.
        ' caller keeps the original catalog for the comparison below.
        Dim b As New Data.SqlClient.SqlConnectionStringBuilder(OBJ.SQLconn.ConnectionString), caller = b.InitialCatalog : b.InitialCatalog = CStr(r("DatabaseName")) : Dim typ = CInt(r("DocumentType")), documentId = CLng(r("DocumentId"))
        Using c As New Data.SqlClient.SqlConnection(b.ConnectionString) : c.Open()
            ' The sheet's base type is read in the target database and mapped as in
            ' DocumentPermission. Unsupported types throw, pointing the user to the original
            ' screens.
            Dim type = Convert.ToInt32(SilaCrmService.Scalar(c, Nothing, "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@id", "@id", typ))
            Dim permission As String
            Select Case type
                Case 5 : permission = "BarFatoraTempPay"
                Case 1 : permission = "BarFatoraPay"
                Case 17 : permission = "BarFatoraGarmetraPayNo"
                Case Else : Throw New InvalidOperationException("افتح هذا النوع من شاشة مستنداته الأصلية في سيلا")
            End Select
            DemandPermission(permission)
            If Not s.GetAccess().CanAmounts OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Throw New UnauthorizedAccessException("عرض المستند المالي يحتاج صلاحية المبالغ")
            ' For the same catalog, compared case-insensitively, the full DemandDocument scope
            ' check runs and then the regular form opens.
            If String.Equals(caller, b.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then
                DemandDocument(typ, documentId)
                Dim f As New FrmFatora With {.FormType_Number = type, .DocumentType_Sheet = typ, .SelectedFatoraID = documentId, .Text = CStr(r("Caption"))}
                f.Show(owner) : Return
            End If
            Dim user = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' For another database, non-zero users also need their group to hold this sheet in
            ' TblGroupAndSheet of the current database.
            If user <> 0 Then
                Using silaConnection As New Data.SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                    silaConnection.Open()
                    If Convert.ToInt32(SilaCrmService.Scalar(silaConnection, Nothing, "SELECT COUNT(*) FROM dbo.TblGroupAndSheet WHERE SheetID=@sheet AND GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user)", "@sheet", typ, "@user", user)) = 0 Then Throw New UnauthorizedAccessException("صلاحية المستند غير متاحة في قاعدة العمل الحالية")
                End Using
            End If
            ' The header row is read from the target database with the same access filter, and
            ' exactly one row is required.
            Dim h = SilaCrmService.Table(c, Nothing, "SELECT f.FatoraID,f.DocumentType,f.DocumentDate,f.TreeID,f.CurrID,f.CurrFatoraTotal FROM dbo.TblFatora f WHERE f.FatoraID=@id AND f.DocumentType=@type AND ISNULL(f.Del,0)<>1" & VelratoSalesWorkspaceDataService.RelatedInvoiceAccessFilter("f"), "@id", documentId, "@type", typ)
            If h.Rows.Count <> 1 Then Throw New InvalidOperationException("المستند غير موجود في الأرشيف المحدد")
            Using f As New DevExpress.XtraEditors.XtraForm With {.Text = "مستند مؤرشف — " & b.InitialCatalog, .Size = New Drawing.Size(1000, 600), .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True, .StartPosition = FormStartPosition.CenterParent}
                ' Item lines are loaded through the same target connection.
                Dim t As New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill}, i = SilaCrmService.Table(c, Nothing, "SELECT ItemID,FatoraKmia,CurrSar FROM dbo.TblFatoraHaraka WHERE FatoraID=@id AND DocumentType=@type", "@id", documentId, "@type", typ)
                ' Builds one read-only grid tab per table, header first, then items.
                For Each ds In {h, i}
                    Dim page As New DevExpress.XtraTab.XtraTabPage With {.Text = If(ds Is h, "المستند", "البنود")}, g As New DevExpress.XtraGrid.GridControl With {.Dock = DockStyle.Fill}, v As New DevExpress.XtraGrid.Views.Grid.GridView
                    v.OptionsBehavior.Editable = False : g.MainView = v : g.ViewCollection.Add(v) : g.DataSource = ds : v.PopulateColumns() : FrmCrmEditor.FormatGrid(v, Nothing) : page.Controls.Add(g) : t.TabPages.Add(page)
                Next
                ' Modal; the Using block disposes the viewer once it closes.
                f.Controls.Add(t) : f.ShowDialog(owner)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Builds an outbox attachment from a file of at most 20 MB (20*1024*1024 = 20971520 bytes).
    ''' The whole file is read into memory, hashed, and given a MIME type from its extension.
    ''' </summary>
    Public Shared Function MakeAttachment(ByVal path As String) As SilaWhatsAppOutboxAttachment
        ' A missing or oversized file throws before any bytes are read.
        Dim f As New IO.FileInfo(path) : If Not f.Exists OrElse f.Length > 20L * 1024L * 1024L Then Throw New ArgumentException("المرفق غير متاح أو يتجاوز 20 ميغابايت")
        Dim b = IO.File.ReadAllBytes(path), hash As String
        Using sha = System.Security.Cryptography.SHA256.Create()
            ' BitConverter gives pairs like 'AB-CD', so removing the dashes and lowering the case
            ' yields 64 lowercase hex characters.
            hash = BitConverter.ToString(sha.ComputeHash(b)).Replace("-", "").ToLowerInvariant()
        End Using
        ' Only .pdf, .png, .jpg and .jpeg are recognised; any other extension becomes
        ' application/octet-stream.
        Dim e = f.Extension.ToLowerInvariant(), mime = If(e = ".pdf", "application/pdf", If(e = ".png", "image/png", If(e = ".jpg" OrElse e = ".jpeg", "image/jpeg", "application/octet-stream")))
        ' Only image MIME types become Image; PDF and unrecognised files become Document.
        ' SafeFileName is the file name without its directory.
        Return New SilaWhatsAppOutboxAttachment With {.AttachmentKind = If(mime.StartsWith("image/"), "Image", "Document"), .SafeFileName = f.Name, .MimeType = mime, .TemporaryBytes = b, .SizeBytes = b.Length, .Sha256 = hash}
    End Function
End Class
