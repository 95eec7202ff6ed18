' Handles account-card and item-card requests from the web API inside a caller-supplied connection
' and transaction. It loads the settings row that applies to the caller's group, checks the
' caller's permissions and document-classification level, and validates the JSON body field by
' field. Account cards are created through SilaAccountEntryService or updated in place by a
' dynamically built UPDATE. Each failed check throws SilaWebRejection with a code and the
' offending field path. The WITH(UPDLOCK,HOLDLOCK) reads keep the checked rows locked until the
' caller's transaction ends, so every call here must share one transaction.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Picks the card kind for a new account under an existing parent. Without chart permission,
    ''' the caller must hold the permission of at least one kind from the second AccountKinds
    ''' lookup, and of at least one kind in the first list. The "customer" kind is preferred over
    ''' the first remaining kind. An empty list can only reach the fallback when the caller has
    ''' chart permission, and it yields a chart kind with an empty RootColumn.
    ''' </summary>
    Private Shared Function NewCardParentKind(c As SqlConnection, tx As SqlTransaction, user As WebUser, parentId As Integer, field As String) As CardKind
        Dim kinds As List(Of CardKind) = AccountKinds(c, tx, parentId, True, False, False)
        If Not user.Can(ChartPermission) Then
            If Not AccountKinds(c, tx, parentId, True, True, False).Any(Function(k) user.Can(k.Permission)) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", field)
            kinds = kinds.Where(Function(k) user.Can(k.Permission)).ToList()
            If kinds.Count = 0 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", field)
        End If
        Dim kind As CardKind = If(kinds.FirstOrDefault(Function(k) k.Key = "customer"), kinds.FirstOrDefault())
        If kind Is Nothing Then kind = New CardKind With {.Key = "chart", .RootColumn = "", .Permission = ChartPermission}
        Return kind
    End Function

    ''' <summary>
    ''' Settings rows for group 0 act as company defaults. With user.GroupNo 3 and rows for groups 3
    ''' and 0, the group-3 row sorts first. With GroupNo 0 every row ranks 1, so the lowest IDNumber
    ''' wins. The returned row has already been changed by InheritCompanyClassification.
    ''' </summary>
    Private Shared Function ProgRow(c As SqlConnection, tx As SqlTransaction, user As WebUser) As DataRow
        Dim prog As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber", "@g", user.GroupNo)
        If prog.Rows.Count = 0 Then Throw New InvalidOperationException("WEB_SETTINGS_MISSING")
        InheritCompanyClassification(c, tx, prog.Rows(0), user)
        Return prog.Rows(0)
    End Function

    ''' <summary>
    ''' Does nothing on settings tables that lack the classification column. A group-specific row
    ''' first takes the company row's classification setting, or Nothing when no group-0 row exists.
    ''' Every row then goes through ApplyWebRestriction.
    ''' </summary>
    Private Shared Sub InheritCompanyClassification(c As SqlConnection, tx As SqlTransaction, selected As DataRow, user As WebUser)
        If Not selected.Table.Columns.Contains("DocumentClassificationEnabled") Then Return
        If NumberOf(selected, "ProgGroupNo") <> 0D Then
            Using company As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
                SilaDocumentClassification.ApplyCompanySetting(selected, If(company.Rows.Count > 0, company.Rows(0), Nothing))
            End Using
        End If
        ApplyWebRestriction(selected, user)
    End Sub

    ''' <summary>
    ''' Short-circuits, so the engine is only queried when labels are enabled.
    ''' </summary>
    Friend Shared Function ClassificationEngaged(c As SqlConnection, tx As SqlTransaction) As Boolean
        Return SilaDocumentClassification.LabelEnabled() AndAlso SilaDocumentClassificationEngine.IsEngaged(c, tx)
    End Function

    ''' <summary>
    ''' A document classified above the caller's clearance is rejected as not found rather than as
    ''' forbidden. Headers that are null, lack the column or hold DBNull pass unchecked.
    ''' </summary>
    Private Shared Sub DemandClassifiedLevel(user As WebUser, header As DataRow)
        If SilaDocumentClassification.LabelEnabled() AndAlso header IsNot Nothing AndAlso header.Table.Columns.Contains("DocumentClassification") AndAlso Not IsDBNull(header("DocumentClassification")) AndAlso CByte(SilaDocumentClassification.Parse(header("DocumentClassification"))) > CByte(SilaDocumentClassification.Clearance(Function(p) user.Can(p))) Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
    End Sub

    ''' <summary>
    ''' A missing user or subject counts as restricted, as does any clearance below 2.
    ''' </summary>
    Friend Shared Function ClassificationRestricted(user As WebUser) As Boolean
        Return user Is Nothing OrElse user.Subject Is Nothing OrElse CByte(SilaDocumentClassification.Clearance(Function(p) user.Can(p))) < 2
    End Function

    ''' <summary>
    ''' Clears DocumentClassificationEnabled on the in-memory row for callers who are not
    ''' restricted. Callers see the row after this change, so ProgRow's result differs per user.
    ''' </summary>
    Friend Shared Sub ApplyWebRestriction(selected As DataRow, user As WebUser)
        If selected IsNot Nothing AndAlso user IsNot Nothing AndAlso SilaDocumentClassification.IsEnabled(selected) AndAlso Not ClassificationRestricted(user) Then selected("DocumentClassificationEnabled") = False
    End Sub

    ''' <summary>
    ''' Returns "" for an absent column or DBNull. Other values are converted with the invariant
    ''' culture and trimmed.
    ''' </summary>
    Private Shared Function TextOf(row As DataRow, column As String) As String
        Return If(row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)), Convert.ToString(row(column), CultureInfo.InvariantCulture).Trim(), "")
    End Function

    ''' <summary>
    ''' A CurrID of 0 or below, for example 0 on an empty setting, falls back to currency 1.
    ''' </summary>
    Private Shared Function SystemCurrency(prog As DataRow) As Integer
        Dim currencyId As Integer = Convert.ToInt32(NumberOf(prog, "CurrID"))
        Return If(currencyId > 0, currencyId, 1)
    End Function

    ''' <summary>
    ''' Exactly one row must match: the user must exist and belong to a security group whose
    ''' ChEditHaraka flag is nonzero. Otherwise the request is denied against the given field.
    ''' </summary>
    Private Shared Sub RequireRecordEdit(c As SqlConnection, tx As SqlTransaction, user As WebUser, field As String)
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(g.ChEditHaraka,0)<>0", "@u", user.UserNo)) <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", field)
    End Sub

    ''' <summary>
    ''' Only a real JSON boolean is accepted. A string "true", the number 1 or an absent key are all
    ''' rejected as an invalid envelope.
    ''' </summary>
    Private Shared Function Bool(j As JObject, name As String, field As String) As Boolean
        Dim token As JToken = j(name)
        If token Is Nothing OrElse token.Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Return token.Value(Of Boolean)()
    End Function

    ''' <summary>
    ''' Group links are allowed only on customer accounts, and only for holders of the
    ''' customer-group permission. A positive id must name exactly one undeleted group, while 0
    ''' skips the existence check, which lets UpdateAccountCard clear a link.
    ''' </summary>
    Private Shared Sub RequireCustomerGroup(c As SqlConnection, tx As SqlTransaction, user As WebUser, isCustomer As Boolean, groupId As Integer)
        If Not isCustomer Then Throw New SilaWebRejection("WEB_CUSTOMER_GROUP_UNAVAILABLE", "customer_group_id")
        Demand(user, "accountcards.customergroups.access", "customer_group_id")
        If groupId > 0 AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblCustomerGroup WHERE CustomerGroupID=@g AND ISNULL(Del,0)<>1", "@g", groupId)) <> 1 Then Throw New SilaWebRejection("WEB_CUSTOMER_GROUP_UNAVAILABLE", "customer_group_id")
    End Sub

    ''' <summary>
    ''' The "offline" key is accepted only when a request row is passed. The kind comes from the
    ''' parent account when parent_id is positive, and from account_kind otherwise.
    ''' </summary>
    Private Shared Function SaveAccountCard(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, Optional request As DataRow = Nothing) As Outcome
        Dim fields() As String = New String() {"version", "client_time", "account_kind", "name", "mobile", "country_code", "address", "note", "currency_id", "cost_center_id", "customer_group_id", "parent_id"}
        Allow(body, "", If(request IsNot Nothing, fields.Concat(New String() {"offline"}).ToArray(), fields))
        Dim parent As Integer = Id(body, "parent_id", "parent_id", False)
        Dim kind As CardKind
        If parent > 0 Then
            ' The parent must be a single row that is neither deleted nor hidden.
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@p AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)=0", "@p", parent) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "parent_id")
            kind = NewCardParentKind(c, tx, user, parent, "parent_id")
        Else
            kind = CardKindOf(Text(body, "account_kind", 20, "account_kind"))
            ' Either the kind's own permission or chart permission is enough.
            If Not user.Can(kind.Permission) AndAlso Not user.Can(ChartPermission) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "account_kind")
        End If
        ' OfflineOf may still return Nothing, so a request row alone does not make the save
        ' offline.
        Dim capture As OfflineCapture = If(request Is Nothing, Nothing, OfflineOf(body))
        If capture IsNot Nothing Then
            ' The capture is stamped on the request before the duplicate check. A replayed capture
            ' returns the earlier outcome and no second account is created.
            StampOffline(c, tx, request, capture)
            Dim duplicate As Outcome = OfflineDuplicate(c, tx, request, capture, "account", 0)
            If duplicate IsNot Nothing Then Return duplicate
        End If
        Dim committed As Outcome = SaveAccountCardCore(c, tx, user, body, kind, parent)
        If capture IsNot Nothing Then
            ' For offline saves the result JSON is replaced by the capture's JSON plus an empty
            ' "review" array. The rest of the committed outcome is kept.
            Dim result As JObject = OfflineJson(capture)
            result.Add("review", New JArray())
            committed.ResultJson = result.ToString(Formatting.None)
        End If
        Return committed
    End Function

    ''' <summary>
    ''' Creates the account under the explicit parent, or under the kind's root from CardRoot. When
    ''' SaveWebAccount reports an existing account, that account is returned as "existing" only if
    ''' it is a visible leaf the caller may see. In that case no group link is written.
    ''' </summary>
    Private Shared Function SaveAccountCardCore(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, kind As CardKind, Optional parentId As Integer = 0) As Outcome
        Dim root As Integer = If(parentId > 0, parentId, CardRoot(c, tx, kind))
        Dim name As String = Text(body, "name", ImportMaxDocumentRows, "name")
        If name = "" Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_REQUIRED", "name")
        Dim prog As DataRow = ProgRow(c, tx, user)
        Dim currencyId As Integer = Id(body, "currency_id", "currency_id", False)
        ' An explicit currency is validated by Currency. Otherwise the settings currency is used,
        ' defaulting to 1.
        If currencyId > 0 Then Currency(c, tx, currencyId, False) Else currencyId = SystemCurrency(prog)
        Dim cost As Integer = user.TreeCostID
        Dim requestedCost As Integer = Id(body, "cost_center_id", "cost_center_id", False)
        ' The caller's own cost center needs no extra permission. A different, positive one needs
        ' the change-cost-center permission and must exist undeleted.
        If requestedCost > 0 AndAlso requestedCost <> cost Then
            Demand(user, "accounting.changecostcenter.access", "cost_center_id")
            If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1", "@t", requestedCost)) <> 1 Then Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", "cost_center_id")
            cost = requestedCost
        End If
        Dim customerGroup As Integer = Id(body, "customer_group_id", "customer_group_id", False)
        ' The group is validated before the account is saved but linked only after a successful
        ' create.
        If customerGroup > 0 Then RequireCustomerGroup(c, tx, user, kind.Key = "customer", customerGroup)
        ' NumberingMode comes from the settings row's TreeType.
        Dim registration As SilaAccountCreateResult = SilaAccountEntryService.SaveWebAccount(c, tx, New SilaWebAccountDraft With {.ParentTreeId = root, .AccountName = name, .MobileNo = Text(body, "mobile", 20, "mobile"), .CountryCode = Text(body, "country_code", 10, "country_code"), .Address = Text(body, "address", 500, "address"), .Note = Text(body, "note", 500, "note"), .CurrencyId = currencyId, .CostCenterId = cost, .NumberingMode = Convert.ToInt64(NumberOf(prog, "TreeType"))}, user.UserNo)
        If Not registration.Created Then
            ' Rows(0) assumes the id returned by SaveWebAccount exists in TblTree.
            Dim existing As DataRow = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(t.HideTree,0) HideTree,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)<>1) THEN 1 ELSE 0 END HasChildren FROM dbo.TblTree t WHERE t.TreeID=@t", "@t", registration.TreeId).Rows(0)
            ' A match that has live children is a group account, so the name is reported as taken
            ' rather than returned.
            If Convert.ToInt32(existing("HasChildren")) <> 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_TAKEN", "name")
            If Convert.ToInt64(existing("HideTree")) <> 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_EXISTS_HIDDEN", "name")
            If Not user.Can(ChartPermission) AndAlso Not AccountKinds(c, tx, registration.TreeId, False, False, True).Any(Function(k) user.Can(k.Permission)) Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "name")
            Return New Outcome With {.SheetID = 0, .DocumentID = registration.TreeId, .DocumentNo = registration.TreeNum, .Posted = True, .ResultCode = "existing", .HistoryText = "طلب حساب موجود", .HistoryWasf = "الحساب [ " & registration.TreeNum & " - " & registration.TreeName & " ] موجود مسبقًا؛ لم يُنشأ من سيلا ويب"}
        End If
        If customerGroup > 0 Then VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblCustomerGroupTree(CustomerGroupID,TreeID) VALUES(@g,@t)", "@g", customerGroup, "@t", registration.TreeId)
        Return New Outcome With {.SheetID = 0, .DocumentID = registration.TreeId, .DocumentNo = registration.TreeNum, .Posted = True, .ResultCode = "created", .HistoryText = "إضافة حساب", .HistoryWasf = "إضافة الحساب [ " & registration.TreeNum & " - " & registration.TreeName & " ] من سيلا ويب"}
    End Function

    ''' <summary>
    ''' Updates only the keys sent. The account row stays locked from the first read until the
    ''' transaction ends, so the stamp check and the UPDATE see the same state.
    ''' </summary>
    Private Shared Function UpdateAccountCard(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "account_id", "edit_stamp", "name", "mobile", "country_code", "address", "note", "customer_group_id"})
        Dim account As Integer = Id(body, "account_id", "account_id", True)
        Dim info As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT t.TreeNum,t.TreeName,ISNULL(t.TreeParentID,0) ParentID,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)<>1) THEN 1 ELSE 0 END HasChildren FROM dbo.TblTree t WITH(UPDLOCK,HOLDLOCK) WHERE t.TreeID=@a AND ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)=0", "@a", account)
        If info.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
        Dim chart As Boolean = user.Can(ChartPermission)
        ' Without chart permission, accounts with live children cannot be edited.
        If Not chart AndAlso Convert.ToInt32(info.Rows(0)("HasChildren"), CultureInfo.InvariantCulture) <> 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
        Dim kinds As List(Of CardKind) = AccountKinds(c, tx, account, False, False, Not chart)
        If kinds.Count = 0 AndAlso Not chart Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "account_id")
        If Not user.Can(ChartPermission) AndAlso Not kinds.Any(Function(k) user.Can(k.Permission)) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "account_id")
        ' The record-edit group flag is checked in addition to the kind permission.
        RequireRecordEdit(c, tx, user, "account_id")
        Dim stamp As String = Text(body, "edit_stamp", 80, "edit_stamp")
        ' An empty stamp is always rejected. Otherwise it must match the current stamp from the
        ' sila_web function, ignoring case, or the edit is refused as stale.
        If stamp = "" OrElse Not String.Equals(stamp, Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT Stamp FROM sila_web.v1_core_account_stamp(@a)", "@a", account), CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase) Then Throw New SilaWebRejection("WEB_RECORD_CHANGED", "edit_stamp")

        ' Only fields present on the wire change; a column is cleared by an
        ' explicit empty string, never by omission.
        Dim sets As New List(Of String)()
        ' Parameters are flat name/value pairs handed to Exec, starting with the account id.
        Dim parameters As New List(Of Object) From {"@a", account}
        ' Holds the stored name so the history text stays correct when the name is not being
        ' changed.
        Dim name As String = Convert.ToString(info.Rows(0)("TreeName"), CultureInfo.InvariantCulture)
        If body("name") IsNot Nothing Then
            name = Text(body, "name", ImportMaxDocumentRows, "name")
            If name = "" Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_REQUIRED", "name")
            ' Siblings under the same parent may not share the name. The account itself and
            ' deleted rows are excluded, and stored names are trimmed before comparing.
            If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeParentID=@p AND TreeID<>@a AND ISNULL(Del,0)<>1 AND LTRIM(RTRIM(TreeName))=@n", "@p", info.Rows(0)("ParentID"), "@a", account, "@n", name)) > 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_TAKEN", "name")
            sets.Add("TreeName=@name")
            parameters.AddRange(New Object() {"@name", name})
        End If
        ' Each tuple is the JSON key, the TblTree column and the maximum length. Only these fixed
        ' column names are concatenated into the SQL.
        For Each item As Tuple(Of String, String, Integer) In New Tuple(Of String, String, Integer)() {Tuple.Create("mobile", "MobileNo", 20), Tuple.Create("country_code", "ContCode", 10), Tuple.Create("address", "TreeAddress", 500), Tuple.Create("note", "TreeNote", 500)}
            If body(item.Item1) IsNot Nothing Then
                Dim value As String = Text(body, item.Item1, item.Item3, item.Item1)
                ' Unlike the other fields, an empty country code is replaced by "+218" rather than
                ' cleared.
                If item.Item1 = "country_code" AndAlso value = "" Then value = "+218"
                sets.Add(item.Item2 & "=@" & item.Item2)
                parameters.AddRange(New Object() {"@" & item.Item2, value})
            End If
        Next
        ' A present key, even one holding JSON null, counts as a group change, and Id then
        ' requires a value.
        Dim groupChanged As Boolean = body("customer_group_id") IsNot Nothing
        Dim groupId As Integer = 0
        If groupChanged Then
            groupId = Id(body, "customer_group_id", "customer_group_id", True)
            RequireCustomerGroup(c, tx, user, kinds.Any(Function(k) k.Key = "customer"), groupId)
            ' Replacing the group deletes every existing link, so accounts already linked to more
            ' than one group are refused.
            If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblCustomerGroupTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID=@a", "@a", account)) > 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_GROUP_MULTIPLE", "customer_group_id")
        End If
        ' This check must run before the audit columns are added, because after that sets is never
        ' empty.
        If sets.Count = 0 AndAlso Not groupChanged Then Throw New SilaWebRejection("WEB_NOTHING_TO_UPDATE", "")

        ' Every successful update also stamps the editing user, today's date and the current time
        ' of day.
        sets.Add("EditUser=@u") : sets.Add("EditDate=@d") : sets.Add("EditTime=@tm")
        parameters.AddRange(New Object() {"@u", user.UserNo, "@d", Date.Today, "@tm", DateTime.Now.TimeOfDay})
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblTree SET " & String.Join(",", sets.ToArray()) & " WHERE TreeID=@a", parameters.ToArray())
        If groupChanged Then
            ' The group link is replaced by deleting all links and inserting the new one. A group
            ' id of 0 leaves the account with no link.
            VelratoStoreRepository.Exec(c, tx, "DELETE dbo.TblCustomerGroupTree WHERE TreeID=@a", "@a", account)
            If groupId > 0 Then VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblCustomerGroupTree(CustomerGroupID,TreeID) VALUES(@g,@a)", "@g", groupId, "@a", account)
        End If
        ' The number comes from the locked read. The name is the new one when it was changed.
        Dim number As String = Convert.ToString(info.Rows(0)("TreeNum"), CultureInfo.InvariantCulture)
        Return New Outcome With {.SheetID = 0, .DocumentID = account, .DocumentNo = number, .Posted = True, .ResultCode = "updated", .HistoryText = "تعديل حساب", .HistoryWasf = "تعديل بيانات الحساب [ " & number & " - " & name & " ] من سيلا ويب"}
    End Function

    ''' <summary>
    ''' Any of the three nonzero edition flags means item cards must be made on the desktop.
    ''' </summary>
    Private Shared Sub RequireStandardItemCard(prog As DataRow)
        If NumberOf(prog, "SystemEdit_Gartefen") <> 0D OrElse NumberOf(prog, "SystemEdit_Car") <> 0D OrElse NumberOf(prog, "SystemEdit_PelteZa") <> 0D Then Throw New SilaWebRejection("WEB_ITEM_CARD_IN_DESKTOP", "kind")
    End Sub

    ''' <summary>
    ''' Without a requested unit, restaurant mode (flag exactly 1) demands one for any nonzero item
    ''' type. Otherwise the configured default unit is used unless it is empty or "0", in which case
    ''' the fixed literal is used.
    ''' </summary>
    Private Shared Function CardDefaultUnit(prog As DataRow, requested As String, itemType As Integer) As String
        Dim unit As String = requested
        If unit = "" Then
            If NumberOf(prog, "SystemEdit_Resturant") = 1D AndAlso itemType <> 0 Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", "unit_name")
            Dim configured As String = TextOf(prog, "DefultUnity")
            unit = If(configured <> "" AndAlso configured <> "0", configured, "قطعة")
        End If
        Dim assistant As String = TextOf(prog, "HomeAssistantURL")
        ' When HomeAssistantURL is set to something other than "" or "0", any unit except the two
        ' literals on this line is forced to the first of them.
        If assistant <> "" AndAlso assistant <> "0" AndAlso unit <> "دقيقة" AndAlso unit <> "ساعة" Then unit = "دقيقة"
        Return unit
    End Function

    ''' <summary>
    ''' The seen set catches repeats within one request across every list that shares it. The
    ''' database check matches either barcode column and locks the range until the transaction ends.
    ''' </summary>
    Private Shared Function CardBarcode(c As SqlConnection, tx As SqlTransaction, value As String, path As String, seen As HashSet(Of String)) As String
        If value = "" Then Return ""
        If Not seen.Add(value) Then Throw New SilaWebRejection("WEB_BARCODE_DUPLICATE", path)
        If VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemBarcode=@b OR Alhozma=@b", "@b", value) IsNot Nothing Then Throw New SilaWebRejection("WEB_BARCODE_TAKEN", path)
        Return value
    End Function

    ''' <summary>
    ''' An absent or null key gives an empty list. Otherwise it must be an array of at most 10
    ''' non-empty trimmed strings no longer than ImportMaxColumns, and errors name the element, such
    ''' as "barcodes[2]".
    ''' </summary>
    Private Shared Function CardBarcodes(c As SqlConnection, tx As SqlTransaction, body As JObject, name As String, seen As HashSet(Of String)) As List(Of String)
        Dim result As New List(Of String)()
        Dim token As JToken = body(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return result
        Dim values As JArray = TryCast(token, JArray)
        If values Is Nothing OrElse values.Count > 10 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
        For i As Integer = 0 To values.Count - 1
            Dim path As String = name & "[" & i.ToString(CultureInfo.InvariantCulture) & "]"
            If values(i).Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path)
            Dim value As String = CStr(values(i)).Trim()
            If value = "" OrElse value.Length > ImportMaxColumns Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path)
            result.Add(CardBarcode(c, tx, value, path, seen))
        Next
        Return result
    End Function

End Class
