' Defines a seat result model and several transports that each take an action string, a seat kind
' and an optional user number and return a VelratoWebSeatResult. The grouped and perpetual
' transports call the activation runtime through the shared ExecuteActivation helper, which maps
' SQL, data and I/O failures to result codes. The cloud transport posts the same three values to a
' company-scoped endpoint. The no-seat transport answers with a fixed route code, and the memory
' transport keeps seats in dictionaries under one lock. Callers read the outcome through
' Succeeded, Message and CountFor.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' One held seat: its kind, user number, a status that starts as "Active", and an optional UTC
''' start time.
''' </summary>
Public NotInheritable Class VelratoWebSeatEntry

    Public Property Kind() As String = ""

    Public Property UserNo() As Integer

    Public Property SeatStatus() As String = "Active"

    Public Property SinceUtc() As DateTime?

End Class

''' <summary>
''' Capacity figures for one seat kind; Free is what remains of Total after Assigned.
''' </summary>
Public NotInheritable Class VelratoWebSeatKindCount

    Public Property Kind() As String = ""

    Public Property Total() As Integer

    Public Property Assigned() As Integer

    Public Property Free() As Integer

End Class

''' <summary>
''' Outcome of one seat call; Code decides success, and the Kind* fields describe a single kind when
''' no Kinds list is filled.
''' </summary>
Public NotInheritable Class VelratoWebSeatResult

    Public Property Code() As String = ""

    Public Property Reason() As String = ""

    Public Property RuntimeDecision() As String = ""

    Public Property Kind() As String _
        = ""

    ''' <summary>
    ''' The -1 default means the count was not reported, which CountFor tests through KindTotal
    ''' &gt;= 0.
    ''' </summary>
    Public Property KindTotal() As Integer _
        = -1

    Public Property KindAssigned() As Integer _
        = -1

    Public Property KindFree() As Integer _
        = -1

    ''' <summary>
    ''' Kinds and Seats cannot be replaced, only filled by adding items, so every result starts with
    ''' two empty lists.
    ''' </summary>
    Public ReadOnly Property Kinds() _
        As New List(Of VelratoWebSeatKindCount)

    Public ReadOnly Property Seats() As New List(Of VelratoWebSeatEntry)

    ''' <summary>
    ''' NOT_FOUND counts as success, so releasing a seat that is not held is not treated as a
    ''' failure.
    ''' </summary>
    Public ReadOnly Property Succeeded() As Boolean
        Get
            Return Code = "OK" OrElse
                   Code = "ACQUIRED" OrElse
                   Code = "EXISTING" OrElse
                   Code = "RELEASED" OrElse
                   Code = "NOT_FOUND"
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return VelratoWebSeats.MessageFor(Me)
        End Get
    End Property

    ''' <summary>
    ''' Prefers a matching entry from Kinds; otherwise builds one from the single-kind fields,
    ''' clamping unreported -1 values to 0. For example, Kind "Bot" with KindTotal 3 and
    ''' KindAssigned -1 yields Total 3 and Assigned 0. It returns Nothing when neither source
    ''' matches.
    ''' </summary>
    Public Function CountFor(kind As String) As VelratoWebSeatKindCount
        Dim existing = Kinds.FirstOrDefault(Function(k) k.Kind = kind)
        If existing IsNot Nothing Then Return existing
        If Me.Kind = kind AndAlso
           KindTotal >= 0 Then
            Return New VelratoWebSeatKindCount With
                {
                 .Kind = kind,
                 .Total = KindTotal,
                 .Assigned = Math.Max(0, KindAssigned),
                 .Free = Math.Max(0, KindFree)
                 }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' A Nothing reason is stored as an empty string, so Reason is never Nothing on failure
    ''' results.
    ''' </summary>
    Public Shared Function Failure(
        code As String,
        Optional reason As String = "") As VelratoWebSeatResult

        Return New VelratoWebSeatResult With {.Code = code, .Reason = If(reason, "")}
    End Function

End Class

''' <summary>
''' Transport for routes that have no seat backend; it contacts nothing and ignores its arguments.
''' </summary>
Public NotInheritable Class VelratoWebNoSeatTransport
    Implements ISilaWebSeatTransport

    Private ReadOnly _route As VelratoWebSeatRoute

    Public Sub New(route As VelratoWebSeatRoute)
        _route = route
    End Sub

    Public ReadOnly Property Route() As VelratoWebSeatRoute _
        Implements ISilaWebSeatTransport.Route
        Get
            Return _route
        End Get
    End Property

    Public Function Execute(
        action As String, kind As String, userNo As Integer?) _
        As VelratoWebSeatResult _
        Implements ISilaWebSeatTransport.Execute
        ' NotVelrato maps to NOT_VELRATO, and every other route given to the constructor maps to
        ' LEGACY.
        Return VelratoWebSeatResult.Failure(
            If(_route = VelratoWebSeatRoute.NotVelrato, "NOT_VELRATO", "LEGACY"), "")
    End Function

End Class

Public NotInheritable Class VelratoWebGroupedSeatTransport
    Implements ISilaWebSeatTransport

    Public ReadOnly Property Route() As VelratoWebSeatRoute _
        Implements ISilaWebSeatTransport.Route
        Get
            Return VelratoWebSeatRoute.Grouped
        End Get
    End Property

    Public Function Execute(
        action As String, kind As String, userNo As Integer?) _
        As VelratoWebSeatResult _
        Implements ISilaWebSeatTransport.Execute
        Return ExecuteActivation(action, kind, userNo, "GROUPED_CONTEXT_REQUIRED")
    End Function

    ''' <summary>
    ''' Shared by the grouped and perpetual transports. contextTokens lists the
    ''' InvalidOperationException messages that mean the context is missing rather than that a real
    ''' error occurred. Exception types that none of the catches name propagate to the caller.
    ''' </summary>
    Friend Shared Function ExecuteActivation(
        action As String, kind As String, userNo As Integer?,
        ParamArray contextTokens As String()) As VelratoWebSeatResult
        Try
            Return VelratoWebSeats.ParseDataSet(
                action,
                SilaActivationRuntime.ExecuteUserSeat(action, kind, userNo, 8))
        Catch ex As SqlException
            Dim numbers As New List(Of Integer)
            Dim marker As String = Nothing
            ' Every error number is kept for the trace. Only the first message starting with
            ' the ordinal prefix "VELRATO:" is passed on as the marker.
            For Each sqlErr As SqlError In ex.Errors
                numbers.Add(sqlErr.Number)
                If marker Is Nothing AndAlso
                   sqlErr.Message IsNot Nothing AndAlso
                   sqlErr.Message.StartsWith("VELRATO:", StringComparison.Ordinal) Then
                    marker = sqlErr.Message
                End If
            Next
            Trace.WriteLine("User seat call refused. Action=" & action &
                            "; Number=" & String.Join(",", numbers))
            ' marker stays Nothing when no SQL error message carried the prefix.
            Return VelratoWebSeats.FromSqlFailure(numbers, marker)
        Catch ex As InvalidOperationException When _
            contextTokens IsNot Nothing AndAlso
            contextTokens.Contains(ex.Message)
            ' Reached only when the message exactly equals one of the caller's tokens, which then
            ' becomes the reason. Other InvalidOperationExceptions propagate.
            Return VelratoWebSeatResult.Failure("UNAVAILABLE", ex.Message)
        Catch ex As DataException
            ' A DataException here is reported as an unreadable response, not as a refusal.
            Return VelratoWebSeatResult.Failure(
                "UNAVAILABLE", "INVALID_RESPONSE")
        Catch ex As Exception When _
            TypeOf ex Is TimeoutException OrElse
            TypeOf ex Is IO.IOException OrElse
            TypeOf ex Is ComponentModel.Win32Exception OrElse
            TypeOf ex Is InvalidCastException
            ' Timeouts, I/O, Win32 and cast failures all become a plain UNAVAILABLE with an empty
            ' reason.
            Return VelratoWebSeatResult.Failure("UNAVAILABLE", "")
        End Try
    End Function

End Class

Public NotInheritable Class VelratoWebPerpetualSeatTransport
    Implements ISilaWebSeatTransport

    Public ReadOnly Property Route() As VelratoWebSeatRoute _
        Implements ISilaWebSeatTransport.Route
        Get
            Return VelratoWebSeatRoute.Perpetual
        End Get
    End Property

    Public ReadOnly Property IdentityKey() As String

    ''' <summary>
    ''' IdentityKey has the form "perpetual|epoch|KEY": the epoch is "0" when no license work is
    ''' captured, and the activation key is trimmed and upper-cased. For example, epoch 5 and key "
    ''' ab12 " give "perpetual|5|AB12".
    ''' </summary>
    Public Sub New()
        Dim work As SilaLicenseWork = SilaActivationRuntime.CaptureLicenseWork()
        IdentityKey = "perpetual|" &
            If(work Is Nothing, "0",
               work.Epoch.ToString(Globalization.CultureInfo.InvariantCulture)) &
            "|" & If(GlobalVariables.ActivationKeyCode, "").Trim().ToUpperInvariant()
    End Sub

    Public Function Execute(
        action As String, kind As String, userNo As Integer?) _
        As VelratoWebSeatResult _
        Implements ISilaWebSeatTransport.Execute
        Try
            ' Both tokens are accepted as context messages, so either one comes back as
            ' UNAVAILABLE with that message as the reason.
            Return VelratoWebGroupedSeatTransport.ExecuteActivation(
                action, kind, userNo,
                "PERPETUAL_CONTEXT_REQUIRED", "BUSINESS_ID_REQUIRED")
        Catch ex As InvalidOperationException
            Trace.WriteLine("Perpetual user seat identity unavailable: " &
                            ex.GetType().Name)
            ' Catches any InvalidOperationException that escapes the helper, meaning one whose
            ' message matched neither token, and reports it as a missing business identity.
            Return VelratoWebSeatResult.Failure(
                "UNAVAILABLE", "BUSINESS_ID_REQUIRED")
        End Try
    End Function

End Class

''' <summary>
''' Cloud response body. Its counts are nullable, so a field missing from the JSON deserializes to
''' Nothing rather than 0.
''' </summary>
Public NotInheritable Class VelratoWebCloudSeatReply

    Public Property ResultCode() As String

    Public Property Reason() As String

    Public Property Kind() As String

    Public Property KindTotal() As Integer?

    Public Property KindAssigned() As Integer?

    Public Property KindFree() As Integer?

    Public Property RuntimeDecision() As String

    Public Property Kinds() As List(Of VelratoWebSeatKindCount)

    Public Property Seats() As List(Of VelratoWebSeatEntry)

End Class

Public NotInheritable Class VelratoWebCloudSeatTransport
    Implements ISilaWebSeatTransport

    Public ReadOnly Property Route() As VelratoWebSeatRoute _
        Implements ISilaWebSeatTransport.Route
        Get
            Return VelratoWebSeatRoute.Cloud
        End Get
    End Property

    Public Function Execute(
        action As String, kind As String, userNo As Integer?) _
        As VelratoWebSeatResult _
        Implements ISilaWebSeatTransport.Execute
        Dim company = SilaCloudRuntime.SelectedCloudCompany
        ' Checked before any request is made, so an unselected or empty company never reaches the
        ' network.
        If company Is Nothing OrElse
           company.CompanyId = Guid.Empty Then
            Return VelratoWebSeatResult.Failure(
                "UNAVAILABLE", "CLOUD_COMPANY_REQUIRED")
        End If

        Try
            ' Blocking happens on a pool thread, so the async request's continuations do not
            ' depend on the caller's synchronization context.
            Dim reply = Task.Run(
                Function()
                    Using source =
                        New Threading.CancellationTokenSource(
                            TimeSpan.FromSeconds(20))
                        ' The token cancels the request after 20 seconds. The source is disposed
                        ' only after GetResult returns, because the wait sits inside the Using
                        ' block.
                        Return SilaCloudRuntime.RequestAsync(Of VelratoWebCloudSeatReply)(
                             Net.Http.HttpMethod.Post,
                             "v1/companies/" & company.CompanyId.ToString() &
                                 "/user-seats",
                             New With {.Action = action, .Kind = kind,
                                       .UserNo = userNo},
                             source.Token, Nothing, Nothing).GetAwaiter().GetResult()
                    End Using
                End Function).GetAwaiter().GetResult()
            Return VelratoWebSeats.FromCloudReply(reply)
        Catch ex As SilaCloudRequestException
            ' Server-side refusals keep their HTTP status and server code for mapping, unlike the
            ' transport failures below.
            Return VelratoWebSeats.FromCloudFailure(ex.StatusCode, ex.ServerCode)
        Catch ex As Exception When _
            TypeOf ex Is Net.Http.HttpRequestException OrElse
            TypeOf ex Is OperationCanceledException OrElse
            TypeOf ex Is TimeoutException OrElse
            TypeOf ex Is IO.IOException
            ' Network errors, cancellation from the 20-second limit, timeouts and I/O all become
            ' UNAVAILABLE with no reason.
            Return VelratoWebSeatResult.Failure("UNAVAILABLE", "")
        Catch ex As JsonException
            Return VelratoWebSeatResult.Failure(
                "UNAVAILABLE", "INVALID_RESPONSE")
        End Try
    End Function

End Class

''' <summary>
''' In-memory transport. Its route, capacities, seats held by other businesses, an outage flag and a
''' canned refusal can all be set directly. Held maps "kind:userNo" keys to acquire times, and Calls
''' logs every Execute call.
''' </summary>
Public NotInheritable Class VelratoWebMemorySeatTransport
    Implements ISilaWebSeatTransport

    ''' <summary>
    ''' Execute and ReleaseInCenter lock on this object, and Count is called only while it is held.
    ''' </summary>
    Private ReadOnly gate As New Object()

    Public Property RouteValue() As VelratoWebSeatRoute _
        = VelratoWebSeatRoute.Grouped

    Public ReadOnly Property Totals() As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

    Public ReadOnly Property OtherBusiness() As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

    Public Property Unavailable() As Boolean

    Public Property Refusal() As VelratoWebSeatResult

    Public ReadOnly Property Held() As New Dictionary(Of String, DateTime)(StringComparer.Ordinal)

    Public ReadOnly Property Calls() As New List(Of String)

    ''' <summary>
    ''' Seeds capacity for the two kinds that list requests report.
    ''' </summary>
    Public Sub New(webSeats As Integer, aiSeats As Integer)
        Totals("WebUser") = webSeats
        Totals("Bot") = aiSeats
    End Sub

    Public ReadOnly Property Route() As VelratoWebSeatRoute _
        Implements ISilaWebSeatTransport.Route
        Get
            Return RouteValue
        End Get
    End Property

    ''' <summary>
    ''' Builds keys such as "WebUser:12" with invariant digits; list requests split them back apart
    ''' on ':'.
    ''' </summary>
    Public Shared Function Key(kind As String, userNo As Integer) As String
        Return kind & ":" & userNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Drops a seat without going through Execute, so the removal is not recorded in Calls.
    ''' </summary>
    Public Sub ReleaseInCenter(kind As String, userNo As Integer)
        SyncLock gate
            Held.Remove(Key(kind, userNo))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Missing kinds count as 0. Assigned adds other businesses' seats to the local held keys with
    ''' the same prefix. For example, total 3, other 1 and two held seats give assigned 3 and free
    ''' 0.
    ''' </summary>
    Private Function Count(kind As String) As VelratoWebSeatKindCount
        Dim total As Integer = 0
        Dim assigned As Integer = 0
        Totals.TryGetValue(kind, total)
        OtherBusiness.TryGetValue(kind, assigned)
        Dim heldHere = Held.Keys.Where(
            Function(k) k.StartsWith(kind & ":",
                StringComparison.Ordinal)).Count()
        assigned += heldHere
        Return New VelratoWebSeatKindCount With
            {
             .Kind = kind,
             .Total = total,
             .Assigned = assigned,
             .Free = Math.Max(0, total - assigned)
             }
    End Function

    Public Function Execute(
        action As String, kind As String, userNo As Integer?) _
        As VelratoWebSeatResult _
        Implements ISilaWebSeatTransport.Execute
        SyncLock gate
            ' Every call is logged before any refusal check, so refused calls appear in Calls too.
            Calls.Add(action & ":" & kind & ":" &
                If(userNo Is Nothing, "",
                   userNo.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            ' Route is checked first, then Unavailable, then Refusal. Refusal is returned as the
            ' same instance on every call.
            If RouteValue = VelratoWebSeatRoute.NotVelrato OrElse
               RouteValue = VelratoWebSeatRoute.Legacy Then _
                Return New VelratoWebNoSeatTransport(RouteValue) _
                    .Execute(action, kind, userNo)
            If Unavailable Then _
                Return VelratoWebSeatResult.Failure("UNAVAILABLE", "")
            If Refusal IsNot Nothing Then Return Refusal

            Dim result As New VelratoWebSeatResult With {.Kind = If(kind, "")}
            Select Case action
                Case "acquire"
                    Dim k = Key(kind, userNo.Value)
                    ' A seat the user already holds returns EXISTING without any capacity check.
                    If Held.ContainsKey(k) Then
                        result.Code = "EXISTING"
                    Else
                        Dim seat = Count(kind)
                        ' Exhaustion returns at once with KindFree 0, skipping the count refresh
                        ' at the end.
                        If seat.Free <= 0 Then _
                            Return New VelratoWebSeatResult With
                                {
                                 .Code = "SEATS_EXHAUSTED",
                                 .Kind = kind,
                                 .KindTotal = seat.Total,
                                 .KindAssigned = seat.Assigned,
                                 .KindFree = 0
                                 }
                        Held(k) = DateTime.UtcNow
                        result.Code = "ACQUIRED"
                    End If
                Case "release"
                    ' Dictionary.Remove reports whether the key existed, which chooses RELEASED or
                    ' NOT_FOUND.
                    result.Code = If(
                        Held.Remove(Key(kind, userNo.Value)),
                        "RELEASED", "NOT_FOUND")
                ' Any action other than acquire or release lists seats; a Nothing kind includes
                ' both kinds and every held seat.
                Case Else
                    result.Code = "OK"
                    result.RuntimeDecision = "OK"
                    For Each seatKind In {"WebUser", "Bot"}
                        If kind Is Nothing OrElse
                           kind = seatKind Then _
                            result.Kinds.Add(Count(seatKind))
                    Next

                    For Each kvp In Held
                        Dim parts = kvp.Key.Split(":"c)
                        If kind Is Nothing OrElse
                           parts(0) = kind Then
                            result.Seats.Add(New VelratoWebSeatEntry With
                                {
                                 .Kind = parts(0),
                                 .UserNo = Integer.Parse(parts(1),
                                     Globalization.CultureInfo.InvariantCulture),
                                 .SinceUtc = kvp.Value
                                 })
                        End If
                    Next
            End Select
            ' Non-list results carry the counts after the change, so a successful acquire already
            ' includes the new seat.
            If result.Code <> "OK" Then
                Dim seat = Count(kind)

                result.KindTotal = seat.Total
                result.KindAssigned = seat.Assigned
                result.KindFree = seat.Free
            End If
            Return result
        End SyncLock
    End Function

End Class
