Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports System.Threading.Tasks

Partial Public NotInheritable Class SilaScopedAccountBalance

    ''' <summary>
    ''' Asynchronously reads the account report for the supplied selection.
    ''' </summary>
    ''' <param name="source">Connection source used to capture the request context.</param>
    ''' <param name="selection">Selected report options.</param>
    ''' <param name="currency">Selected display currency.</param>
    ''' <param name="baseCurrency">Base currency ID.</param>
    ''' <param name="selectedBranch">Selected branch filter.</param>
    ''' <param name="fromInclusive">Period start date, inclusive. Ignored for aging reports.</param>
    ''' <param name="toExclusive">Period end date, exclusive. Ignored for aging reports.</param>
    ''' <param name="cost">Cost filter.</param>
    ''' <param name="project">Project filter.</param>
    ''' <returns>The complete account report result.</returns>
    Public Shared Async Function ReadAccountReportAsync( _
        ByVal source As String, _
        ByVal selection As SilaAccountBalanceReportSelection, _
        ByVal currency As Long, _
        ByVal baseCurrency As Long, _
        ByVal selectedBranch As Long, _
        ByVal fromInclusive As Date?, _
        ByVal toExclusive As Date?, _
        ByVal cost As Long?, _
        ByVal project As Long?) _
        As Task(Of SilaAccountBalanceReportResult)
        ' Checked before capture, because selection.Aging is read while building the request.
        If selection Is Nothing Then Throw New ArgumentNullException(NameOf(selection))

        ' Capture on the calling thread, before Task.Run, so the request holds the context as it
        ' was at the call. Aging reports ignore the period, so both dates are captured as Nothing.
        ' The tree is 0 here.
        Dim captured As SilaScopedAccountBalanceRequest = CaptureLocalContext(source, _
                                                                              0, _
                                                                              currency, _
                                                                              baseCurrency, _
                                                                              selectedBranch, _
                                                                              If(selection.Aging, CType(Nothing, Date?), fromInclusive), _
                                                                              If(selection.Aging, CType(Nothing, Date?), toExclusive), _
                                                                              cost, _
                                                                              project)
        Dim result As SilaAccountBalanceReportResult = Await Task.Run(Function()
                                                                          ' Bind the captured request on the pool thread
                                                                          ' before reading, because the read runs there and
                                                                          ' not on the caller's thread.
                                                                          BindAuthority(captured)
                                                                          Dim report As SilaAccountBalanceReportResult = ReadAccountReport(captured, selection)

                                                                          ' Only a ready report is checked against the live
                                                                          ' context. A report that is not ready is returned as
                                                                          ' it is.
                                                                          If report.Ready AndAlso Not LiveCurrent(captured, True) Then
                                                                              Return FailedAccountReport(captured)
                                                                          End If

                                                                          Return report
                                                                      End Function)

        ' Checked again after the await, because the context can change between the background
        ' read and resuming here. A stale result is replaced even if it completed.
        If Not LocalCurrent(captured) Then Return FailedAccountReport(captured)
        Return result
    End Function

    ''' <summary>
    ''' Asynchronously reads the current balance for the supplied tree.
    ''' </summary>
    ''' <param name="connectionString">SQL Server connection string selected by the caller.</param>
    ''' <param name="treeID">Selected tree ID.</param>
    ''' <param name="currencyID">Selected display currency.</param>
    ''' <param name="baseCurrencyID">Base currency ID.</param>
    ''' <returns>The current result, or an unavailable result when the context changed.</returns>
    Public Shared Async Function ReadCurrentAsync( _
        ByVal connectionString As String, _
        ByVal treeID As Long, _
        ByVal currencyID As Long, _
        ByVal baseCurrencyID As Long) _
        As Task(Of SilaScopedAccountBalanceResult)
        ' The current balance takes no branch, period, cost or project filter, so those are
        ' captured as Nothing.
        Dim captured As SilaScopedAccountBalanceRequest = CaptureLocalContext(connectionString, treeID, currencyID, baseCurrencyID, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim result As SilaScopedAccountBalanceResult = Await Task.Run(Function()
                                                                          BindAuthority(captured)
                                                                          Dim current As SilaScopedAccountBalanceResult = ReadNewConnection(captured)

                                                                          ' Only a complete result is checked against the live
                                                                          ' context. An incomplete one is returned unchanged.
                                                                          If current.IsComplete AndAlso Not LiveCurrent(captured, False) Then
                                                                              Return Failed(captured, SilaScopedAccountBalanceState.Unavailable)
                                                                          End If

                                                                          Return current
                                                                      End Function)

        ' Rechecked after resuming, so a result that finished after the context changed is
        ' reported as unavailable.
        If Not LocalCurrent(captured) Then Return Failed(captured, SilaScopedAccountBalanceState.Unavailable)
        Return result
    End Function


End Class
