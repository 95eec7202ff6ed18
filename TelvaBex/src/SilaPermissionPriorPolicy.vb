' Checks, serializes and names permission metadata records kept under a reserved, versioned
' resource-key namespace. Each record is a pipe-separated list of name=value pairs, and its exact
' field set is fixed per two-letter kind by Layouts. StorageKey builds a fixed storage key from
' the kind, a canonical key and an instance GUID. Parse rejects any payload whose fields, values
' or principal break the rules, or whose rebuilt storage key differs from the row's key. Format
' and CreateRecord pass every record they produce back through Parse, so nothing is returned that
' Parse would reject for the same principal and revision.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaPermissionPriorPolicy
    Public Const ProtocolVersion As Integer = 1
    Public Const MaximumPayloadLength As Integer = 1024
    ''' <summary>The state of a complete record, the only one Parse accepts.</summary>
    Public Const ActiveState As String = "C"
    ''' <summary>
    ''' IsMetadataKey tests this root without case and for any version, so a key under any version
    ''' counts as reserved. Parse requires the exact v1 prefix below.
    ''' </summary>
    Public Const MetadataRoot As String = "__sila_perm_meta/"
    Public Const MetadataPrefix As String = "__sila_perm_meta/v1/"
    Public Const NativeInstanceColumn As String = "PermissionInstanceID"
    Public Const NativeCallersIntegrated As Boolean = True

    ''' <summary>
    ''' Each entry is the complete set of field names for a kind. Format writes fields in this
    ''' array's order. Parse ignores order but needs the same count with every name present. Kinds
    ''' are matched ordinally, so "co" is not a known kind.
    ''' </summary>
    Private Shared ReadOnly Layouts As New Dictionary(Of String, String())(StringComparer.Ordinal) From {
        {"CO", New String() {"v", "t", "c", "origin", "old", "mode", "modeSource", "state"}},
        {"CG", New String() {"v", "t", "c", "state"}},
        {"RH", New String() {"v", "t", "r", "c", "old", "pc", "ps", "all", "keys", "state"}},
        {"LC", New String() {"v", "t", "r", "c", "key", "d0", "d1", "state"}},
        {"LH", New String() {"v", "t", "r", "c", "keys", "all", "state"}},
        {"RA", New String() {"v", "t", "r", "c", "key", "head", "d0", "d1", "state"}},
        {"RF", New String() {"v", "t", "r", "c", "key", "d0", "d1", "state"}},
        {"RK", New String() {"v", "t", "r", "c", "key", "d0", "d1", "state"}},
        {"FK", New String() {"v", "t", "r", "c", "key", "profile", "d0", "d1", "origin", "cmd", "state"}},
        {"AC", New String() {"v", "t", "r", "c", "key", "sem", "profile", "state"}},
        {"UH", New String() {"v", "t", "u", "c", "captured", "state"}},
        {"MB", New String() {"v", "t", "u", "r", "c", "group", "state"}},
        {"MN", New String() {"v", "t", "u", "r", "c", "group", "active", "state"}},
        {"UC", New String() {"v", "t", "u", "c", "key", "eligible", "witness", "state"}},
        {"UK", New String() {"v", "t", "u", "c", "key", "eligible", "origin", "witness", "state"}}
    }

    ''' <summary>
    ''' All members are shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsMetadataKey(resourceKey As String) As Boolean
        ' Leading whitespace is trimmed and case is ignored, so " __SILA_PERM_META/x" also counts
        ' as reserved.
        Return resourceKey IsNot Nothing AndAlso resourceKey.TrimStart().StartsWith(MetadataRoot, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Sub RequireOrdinaryResource(resourceKey As String)
        ' Blank keys are rejected with the same code as reserved keys.
        If String.IsNullOrWhiteSpace(resourceKey) OrElse IsMetadataKey(resourceKey.Trim()) Then Throw Invalid("RESERVED_RESOURCE")
    End Sub

    Public Shared Sub RequireIntegratedNativeCallers()
    End Sub

    ''' <summary>
    ''' Gives one key per record identity. Example: kind "RH" with instance i yields
    ''' "__sila_perm_meta/v1/rh/i". Kind "LC" adds "/" plus the SHA-256 hex of the canonical key, so
    ''' the key's length and characters never reach the storage key.
    ''' </summary>
    Public Shared Function StorageKey(kind As String, Optional canonicalKey As String = "", Optional instanceKey As String = "") As String
        If String.IsNullOrEmpty(kind) OrElse Not Layouts.ContainsKey(kind) Then Throw Invalid("UNKNOWN_KIND")
        ' CO and CG are single company-wide records: "__sila_perm_meta/v1/co". VB treats Nothing
        ' as equal to "", so Nothing arguments pass here too.
        If kind = "CO" OrElse kind = "CG" Then
            If canonicalKey <> String.Empty OrElse instanceKey <> String.Empty Then Throw Invalid("UNEXPECTED_KEY")
            Return MetadataPrefix & kind.ToLowerInvariant()
        End If
        RequireGuid(instanceKey)
        Select Case kind
            Case "LC", "RA", "RF", "RK", "FK", "AC", "UC", "UK"
                ValidateCanonicalKey(canonicalKey)
                Return MetadataPrefix & kind.ToLowerInvariant() & "/" & instanceKey & "/" & Digest(canonicalKey)
            Case "MB", "MN"
                Dim groupID As Long
                ' The group must be a canonical positive decimal. NumberStyles.None rejects signs
                ' and whitespace, and the round-trip check rejects "007" because it parses to 7
                ' and "7" differs from "007".
                If Not Long.TryParse(canonicalKey, NumberStyles.None, CultureInfo.InvariantCulture, groupID) OrElse groupID <= 0 OrElse canonicalKey <> groupID.ToString(CultureInfo.InvariantCulture) Then Throw Invalid("MEMBERSHIP_GROUP")
                Return MetadataPrefix & kind.ToLowerInvariant() & "/" & instanceKey & "/" & canonicalKey
            Case Else
                ' RH, LH and UH fall through to here. They are keyed by instance alone.
                If canonicalKey <> String.Empty Then Throw Invalid("UNEXPECTED_KEY")
                Return MetadataPrefix & kind.ToLowerInvariant() & "/" & instanceKey
        End Select
    End Function

    Public Shared Function Parse(storageResourceKey As String, payload As String, principalType As Integer,
                                 principalID As Long, rowRevision As Integer) As SilaPermissionPriorMetadata
        ' The namespace is checked ordinally before the payload is read, so keys in other versions
        ' or in upper case are rejected.
        If storageResourceKey Is Nothing OrElse Not storageResourceKey.StartsWith(MetadataPrefix, StringComparison.Ordinal) Then Throw Invalid("NAMESPACE_VERSION")
        If payload Is Nothing OrElse payload.Length = 0 OrElse payload.Length > MaximumPayloadLength Then Throw Invalid("PAYLOAD_LENGTH")
        If rowRevision < 1 Then Throw Invalid("REVISION")
        Dim fields As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' Splitting on "=" must give exactly two non-empty parts. Values containing "=", empty
        ' segments such as one left by a trailing "|", and repeated names all fail here.
        For Each item In payload.Split("|"c)
            Dim pair = item.Split("="c)
            If pair.Length <> 2 OrElse pair(0).Length = 0 OrElse pair(1).Length = 0 OrElse fields.ContainsKey(pair(0)) Then Throw Invalid("FIELDS")
            ' Every character must fall in printable ASCII from "!" to "~", so spaces and control
            ' characters are rejected too.
            If item.Any(Function(ch) ch < "!"c OrElse ch > "~"c) Then Throw Invalid("NON_ASCII")
            fields.Add(pair(0), pair(1))
        Next
        ' Only protocol version "1" is accepted.
        If Not fields.ContainsKey("v") OrElse fields("v") <> "1" OrElse Not fields.ContainsKey("t") Then Throw Invalid("VERSION")
        Dim kind = fields("t")
        If Not Layouts.ContainsKey(kind) Then Throw Invalid("UNKNOWN_KIND")
        Dim expected = Layouts(kind)
        If fields.Count <> expected.Length OrElse expected.Any(Function(key) Not fields.ContainsKey(key)) Then Throw Invalid("FIELD_SET")
        If fields("state") <> "C" Then Throw Invalid("INCOMPLETE")
        RequireGuid(fields("c"))
        Dim expectedKey As String
        ' The principal must fit the kind. CO and CG need type 1 with ID 0, role-scoped kinds need
        ' type 1 with a positive ID, and user-scoped kinds need type 2 with a positive ID.
        Select Case kind
            Case "CO"
                If principalType <> 1 OrElse principalID <> 0 Then Throw Invalid("PRINCIPAL")
                If fields("origin") <> "E" AndAlso fields("origin") <> "N" Then Throw Invalid("ORIGIN")
                RequireBit(fields("old"))
                If fields("mode") <> "E" AndAlso fields("mode") <> "S" Then Throw Invalid("MODE")
                If fields("modeSource") <> "Stored" AndAlso fields("modeSource") <> "LegacyDefault" Then Throw Invalid("MODE_SOURCE")
                ' A LegacyDefault mode source is consistent only with mode S and old 0. For
                ' example, mode=E with modeSource=LegacyDefault is rejected.
                If fields("modeSource") = "LegacyDefault" AndAlso (fields("mode") <> "S" OrElse fields("old") <> "0") Then Throw Invalid("MODE_SOURCE_CONFLICT")
                expectedKey = StorageKey(kind)
            Case "CG"
                If principalType <> 1 OrElse principalID <> 0 Then Throw Invalid("PRINCIPAL")
                expectedKey = StorageKey(kind)
            Case "RH", "LC", "LH", "RA", "RF", "RK", "FK", "AC"
                If principalType <> 1 OrElse principalID <= 0 Then Throw Invalid("PRINCIPAL")
                RequireGuid(fields("r"))
                ' Only the kinds that carry a "key" field add the key digest. RH and LH are keyed
                ' by the role instance alone.
                expectedKey = If(kind = "LC" OrElse kind = "RA" OrElse kind = "RF" OrElse kind = "RK" OrElse kind = "FK" OrElse kind = "AC",
                                 StorageKey(kind, fields("key"), fields("r")),
                                 StorageKey(kind, , fields("r")))
            Case "UH", "MB", "MN", "UC", "UK"
                If principalType <> 2 OrElse principalID <= 0 Then Throw Invalid("PRINCIPAL")
                RequireGuid(fields("u"))
                If kind = "MB" OrElse kind = "MN" Then
                    ' MB and MN must carry a valid r as well, but their storage key uses only u
                    ' and the group.
                    RequireGuid(fields("r"))
                    expectedKey = StorageKey(kind, fields("group"), fields("u"))
                Else
                    expectedKey = If(kind = "UC" OrElse kind = "UK", StorageKey(kind, fields("key"), fields("u")), StorageKey(kind, , fields("u")))
                End If
            Case Else
                Throw Invalid("UNKNOWN_KIND")
        End Select
        ' The row's key must equal the one rebuilt from the payload. A payload moved to a row with
        ' a different kind, key, group or instance therefore fails. Fields outside the key, such
        ' as c, are not part of this comparison.
        If Not String.Equals(expectedKey, storageResourceKey, StringComparison.Ordinal) Then Throw Invalid("KEY_DIGEST")
        ' Value checks specific to each kind run only after the identity matches.
        Select Case kind
            Case "FK"
                RequireBit(fields("d0"))
                RequireBit(fields("d1"))
                RequireRevision(fields("profile"))
                RequireGuid(fields("cmd"))
                Dim definition = SilaPermissionCatalog.Find(fields("key"))
                ' FK passes only when d0 equals d1, origin is FullGrant or FullSelection, and the
                ' key is absent from the catalog or is a definition that is not key-only with a
                ' non-blank ResourceKey. Example: d0=1, d1=1, origin=FullGrant with an unknown key
                ' is accepted, while d0=0, d1=1 is rejected.
                If Not ((definition Is Nothing OrElse (Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) AndAlso
                    Not String.IsNullOrWhiteSpace(definition.ResourceKey))) AndAlso
                   (fields("d0") = fields("d1") AndAlso (fields("origin") = "FullGrant" OrElse fields("origin") = "FullSelection"))) Then Throw Invalid("CURRENT_INTENT_CLASSIFICATION")
            Case "AC"
                If fields("sem") <> "1" AndAlso fields("sem") <> "2" Then Throw Invalid("ACTION_CONTRACT_VERSION")
                RequireRevision(fields("profile"))
                If Not SilaPermissionCatalog.ResourceDefinitions(fields("key")).Any() Then Throw Invalid("ACTION_CONTRACT_RESOURCE")
            Case "RH"
                RequireBit(fields("old"))
                RequireBit(fields("pc"))
                RequireBit(fields("ps"))
                RequireBit(fields("all"))
                RequireCount(fields("keys"))
            Case "UH"
                RequireCount(fields("captured"))
            Case "LH"
                RequireCount(fields("keys"))
                RequireBit(fields("all"))
            Case "LC", "RA", "RF", "RK"
                RequireBit(fields("d0"))
                RequireBit(fields("d1"))
                ' Of the four bit pairs, only d0=1 with d1=0 is refused.
                If fields("d0") = "1" AndAlso fields("d1") = "0" Then Throw Invalid("LEGACY_DEFAULT_PAIR")
                If kind = "RA" Then RequireRevision(fields("head"))
                Dim definition = SilaPermissionCatalog.Find(fields("key"))
                ' An RK whose key is in the catalog must be a key-only definition with d0 equal to
                ' d1. Keys missing from the catalog skip this check.
                If kind = "RK" AndAlso definition IsNot Nothing AndAlso Not (SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) AndAlso fields("d0") = fields("d1")) Then Throw Invalid("KEY_ONLY_CLASSIFICATION")
            Case "MN"
                RequireBit(fields("active"))
            Case "UC", "UK"
                RequireBit(fields("eligible"))
                If kind = "UK" Then
                    If fields("origin") <> "Reviewed" AndAlso fields("origin") <> "Withdrawn" Then Throw Invalid("REVIEW_ORIGIN")
                    ' A Withdrawn review must record eligible=0.
                    If fields("origin") = "Withdrawn" AndAlso fields("eligible") <> "0" Then Throw Invalid("WITHDRAWN_ALLOW")
                End If
                ' The witness must be exactly 64 lowercase hex characters, which is the shape
                ' Digest and EffectWitness produce.
                If Not (fields("witness").Length = 64 AndAlso Not fields("witness").Any(Function(ch) Not IsLowerHex(ch))) Then Throw Invalid("EFFECT_WITNESS")
        End Select
        Return New SilaPermissionPriorMetadata(kind, fields, rowRevision, principalType, principalID)
    End Function

    Public Shared Function Format(record As SilaPermissionPriorMetadata, principalType As Integer, principalID As Long) As String
        If record Is Nothing OrElse String.IsNullOrEmpty(record.Kind) OrElse Not Layouts.ContainsKey(record.Kind) Then Throw Invalid("RECORD")
        Dim expected = Layouts(record.Kind)
        If record.Fields.Count <> expected.Length OrElse expected.Any(Function(key) Not record.Fields.ContainsKey(key)) Then Throw Invalid("FIELD_SET")
        ' Values are joined in layout order. A value containing "|" or "=" makes the Parse call
        ' below throw instead of producing a string that would split wrongly.
        Dim serialized = String.Join("|", expected.Select(Function(key) key & "=" & record.Fields(key)))
        Dim canonicalKey = If(record.Kind = "MB" OrElse record.Kind = "MN", record.Fields("group"), If(record.Fields.ContainsKey("key"), record.Fields("key"), String.Empty))
        ' Parse is called only for validation and its result is dropped. Any rule it enforces,
        ' including the principal and revision checks, makes Format throw.
        Parse(StorageKey(record.Kind, canonicalKey, RecordInstance(record.Fields)), serialized, principalType, principalID, record.Revision)
        Return serialized
    End Function

    Friend Shared Function CreateRecord(kind As String, principalType As Integer, principalID As Long,
                                        revision As Integer, values As IDictionary(Of String, String)) As SilaPermissionPriorMetadata
        If values Is Nothing OrElse String.IsNullOrEmpty(kind) OrElse Not Layouts.ContainsKey(kind) Then Throw Invalid("RECORD")
        ' The caller's dictionary is copied, so adding the reserved fields does not change it.
        Dim fields As New Dictionary(Of String, String)(values, StringComparer.Ordinal)
        ' v, t and state are always set here, so callers cannot supply them.
        If fields.ContainsKey("v") OrElse fields.ContainsKey("t") OrElse fields.ContainsKey("state") Then Throw Invalid("RESERVED_FIELD")
        fields.Add("v", "1")
        fields.Add("t", kind)
        fields.Add("state", "C")
        ' Principal 0/0 is just a holder. The real principal is passed to Format and Parse, and
        ' the parsed record is what gets returned.
        Dim unresolved = New SilaPermissionPriorMetadata(kind, fields, revision, 0, 0L)
        Dim serialized = Format(unresolved, principalType, principalID)
        Dim canonicalKey = If(kind = "MB" OrElse kind = "MN", fields("group"), If(fields.ContainsKey("key"), fields("key"), String.Empty))
        ' Format has already parsed this payload once; this second parse builds the returned
        ' record with the caller's principal and revision.
        Return Parse(StorageKey(kind, canonicalKey, RecordInstance(unresolved.Fields)), serialized, principalType, principalID, revision)
    End Function

    Public Shared Function EffectWitness(companyInstance As Guid, userInstance As Guid, permissionKey As String,
                                         effect As SilaPermissionEffect, updatedAt As Date, updatedBy As Long) As String
        If companyInstance = Guid.Empty OrElse userInstance = Guid.Empty Then Throw Invalid("INSTANCE")
        ValidateCanonicalKey(permissionKey)
        ' Allow, Deny and the numeric value 0 are the only accepted effects.
        If effect <> SilaPermissionEffect.Allow AndAlso effect <> SilaPermissionEffect.Deny AndAlso CInt(effect) <> 0 Then Throw Invalid("EFFECT")
        ' The hash input joins the GUIDs in "N" form, the effect as an integer, the time in
        ' round-trip "O" form and the updater ID, separated by colons. Changing any part or its
        ' format changes the witness, and stored UC and UK witnesses would then stop matching.
        Return Digest(companyInstance.ToString("N") & ":" & userInstance.ToString("N") & ":" & permissionKey & ":" & CInt(effect).ToString(CultureInfo.InvariantCulture) & ":" & updatedAt.ToString("O", CultureInfo.InvariantCulture) & ":" & updatedBy.ToString(CultureInfo.InvariantCulture))
    End Function

    Private Shared Function RecordInstance(fields As IReadOnlyDictionary(Of String, String)) As String
        ' u comes before r, which matches the instance Parse uses for MB and MN, the two kinds
        ' that carry both.
        Return If(fields.ContainsKey("u"), fields("u"), If(fields.ContainsKey("r"), fields("r"), String.Empty))
    End Function

    Private Shared Sub ValidateCanonicalKey(value As String)
        ' A canonical key has 1 to 180 characters, each a lowercase letter, a digit, ".", "_", "-"
        ' or ":".
        If value Is Nothing OrElse value.Length = 0 OrElse value.Length > 180 Then Throw Invalid("CANONICAL_KEY")
        For Each ch In value
            If Not ((ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "0"c AndAlso ch <= "9"c) OrElse
                    ch = "."c OrElse ch = "_"c OrElse ch = "-"c OrElse ch = ":"c) Then Throw Invalid("CANONICAL_KEY")
        Next
        If IsMetadataKey(value) Then Throw Invalid("RESERVED_RESOURCE")
    End Sub

    Private Shared Sub RequireGuid(value As String)
        Dim parsed As Guid
        ' The GUID must be 32 characters in "N" form, not all zero, and must round-trip exactly.
        ' ToString("N") prints lowercase, so a GUID written in uppercase hex is rejected.
        If value.Length <> 32 OrElse Not Guid.TryParseExact(value, "N", parsed) OrElse parsed = Guid.Empty OrElse Not parsed.ToString("N").Equals(value, StringComparison.Ordinal) Then Throw Invalid("INSTANCE")
    End Sub

    Private Shared Sub RequireBit(value As String)
        If value <> "0" AndAlso value <> "1" Then Throw Invalid("BIT")
    End Sub

    Private Shared Sub RequireRevision(value As String)
        Dim parsed As Integer
        ' A revision is a positive integer written without sign, whitespace or leading zeros.
        If Not Integer.TryParse(value, NumberStyles.None, CultureInfo.InvariantCulture, parsed) OrElse parsed < 1 OrElse parsed.ToString(CultureInfo.InvariantCulture) <> value Then Throw Invalid("REVISION")
    End Sub

    Private Shared Sub RequireCount(value As String)
        Dim parsed As Integer
        ' A count is 0 to 100000, written in the same canonical decimal form.
        If Not Integer.TryParse(value, NumberStyles.None, CultureInfo.InvariantCulture, parsed) OrElse parsed < 0 OrElse parsed > 100000 OrElse parsed.ToString(CultureInfo.InvariantCulture) <> value Then Throw Invalid("COVERAGE_COUNT")
    End Sub

    Private Shared Function IsLowerHex(ch As Char) As Boolean
        Return (ch >= "0"c AndAlso ch <= "9"c) OrElse (ch >= "a"c AndAlso ch <= "f"c)
    End Function

    Private Shared Function Digest(value As String) As String
        Using hash = SHA256.Create()
            ' Returns the SHA-256 of the UTF-8 bytes as 64 lowercase hex characters.
            Return BitConverter.ToString(hash.ComputeHash(Encoding.UTF8.GetBytes(value))).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Returns the exception rather than throwing it, so callers write Throw Invalid(code). Every
    ''' message starts with PERMISSION_PRIOR_.
    ''' </summary>
    Private Shared Function Invalid(code As String) As InvalidOperationException
        Return New InvalidOperationException("PERMISSION_PRIOR_" & code)
    End Function
End Class
