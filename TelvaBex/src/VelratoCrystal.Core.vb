''' <summary>
''' Holds prior-policy data in two forms: a mutable evidence bag whose nullable fields can stay
''' unset, and a read-only snapshot that only this assembly can build from already-settled values.
''' The snapshot copies the eligible keys and bound group numbers into private sets when it is
''' built. Its public collection properties hand out fresh copies, so callers cannot change its
''' state. Code inside the assembly tests membership through the Friend lookups instead, which avoid
''' copying.
''' </summary>
Public NotInheritable Class VelratoPriorPolicyEvidence
    Public Const SupportedPolicyVersion As Integer = 1

    ''' <summary>
    ''' Nullable, so an unset version stays Nothing instead of reading as zero.
    ''' </summary>
    Public Property PolicyVersion As Integer?
    Public Property OldSchemaReadyAndMigrated As Boolean?
    Public Property BoundSubjectUserNo As Long
    Public Property RoleFacts As New List(Of SilaPriorPolicyRoleFacts)
    ''' <summary>
    ''' Keys compare ignoring case, so "Read" and "READ" count as one entry.
    ''' </summary>
    Public Property EligibleExactAllowKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
End Class

Public NotInheritable Class VelratoPriorPolicySnapshot
    Private ReadOnly eligibleKeysValue As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly boundGroupsValue As New HashSet(Of Long)

    Friend Sub New(provenOldSchemaReady As Boolean,
                   derivedHistoricalC As Boolean,
                   derivedHistoricalS As Boolean,
                   eligibleKeys As IEnumerable(Of String),
                   boundGroupNos As IEnumerable(Of Long),
                   provenPolicyVersion As Integer,
                   provenBoundSubjectUserNo As Long)
        _HistoricalC = derivedHistoricalC
        _HistoricalS = derivedHistoricalS
        _OldSchemaReadyAndMigrated = provenOldSchemaReady
        _PolicyVersion = provenPolicyVersion
        _BoundSubjectUserNo = provenBoundSubjectUserNo

        ' A Nothing sequence leaves the set empty, and duplicate keys collapse silently.
        If eligibleKeys IsNot Nothing Then
            For Each key As String In eligibleKeys
                eligibleKeysValue.Add(key)
            Next
        End If

        If boundGroupNos IsNot Nothing Then
            For Each groupNo As Long In boundGroupNos
                boundGroupsValue.Add(groupNo)
            Next
        End If
    End Sub

    Public ReadOnly Property OldSchemaReadyAndMigrated As Boolean
    Public ReadOnly Property HistoricalC As Boolean
    Public ReadOnly Property HistoricalS As Boolean
    Public ReadOnly Property PolicyVersion As Integer
    Public ReadOnly Property BoundSubjectUserNo As Long

    Public ReadOnly Property EligibleExactAllowKeys As IReadOnlyCollection(Of String)
        Get
            ' Each read builds a new set with the same case-insensitive comparer, so edits to the
            ' result never reach the snapshot.
            Return New HashSet(Of String)(eligibleKeysValue, StringComparer.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property BoundGroupNos As IReadOnlyCollection(Of Long)
        Get
            Return New HashSet(Of Long)(boundGroupsValue)
        End Get
    End Property

    ''' <summary>
    ''' Queries the private set directly, so no copy is made and case is ignored.
    ''' </summary>
    Friend Function IsEligibleExactAllowKey(permissionKey As String) As Boolean
        Return eligibleKeysValue.Contains(permissionKey)
    End Function

    Friend Function IsBoundGroup(groupNo As Long) As Boolean
        Return boundGroupsValue.Contains(groupNo)
    End Function
End Class
