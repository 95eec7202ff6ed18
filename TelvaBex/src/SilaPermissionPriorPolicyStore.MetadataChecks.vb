Imports System.Data.SqlClient
Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore
    ' The metadata rows of the seeded table, parsed and keyed as IndexPrefix & storage key (the
    ' form RequireRecord looks up). Ordinary scope rows are passed over; a row Parse refuses
    ' throws, and so does a repeated key.
    Private Shared Function IndexMetadata(scopes As DataTable) As Dictionary(Of String, SilaPermissionPriorMetadata)
        Dim index As New Dictionary(Of String, SilaPermissionPriorMetadata)(StringComparer.Ordinal)
        If Not HasColumns(scopes, "PrincipalType", "PrincipalID", "ResourceKey", "ProfileVersion", "LegacyCompat") Then Return index
        For Each row As DataRow In scopes.Rows
            Dim resourceKey = Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)
            If Not SilaPermissionPriorPolicy.IsMetadataKey(resourceKey) Then Continue For
            Dim principalType = Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture)
            Dim principalID = Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture)
            index.Add(IndexPrefix(principalType, principalID) & resourceKey,
                      SilaPermissionPriorPolicy.Parse(resourceKey, Convert.ToString(row("LegacyCompat"), CultureInfo.InvariantCulture),
                                                      principalType, principalID, Convert.ToInt32(row("ProfileVersion"), CultureInfo.InvariantCulture)))
        Next
        Return index
    End Function

    ' A decision record is a role's FK record (the kind that carries key, origin and cmd) bound
    ' to the given role instance.
    Private Shared Function IsDecisionRecord(record As SilaPermissionPriorMetadata, roleInstance As String) As Boolean
        Return record.Kind = "FK" AndAlso record.PrincipalType = 1 AndAlso record.Fields("r") = roleInstance
    End Function

    ' A row's number or text by column name: an empty cell reads as 0 or "", a missing column
    ' throws, so no check is made on a value that was not read.
    Private Shared Function ReadLong(row As DataRow, column As String) As Long
        Return If(row.IsNull(column), 0L, Convert.ToInt64(row(column), CultureInfo.InvariantCulture))
    End Function

    Private Shared Function ReadText(row As DataRow, column As String) As String
        Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column), CultureInfo.InvariantCulture))
    End Function

    ' The read-only check that the stored protocol is complete: the native schema, metadata that
    ' parses, the company records, a head record for every role (only scopeGroupNo's when it is
    ' positive) and, for a company-wide check, for every user, each bound to the company instance.
    ' Returns "" when it holds, otherwise the refusal code. onFailure is handed the missing record's
    ' kind (for example "UH") as the message when a record is missing, else the exception itself.
    Private Shared Function VerifyReadOnlyCore(connection As SqlConnection, transaction As SqlTransaction, onFailure As Action(Of Exception), scopeGroupNo As Long) As String
        Try
            If Not NativeSchemaReady(connection, transaction) Then Throw Invalid("SCHEMA_PENDING")
            Dim records = IndexMetadata(ReadTable(connection, transaction, SeededTable))
            Dim company = RequireRecord(records, 1, 0, SilaPermissionPriorPolicy.StorageKey("CO"))
            Dim heads As New List(Of SilaPermissionPriorMetadata) From {RequireRecord(records, 1, 0, SilaPermissionPriorPolicy.StorageKey("CG"))}
            For Each role In NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo").Where(Function(pair) scopeGroupNo <= 0 OrElse pair.Key = scopeGroupNo)
                heads.Add(RequireRecord(records, 1, role.Key, SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, role.Value.ToString("N"))))
            Next
            If scopeGroupNo <= 0 Then
                For Each user As KeyValuePair(Of Long, Guid) In NativeIdentities(ReadTable(connection, transaction, "TblUser"), "UserNo")
                    heads.Add(RequireRecord(records, 2, user.Key, SilaPermissionPriorPolicy.StorageKey("UH", String.Empty, user.Value.ToString("N"))))
                Next
            End If
            If heads.Any(Function(head) head.Fields("c") <> company.Fields("c")) Then Throw Invalid("COMPANY_BINDING")
            Return String.Empty
        Catch ex As InvalidOperationException
            If onFailure IsNot Nothing Then onFailure(If(ex.Data.Contains("SilaMissingMetadataKind"), New InvalidOperationException(CStr(ex.Data("SilaMissingMetadataKind"))), ex))
            Return ex.Message
        End Try
    End Function

    ' The permission key of a role's FK decision row, lower-cased as it is stored; "" for any other
    ' row or a payload that does not parse, so such rows always stay in a fingerprint.
    Private Shared Function EncodeRow(row As DataRow) As String
        If SilaPermissionPriorPolicy.Kind(row) <> "FK" OrElse row.IsNull("LegacyCompat") Then Return String.Empty
        Try
            Return SilaPermissionPriorPolicy.Parse(ReadText(row, "ResourceKey"), ReadText(row, "LegacyCompat"), CInt(ReadLong(row, "PrincipalType")), ReadLong(row, "PrincipalID"), CInt(ReadLong(row, "ProfileVersion"))).Fields("key")
        Catch ex As InvalidOperationException
            Return String.Empty
        End Try
    End Function

    ' Reviewed resources written without an action-contract intent. A plain write cannot show that
    ' it keeps an adopted contract's meaning, so a resource that already carries a contract (an AC
    ' record for this role instance) is refused.
    Private Shared Sub GuardUnqualifiedActionContractWrite(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, resources As IEnumerable(Of String), expected As SilaPermissionRoleEditStamp)
        RequireTransaction(connection, transaction)
        If expected Is Nothing Then Throw Invalid("ACTION_CONTRACT_EDIT_STAMP")
        Dim indexed = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim instance = expected.RoleInstance.ToString("N")
        For Each resource In If(resources, Enumerable.Empty(Of String)()).ToArray()
            SilaPermissionPriorPolicy.RequireOrdinaryResource(resource)
            If indexed.ContainsKey(IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("AC", resource.Trim().ToLowerInvariant(), instance)) Then Throw Invalid("ACTION_CONTRACT_REVIEW_REQUIRED")
        Next
    End Sub
End Class
