' Holds the small value and context types that permission checks and permission writes pass
' between them: fixed user-facing texts for when a check cannot complete because the connection
' failed, read-only snapshots of prior metadata records, edit stamps that capture company, role or
' user instances with their revisions and source bindings, and mutable write contexts that carry a
' connection, a transaction and a Consumed flag. Constructors copy incoming dictionaries and
' sequences into their own collections, so a caller changing its collection afterwards does not
' alter a stamp. A role stamp's birth ownership is meant to be checked with IsCurrentBirthOwner
' and then closed with ConsumeBirthIntent.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient

Public NotInheritable Class SilaAuthorizationMessages
    Public Const PermissionCheckUnavailable As String = "تعذر التحقق من الصلاحية الآن بسبب تعثر الاتصال. حاول مرة أخرى."
    Public Const ApprovalCheckUnavailable As String = "تعذر التحقق من صلاحية الاعتماد الآن بسبب تعثر الاتصال. حاول مرة أخرى."
    Public Const ReceiptEditCheckUnavailable As String = "تعذر التحقق من صلاحية تعديل الإيصال الآن بسبب تعثر الاتصال. حاول مرة أخرى."

    ''' <summary>
    ''' The private constructor stops anyone from creating an instance, so the class is only a
    ''' holder for its constants.
    ''' </summary>
    Private Sub New()
    End Sub
End Class

Partial Public NotInheritable Class SilaPermissionPriorMetadata
    Private ReadOnly fieldsValue As ReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Copies recordFields into a new ordinal-keyed dictionary before wrapping it, so keys are
    ''' case-sensitive and later edits to the caller's dictionary do not show through. A null
    ''' recordFields makes the Dictionary constructor throw. When the principal arguments are left
    ''' out, both principal values stay 0.
    ''' </summary>
    Friend Sub New(ByVal recordKind As String,
                   ByVal recordFields As IDictionary(Of String, String),
                   ByVal rowRevision As Integer,
                   Optional ByVal principalTypeValue As Integer = 0,
                   Optional ByVal principalIdValue As Long = 0)
        Kind = recordKind
        Revision = rowRevision
        PrincipalType = principalTypeValue
        PrincipalID = principalIdValue
        ' Because the comparer is ordinal, a field stored as "State" or "V" is not found by State
        ' or IsCurrent, which look only for the lower-case keys.
        fieldsValue = New ReadOnlyDictionary(Of String, String)(New Dictionary(Of String, String)(recordFields, StringComparer.Ordinal))
    End Sub

    Public ReadOnly Property Kind As String
    Public ReadOnly Property Revision As Integer
    Public ReadOnly Property PrincipalType As Integer
    Public ReadOnly Property PrincipalID As Long
    Public ReadOnly Property Fields As IReadOnlyDictionary(Of String, String)
        Get
            Return fieldsValue
        End Get
    End Property
    ' Parse admits only records of the current protocol version in the complete state.
    Public ReadOnly Property State As String
        Get
            ' A record without a "state" field gives an empty string rather than an exception.
            Return If(fieldsValue.ContainsKey("state"), fieldsValue("state"), String.Empty)
        End Get
    End Property
    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' The version is compared as text formatted with the invariant culture, so if
            ' ProtocolVersion were 3, only "3" would match, and "03" or " 3" would not. A record
            ' with no "v" field is never current.
            Return fieldsValue.ContainsKey("v") AndAlso fieldsValue("v") = SilaPermissionPriorPolicy.ProtocolVersion.ToString(Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
End Class

''' <summary>
''' Only code inside this assembly can create the stamp, and both values are fixed from then on.
''' </summary>
Public NotInheritable Class SilaPermissionCompanyEditStamp
    Friend Sub New(ByVal companyValue As Guid, ByVal sourceValue As String)
        CompanyInstance = companyValue
        SourceBinding = sourceValue
    End Sub

    Friend ReadOnly Property CompanyInstance As Guid
    Friend ReadOnly Property SourceBinding As String
End Class

''' <summary>
''' Committed and CommitOutcomeUnknown are separate flags, so a caller can tell a write that was not
''' committed apart from one whose outcome could not be learned. The message and code strings start
''' out empty rather than Nothing.
''' </summary>
Public NotInheritable Class SilaPermissionUserWriteResult
    Public Property Committed As Boolean
    Public Property CommitOutcomeUnknown As Boolean
    Public Property NeedsRefresh As Boolean
    Public Property UserNo As Long
    Public Property NativeStamp As SilaPermissionUserEditStamp
    Public Property ErrorMessage As String = String.Empty
    Public Property DiagnosticCode As String = String.Empty
End Class

Public NotInheritable Class SilaPermissionRoleEditStamp
    ''' <summary>
    ''' The transaction that was passed in when the stamp was created, if any. IsCurrentBirthOwner
    ''' compares it by reference only.
    ''' </summary>
    Private ReadOnly BirthOwner As SqlTransaction
    Private BirthIntentConsumed As Boolean

    Friend Sub New(ByVal companyValue As Guid,
                   ByVal roleValue As Guid,
                   ByVal groupValue As Long,
                   ByVal revisionValue As Integer,
                   ByVal sourceValue As String,
                   ByVal modeValue As String,
                   Optional ByVal birthOwnerValue As SqlTransaction = Nothing)
        BirthOwner = birthOwnerValue
        CompanyInstance = companyValue
        RoleInstance = roleValue
        GroupNo = groupValue
        ReplacementRevision = revisionValue
        SourceBinding = sourceValue
        ModeSignature = modeValue
    End Sub

    Public ReadOnly Property GroupNo As Long
    Public ReadOnly Property RoleInstance As Guid
    Public ReadOnly Property ReplacementRevision As Integer
    Friend ReadOnly Property CompanyInstance As Guid
    Friend ReadOnly Property SourceBinding As String
    Friend ReadOnly Property ModeSignature As String

    ''' <summary>
    ''' Gives True only while the intent has not been consumed, the revision is 0, and the caller
    ''' passes the very transaction object stored at construction, whose Connection is the very
    ''' connection object passed in. For example, a stamp built at revision 0 with transaction T on
    ''' connection C gives True for (C, T), False for another transaction on C, and False again once
    ''' ConsumeBirthIntent has run. Because of the short-circuit order, a Nothing transaction fails
    ''' at the ReferenceEquals test before transaction.Connection is read.
    ''' </summary>
    Friend Function IsCurrentBirthOwner(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction) As Boolean
        Return Not BirthIntentConsumed AndAlso
               ReplacementRevision = 0 AndAlso BirthOwner IsNot Nothing AndAlso
               Object.ReferenceEquals(BirthOwner, transaction) AndAlso
               Object.ReferenceEquals(transaction.Connection, connection)
    End Function

    ''' <summary>
    ''' No member resets this flag, so a stamp can pass IsCurrentBirthOwner for at most one run of
    ''' the calling logic.
    ''' </summary>
    Friend Sub ConsumeBirthIntent()
        BirthIntentConsumed = True
    End Sub
End Class

Public NotInheritable Class SilaPermissionRoleKeyEditState
    Friend Sub New(ByVal keyValue As String,
                   ByVal allowedValue As Boolean,
                   ByVal witnessValue As String)
        PermissionKey = keyValue
        Allowed = allowedValue
        Witness = witnessValue
    End Sub

    Public ReadOnly Property PermissionKey As String
    Public ReadOnly Property Allowed As Boolean
    Friend ReadOnly Property Witness As String
End Class

Public NotInheritable Class SilaPermissionUserEditStamp
    Private ReadOnly roleValues As ReadOnlyDictionary(Of Long, Guid)
    Private ReadOnly availableRoleValues As ReadOnlyDictionary(Of Long, Guid)

    Friend Sub New(ByVal companyValue As Guid,
                   ByVal userValue As Guid,
                   ByVal userNumber As Long,
                   ByVal revisionValue As Integer,
                   ByVal sourceValue As String,
                   ByVal primaryValue As Long,
                   ByVal rolesValue As IDictionary(Of Long, Guid),
                   ByVal rowWitnessValue As String,
                   ByVal allRoleValues As IDictionary(Of Long, Guid))
        CompanyInstance = companyValue
        UserInstance = userValue
        UserNo = userNumber
        Revision = revisionValue
        SourceBinding = sourceValue
        PrimaryGroupNo = primaryValue
        RowWitness = rowWitnessValue
        ' Both role maps are copied before wrapping, so the stamp keeps the roles as they stood
        ' when it was built. A null map makes the Dictionary constructor throw.
        roleValues = New ReadOnlyDictionary(Of Long, Guid)(New Dictionary(Of Long, Guid)(rolesValue))
        availableRoleValues = New ReadOnlyDictionary(Of Long, Guid)(New Dictionary(Of Long, Guid)(allRoleValues))
    End Sub

    Public ReadOnly Property UserNo As Long
    Public ReadOnly Property UserInstance As Guid
    Public ReadOnly Property Revision As Integer
    Public ReadOnly Property PrimaryGroupNo As Long
    Public ReadOnly Property RoleInstances As IReadOnlyDictionary(Of Long, Guid)
        Get
            Return roleValues
        End Get
    End Property
    Public ReadOnly Property AvailableRoleInstances As IReadOnlyDictionary(Of Long, Guid)
        Get
            Return availableRoleValues
        End Get
    End Property
    Friend ReadOnly Property CompanyInstance As Guid
    Friend ReadOnly Property SourceBinding As String
    Friend ReadOnly Property RowWitness As String
End Class

''' <summary>
''' Unlike the stamps, Consumed can be set after construction, so the same context object can record
''' whether a write has already used it.
''' </summary>
Friend NotInheritable Class SilaPermissionUserWriteContext
    Friend Sub New(ByVal connectionValue As SqlConnection,
                   ByVal transactionValue As SqlTransaction,
                   ByVal expectedValue As SilaPermissionUserEditStamp,
                   ByVal primaryValue As Long,
                   ByVal rolesValue As IEnumerable(Of Long))
        Connection = connectionValue
        Transaction = transactionValue
        Expected = expectedValue
        PrimaryGroupNo = primaryValue
        ' The roles go into a HashSet, so duplicate group numbers in rolesValue collapse into one
        ' entry.
        Roles = New HashSet(Of Long)(rolesValue)
    End Sub

    Friend ReadOnly Property Connection As SqlConnection
    Friend ReadOnly Property Transaction As SqlTransaction
    Friend ReadOnly Property Expected As SilaPermissionUserEditStamp
    Friend ReadOnly Property PrimaryGroupNo As Long
    Friend ReadOnly Property Roles As HashSet(Of Long)
    Friend Property Consumed As Boolean
End Class

''' <summary>
''' A property bag with setters on every property, to be filled in step by step. Nothing here checks
''' that the tables or fingerprints are set before they are read.
''' </summary>
Friend NotInheritable Class SilaPermissionPriorCapture
    Friend Property Connection As SqlConnection
    Friend Property Transaction As SqlTransaction
    Friend Property Origin As SilaPermissionPriorOrigin
    Friend Property CompanyInstance As Guid
    Friend Property OldSchemaReady As Boolean
    Friend Property Mode As String
    Friend Property ModeWasPresent As Boolean
    Friend Property Roles As DataTable
    Friend Property Users As DataTable
    Friend Property Memberships As DataTable
    Friend Property Grants As DataTable
    Friend Property Scopes As DataTable
    Friend Property OverrideRows As DataTable
    Friend Property Audits As DataTable
    Friend Property HistoricalAuditGroups As HashSet(Of Long)
    Friend Property PermissionFingerprint As String
    Friend Property OverrideFingerprint As String
    Friend Property MetadataBuffer As DataTable
    Friend Property BoundRoleInstances As Dictionary(Of Long, Guid)
    Friend Property BoundUserInstances As Dictionary(Of Long, Guid)
    Friend Property ProtectsCurrentProtocol As Boolean
End Class

Friend NotInheritable Class SilaPermissionFullGrantCommandStamp
    Friend Sub New(ByVal expectedValue As SilaPermissionRoleEditStamp,
                   ByVal versionsValue As IDictionary(Of String, Integer),
                   ByVal actorValue As Long,
                   ByVal sessionValue As VelratoSessionContext,
                   ByVal requestedValue As IEnumerable(Of String),
                   ByVal catalogueWideValue As Boolean)
        Expected = expectedValue
        ' Versions are keyed case-insensitively, so two input keys that differ only in letter case
        ' would collide, and the Dictionary copy constructor would throw an ArgumentException.
        ExpectedVersions = New ReadOnlyDictionary(Of String, Integer)(
            New Dictionary(Of String, Integer)(versionsValue, StringComparer.OrdinalIgnoreCase))
        ActorUserNo = actorValue
        Session = sessionValue
        ' The cache key is read once here, so a null sessionValue throws at construction, and
        ' later changes to the session's key are not reflected.
        SessionKey = sessionValue.CacheKey
        ' Each construction gets a fresh CommandID, so two stamps built from identical inputs are
        ' still told apart.
        CommandID = Guid.NewGuid()
        CatalogueWide = catalogueWideValue
        ' The scoped keys are sorted ordinally, so the same key set always gives the same order no
        ' matter how requestedValue was ordered.
        RequestedKeys = New ReadOnlyCollection(Of String)(
            VelratoPermissionCurrentIntentRules.ScopeKeys(requestedValue, catalogueWideValue) _
            .OrderBy(Function(key) key, StringComparer.Ordinal).ToList())
    End Sub

    Friend ReadOnly Property Expected As SilaPermissionRoleEditStamp
    Friend ReadOnly Property ExpectedVersions As IReadOnlyDictionary(Of String, Integer)
    Friend ReadOnly Property ActorUserNo As Long
    Friend ReadOnly Property Session As VelratoSessionContext
    Friend ReadOnly Property SessionKey As String
    Friend ReadOnly Property CommandID As Guid
    Friend ReadOnly Property CatalogueWide As Boolean
    Friend ReadOnly Property RequestedKeys As IReadOnlyList(Of String)
    Friend Property Consumed As Boolean
End Class

''' <summary>
''' Pairs a role edit stamp with expected versions, the actor and the session, and may carry a
''' full-grant command. The armed generation, the owner transaction and Consumed stay writable after
''' construction.
''' </summary>
Friend NotInheritable Class SilaPermissionCurrentIntentWriteContext
    Friend Sub New(ByVal expectedValue As SilaPermissionRoleEditStamp,
                   ByVal versionsValue As IDictionary(Of String, Integer),
                   ByVal actorValue As Long,
                   ByVal sessionValue As VelratoSessionContext,
                   ByVal generationValue As String,
                   ByVal commandValue As SilaPermissionFullGrantCommandStamp)
        Expected = expectedValue
        ExpectedVersions = New ReadOnlyDictionary(Of String, Integer)(
            New Dictionary(Of String, Integer)(versionsValue, StringComparer.OrdinalIgnoreCase))
        ActorUserNo = actorValue
        Session = sessionValue
        SessionKey = sessionValue.CacheKey
        ArmedNativeGeneration = generationValue
        FullCommand = commandValue
    End Sub

    Friend ReadOnly Property Expected As SilaPermissionRoleEditStamp
    Friend ReadOnly Property ExpectedVersions As IReadOnlyDictionary(Of String, Integer)
    Friend ReadOnly Property ActorUserNo As Long
    Friend ReadOnly Property Session As VelratoSessionContext
    Friend ReadOnly Property SessionKey As String
    Friend Property ArmedNativeGeneration As String
    Friend ReadOnly Property FullCommand As SilaPermissionFullGrantCommandStamp
    Friend Property OwnerTransaction As SqlTransaction
    Friend Property Consumed As Boolean

    ''' <summary>
    ''' Replaces the armed generation in place. The value is not checked, so the caller is
    ''' responsible for passing the generation that is current.
    ''' </summary>
    Friend Sub ReArmNativeGeneration(ByVal generation As String)
        ArmedNativeGeneration = generation
    End Sub
End Class
