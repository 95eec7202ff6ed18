' Decides whether a role's per-resource action-contract version lets it supply a permission
' definition, and builds permission contexts from server-read rows. ResolveForAuthorization first
' tries CanSupply, which reads the role's contract level and reviewed resources and passes that
' level to SupportsDefinition. If that fails, a version-2 EditDraft, EditApproved or Unlock action
' can fall back to the same resource's edit or lock definition. RequiresViewForAuthorization works
' on whatever definition that resolution returns. The two record-context factories check DataRow
' columns against expected identifiers before producing a VelratoPermissionContext with resource,
' owner and sheet.
Imports System.Globalization

Partial Public NotInheritable Class VelratoPermissionDefinition
    Public Property PermissionKey As String = String.Empty
    Public Property ParentKey As String = String.Empty
    Public Property DomainKey As String = String.Empty
    Public Property ResourceKey As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property ActionName As String = String.Empty
    Public Property ScopeTag As String = "General"
    Public Property LicensePermissionName As String = String.Empty
    ''' <summary>
    ''' Defaults to an empty array rather than Nothing, so readers can enumerate it without a null
    ''' check.
    ''' </summary>
    Public Property LegacyFields As String() = Array.Empty(Of String)()
    Public Property LegacyAllRequired As Boolean
    Public Property IsContainer As Boolean
    Public Property SortOrder As Integer
    Public Property ModuleKey As String = String.Empty
    Public Property ModuleCaption As String = String.Empty
    Public Property ModuleCategory As String = String.Empty
    Public Property ModuleOrder As Integer
    Public Property ModuleIconField As String = String.Empty
    Public Property ResourceCaption As String = String.Empty
    Public Property FullCaption As String = String.Empty
    Public Property BackfillVersion As Integer
    Public Property ShadowRefinable As Boolean
    Public Property Hidden As Boolean
    Public Property DerivedFromKey As String = String.Empty
    ''' <summary>
    ''' SupportsDefinition rejects negative values and values above MaximumReadableVersion, so such
    ''' a definition is never supplied. The default 0 is supported under every version, including 0.
    ''' </summary>
    Public Property RequiredActionContractVersion As Integer
    Public Property SeedFromKey As String = String.Empty
End Class

''' <summary>
''' Versioned resource-action contract shared by metadata and normalized role grants.
''' Version 1 is the current contract.
''' </summary>
Public NotInheritable Class VelratoPermissionActionContract
    ''' <summary>
    ''' This is the only version IsAdoptableVersion accepts, so version 2 can be read but not
    ''' adopted.
    ''' </summary>
    Public Const CurrentVersion As Integer = 1

    ''' <summary>
    ''' Highest action contract version that a definition may require and that
    ''' role data may carry.
    ''' </summary>
    Public Const MaximumReadableVersion As Integer = 2

    ''' <summary>
    ''' Accepts exactly 1 and 2. Version 0 is not readable here, but callers such as
    ''' SupportsDefinition treat 0 separately as a role level with no recorded version.
    ''' </summary>
    Public Shared Function IsReadableVersion(version As Integer) As Boolean
        Return version = 1 OrElse version = 2
    End Function

    Public Shared Function IsAdoptableVersion(version As Integer) As Boolean
        Return version = CurrentVersion
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A version of 0 passes the guard, but then only definitions requiring 0 qualify. For example,
    ''' required 2 with version 1 returns False, and required 1 with version 2 returns True.
    ''' </summary>
    Public Shared Function SupportsDefinition(
        definition As VelratoPermissionDefinition,
        version As Integer) As Boolean
        If definition Is Nothing OrElse (version <> 0 AndAlso Not IsReadableVersion(version)) Then
            Return False
        End If

        Dim required = definition.RequiredActionContractVersion
        Return required >= 0 AndAlso required <= MaximumReadableVersion AndAlso
               required <= version
    End Function

    ''' <summary>
    ''' True when at least one definition supports the version and every such
    ''' definition has a key among the managed keys.
    ''' </summary>
    Public Shared Function IncludesSemanticDefinitionSet(
        definitions As IEnumerable(Of VelratoPermissionDefinition),
        version As Integer,
        managedKeys As IEnumerable(Of String)) As Boolean
        ' Only 0 or CurrentVersion pass this guard, so version 2 is rejected here even though it
        ' is readable.
        If definitions Is Nothing OrElse managedKeys Is Nothing OrElse
           (version <> 0 AndAlso Not IsAdoptableVersion(version)) Then
            Return False
        End If

        ' If no definition qualifies, the result is False rather than vacuously True.
        Dim candidates = definitions.Where(Function(item) SupportsDefinition(item, version)).ToArray()
        If candidates.Length = 0 Then
            Return False
        End If

        ' Managed keys are compared case-insensitively, and duplicates collapse in the set. A
        ' qualifying definition with a blank key makes the whole check False.
        Dim managed = New HashSet(Of String)(managedKeys, StringComparer.OrdinalIgnoreCase)
        Return candidates.All(Function(item)
                                  Return Not String.IsNullOrWhiteSpace(item.PermissionKey) AndAlso managed.Contains(item.PermissionKey)
                              End Function)
    End Function

    Public Shared Function CanSupply(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition) As Boolean
        If role Is Nothing OrElse definition Is Nothing Then
            Return False
        End If

        ' The level stays 0 when the definition has no resource key or the role has no entry for
        ' it, so only definitions requiring 0 can then be supplied.
        Dim level As Integer
        If Not String.IsNullOrEmpty(definition.ResourceKey) AndAlso role.ActionContractVersions IsNot Nothing AndAlso
           role.ActionContractVersions.TryGetValue(definition.ResourceKey, level) Then
            ' A recorded level counts only if it is readable and the resource is in
            ' ReviewedResources. For example, a role mapping the resource to 2 without reviewing
            ' it supplies nothing for that resource.
            If Not IsReadableVersion(level) OrElse Not role.ReviewedResources.Contains(definition.ResourceKey) Then
                Return False
            End If
        End If

        Return SupportsDefinition(definition, level)
    End Function

    ''' <summary>
    ''' Returns the definition that should be evaluated as authorization
    ''' evidence for the supplied role. A definition the role can supply is used
    ''' as is. A version-2 EditDraft, EditApproved or Unlock action may instead be
    ''' backed by the same resource's edit or lock action when the role's
    ''' resource is not on version 2 and the role can supply that action.
    ''' </summary>
    Friend Shared Function ResolveForAuthorization(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition) As VelratoPermissionDefinition
        If role Is Nothing OrElse definition Is Nothing Then
            Return Nothing
        End If

        If CanSupply(role, definition) Then
            Return definition
        End If

        ' The fallback applies only to non-container version-2 definitions that have resource, key
        ' and action set. Every other failed definition resolves to Nothing.
        If definition.RequiredActionContractVersion <> 2 OrElse definition.IsContainer OrElse
           String.IsNullOrWhiteSpace(definition.ResourceKey) OrElse
           String.IsNullOrWhiteSpace(definition.PermissionKey) OrElse String.IsNullOrWhiteSpace(definition.ActionName) Then
            Return Nothing
        End If

        Dim resourceVersion As Integer = 0
        ' A role already on version 2 for this resource gets no substitute. CanSupply has already
        ' refused it, for example because the resource is unreviewed, and substituting would
        ' bypass that refusal.
        If role.ActionContractVersions IsNot Nothing AndAlso
           role.ActionContractVersions.TryGetValue(definition.ResourceKey, resourceVersion) AndAlso
           resourceVersion = 2 Then
            Return Nothing
        End If

        Dim substituteAction As String
        ' EditDraft and EditApproved both map to edit, and Unlock maps to lock. Any other action
        ' has no substitute.
        Select Case definition.ActionName
            Case "EditDraft", "EditApproved"
                substituteAction = "edit"
            Case "Unlock"
                substituteAction = "lock"
            Case Else
                Return Nothing
        End Select

        ' The key must be the resource key, a dot and the lower-cased action, compared
        ' case-insensitively. For example, resource "inv.item" with action "EditDraft" needs key
        ' "inv.item.editdraft", and the substitute is then looked up as "inv.item.edit".
        If Not String.Equals(definition.PermissionKey,
                             definition.ResourceKey & "." & definition.ActionName.ToLowerInvariant(),
                             StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If

        Dim substitute = SilaPermissionCatalog.Find(definition.ResourceKey & "." & substituteAction)
        ' The substitute must itself pass CanSupply at the role's level; otherwise nothing
        ' resolves.
        Return If(substitute IsNot Nothing AndAlso CanSupply(role, substitute), substitute, Nothing)
    End Function

    ''' <summary>
    ''' Determines whether authorization of the resolved capability also
    ''' requires view permission on the same resource. Print always does;
    ''' version-2 EditDraft and EditApproved actions do as well.
    ''' </summary>
    Friend Shared Function RequiresViewForAuthorization(
        role As SilaRoleResourceInput,
        definition As VelratoPermissionDefinition) As Boolean
        ' When nothing resolves, no view requirement is reported. The checks below test the
        ' resolved definition, so after a substitution they look at the substitute's action, not
        ' EditDraft or EditApproved.
        Dim resolved = ResolveForAuthorization(role, definition)
        If resolved Is Nothing Then
            Return False
        End If

        ' The Print check ignores case and does not depend on the contract version.
        If String.Equals(resolved.ActionName, "Print", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return resolved.RequiredActionContractVersion = 2 AndAlso
               (String.Equals(resolved.ActionName, "EditDraft", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(resolved.ActionName, "EditApproved", StringComparison.OrdinalIgnoreCase))
    End Function
End Class

''' <summary>
''' Immutable action-contract review intent for one canonical resource,
''' semantic version, expected profile version and expected contract revision.
''' </summary>
Partial Public NotInheritable Class VelratoActionContractReviewIntent
    Public ReadOnly Property ResourceKey As String
    Public ReadOnly Property SemanticVersion As Integer
    Public ReadOnly Property ExpectedProfileVersion As Integer
    Public ReadOnly Property ExpectedContractRevision As Integer

    ''' <summary>
    ''' The resource must already be trimmed and lower-case, so "Sales.Invoice" or " sales.invoice"
    ''' throws instead of being normalized. The checks run before any property is set, so a failed
    ''' construction assigns nothing.
    ''' </summary>
    Public Sub New(resourceKey As String,
                   semanticVersion As Integer,
                   expectedProfileVersion As Integer,
                   expectedContractRevision As Integer)
        If String.IsNullOrWhiteSpace(resourceKey) OrElse
           resourceKey <> resourceKey.Trim().ToLowerInvariant() Then
            Throw New ArgumentException("Canonical resource required", NameOf(resourceKey))
        End If
        ' This check runs only after the canonical-form check has passed.
        SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)

        ' Only CurrentVersion (1) is accepted. Both expected counters may be 0 but not negative.
        If Not VelratoPermissionActionContract.IsAdoptableVersion(semanticVersion) Then
            Throw New ArgumentOutOfRangeException(NameOf(semanticVersion))
        End If
        If expectedProfileVersion < 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(expectedProfileVersion))
        End If
        If expectedContractRevision < 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(expectedContractRevision))
        End If

        Me.ResourceKey = resourceKey
        Me.SemanticVersion = semanticVersion
        Me.ExpectedProfileVersion = expectedProfileVersion
        Me.ExpectedContractRevision = expectedContractRevision
    End Sub
End Class

Public NotInheritable Class VelratoPermissionModulePresentation
    Public Property Key As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property Category As String = String.Empty
    Public Property DisplayOrder As Integer
    Public Property IconField As String = String.Empty
End Class

Public NotInheritable Class VelratoPermissionDecision
    Public Property PermissionKey As String = String.Empty
    Public Property DisplayAllowed As Boolean
    Public Property ExecuteAllowed As Boolean
    ''' <summary>
    ''' Defaults to Own when a decision is created without an explicit scope.
    ''' </summary>
    Public Property DataScope As SilaPermissionDataScope = SilaPermissionDataScope.Own
    Public Property Reason As String = String.Empty
    Public Property Transient As Boolean
End Class

''' <summary>
''' Resource and ownership identity used when a permission is evaluated.
''' </summary>
Public NotInheritable Class VelratoPermissionContext
    Public Property ResourceKey As String = String.Empty
    Public Property OwnerUserNo As Long
    Public Property SheetID As Long
    Public Property StoreID As Long
    Public Property KhazenaID As Long
    Friend Property LegacyWorkOrderNonNullTreeAccess As Boolean
End Class

''' <summary>
''' Journal command context read from a server row: identity, owner and the
''' wait, deleted and reviewed control states.
''' </summary>
Public NotInheritable Class VelratoJournalCommandRecordContext
    Public ReadOnly Property QaidID As Long
    Public ReadOnly Property SheetID As Long
    Public ReadOnly Property DocumentID As Long
    Public ReadOnly Property OwnerUserNo As Long
    Public ReadOnly Property DocumentWait As Integer
    Public ReadOnly Property DeletedState As Integer
    Public ReadOnly Property ReviewedState As Integer

    Private Sub New(qaid As Long,
                    sheet As Long,
                    document As Long,
                    owner As Long,
                    waitState As Integer,
                    deleted As Integer,
                    reviewed As Integer)
        QaidID = qaid
        SheetID = sheet
        DocumentID = document
        OwnerUserNo = owner
        DocumentWait = waitState
        DeletedState = deleted
        ReviewedState = reviewed
    End Sub

    ''' <summary>
    ''' Constructs only from one non-deleted typed row. Control columns must match
    ''' the expected record identity before the context is created.
    ''' </summary>
    Public Shared Function TryCreate(row As System.Data.DataRow,
                                     expectedQaid As Long,
                                     expectedSheet As Long,
                                     ByRef result As VelratoJournalCommandRecordContext) As Boolean
        ' The result is cleared first, so every False path leaves it as Nothing.
        result = Nothing
        ' An expectedSheet of 0 skips the sheet comparison further down, while a negative value is
        ' rejected here. The Qaid must be positive.
        If row Is Nothing OrElse row.Table Is Nothing OrElse expectedQaid <= 0 OrElse
           expectedSheet < 0 OrElse row.RowState = Data.DataRowState.Deleted Then
            Return False
        End If

        Try
            Dim values As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
            ' All eight columns must exist, and each is parsed through its invariant text. A value
            ' whose text is not a plain integer, such as "5.0", fails.
            For Each name In {"QaidID", "DocumentType", "DocumentID", "SaveUser", "DocumentWait", "Del", "QaidDon", "__SilaJournalType"}
                If Not row.Table.Columns.Contains(name) Then
                    Return False
                End If
                Dim raw = row(name)
                Dim value As Long
                ' Only Del and QaidDon may be DBNull, and they are read as 0. A null in any other
                ' column rejects the row.
                If (name = "Del" OrElse name = "QaidDon") AndAlso raw Is DBNull.Value Then
                    value = 0
                ElseIf raw Is Nothing OrElse TypeOf raw Is DBNull OrElse Not Long.TryParse(
                    Convert.ToString(raw, CultureInfo.InvariantCulture),
                    NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                    Return False
                End If
                values.Add(name, value)
            Next
            ' The journal type column must equal 11, and a positive DocumentType is used as the
            ' sheet. A negative SaveUser rejects the row, while an owner of 0 is accepted.
            If values("QaidID") <> expectedQaid OrElse values("DocumentType") <= 0 OrElse
               (expectedSheet > 0 AndAlso values("DocumentType") <> expectedSheet) OrElse
               values("DocumentID") <= 0 OrElse values("SaveUser") < 0 OrElse
               values("__SilaJournalType") <> 11 Then
                Return False
            End If
            ' Wait, deleted and reviewed states must each be exactly 0 or 1.
            For Each name In {"DocumentWait", "Del", "QaidDon"}
                If values(name) <> 0 AndAlso values(name) <> 1 Then
                    Return False
                End If
            Next
            ' SheetID is taken from DocumentType and the owner from SaveUser. Both values have
            ' already been validated above.
            result = New VelratoJournalCommandRecordContext(
                expectedQaid, values("DocumentType"), values("DocumentID"), values("SaveUser"),
                CInt(values("DocumentWait")), CInt(values("Del")), CInt(values("QaidDon")))
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The resource key is always "accounting.journal". StoreID and KhazenaID keep their default of
    ''' 0.
    ''' </summary>
    Friend Function PermissionContext() As VelratoPermissionContext
        Return New VelratoPermissionContext With {
            .ResourceKey = "accounting.journal",
            .OwnerUserNo = OwnerUserNo,
            .SheetID = SheetID
        }
    End Function

    ''' <summary>
    ''' Compares Qaid, sheet, document and owner only. A record whose wait, deleted or reviewed
    ''' state changed still counts as the same identity.
    ''' </summary>
    Friend Function SameIdentity(other As VelratoJournalCommandRecordContext) As Boolean
        Return other IsNot Nothing AndAlso QaidID = other.QaidID AndAlso SheetID = other.SheetID AndAlso
               DocumentID = other.DocumentID AndAlso OwnerUserNo = other.OwnerUserNo
    End Function
End Class

''' <summary>
''' Builds a print permission context from a server-read receipt row after
''' checking its identity, sheet, receipt type and owner.
''' </summary>
Public NotInheritable Class VelratoReceiptPrintRecordContext
    Private Sub New()
    End Sub

    Public Shared Function TryCreate(row As System.Data.DataRow,
                                     expectedReceiptID As Long,
                                     expectedSheetID As Long,
                                     expectedReceiptType As Long,
                                     ByRef context As VelratoPermissionContext) As Boolean
        context = Nothing
        ' Unlike the journal factory, a sheet of 0 is rejected here rather than treated as a
        ' wildcard. The receipt type has no range check, but the row's value must match it.
        If row Is Nothing OrElse row.RowState = Data.DataRowState.Deleted OrElse
           expectedReceiptID <= 0 OrElse expectedSheetID <= 0 Then Return False

        Dim receiptID As Long, sheetID As Long, receiptType As Long, owner As Long
        ' The reads short-circuit, so the first missing, null or non-integer column stops the
        ' check. A negative owner is rejected, but 0 is accepted.
        If Not ReadInteger(row, "EsalID", receiptID) OrElse
           Not ReadInteger(row, "DocumentType", sheetID) OrElse
           Not ReadInteger(row, "__VelratoReceiptType", receiptType) OrElse
           Not ReadInteger(row, "SaveUser", owner) OrElse
           receiptID <> expectedReceiptID OrElse sheetID <> expectedSheetID OrElse
           receiptType <> expectedReceiptType OrElse owner < 0 Then Return False

        ' The resource key comes from the catalog's Print definition for this receipt type. If no
        ' such definition exists, no context is produced.
        Dim definition = SilaPermissionCatalog.Find(SilaPermissionCatalog.ReceiptPermissionKey(receiptType, "Print"))
        If definition Is Nothing Then Return False
        context = New VelratoPermissionContext With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = owner, .SheetID = sheetID}
        Return True
    End Function

    ''' <summary>
    ''' Fails on a missing column or a null value. Otherwise the cell's invariant text must parse as
    ''' a plain integer.
    ''' </summary>
    Private Shared Function ReadInteger(row As System.Data.DataRow, column As String, ByRef value As Long) As Boolean
        Return row.Table.Columns.Contains(column) AndAlso Not row.IsNull(column) AndAlso
               Long.TryParse(Convert.ToString(row(column), CultureInfo.InvariantCulture),
                             NumberStyles.Integer, CultureInfo.InvariantCulture, value)
    End Function
End Class
