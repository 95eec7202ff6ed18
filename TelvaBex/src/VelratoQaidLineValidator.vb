' Holds one editable journal line and decides whether it is ready to save. VelratoQaidLineDraft
' stores the line's values, raises change events and tracks a dirty flag. It also keeps a snapshot
' of the values last accepted as persisted, which OpeningMatches compares against later.
' VelratoQaidLineValidator first fills in the note, then normalizes currency and amounts on a
' draft, then checks it rule by rule, turning the first failure into a
' VelratoQaidLineValidationResult with a code, message and focus field. VelratoQaidLineSaveResult
' carries the outcome of a save attempt in the same code, message and focus shape.
Imports System.ComponentModel

''' <summary>
''' Settings that Normalize and Validate read. Both methods substitute a fresh instance for Nothing,
''' giving no default currency, no cost-center rule, no project check and CanEdit True.
''' </summary>
Friend Class VelratoQaidLineValidationContext
    Public Property DefaultCurrencyID As Long
    Public Property DefaultCurrencyName As String = ""
    Public Property RequireCostCenter As Boolean
    Public Property CanEdit As Boolean = True
    ''' <summary>
    ''' Called with the account ID from the line, or the pending control account when no account is
    ''' set; returning True makes a project mandatory for that line. Nothing skips the project rule
    ''' entirely.
    ''' </summary>
    Public Property ProjectRequiredFor As Func(Of Long, Boolean)
End Class

Friend Class VelratoQaidLineValidationResult
    Public Property State As SilaQaidLineValidationState
    Public Property ErrorCode As String = ""
    Public Property ErrorMessage As String = ""
    Public Property FocusField As String = ""

    ''' <summary>
    ''' An unstarted line is reported as Empty rather than Incomplete, so no error text is set, only
    ''' the focus on the debit amount field.
    ''' </summary>
    Public Shared Function EmptyResult() As VelratoQaidLineValidationResult
        Return New VelratoQaidLineValidationResult With {
            .State = SilaQaidLineValidationState.Empty,
            .FocusField = "Currma"
        }
    End Function

    ''' <summary>
    ''' Nothing arguments are stored as empty strings, so callers can read ErrorCode, ErrorMessage
    ''' and FocusField without null checks.
    ''' </summary>
    Public Shared Function IncompleteResult(code As String, message As String, focusField As String) As VelratoQaidLineValidationResult
        Return New VelratoQaidLineValidationResult With {
            .State = SilaQaidLineValidationState.Incomplete,
            .ErrorCode = If(code, ""),
            .ErrorMessage = If(message, ""),
            .FocusField = If(focusField, "")
        }
    End Function

    ''' <summary>
    ''' A valid result keeps the default empty code, message and focus field.
    ''' </summary>
    Public Shared Function ValidResult() As VelratoQaidLineValidationResult
        Return New VelratoQaidLineValidationResult With {
            .State = SilaQaidLineValidationState.Valid
        }
    End Function
End Class

Friend Class VelratoQaidLineDraft
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Created once per instance and never copied, so a clone made by CloneForSqlWrite gets its own
    ''' key.
    ''' </summary>
    Private ReadOnly _clientKey As Guid = Guid.NewGuid()
    Private _gridIndex As Integer
    Private _idNumber As Long
    Private _qaidID As Long
    Private _qaidMalyID As Long
    Private _documentType As Long
    Private _documentID As Long
    ''' <summary>
    ''' Starts at 1, not 0, so a new draft already holds that value in the DocumentWait slot of the
    ''' persisted snapshot.
    ''' </summary>
    Private _documentWait As Integer = 1
    Private _del As Integer
    Private _treeID As Long
    Private _treeName As String = ""
    Private _treeParentName As String = ""
    Private _partyID As Long
    Private _partyName As String = ""
    Private _pendingControlTreeID As Long
    Private _treeCostID As Long
    Private _treeCostName As String = ""
    Private _projectID As Long
    Private _projectName As String = ""
    Private _projectItemID As Long
    Private _projectItemName As String = ""
    Private _garmetraAmalID As Long
    Private _garmetraAmalName As String = ""
    Private _garmetraAmalState As Integer
    ''' <summary>
    ''' Starts at -1 rather than 0, so an untouched draft is distinguishable from one set to type 0.
    ''' </summary>
    Private _garmetraAmalHarakaType As Integer = -1
    Private _currma As Decimal
    Private _currda As Decimal
    Private _ma As Decimal
    Private _da As Decimal
    Private _currID As Long
    Private _currName As String = ""
    Private _currSarf As Decimal
    Private _note As String = ""
    Private _lineDate As Date?
    Private _isDirty As Boolean
    ''' <summary>
    ''' Snapshot of PersistedValues taken by AcceptPersisted. It is Nothing until a line with both
    ''' IDNumber and QaidID above zero is accepted.
    ''' </summary>
    Private _openingPersistedValues() As Object
    ''' <summary>
    ''' Carried through CloneForSqlWrite and cleared by AcceptPersisted; the draft itself never
    ''' reads it.
    ''' </summary>
    Friend Property PendingHeaderSnapshot As Object
    Friend Property RequiresReconcile As Boolean
    ''' <summary>
    ''' OpeningMatches compares these slot by slot, so the order is part of the contract and
    ''' LineDate must stay last. Names, GridIndex, PartyID, PendingControlTreeID, QaidMalyID and
    ''' GarmetraAmalState are not included, so changing only those still matches. The note is trimmed, so
    ''' whitespace-only edits still match.
    ''' </summary>
    Private Function PersistedValues() As Object()
        Return {
            IDNumber, QaidID, DocumentType, DocumentID, TreeID, TreeCostID,
            ProjectID, ProjectItemID, GarmetraAmalID, GarmetraAmalHarakaType, Currma, Currda, ma, da,
            DocumentWait, (If(Note, "")).Trim(), CurrID, CurrSarf, Del, VelratoLineOrder, LineDate
        }
    End Function
    Friend ReadOnly Property HasOpeningWitness As Boolean
        Get
            Return _openingPersistedValues IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no snapshot exists or the argument is Nothing, so an unsaved line never
    ''' matches. The last slot, LineDate, is skipped when the snapshot holds no date, so a snapshot
    ''' taken without a date matches any later date. Object.Equals on the boxed values compares by
    ''' value, so Decimal 1.0 and 1.00 match.
    ''' </summary>
    Friend Function OpeningMatches(actual As VelratoQaidLineDraft) As Boolean
        If _openingPersistedValues Is Nothing OrElse actual Is Nothing Then Return False
        Dim values = actual.PersistedValues()
        If values.Length <> _openingPersistedValues.Length Then Return False
        For i = 0 To values.Length - 1
            If i = values.Length - 1 AndAlso _openingPersistedValues(i) Is Nothing Then Continue For
            If Not Object.Equals(_openingPersistedValues(i), values(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The snapshot and the two pending fields must be assigned after CopyPersistedValues. Its
    ''' closing AcceptPersisted call rebuilds the snapshot from the copy and clears
    ''' PendingHeaderSnapshot and RequiresReconcile, so the source's state would otherwise be lost.
    ''' The snapshot array is cloned so the copy and the source do not share one array.
    ''' </summary>
    Friend Function CloneForSqlWrite() As VelratoQaidLineDraft
        Dim copy As New VelratoQaidLineDraft
        copy.CopyPersistedValues(Me)
        copy._openingPersistedValues = If(_openingPersistedValues Is Nothing, Nothing, DirectCast(_openingPersistedValues.Clone(), Object()))
        copy.PendingHeaderSnapshot = PendingHeaderSnapshot
        copy.RequiresReconcile = RequiresReconcile
        Return copy
    End Function

    ''' <summary>
    ''' Hidden from property grids, and set directly, without SetField, so changing it raises no
    ''' event and does not mark the draft dirty, although OpeningMatches compares it.
    ''' </summary>
    <Browsable(False)>
    Public Property VelratoLineOrder As Long

    Public Property LineDate As Date?
        Get
            Return _lineDate
        End Get
        Set(value As Date?)
            ' Keeps only the date part, so a time such as 14:30 is stored as midnight of the same
            ' day and time-only edits neither raise an event nor mark the line dirty.
            SetField(_lineDate, If(value.HasValue, value.Value.Date, CType(Nothing, Date?)), NameOf(LineDate))
        End Set
    End Property

    Public ReadOnly Property ClientKey As Guid
        Get
            Return _clientKey
        End Get
    End Property

    Public Property GridIndex As Integer
        Get
            Return _gridIndex
        End Get
        Set(value As Integer)
            ' GridIndex changes raise events but never set IsDirty; SetField excludes it by name.
            SetField(_gridIndex, value, NameOf(GridIndex))
        End Set
    End Property

    Public Property IDNumber As Long
        Get
            Return _idNumber
        End Get
        Set(value As Long)
            ' Like GridIndex, a new IDNumber does not set IsDirty, yet it still raises HasStarted
            ' because IDNumber above zero counts as started.
            SetField(_idNumber, value, NameOf(IDNumber))
        End Set
    End Property

    Public Property QaidID As Long
        Get
            Return _qaidID
        End Get
        Set(value As Long)
            SetField(_qaidID, value, NameOf(QaidID))
        End Set
    End Property

    Public Property QaidMalyID As Long
        Get
            Return _qaidMalyID
        End Get
        Set(value As Long)
            SetField(_qaidMalyID, value, NameOf(QaidMalyID))
        End Set
    End Property

    Public Property DocumentType As Long
        Get
            Return _documentType
        End Get
        Set(value As Long)
            SetField(_documentType, value, NameOf(DocumentType))
        End Set
    End Property

    Public Property DocumentID As Long
        Get
            Return _documentID
        End Get
        Set(value As Long)
            SetField(_documentID, value, NameOf(DocumentID))
        End Set
    End Property

    Public Property DocumentWait As Integer
        Get
            Return _documentWait
        End Get
        Set(value As Integer)
            SetField(_documentWait, value, NameOf(DocumentWait))
        End Set
    End Property

    Public Property Del As Integer
        Get
            Return _del
        End Get
        Set(value As Integer)
            SetField(_del, value, NameOf(Del))
        End Set
    End Property

    Public Property TreeID As Long
        Get
            Return _treeID
        End Get
        Set(value As Long)
            SetField(_treeID, value, NameOf(TreeID))
        End Set
    End Property

    Public Property TreeName As String
        Get
            Return _treeName
        End Get
        Set(value As String)
            ' Text setters store Nothing as an empty string, so the name and note getters never
            ' return Nothing and Trim calls on them are safe.
            SetField(_treeName, SafeText(value), NameOf(TreeName))
        End Set
    End Property

    Public Property TreeParentName As String
        Get
            Return _treeParentName
        End Get
        Set(value As String)
            SetField(_treeParentName, SafeText(value), NameOf(TreeParentName))
        End Set
    End Property

    Public Property PartyID As Long
        Get
            Return _partyID
        End Get
        Set(value As Long)
            SetField(_partyID, value, NameOf(PartyID))
        End Set
    End Property

    Public Property PartyName As String
        Get
            Return _partyName
        End Get
        Set(value As String)
            SetField(_partyName, SafeText(value), NameOf(PartyName))
        End Set
    End Property

    Public Property PendingControlTreeID As Long
        Get
            Return _pendingControlTreeID
        End Get
        Set(value As Long)
            SetField(_pendingControlTreeID, value, NameOf(PendingControlTreeID))
        End Set
    End Property

    ''' <summary>
    ''' True when no account is chosen yet but a party is selected under a pending control account;
    ''' Validate accepts this in place of an account.
    ''' </summary>
    Public ReadOnly Property HasPendingParty As Boolean
        Get
            Return _treeID <= 0 AndAlso _partyID > 0 AndAlso _pendingControlTreeID > 0
        End Get
    End Property

    Public Property TreeCostID As Long
        Get
            Return _treeCostID
        End Get
        Set(value As Long)
            SetField(_treeCostID, value, NameOf(TreeCostID))
        End Set
    End Property

    Public Property TreeCostName As String
        Get
            Return _treeCostName
        End Get
        Set(value As String)
            SetField(_treeCostName, SafeText(value), NameOf(TreeCostName))
        End Set
    End Property

    Public Property ProjectID As Long
        Get
            Return _projectID
        End Get
        Set(value As Long)
            SetField(_projectID, value, NameOf(ProjectID))
        End Set
    End Property

    Public Property ProjectName As String
        Get
            Return _projectName
        End Get
        Set(value As String)
            SetField(_projectName, SafeText(value), NameOf(ProjectName))
        End Set
    End Property

    Public Property ProjectItemID As Long
        Get
            Return _projectItemID
        End Get
        Set(value As Long)
            SetField(_projectItemID, value, NameOf(ProjectItemID))
        End Set
    End Property

    Public Property ProjectItemName As String
        Get
            Return _projectItemName
        End Get
        Set(value As String)
            SetField(_projectItemName, SafeText(value), NameOf(ProjectItemName))
        End Set
    End Property

    Public Property GarmetraAmalID As Long
        Get
            Return _garmetraAmalID
        End Get
        Set(value As Long)
            SetField(_garmetraAmalID, value, NameOf(GarmetraAmalID))
        End Set
    End Property

    Public Property GarmetraAmalName As String
        Get
            Return _garmetraAmalName
        End Get
        Set(value As String)
            SetField(_garmetraAmalName, SafeText(value), NameOf(GarmetraAmalName))
        End Set
    End Property

    Public Property GarmetraAmalState As Integer
        Get
            Return _garmetraAmalState
        End Get
        Set(value As Integer)
            SetField(_garmetraAmalState, value, NameOf(GarmetraAmalState))
        End Set
    End Property

    Public Property GarmetraAmalHarakaType As Integer
        Get
            Return _garmetraAmalHarakaType
        End Get
        Set(value As Integer)
            SetField(_garmetraAmalHarakaType, value, NameOf(GarmetraAmalHarakaType))
        End Set
    End Property

    Public Property Currma As Decimal
        Get
            Return _currma
        End Get
        Set(value As Decimal)
            SetField(_currma, value, NameOf(Currma))
        End Set
    End Property

    Public Property Currda As Decimal
        Get
            Return _currda
        End Get
        Set(value As Decimal)
            SetField(_currda, value, NameOf(Currda))
        End Set
    End Property

    Public Property ma As Decimal
        Get
            Return _ma
        End Get
        Set(value As Decimal)
            SetField(_ma, value, NameOf(ma))
        End Set
    End Property

    Public Property da As Decimal
        Get
            Return _da
        End Get
        Set(value As Decimal)
            SetField(_da, value, NameOf(da))
        End Set
    End Property

    Public Property CurrID As Long
        Get
            Return _currID
        End Get
        Set(value As Long)
            SetField(_currID, value, NameOf(CurrID))
        End Set
    End Property

    Public Property CurrName As String
        Get
            Return _currName
        End Get
        Set(value As String)
            SetField(_currName, SafeText(value), NameOf(CurrName))
        End Set
    End Property

    Public Property CurrSarf As Decimal
        Get
            Return _currSarf
        End Get
        Set(value As Decimal)
            SetField(_currSarf, value, NameOf(CurrSarf))
        End Set
    End Property

    Public Property Note As String
        Get
            Return _note
        End Get
        Set(value As String)
            SetField(_note, SafeText(value), NameOf(Note))
        End Set
    End Property

    Public Property IsDirty As Boolean
        Get
            Return _isDirty
        End Get
        Set(value As Boolean)
            ' markDirty is False here so setting the flag neither re-marks the draft dirty nor
            ' raises a HasStarted notification.
            SetField(_isDirty, value, NameOf(IsDirty), markDirty:=False)
        End Set
    End Property

    ''' <summary>
    ''' Any key, amount or non-blank note starts the line; a whitespace-only note, a currency alone,
    ''' a cost center alone or a project alone does not.
    ''' </summary>
    Public ReadOnly Property HasStarted As Boolean
        Get
            Return IDNumber > 0 OrElse
                TreeID > 0 OrElse
                PartyID > 0 OrElse
                PendingControlTreeID > 0 OrElse
                GarmetraAmalID > 0 OrElse
                Currma <> 0D OrElse
                Currda <> 0D OrElse
                ma <> 0D OrElse
                da <> 0D OrElse
                Note.Trim() <> ""
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The snapshot is only taken for a line that has both an IDNumber and a QaidID; otherwise it
    ''' is reset to Nothing, so OpeningMatches returns False afterwards. The dirty flag is written
    ''' directly and the IsDirty event is raised even when the flag was already False.
    ''' </summary>
    Public Sub AcceptPersisted()
        _openingPersistedValues = If(IDNumber > 0 AndAlso QaidID > 0, PersistedValues(), Nothing)
        PendingHeaderSnapshot = Nothing
        RequiresReconcile = False
        _isDirty = False
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsDirty)))
    End Sub

    ''' <summary>
    ''' Each assignment goes through SetField, so the target raises change events and turns dirty
    ''' along the way, then AcceptPersisted at the end leaves it clean with a fresh snapshot.
    ''' GridIndex, ClientKey and the two pending fields are not copied.
    ''' </summary>
    Public Sub CopyPersistedValues(source As VelratoQaidLineDraft)
        If source Is Nothing Then Return
        IDNumber = source.IDNumber
        VelratoLineOrder = source.VelratoLineOrder
        LineDate = source.LineDate
        ' The three document keys are copied only when positive, so a source with 0 keeps the
        ' target's existing values, whereas every other field, including zero amounts, overwrites.
        If source.QaidID > 0 Then QaidID = source.QaidID
        If source.DocumentType > 0 Then DocumentType = source.DocumentType
        If source.DocumentID > 0 Then DocumentID = source.DocumentID
        DocumentWait = source.DocumentWait
        Del = source.Del
        TreeID = source.TreeID
        TreeName = source.TreeName
        TreeParentName = source.TreeParentName
        PartyID = source.PartyID
        PartyName = source.PartyName
        PendingControlTreeID = source.PendingControlTreeID
        TreeCostID = source.TreeCostID
        TreeCostName = source.TreeCostName
        ProjectID = source.ProjectID
        ProjectName = source.ProjectName
        ProjectItemID = source.ProjectItemID
        ProjectItemName = source.ProjectItemName
        GarmetraAmalID = source.GarmetraAmalID
        GarmetraAmalName = source.GarmetraAmalName
        GarmetraAmalState = source.GarmetraAmalState
        GarmetraAmalHarakaType = source.GarmetraAmalHarakaType
        Currma = source.Currma
        Currda = source.Currda
        ma = source.ma
        da = source.da
        CurrID = source.CurrID
        CurrName = source.CurrName
        CurrSarf = source.CurrSarf
        Note = source.Note
        AcceptPersisted()
    End Sub

    Private Shared Function SafeText(value As String) As String
        Return If(value, "")
    End Function

    ''' <summary>
    ''' An equal value returns early with no event and no dirty change. For example, setting Currma
    ''' from 5 to 5 does nothing, while 5 to 6 sets IsDirty and raises both the Currma and
    ''' HasStarted events.
    ''' </summary>
    Private Sub SetField(Of T)(ByRef field As T, value As T, propertyName As String, Optional markDirty As Boolean = True)
        If Object.Equals(field, value) Then Return
        field = value
        If markDirty AndAlso propertyName <> NameOf(GridIndex) AndAlso propertyName <> NameOf(IDNumber) Then _isDirty = True
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        If markDirty Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(HasStarted)))
    End Sub
End Class

Friend NotInheritable Class VelratoQaidLineValidator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Fills the note only for a started line whose note is blank. The header note is trimmed
    ''' first, and a Nothing header note becomes an empty note.
    ''' </summary>
    Public Shared Sub ApplyDefaultNote(draft As VelratoQaidLineDraft, headerNote As String)
        If draft IsNot Nothing AndAlso draft.HasStarted AndAlso draft.Note.Trim() = "" Then
            draft.Note = If(headerNote, "").Trim()
        End If
    End Sub

    ''' <summary>
    ''' Rewrites amounts on the draft through its setters, so any change marks the line dirty and
    ''' raises events. For a Nothing context the default currency ID is 0.
    ''' </summary>
    Public Shared Sub Normalize(draft As VelratoQaidLineDraft, context As VelratoQaidLineValidationContext)
        If draft Is Nothing Then Return
        If context Is Nothing Then context = New VelratoQaidLineValidationContext()

        ' A line without a currency takes the default currency with rate 1. A line already in the
        ' default currency with a zero rate gets rate 1 and, when blank, the default name. Any
        ' other currency keeps its rate, even 0, which Validate then rejects.
        If draft.CurrID <= 0 AndAlso context.DefaultCurrencyID > 0 Then
            draft.CurrID = context.DefaultCurrencyID
            draft.CurrName = context.DefaultCurrencyName
            draft.CurrSarf = 1D
        ElseIf draft.CurrID = context.DefaultCurrencyID AndAlso draft.CurrSarf = 0D Then
            draft.CurrSarf = 1D
            If draft.CurrName.Trim() = "" Then draft.CurrName = context.DefaultCurrencyName
        End If

        ' Amounts round to 3 places and the rate to 4 before the base amounts are derived, so ma
        ' and da come from the rounded values. For example, Currma 10.0005 becomes 10.001, and
        ' with rate 3.75 ma becomes 37.50375 rounded to 37.504. AwayFromZero rounds negative
        ' midpoints outward too: -0.0005 becomes -0.001.
        draft.Currma = Math.Round(draft.Currma, 3, MidpointRounding.AwayFromZero)
        draft.Currda = Math.Round(draft.Currda, 3, MidpointRounding.AwayFromZero)
        draft.CurrSarf = Math.Round(draft.CurrSarf, 4, MidpointRounding.AwayFromZero)
        draft.ma = Math.Round(draft.Currma * draft.CurrSarf, 3, MidpointRounding.AwayFromZero)
        draft.da = Math.Round(draft.Currda * draft.CurrSarf, 3, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and the first failure wins, so its code and focus field describe
    ''' only that one problem. Validate does not call Normalize, so the currency and rate checks see
    ''' whatever the draft currently holds.
    ''' </summary>
    Public Shared Function Validate(draft As VelratoQaidLineDraft, context As VelratoQaidLineValidationContext) _
    As VelratoQaidLineValidationResult
        If draft Is Nothing OrElse Not draft.HasStarted Then
            Return VelratoQaidLineValidationResult.EmptyResult()
        End If
        If context Is Nothing Then context = New VelratoQaidLineValidationContext()
        ' Only a started line reaches the read-only check; an unstarted line on a read-only
        ' journal still returns Empty.
        If Not context.CanEdit Then
            Return VelratoQaidLineValidationResult.IncompleteResult("READ_ONLY", "The journal is read-only.", "Currma")
        End If

        ' Trace: Currma 5 with Currda -2 gives debitFilled True and creditFilled False, so the
        ' first comparison passes and the second clause rejects the line.
        Dim debitFilled = draft.Currma > 0D
        Dim creditFilled = draft.Currda > 0D
        ' This rejects both sides non-zero and neither side filled. A negative amount does not count
        ' as filled, so Currma of -5 with Currda of 0 fails here.
        If debitFilled = creditFilled OrElse (draft.Currma <> 0D AndAlso draft.Currda <> 0D) Then
            Return VelratoQaidLineValidationResult.IncompleteResult(
                "AMOUNT_SIDE", "Enter either debit or credit, not both.", "Currma")
        End If
        ' A line under a pending control account with neither an account nor a party fails here
        ' before the general account check, so focus goes to the party name field.
        If draft.PendingControlTreeID > 0 AndAlso draft.TreeID <= 0 AndAlso draft.PartyID <= 0 Then
            Return VelratoQaidLineValidationResult.IncompleteResult(
                "PARTY_REQUIRED", "اختر الأستاذ المساعد للحساب المالي.", "PartyName")
        End If
        ' Passes with an account, or with a pending party that has both a party and a control
        ' account. A party without a control account and without an account fails here.
        If draft.TreeID <= 0 AndAlso Not draft.HasPendingParty Then
            Return VelratoQaidLineValidationResult.IncompleteResult("ACCOUNT", "Select an account.", "TreeName")
        End If
        If draft.CurrID <= 0 Then
            Return VelratoQaidLineValidationResult.IncompleteResult("CURRENCY", "Select a currency.", "CurrName")
        End If
        If draft.CurrSarf <= 0D Then
            Return VelratoQaidLineValidationResult.IncompleteResult("EXCHANGE_RATE", "Enter an exchange rate.", "CurrSarf")
        End If
        ' Only enforced when the context asks for it; a Nothing context never requires a cost
        ' center.
        If context.RequireCostCenter AndAlso draft.TreeCostID <= 0 Then
            Return VelratoQaidLineValidationResult.IncompleteResult("COST_CENTER", "Select a cost center.", "TreeCostName")
        End If
        ' Reaching this point means TreeID is positive or HasPendingParty holds, so the ID passed
        ' to the delegate is always above zero.
        Dim projectControlId = If(draft.TreeID > 0, draft.TreeID, draft.PendingControlTreeID)
        If context.ProjectRequiredFor IsNot Nothing AndAlso draft.ProjectID <= 0 AndAlso
           context.ProjectRequiredFor(projectControlId) Then
            Return VelratoQaidLineValidationResult.IncompleteResult("PROJECT", "Select a project.", "ProjectName")
        End If
        ' The note check runs last, so a blank note is reported only once every other field is
        ' complete; ApplyDefaultNote can fill it from the header first.
        If draft.Note.Trim() = "" Then
            Return VelratoQaidLineValidationResult.IncompleteResult("NOTE", "Enter the line note.", "Note")
        End If

        Return VelratoQaidLineValidationResult.ValidResult()
    End Function
End Class

''' <summary>
''' Result of a save attempt. IDNumber and PersistedLine are set only by Success, and the error
''' fields stay empty strings in that case.
''' </summary>
Friend Class VelratoQaidLineSaveResult
    Public Property Status As SilaQaidLineSaveStatus
    Public Property IDNumber As Long
    Public Property PersistedLine As VelratoQaidLineDraft
    Public Property ErrorMessage As String = ""
    Public Property ErrorCode As String = ""
    Public Property FocusField As String = ""

    Public Shared Function Success(idNumber As Long, persistedLine As VelratoQaidLineDraft) As VelratoQaidLineSaveResult
        Return New VelratoQaidLineSaveResult With {
            .Status = SilaQaidLineSaveStatus.Saved,
            .IDNumber = idNumber,
            .PersistedLine = persistedLine
        }
    End Function

    Public Shared Function EmptyResult() As VelratoQaidLineSaveResult
        Return New VelratoQaidLineSaveResult With {
            .Status = SilaQaidLineSaveStatus.Empty,
            .FocusField = "Currma"
        }
    End Function

    ''' <summary>
    ''' A Nothing validation is replaced by a fresh result whose code, message and focus field are
    ''' all empty strings.
    ''' </summary>
    Public Shared Function Incomplete(validation As VelratoQaidLineValidationResult) As VelratoQaidLineSaveResult
        Return New VelratoQaidLineSaveResult With {
            .Status = SilaQaidLineSaveStatus.Incomplete,
            .ErrorCode = If(validation, New VelratoQaidLineValidationResult()).ErrorCode,
            .ErrorMessage = If(validation, New VelratoQaidLineValidationResult()).ErrorMessage,
            .FocusField = If(validation, New VelratoQaidLineValidationResult()).FocusField
        }
    End Function

    ''' <summary>
    ''' errorCode falls back to SAVE_FAILED both when omitted and when Nothing is passed explicitly.
    ''' An empty string passed explicitly is kept as empty.
    ''' </summary>
    Public Shared Function Failure(message As String, Optional focusField As String = "", _
                                   Optional errorCode As String = "SAVE_FAILED") As VelratoQaidLineSaveResult
        Return New VelratoQaidLineSaveResult With {
            .Status = SilaQaidLineSaveStatus.Failed,
            .ErrorCode = If(errorCode, "SAVE_FAILED"),
            .ErrorMessage = If(message, ""),
            .FocusField = If(focusField, "")
        }
    End Function
End Class
