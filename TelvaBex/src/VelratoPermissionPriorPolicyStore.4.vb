' Checks, inside a caller-supplied transaction, that each requested role-key change already
' appears in both stored forms. For each key, the role-scoped metadata record must carry the
' expected bits and company instance. The group's permission rows must match the granted value.
' The first key that fails raises a prefixed InvalidOperationException.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore
    Friend Shared Sub VerifyRoleKeyOnlyChanges(
        connection As SqlConnection,
        transaction As SqlTransaction,
        groupNo As Long,
        changes As IDictionary(Of String, Boolean),
        expected As SilaPermissionRoleEditStamp)

        ' A null or empty change set returns before any stamp check or table read.
        If changes Is Nothing OrElse changes.Count = 0 Then Return

        ' This runs before either table is read.
        AssertRoleEditStamp(connection, transaction, groupNo, expected)
        Dim metadata = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim permissions = ReadTable(connection, transaction, "TblSecurityPermission")

        For Each change In changes
            Dim permission = RequireRecord(
metadata,
1,
groupNo,
SilaPermissionPriorPolicy.StorageKey("RK", change.Key, expected.RoleInstance.ToString("N")))

            ' The group must match exactly, but the resource key is compared ignoring case.
            Dim changed = permissions.AsEnumerable().Where(Function(r) Convert.ToInt64(r("PrincipalID"), Globalization.CultureInfo.InvariantCulture) = groupNo AndAlso
StringComparer.OrdinalIgnoreCase.Equals(Convert.ToString(r("ResourceKey"), Globalization.CultureInfo.InvariantCulture), change.Key)).ToArray()
            If permission.Fields("d0") = Bit(change.Value) AndAlso
permission.Fields("d1") = Bit(change.Value) then

                ' For a grant (True), exactly one row with non-null, true IsAllowed must exist;
                ' for a revoke (False), zero rows must exist, and short-circuiting keeps
                ' changed(0) from being indexed.
                if permission.Fields("c") = expected.CompanyInstance.ToString("N") AndAlso
changed.Length = If(change.Value, 1, 0) AndAlso
(Not change.Value OrElse Not changed(0).IsNull("IsAllowed") AndAlso Convert.ToBoolean(changed(0)("IsAllowed"), Globalization.CultureInfo.InvariantCulture)) Then
Continue For
End If

            End If
            ' Reached when the bits, company or rows disagree for this key.
            Throw Invalid("KEY_ONLY_RESULT_CHANGED")
        Next
    End Sub

    Private Shared Sub RequireTransaction(connection As SqlConnection, transaction As SqlTransaction)
        ' The connection must be open and own a Serializable transaction.
        If connection Is Nothing OrElse transaction Is Nothing OrElse
           connection.State <> ConnectionState.Open OrElse
           Not Object.ReferenceEquals(transaction.Connection, connection) OrElse
           transaction.IsolationLevel <> IsolationLevel.Serializable Then Throw Invalid("SERIALIZABLE_OWNER_REQUIRED")
    End Sub
    Private Shared Function Invalid(code As String) As InvalidOperationException
        Return New InvalidOperationException("PERMISSION_PRIOR_" & code)
    End Function

End Class
