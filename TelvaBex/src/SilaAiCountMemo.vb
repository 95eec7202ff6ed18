' Approves a stocktake count memo for a user. It opens a read-committed SQL transaction, loads the
' user and gets a fiscal-year value from the non-public OpenShift method, found by reflection. It
' then runs the approval as a delegate through the non-public RunAsWebUser method. The delegate
' checks the session's readiness and approves only when there are no blocking errors and no
' warnings; otherwise it leaves a message and returns. Any exception, including one wrapped by
' reflection, becomes the message of the returned Outcome. A history note is written only after
' the transaction commits with an approval.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Reflection

''' <summary>Approves an inventory memo through the one normal inventory path after validating the current sheet is fully counted.</summary>
''' <remarks>Reflection invokes SilaWebRequests' existing web-user write path.</remarks>
Friend NotInheritable Class SilaAiCountMemo
    Private Shared ReadOnly Flags As BindingFlags = BindingFlags.Static Or BindingFlags.NonPublic
    ''' <summary>
    ''' Resolved once when the type initialises. Approve checks both values for Nothing before
    ''' invoking them, because GetMethod returns Nothing when no static non-public method has that
    ''' name.
    ''' </summary>
    Private Shared ReadOnly RunAsMethod As MethodInfo = GetType(SilaWebRequests).GetMethod("RunAsWebUser", Flags)
    Private Shared ReadOnly ShiftMethod As MethodInfo = GetType(SilaWebRequests).GetMethod("OpenShift", Flags)

    Private Sub New()
    End Sub

    ''' <summary>Approves the pending memo and records a concise history note; failures are reported in the outcome message.</summary>
    Public Shared Function Approve(connectionString As String, userNo As Long, sheetId As Long, sessionId As Long) As Outcome
        Dim result As New Outcome()
        ' If either reflected method is missing, the caller gets a non-approved outcome with a
        ' message pointing to the memo screen instead of an exception.
        If RunAsMethod Is Nothing OrElse ShiftMethod Is Nothing Then
            result.Message = "اعتماد مذكرة الجرد من المساعد غير متاح في هذه النسخة؛ اعتمدها من شاشة «مذكرة الجرد»."
            Return result
        End If
        Try
            Using c As New SqlConnection(connectionString)
                c.Open()
                Using t = c.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim user = SilaWebRequests.LoadUser(c, t, userNo, connectionString)
                    Dim fy As Long = CLng(ShiftMethod.Invoke(Nothing, {c, t, user}))
                    ' The delegate reports only through result. An early return leaves Approved
                    ' False, and unless RunAsWebUser throws, the transaction still commits
                    ' afterwards.
                    Dim write As Action = Sub()
                                               Dim readiness = SilaItemJardMemoService.GetReadiness(sessionId)
                                               If readiness.HasBlockingErrors Then
                                                   ' If items are still uncounted, the message includes
                                                   ' the remaining count in invariant culture, so 7
                                                   ' becomes "7". Other blocking errors get a generic
                                                   ' message.
                                                   result.Message = If(readiness.UncountedCount > 0, "لا تُعتمد مذكرة الجرد قبل عد كل أصناف المخزن المسموحة بالدفتر (المتبقي بلا عد: " & readiness.UncountedCount.ToString(CultureInfo.InvariantCulture) & "). أكمل العد أو استعمل «تصفير غير المجرود» في شاشة «مذكرة الجرد» ثم اعتمدها منها.", "مذكرة الجرد غير جاهزة للاعتماد (أخطاء في الأصناف أو الوحدات أو الصلاحية أو الأرصدة). راجعها في شاشة «مذكرة الجرد».")
                                                   Return
                                               End If
                                               ' Warnings need the user's acknowledgement, which
                                               ' this path cannot collect, so approval is refused
                                               ' here.
                                               If readiness.HasWarnings Then
                                                   result.Message = "في مذكرة الجرد تحذيرات محاسبية (تكلفة صفرية أو رصيد تغيّر بعد العد) تحتاج إقرارك؛ اعتمدها من شاشة «مذكرة الجرد»."
                                                   Return
                                               End If
                                               Dim saved = SilaItemJardMemoService.ApproveSession(sessionId, fy, False, Nothing)
                                               result.Approved = True
                                               result.FatoraId = saved.FatoraID
                                               result.DocumentNo = If(saved.DocumentNo, "")
                                           End Sub
                    ' Exceptions raised inside the delegate or the invoked method come back
                    ' wrapped in TargetInvocationException and are unwrapped in the Catch block.
                    RunAsMethod.Invoke(Nothing, {c, t, user, connectionString, write, "WEB_COUNT_REJECTED"})
                    t.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Unwraps reflection's wrapper so the real exception type and message are used below.
            Dim original = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Dim rejection As SilaWebRejection = TryCast(original, SilaWebRejection)
            ' A SilaWebRejection with an inner exception reports that inner message, truncated to
            ' 300 characters. A rejection without one is mapped through ErrorText using its Code
            ' and Field. Any other exception reports its own message, also truncated to 300.
            If rejection IsNot Nothing AndAlso rejection.InnerException IsNot Nothing Then
                result.Message = "تعذر اعتماد مذكرة الجرد: " + SilaAgentText.Truncate(rejection.InnerException.Message, 300)
            Else
                result.Message = If(rejection Is Nothing, "تعذر اعتماد مذكرة الجرد: " + SilaAgentText.Truncate(original.Message, 300), SilaWebSyncCenterService.ErrorText(rejection.Code, rejection.Field, ""))
            End If
            result.Approved = False
            Return result
        End Try
        ' Runs after the connection is disposed and only on approval. It records both the session
        ' id and the resulting FatoraId.
        If result.Approved Then SilaAiWebDocumentRunner.WriteAssistantHistory(connectionString, userNo, sheetId, result.FatoraId, "اعتماد مذكرة جرد من سيلا AI", "اعتماد مسودة مذكرة جرد رقم [" + sessionId.ToString(CultureInfo.InvariantCulture) + "] حركة [" + result.FatoraId.ToString(CultureInfo.InvariantCulture) + "]")
        Return result
    End Function

    ''' <summary>
    ''' Approved defaults to False. FatoraId and DocumentNo are filled only when ApproveSession
    ''' returns.
    ''' </summary>
    Friend NotInheritable Class Outcome
        Public Property Approved As Boolean
        Public Property Message As String = ""
        Public Property FatoraId As Long
        Public Property DocumentNo As String = ""
    End Class
End Class
