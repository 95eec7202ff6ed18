' Turns period keys into date ranges, wraps a range with paging, cancellation, document type and
' filters into a load request, and holds the newest request until the workspace is ready. Callers
' build a VelratoWorkspaceDateRangeSelection, wrap it in a VelratoWorkspaceExplicitLoadRequest and
' hand it to QueueLatest. Later they call MarkReadyAndConsume to take it back. Only one request is
' held: each QueueLatest replaces the previous one, and consuming or Reset empties the slot.
Imports System.Threading

Partial Public NotInheritable Class VelratoWorkspaceDateRange
    Public Property FromDate As Date

    Public Property ToDate As Date

    Public Property PeriodKey As String = String.Empty
End Class

''' <summary>
''' Immutable snapshot of a range. The constructor normalizes its input so values built from
''' different times on the same days carry the same dates.
''' </summary>
Public NotInheritable Class VelratoWorkspaceDateRangeSelection
    Private ReadOnly _fromDate As Date
    Private ReadOnly _toDate As Date
    Private ReadOnly _periodKey As String
    Private ReadOnly _requestVersion As Long

    Public Sub New(fromDate As Date, _
                   toDate As Date, _
                   periodKey As String, _
                   requestVersion As Long)
        ' Times of day are dropped, so an afternoon time becomes midnight of that day and both
        ' ends are whole days.
        _fromDate = fromDate.Date
        _toDate = toDate.Date
        ' Nothing becomes an empty key and surrounding blanks are removed, so PeriodKey is never
        ' Nothing.
        _periodKey = If(periodKey, String.Empty).Trim()
        ' Negative versions are clamped to 0. That is the same value the request's RequestVersion
        ' reports when it has no selection.
        _requestVersion = Math.Max(0L, requestVersion)
    End Sub

    Public ReadOnly Property FromDate As Date
        Get
            Return _fromDate
        End Get
    End Property

    Public ReadOnly Property ToDate As Date
        Get
            Return _toDate
        End Get
    End Property

    Public ReadOnly Property PeriodKey As String
        Get
            Return _periodKey
        End Get
    End Property

    Public ReadOnly Property RequestVersion As Long
        Get
            Return _requestVersion
        End Get
    End Property
End Class

''' <summary>
''' Explicit date/filter request carrying selection, paging and cancellation state.
''' </summary>
Public NotInheritable Class VelratoWorkspaceExplicitLoadRequest
    Private ReadOnly _selection As VelratoWorkspaceDateRangeSelection
    Private ReadOnly _resetPage As Boolean
    Private ReadOnly _cancellationToken As System.Threading.CancellationToken
    Private ReadOnly _documentType As Integer
    Private ReadOnly _filters As Dictionary(Of String, Object)

    Public Sub New(selection As VelratoWorkspaceDateRangeSelection, _
                   resetPage As Boolean, _
                   cancellationToken As System.Threading.CancellationToken)
        ' Short form with document type 0 and no filters, which yields an empty filter snapshot.
        Me.New(selection, resetPage, cancellationToken, 0, Nothing)
    End Sub

    Public Sub New(selection As VelratoWorkspaceDateRangeSelection, _
                   resetPage As Boolean, _
                   cancellationToken As System.Threading.CancellationToken, _
                   documentType As Integer, _
                   filters As IDictionary(Of String, Object))
        _selection = selection
        _resetPage = resetPage
        _cancellationToken = cancellationToken
        _documentType = documentType

        ' Filters are copied into a new dictionary whose keys ignore case, so later changes to the
        ' caller's dictionary do not reach the request; the values are the same references. Keys
        ' that differ only in case collapse to one entry, and the later one in enumeration order
        ' wins.
        Dim filterSnapshot As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If filters IsNot Nothing Then
            For Each pair In filters
                filterSnapshot(pair.Key) = pair.Value
            Next
        End If
        _filters = filterSnapshot
    End Sub

    Public ReadOnly Property Selection As VelratoWorkspaceDateRangeSelection
        Get
            Return _selection
        End Get
    End Property

    Public ReadOnly Property ResetPage As Boolean
        Get
            Return _resetPage
        End Get
    End Property

    Public ReadOnly Property CancellationToken As System.Threading.CancellationToken
        Get
            Return _cancellationToken
        End Get
    End Property

    Public ReadOnly Property DocumentType As Integer
        Get
            Return _documentType
        End Get
    End Property

    Public ReadOnly Property Filters As IReadOnlyDictionary(Of String, Object)
        Get
            Return _filters
        End Get
    End Property

    Public ReadOnly Property RequestVersion As Long
        Get
            ' A request built without a selection, as the parameterless QueueLatest does, reports
            ' version 0.
            Return If(_selection Is Nothing, 0L, _selection.RequestVersion)
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWorkspaceDateRangeHelper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Seven-day window ending on the reference day, which defaults to today. From is six days
    ''' earlier, so both ends are included.
    ''' </summary>
    Public Shared Function CurrentWeek(Optional referenceDate As Date? = Nothing) As VelratoWorkspaceDateRange
        Dim today = If(referenceDate, DateAndTime.Today).Date
        Return New VelratoWorkspaceDateRange With {
            .FromDate = today.AddDays(-6),
            .ToDate = today,
            .PeriodKey = "Week"
        }
    End Function

    ''' <summary>
    ''' Matching ignores case and surrounding blanks. "Today" gives a one-day range, and "Month"
    ''' runs from day 1 of the reference month to the reference day. Any other key, including
    ''' Nothing or empty, falls back to CurrentWeek with PeriodKey "Week".
    ''' </summary>
    Public Shared Function Resolve(periodKey As String, Optional referenceDate As Date? = Nothing) As VelratoWorkspaceDateRange
        Dim today = (If(referenceDate, DateAndTime.Today)).Date
        Select Case (If(periodKey, String.Empty)).Trim().ToUpperInvariant()
            Case "TODAY"
                Return New VelratoWorkspaceDateRange With {
                    .FromDate = today,
                    .ToDate = today,
                    .PeriodKey = "Today"
                }
            Case "MONTH"
                Return New VelratoWorkspaceDateRange With {
                    .FromDate = New Date(today.Year, today.Month, 1),
                    .ToDate = today,
                    .PeriodKey = "Month"
                }
            Case Else
                Return CurrentWeek(today)
        End Select
    End Function
End Class

''' <summary>
''' Coordinates work that needs an explicit workspace date range by holding
''' the latest request until the workspace is marked ready.
''' </summary>
Public NotInheritable Class VelratoWorkspaceDeferredLoadCoordinator
    ''' <summary>
    ''' _ready goes back to False only through Reset. _hasPendingRequest marks the slot as filled
    ''' even when the queued request itself is Nothing.
    ''' </summary>
    Private _ready As Boolean
    Private _hasPendingRequest As Boolean
    Private _pendingRequest As VelratoWorkspaceExplicitLoadRequest

    Public ReadOnly Property IsReady As Boolean
        Get
            Return _ready
        End Get
    End Property

    Public Sub QueueLatest(Optional resetPage As Boolean = True)
        QueueLatest(New VelratoWorkspaceExplicitLoadRequest(Nothing, resetPage, CancellationToken.None))
    End Sub

    Public Sub QueueLatest(selection As VelratoWorkspaceDateRangeSelection, _
                           Optional resetPage As Boolean = True)
        QueueLatest(New VelratoWorkspaceExplicitLoadRequest(selection, resetPage, CancellationToken.None))
    End Sub

    ''' <summary>
    ''' Overwrites any request still waiting with no merge, so only the newest selection and reset
    ''' flag survive. Queuing does not look at _ready, so a request queued after the workspace is
    ''' ready also waits for the next MarkReadyAndConsume.
    ''' </summary>
    Public Sub QueueLatest(request As VelratoWorkspaceExplicitLoadRequest)
        _hasPendingRequest = True
        _pendingRequest = request
    End Sub

    Public Function MarkReadyAndConsume(ByRef resetPage As Boolean) As Boolean
        Dim selection As VelratoWorkspaceDateRangeSelection = Nothing
        Return MarkReadyAndConsume(selection, resetPage)
    End Function

    ''' <summary>
    ''' On False the ByRef arguments keep the values they came in with, because they are assigned
    ''' only after a usable request is found.
    ''' </summary>
    Public Function MarkReadyAndConsume(ByRef selection As VelratoWorkspaceDateRangeSelection, _
                                        ByRef resetPage As Boolean) As Boolean
        Dim request As VelratoWorkspaceExplicitLoadRequest = Nothing
        If Not MarkReadyAndConsume(request) Then Return False

        selection = request.Selection
        resetPage = request.ResetPage
        Return True
    End Function

    ''' <summary>
    ''' Marks ready first, so even a call with nothing pending leaves the coordinator ready. The
    ''' slot is emptied before the cancellation check, so a cancelled request is discarded for good.
    ''' The ByRef request still receives it, but the result is False.
    ''' </summary>
    Public Function MarkReadyAndConsume(ByRef request As VelratoWorkspaceExplicitLoadRequest) As Boolean
        _ready = True
        If Not _hasPendingRequest Then Return False

        request = _pendingRequest
        _hasPendingRequest = False
        _pendingRequest = Nothing

        If request Is Nothing OrElse request.CancellationToken.IsCancellationRequested Then Return False
        Return True
    End Function

    Public Sub Reset()
        _ready = False
        _hasPendingRequest = False
        _pendingRequest = Nothing
    End Sub
End Class
