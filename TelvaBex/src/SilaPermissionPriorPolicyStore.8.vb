' Holds small match objects that each keep a few key values, such as a group number, user number,
' permission key or resource key set. Their predicate methods test a DataRow or a metadata record
' against those values, so callers can pass them as row filters. Most copy constructors copy only
' their own scalar or key fields. Linked objects such as Holder, UserMatch, Support, ResourceMatch
' and Scope are wired by the caller, forming chains like GroupAllowedMatch to ActionSupport to
' GroupResourceMatch to GroupScope. Single permission and resource keys compare with
' OrdinalIgnoreCase, while set lookups follow the set's own comparer; the inverted Outside and
' Other predicates select the complement.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    Partial Friend NotInheritable Class RoleKeyMatch
        ''' <summary>
        ''' Used by both checks below: compared with a row's GroupNo column and with a metadata
        ''' record's PrincipalID.
        ''' </summary>
        Public GroupNo As Long
        Public RoleInstance As String

        ''' <summary>
        ''' Convert.ToInt64 on a DBNull GroupNo throws InvalidCastException rather than returning
        ''' False, so the column must be filled on every row tested.
        ''' </summary>
        Friend Function IsGroupRow(item As DataRow) As Boolean
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = GroupNo
        End Function

        ''' <summary>
        ''' Kind and the "r" field are compared with VB's = operator, not OrdinalIgnoreCase, so
        ''' their case rule follows the project's Option Compare setting. All three tests must hold;
        ''' a record of another kind is rejected before Fields is read.
        ''' </summary>
        Friend Function IsRoleKeyRecord(item As SilaPermissionPriorMetadata) As Boolean
            Return item.Kind = "RK" AndAlso item.PrincipalID = GroupNo AndAlso item.Fields("r") = RoleInstance
        End Function
    End Class

    ''' <summary>
    ''' The copy takes only PrincipalID. FullKeyFilter stays Nothing on the new instance and must be set separately.
    ''' </summary>
    Friend NotInheritable Class FullKeyMatch
        ''' <summary>
        ''' Zero or negative works as a wildcard in IsFullKeyRecord; the default value 0 therefore
        ''' matches every "FK" record.
        ''' </summary>
        Public PrincipalID As Long
        ''' <summary>
        ''' Not read by any member of this class; callers store a filter here alongside the
        ''' principal.
        ''' </summary>
        Public FullKeyFilter As Func(Of SilaPermissionPriorMetadata, Boolean)

        Public Sub New(other As FullKeyMatch)
            If other IsNot Nothing Then
                Me.PrincipalID = other.PrincipalID
            End If
        End Sub

        Friend Function IsFullKeyRecord(item As SilaPermissionPriorMetadata) As Boolean
            ' Only "FK" items pass. A PrincipalID of zero or less matches every principal; a positive
            ' PrincipalID matches only that principal.
            Return item.Kind = "FK" AndAlso (PrincipalID <= 0L OrElse item.PrincipalID = PrincipalID)
        End Function
    End Class

    ''' <summary>
    ''' Indirection read by DefinitionGrantMatch.IsGrantRow, which takes the principal from
    ''' Holder.Record.PrincipalID.
    ''' </summary>
    Friend NotInheritable Class MetadataHolder
        Public Record As SilaPermissionPriorMetadata

        ''' <summary>
        ''' Copies the reference held in Record, so both instances point to the same metadata object.
        ''' </summary>
        Public Sub New(other As MetadataHolder)
            If other IsNot Nothing Then
                Me.Record = other.Record
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Matches grant rows whose principal is the one in Holder.Record and whose resource key is
    ''' Definition's.
    ''' </summary>
    Friend NotInheritable Class DefinitionGrantMatch
        Public Definition As VelratoPermissionDefinition
        Public Holder As MetadataHolder

        ''' <summary>
        ''' Copies Definition only. Holder must be assigned before IsGrantRow runs, or IsGrantRow fails on Nothing.
        ''' </summary>
        Public Sub New(other As DefinitionGrantMatch)
            If other IsNot Nothing Then
                Me.Definition = other.Definition
            End If
        End Sub

        ''' <summary>
        ''' AndAlso short-circuits, so Holder and Definition are read only for PrincipalType 1 rows.
        ''' Example: Record.PrincipalID 42 and Definition.ResourceKey "Doc.A" match a row with
        ''' PrincipalType 1, PrincipalID 42 and ResourceKey "doc.a", but not one with PrincipalID
        ''' 43.
        ''' </summary>
        Friend Function IsGrantRow(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = Holder.Record.PrincipalID AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), Definition.ResourceKey, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Same group test as RoleKeyMatch.IsGroupRow, but with a copy constructor that carries
    ''' GroupNo.
    ''' </summary>
    Friend NotInheritable Class GroupRowMatch
        Public GroupNo As Long

        Public Sub New(other As GroupRowMatch)
            If other IsNot Nothing Then
                Me.GroupNo = other.GroupNo
            End If
        End Sub

        Friend Function IsGroupRow(item As DataRow) As Boolean
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = GroupNo
        End Function
    End Class

    ''' <summary>
    ''' GroupNo and LegacyRow are independent: IsGroupRow filters rows by group, while LegacyAllowed
    ''' ignores GroupNo and asks only the stored row.
    ''' </summary>
    Friend NotInheritable Class GroupLegacyRow
        Public GroupNo As Long
        Public LegacyRow As DataRow

        Friend Function IsGroupRow(item As DataRow) As Boolean
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = GroupNo
        End Function

        Friend Function LegacyAllowed(definition As VelratoPermissionDefinition) As Boolean
            ' The answer comes from the single row held in LegacyRow. LegacyRow must be set before use.
            Return SilaPermissionV2SchemaService.LegacyAllowed(LegacyRow, definition, False)
        End Function
    End Class

    ''' <summary>
    ''' End of the user chain: UserPermissionMatch reads Stamp.UserNo through its UserMatch field.
    ''' </summary>
    Friend NotInheritable Class UserStampMatch
        Public Stamp As SilaPermissionUserEditStamp
        ''' <summary>
        ''' Not read by this class; a filter kept next to the stamp for callers.
        ''' </summary>
        Public UserRowFilter As Func(Of DataRow, Boolean)

        ''' <summary>
        ''' Copies Stamp only. UserRowFilter stays Nothing on the new instance.
        ''' </summary>
        Public Sub New(other As UserStampMatch)
            If other IsNot Nothing Then
                Me.Stamp = other.Stamp
            End If
        End Sub

        ''' <summary>
        ''' Stamp must be set. The copy constructor carries it, so a copied instance can run this
        ''' check directly.
        ''' </summary>
        Friend Function IsUserRow(item As DataRow) As Boolean
            Return Convert.ToInt64(item("UserNo"), CultureInfo.InvariantCulture) = Stamp.UserNo
        End Function
    End Class

    ''' <summary>
    ''' Matches one user's row for a single permission key; the user number comes from UserMatch,
    ''' the key from this object.
    ''' </summary>
    Friend NotInheritable Class UserPermissionMatch
        Public PermissionKey As String
        Public UserMatch As UserStampMatch

        Public Sub New(other As UserPermissionMatch)
            If other IsNot Nothing Then
                Me.PermissionKey = other.PermissionKey
            End If
        End Sub

        Friend Function IsUserPermissionRow(row As DataRow) As Boolean
            ' Reads the user number through UserMatch, which this class's copy constructor does not
            ' copy.
            Return Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture) = UserMatch.Stamp.UserNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), PermissionKey, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Leaf of the chain GroupAllowedMatch to ActionSupport to GroupResourceMatch to GroupScope;
    ''' GroupNo is the group that every step of it compares against.
    ''' </summary>
    Friend NotInheritable Class GroupScope
        Public GroupNo As Long

        Public Sub New(other As GroupScope)
            If other IsNot Nothing Then
                Me.GroupNo = other.GroupNo
            End If
        End Sub

        Friend Function IsGroupRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = GroupNo
        End Function
    End Class

    ''' <summary>
    ''' Supports uses only ActionCode; ResourceMatch is a link read by
    ''' GroupAllowedMatch.IsAllowedRow to reach the group.
    ''' </summary>
    Friend NotInheritable Class ActionSupport
        Public ActionCode As Integer
        Public ResourceMatch As GroupResourceMatch

        Public Sub New(other As ActionSupport)
            If other IsNot Nothing Then
                Me.ActionCode = other.ActionCode
            End If
        End Sub

        Friend Function Supports(item As VelratoPermissionDefinition) As Boolean
            ' The action code ActionCode is passed unchanged to the contract check.
            Return VelratoPermissionActionContract.SupportsDefinition(item, ActionCode)
        End Function
    End Class

    ''' <summary>
    ''' Matches PrincipalType 1 rows of Scope's group for one resource key, compared with
    ''' OrdinalIgnoreCase.
    ''' </summary>
    Friend NotInheritable Class GroupResourceMatch
        Public ResourceKey As String
        Public Scope As GroupScope

        Public Sub New(other As GroupResourceMatch)
            If other IsNot Nothing Then
                Me.ResourceKey = other.ResourceKey
            End If
        End Sub

        Friend Function IsResourceRow(row As DataRow) As Boolean
            ' Reads the group through Scope, which the copy constructor leaves unset.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = Scope.GroupNo AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), ResourceKey, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Matches a group's permission row for PermissionKey only when it is allowed, taking the group
    ''' from the end of the Support chain.
    ''' </summary>
    Friend NotInheritable Class GroupAllowedMatch
        Public PermissionKey As String
        Public Support As ActionSupport

        Public Sub New(other As GroupAllowedMatch)
            If other IsNot Nothing Then
                Me.PermissionKey = other.PermissionKey
            End If
        End Sub

        ''' <summary>
        ''' Example: with Support.ResourceMatch.Scope.GroupNo 7 and PermissionKey "view", a row with
        ''' GroupNo 7, PermissionKey "VIEW" and IsAllowed True passes; the same row with IsAllowed
        ''' False fails. Convert.ToBoolean throws on a DBNull IsAllowed, but only when the first two
        ''' tests have already passed.
        ''' </summary>
        Friend Function IsAllowedRow(row As DataRow) As Boolean
            ' Needs the whole chain Support.ResourceMatch.Scope to be set. None of these links is carried by
            ' the copy constructors. Only rows with IsAllowed True pass.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = Support.ResourceMatch.Scope.GroupNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), PermissionKey, StringComparison.OrdinalIgnoreCase) AndAlso Convert.ToBoolean(row("IsAllowed"), CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' No copy constructor: both fields are set directly, and the group comes from this object
    ''' rather than through a Scope link.
    ''' </summary>
    Friend NotInheritable Class GroupPermissionMatch
        Public GroupNo As Long
        Public PermissionKey As String

        Friend Function IsPermissionRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = GroupNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), PermissionKey, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Wraps a reader so a column null test can be handed around as a delegate; the reader must
    ''' already be positioned on a row, and index is the column ordinal.
    ''' </summary>
    Friend NotInheritable Class ReaderNullCheck
        Public Reader As SqlDataReader

        Friend Function IsNull(index As Integer) As Boolean
            Return Reader.IsDBNull(index)
        End Function
    End Class

    ''' <summary>
    ''' Matches rows whose UserNo equals Snapshot.UserNo. The copy constructor carries Snapshot, but
    ''' UserRowFilter stays Nothing and is not read here.
    ''' </summary>
    Friend NotInheritable Class SnapshotUserMatch
        Public Snapshot As SilaPermissionSnapshot
        Public UserRowFilter As Func(Of DataRow, Boolean)

        Public Sub New(other As SnapshotUserMatch)
            If other IsNot Nothing Then
                Me.Snapshot = other.Snapshot
            End If
        End Sub

        Friend Function IsUserRow(item As DataRow) As Boolean
            Return Convert.ToInt64(item("UserNo"), CultureInfo.InvariantCulture) = Snapshot.UserNo
        End Function
    End Class

    Friend NotInheritable Class DefaultsLookup
        ''' <summary>
        ''' Keyed by permission key. Item1 is returned when useDefault is False and Item2 when it is
        ''' True. The copy constructor shares this dictionary reference.
        ''' </summary>
        Public Entries As ReadOnlyDictionary(Of String, Tuple(Of Boolean, Boolean))

        Public Sub New(other As DefaultsLookup)
            If other IsNot Nothing Then
                Me.Entries = other.Entries
            End If
        End Sub

        ''' <summary>
        ''' Three-state result: Nothing means no answer is known, either because definition is
        ''' Nothing or because its key is absent. Entries must be set before any definition is
        ''' looked up. Example: an entry of (True, False) gives False with useDefault True and True
        ''' with useDefault False.
        ''' </summary>
        Friend Function Lookup(definition As VelratoPermissionDefinition, useDefault As Boolean) As Boolean?
            Dim result As Boolean?
            Dim entry As Tuple(Of Boolean, Boolean) = Nothing
            If definition Is Nothing OrElse Not Entries.TryGetValue(definition.PermissionKey, entry) Then
                result = Nothing
            Else
                result = If(useDefault, entry.Item2, entry.Item1)
            End If
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Holds the group for GroupKeysMatch, which reads it through its Scope field.
    ''' </summary>
    Friend NotInheritable Class KeysGroup
        Public GroupNo As Long

        Public Sub New(other As KeysGroup)
            If other IsNot Nothing Then
                Me.GroupNo = other.GroupNo
            End If
        End Sub
    End Class

    Friend NotInheritable Class GroupKeysMatch
        Public PermissionKey As String
        ''' <summary>
        ''' Shared with any copy made by the constructor, so changes to the set show in both
        ''' instances.
        ''' </summary>
        Public ResourceKeys As HashSet(Of String)
        Public Scope As KeysGroup
        ''' <summary>
        ''' Neither filter field is read by this class's methods; they are left for callers.
        ''' </summary>
        Public PermissionRowFilter As Func(Of DataRow, Boolean)
        Public ResourceRowFilter As Func(Of DataRow, Boolean)

        Public Sub New(other As GroupKeysMatch)
            If other IsNot Nothing Then
                Me.PermissionKey = other.PermissionKey
                Me.ResourceKeys = other.ResourceKeys
            End If
        End Sub

        Friend Function IsPermissionRow(item As DataRow) As Boolean
            ' Reads the group through Scope, which is not copied by the constructor above.
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = Scope.GroupNo AndAlso String.Equals(Convert.ToString(item("PermissionKey"), CultureInfo.InvariantCulture), PermissionKey, StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Function IsResourceRow(item As DataRow) As Boolean
            ' Key matching here follows ResourceKeys's own comparer, not the OrdinalIgnoreCase rule of the
            ' single-key checks.
            Return Convert.ToInt32(item("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(item("PrincipalID"), CultureInfo.InvariantCulture) = Scope.GroupNo AndAlso ResourceKeys.Contains(Convert.ToString(item("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' Carries an audit id and a group with its resource keys. IsAuditRow and IsResourceRow test
    ''' different tables' rows independently.
    ''' </summary>
    Friend NotInheritable Class AuditResourceMatch
        Public AuditID As Long
        Public GroupNo As Long
        Public ResourceKeys As ISet(Of String)

        ''' <summary>
        ''' All three fields are copied. ResourceKeys is shared between both instances, not duplicated.
        ''' </summary>
        Public Sub New(other As AuditResourceMatch)
            If other IsNot Nothing Then
                Me.AuditID = other.AuditID
                Me.GroupNo = other.GroupNo
                Me.ResourceKeys = other.ResourceKeys
            End If
        End Sub

        Friend Function IsAuditRow(row As DataRow) As Boolean
            ' An AuditID of zero or less never matches, so no audit row is selected without a
            ' positive id.
            Return AuditID > 0L AndAlso Convert.ToInt64(row("AuditID"), CultureInfo.InvariantCulture) = AuditID
        End Function

        ''' <summary>
        ''' Unlike IsAuditRow, this has no guard on the id: GroupNo 0 matches PrincipalType 1 rows
        ''' with PrincipalID 0. ResourceKeys must be non-null, and its comparer decides key case.
        ''' </summary>
        Friend Function IsResourceRow(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = GroupNo AndAlso ResourceKeys.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' Tests rows for one group against a map of permissions and a set of resource keys. The
    ''' Matches methods repeat the tests of the Is methods exactly, so either pair can be passed as
    ''' a filter.
    ''' </summary>
    Friend NotInheritable Class RoleKeyRows
        Public RoleInstance As String
        Public GroupNo As Long
        ''' <summary>
        ''' Only its keys are used here. The Boolean values are not read by any member of this
        ''' class.
        ''' </summary>
        Public Permissions As IDictionary(Of String, Boolean)
        Public ResourceKeys As HashSet(Of String)

        Public Sub New(other As RoleKeyRows)
            If other IsNot Nothing Then
                Me.RoleInstance = other.RoleInstance
                Me.GroupNo = other.GroupNo
                Me.Permissions = other.Permissions
                Me.ResourceKeys = other.ResourceKeys
            End If
        End Sub

        Friend Function RoleStorageKey(key As String) As String
            ' Builds an "RK" storage key with RoleInstance as the third part.
            Return SilaPermissionPriorPolicy.StorageKey("RK", key, RoleInstance)
        End Function

        Friend Function IsPermissionRow(row As DataRow) As Boolean
            ' Which keys match depends on Permissions's comparer.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = GroupNo AndAlso Permissions.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Identical to IsPermissionRow; a change to one must be made to the other to keep callers
        ''' consistent.
        ''' </summary>
        Friend Function MatchesPermissionRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = GroupNo AndAlso Permissions.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function IsResourceRow(row As DataRow) As Boolean
            ' Only PrincipalType 1 rows for group GroupNo with a resource key in ResourceKeys pass.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = GroupNo AndAlso ResourceKeys.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Identical to IsResourceRow, with the same dependence on ResourceKeys's comparer.
        ''' </summary>
        Friend Function MatchesResourceRow(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = GroupNo AndAlso ResourceKeys.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' Matches rows whose PermissionKey is in Keys, using Keys's comparer.
    ''' </summary>
    Friend NotInheritable Class PermissionKeySet
        Public Keys As HashSet(Of String)

        Friend Function HasKey(row As DataRow) As Boolean
            ' The DBNull test comes first because Convert.ToString turns DBNull into an empty
            ' string. Without it, an empty key in Keys would match rows that have no key.
            Return Not IsDBNull(row("PermissionKey")) AndAlso Keys.Contains(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' Matches every PrincipalType 1 row of the group, whatever its resource key; resource-specific
    ''' checks elsewhere add a key test.
    ''' </summary>
    Friend NotInheritable Class GroupPrincipalMatch
        Public GroupNo As Long

        Public Sub New(other As GroupPrincipalMatch)
            If other IsNot Nothing Then
                Me.GroupNo = other.GroupNo
            End If
        End Sub

        Friend Function IsGroupPrincipalRow(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = GroupNo
        End Function
    End Class

    ''' <summary>
    ''' Both sets must be non-null before their checks run, and each set's comparer decides key
    ''' case.
    ''' </summary>
    Friend NotInheritable Class GroupKeySets
        Public GroupNo As Long
        Public PermissionKeys As ISet(Of String)
        Public ResourceKeys As ISet(Of String)

        Friend Function IsPermissionRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = GroupNo AndAlso PermissionKeys.Contains(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function IsResourceRow(row As DataRow) As Boolean
            ' A row passes in two ways: it belongs to GroupNo with a key in ResourceKeys, or it
            ' has PrincipalID 0 with a ResourceKey exactly equal, ordinally and with case, to
            ' StorageKey("CG", "", ""). The second way ignores GroupNo, so those rows pass for any
            ' group. The storage key is rebuilt on each call.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso ((Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = GroupNo AndAlso ResourceKeys.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))) OrElse (Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = 0L AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), SilaPermissionPriorPolicy.StorageKey("CG", "", ""), StringComparison.Ordinal)))
        End Function
    End Class

    ''' <summary>
    ''' Complement filters for a group: the Outside methods keep rows that are not the group's
    ''' listed permissions or resources.
    ''' </summary>
    Friend NotInheritable Class RoleEditRows
        Public Stamp As SilaPermissionRoleEditStamp
        Public GroupNo As Long
        Public Permissions As IDictionary(Of String, Boolean)
        Public ResourceKeys As HashSet(Of String)

        ''' <summary>
        ''' Unlike RoleKeyRows, which uses RoleInstance as given, this formats Stamp.RoleInstance
        ''' with the "N" format before building the "RK" key, so Stamp must be set.
        ''' </summary>
        Friend Function RoleStorageKey(key As String) As String
            Return SilaPermissionPriorPolicy.StorageKey("RK", key, Stamp.RoleInstance.ToString("N"))
        End Function

        ''' <summary>
        ''' This is inverted: it is True for rows outside group GroupNo, or whose key is not in Permissions.
        ''' Rows of this group with a listed key return False.
        ''' </summary>
        Friend Function IsOutsidePermissionRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> GroupNo OrElse Not Permissions.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Example: with GroupNo 5 and ResourceKeys {"a"}, a PrincipalType 1 row for 5 with key "a"
        ''' gives False; the same row for group 6, or with PrincipalType 2, gives True.
        ''' </summary>
        Friend Function IsOutsideResourceRow(row As DataRow) As Boolean
            ' This is also inverted: it is True unless the row is PrincipalType 1, belongs to GroupNo
            ' and has a resource key in ResourceKeys.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) <> 1 OrElse Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) <> GroupNo OrElse Not ResourceKeys.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' Both group methods return the same result: True for every row whose GroupNo differs from
    ''' this one.
    ''' </summary>
    Friend NotInheritable Class OtherGroupRows
        Public GroupNo As Long

        Friend Function IsOtherGroupRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> GroupNo
        End Function

        Friend Function NotGroupRow(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> GroupNo
        End Function

        Friend Function IsOtherPrincipalRow(row As DataRow) As Boolean
            ' True unless the row is PrincipalType 1 for group GroupNo.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) <> 1 OrElse Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) <> GroupNo
        End Function
    End Class

    ''' <summary>
    ''' Holds the group for PairPermissionMatch, which reads it through Scope.
    ''' </summary>
    Friend NotInheritable Class PairGroup
        Public GroupNo As Long

        Public Sub New(other As PairGroup)
            If other IsNot Nothing Then
                Me.GroupNo = other.GroupNo
            End If
        End Sub
    End Class

    Friend NotInheritable Class PairPermissionMatch
        ''' <summary>
        ''' Only Pair.Key is read by IsPairRow; Pair.Value is carried but not used in the match.
        ''' </summary>
        Public Pair As KeyValuePair(Of String, Boolean)
        Public Scope As PairGroup

        Public Sub New(other As PairPermissionMatch)
            ' Copies Pair only. Scope must be set before IsPairRow runs.
            If other IsNot Nothing Then
                Me.Pair = other.Pair
            End If
        End Sub

        Friend Function IsPairRow(row As DataRow) As Boolean
            ' A default Pair has a Nothing key, which never equals the string Convert.ToString
            ' returns, so such an instance matches no row. Scope must be set, or the call fails on
            ' Nothing.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = Scope.GroupNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), Pair.Key, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Class
