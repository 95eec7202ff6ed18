Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' Pure catalog-relative predicates for the persisted FK current-intent
''' membership fact. The predicate that ADMITS an FK to scope-seed
''' ownership is deliberately the SAME one that RETARGETS its resource:
''' having one rule for both keeps a current declaration that seeds
''' ownership from becoming impossible to unseed. No I/O, no permission source.
''' </summary>
Friend NotInheritable Class VelratoPermissionCurrentIntentRules
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The request's intent as an explicit exact-case catalog scope.
    ''' A caller-provided key set must name real, EXACT-case catalog keys:
    ''' a case variant like "ACT_X" must FAIL, never collapse onto "act_x".
    ''' The catalogue-wide flag means true catalog equality, not "non-empty":
    ''' a request with ZERO keys, or a catalogue-wide request whose keys do
    ''' not equal the catalog, is rejected.
    ''' </summary>
    Friend Shared Function ScopeKeys(ByVal requestedKeys As IEnumerable(Of String),
                                     ByVal catalogueWide As Boolean) As HashSet(Of String)
        If requestedKeys Is Nothing Then
            Throw New InvalidOperationException("PERMISSION_PRIOR_CURRENT_INTENT_KEYS_REQUIRED")
        End If
        Dim scope As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each key As String In requestedKeys
            Dim definition = SilaPermissionCatalog.Find(key)
            ' The ordinal comparison rejects any key whose case differs from the catalog
            ' entry, even when Find resolves it.
            If definition Is Nothing OrElse
               Not String.Equals(key, definition.PermissionKey, StringComparison.Ordinal) Then
                Throw New InvalidOperationException("PERMISSION_PRIOR_CURRENT_INTENT_UNKNOWN_KEY")
            End If
            ' Duplicate keys collapse into one entry.
            scope.Add(key)
        Next
        ' Example: with catalog keys a, b and c, a request of a and b passes when
        ' catalogueWide is False and throws when it is True.
        If scope.Count = 0 OrElse
           (catalogueWide AndAlso
            Not scope.SetEquals(SilaPermissionCatalog.All.Select(Function(item) item.PermissionKey))) Then
            Throw New InvalidOperationException("PERMISSION_PRIOR_CURRENT_INTENT_KEY_SET")
        End If
        Return scope
    End Function

    ''' <summary>
    ''' An FK record is still ACTIVE (a current declaration) when the ready
    ''' resource profile's version matches the record's "profile" binding.
    ''' </summary>
    Friend Shared Function IsActive(ByVal record As SilaPermissionPriorMetadata,
                                    ByVal profile As SilaRoleResourceProfile) As Boolean
        Return record IsNot Nothing AndAlso record.Kind = "FK" AndAlso
               profile IsNot Nothing AndAlso profile.Ready AndAlso
               profile.Version > 0 AndAlso
               record.Fields("profile") = profile.Version.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An FK record may move to the next profile commit only when it is bound
    ''' to the loaded profile version and the committed version is exactly
    ''' one higher.
    ''' </summary>
    Friend Shared Function MayRetarget(ByVal record As SilaPermissionPriorMetadata,
                                       ByVal loadedVersion As Integer,
                                       ByVal committedVersion As Integer) As Boolean
        Return record IsNot Nothing AndAlso record.Kind = "FK" AndAlso
               loadedVersion > 0 AndAlso loadedVersion < Integer.MaxValue AndAlso
               committedVersion = loadedVersion + 1 AndAlso
               record.Fields("profile") = loadedVersion.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The single admissibility rule for retargeting an FK record. When the
    ''' request manages the permission, the desired state decides; otherwise
    ''' the record's evidence must prove the re-point is intended (d0=1,
    ''' exact value). A record that is not an FK record is rejected.
    ''' </summary>
    Friend Shared Function RetargetAllowed(ByVal record As SilaPermissionPriorMetadata,
                                           ByVal managed As Boolean,
                                           ByVal desired As Boolean) As Boolean
        ' IsActive and MayRetarget return False for a missing or non-FK record; this throws
        ' instead.
        If record Is Nothing OrElse record.Kind <> "FK" Then
            Throw New InvalidOperationException("PERMISSION_PRIOR_CURRENT_INTENT_RECORD_REQUIRED")
        End If
        ' When managed, the record's d0 field is ignored; otherwise only the exact text "1"
        ' allows the move.
        Return If(managed, desired, record.Fields("d0") = "1")
    End Function
End Class
