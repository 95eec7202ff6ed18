' Moves the open session between the company server and a saved branch copy, in both directions,
' and runs a background probe that decides when to offer the way back. SwitchToLocalAsync loads
' the branch profile, opens the branch server and checks its name, closes business forms, then
' passes the opened connection to VelratoStartupCoordinator.SwitchSessionConnection.
' ReturnOnlineAsync first sends the branch outbox, then opens the company connection (cloud or
' direct) and switches back through the same coordinator call. ProbeOnlineWhileLocal feeds a probe
' counter and sets _branchReturnReady, which leads to OfferReturn. _branchSwitchBusy keeps the two
' switch methods from overlapping, and the probe does not run while either switch is in progress.
Imports System.Data.SqlClient
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' ينتقل إلى نسخة الفرع عند انقطاع الاتصال بالشركة.
    Private Async Sub SwitchToLocalAsync()
        ' An Async Sub hands control back at its first Await, so a second trigger could start a
        ' second switch; the busy flag stops that, and it is set only after the profile has
        ' loaded, so the early returns above it leave the flag untouched.
        If _branchSwitchBusy OrElse VelratoStartupCoordinator.IsCoordinatedStartup OrElse IsDisposed Then Return
        Dim lp As SilaBranchLocalProfile = VelratoBranchProfileStore.TryLoad(BranchCompanyKey())
        If lp Is Nothing Then Return
        SilaBranchStartupIdentity.RememberCurrent(lp.CompanyDatabase)
        _branchSwitchBusy = True
        Dim targetConn As SqlConnection = Nothing
        Dim opened As Boolean
        Try
            ' This runs before anything is opened, so refusing here leaves nothing to dispose; the
            ' Finally block still clears the busy flag.
            If SilaBranchFallback.SaveInProgress() Then
                VelratoOfflineDialogs.NoticeOne(Me, "العمل على الفرع", "يجري حفظ مستند الآن. أعد المحاولة بعد لحظات.", VelratoOfflineDialogs.DialogIcon.Information)
                Return
            End If

            ' The opened connection is kept in targetConn so that the Finally block disposes it on
            ' every path.
            Dim dbPath As String = lp.ConnectionString(15)
            Try
                targetConn = Await SilaBranchFallback.OpenSwitchTargetAsync(dbPath, 5)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                VelratoOfflineDialogs.NoticeOne(Me, "العمل على الفرع", "تعذر الوصول إلى نسخة الفرع. تأكد من تشغيل جهاز الفرع ثم اضغط على سطر الحالة للمحاولة مرة أخرى.", VelratoOfflineDialogs.DialogIcon.Information)
                Return
            End Try
            Dim branchConn As SqlConnection = targetConn
            Dim identityMismatch As Boolean
            ' The scalar query runs on the thread pool with a 4-second command timeout so the UI
            ' thread stays free. identityMismatch is written inside the lambda and read only after
            ' the Await, when the lambda has finished. An empty or failed name never counts as a
            ' mismatch, so the switch then continues with branchServer set to "".
            Dim branchServer As String = Await Task.Run(Function()
                                                            Try
                                                                Dim name As String = ""
                                                                Using cmd As New SqlCommand("SELECT @@SERVERNAME", branchConn)
                                                                    cmd.CommandTimeout = 4
                                                                    Dim value = cmd.ExecuteScalar()
                                                                    If value IsNot Nothing Then name = value.ToString()
                                                                End Using
                                                                If name.Length > 0 AndAlso
                                                                   VelratoBranchProfileStore.NormalizeIdentityName(name) <>
                                                                   VelratoBranchProfileStore.NormalizeIdentityName(lp.DataSource) Then
                                                                    identityMismatch = True
                                                                End If
                                                                Return name
                                                            Catch
                                                                Return ""
                                                            End Try
                                                        End Function)
            ' A mismatch stops the switch before any form is closed or any session state changes.
            If identityMismatch Then
                VelratoOfflineDialogs.NoticeOne(Me, "العمل على الفرع", "نسخة الفرع على هذا الجهاز لا تخص هذه الشركة، فلن نفتحها. انتظر عودة الاتصال ثم أعد «تجهيز العمل دون اتصال».", VelratoOfflineDialogs.DialogIcon.Warning)
                Return
            End If
            ' This check repeats after the Awaits: if neither lost flag is set any more, the
            ' switch ends quietly without closing anything.
            If Not _branchLost AndAlso Not SilaCompanyLinkState.IsLost Then Return

            ' Open company documents are closed, and the returned list is kept so that
            ' RememberClosedDocumentNotice can report them later for this company database.
            Dim closedDocuments As List(Of String) = SilaCompanyNavigation.CloseForCompanyLoss(Me, My.Forms.FrmChoseCombany, lp.CompanyDatabase, OBJ.SQLconn.ConnectionString)
            RememberClosedDocumentNotice(lp.CompanyDatabase, closedDocuments)
            ' The return state and probe counter are cleared so that the offer to return starts
            ' from zero on the branch.
            _branchReturnReady = False
            _branchReturnAsked = False
            SilaBranchFallback.ResetReturnCounter()
            ' The coordinator gets a callback that binds the branch connection that is already
            ' open, and receives True with the profile. ReturnOnlineAsync passes False with
            ' Nothing. The Boolean result controls the Finally block.
            opened = Await VelratoStartupCoordinator.SwitchSessionConnection(Me, SilaBranchStartupIdentity.OnlineRegistryConnection(), lp.CompanyDatabase, Function() SilaBranchSession.BindOpenedConnectionAsync(branchConn, lp.CompanyDatabase), branchServer, True, lp)
            ' The failure notice is not shown when the form is disposed, when a final exit was
            ' requested, or when the coordinator reports LastSwitchMissingIdentity.
            If Not opened AndAlso Not IsDisposed AndAlso Not VelratoStartupCoordinator.IsFinalExitRequested AndAlso Not VelratoStartupCoordinator.LastSwitchMissingIdentity Then
                VelratoOfflineDialogs.NoticeOne(Me, "العمل على الفرع", "تعذر الانتقال إلى الفرع الآن. اضغط على سطر الحالة للمحاولة مرة أخرى.", VelratoOfflineDialogs.DialogIcon.Information)
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Only the exception type name is traced, not its message.
            Trace.TraceWarning("SILA_BRANCH_SWITCH_FAILED " & ex.GetType().Name)
            If _branchItems IsNot Nothing Then _branchItems.ShowNotice("تعذر إكمال الانتقال إلى الفرع. اضغط على سطر الحالة للمحاولة مجددًا.")
        Finally
            ' The branch connection is disposed here on every path, including after a successful
            ' switch.
            If targetConn IsNot Nothing Then targetConn.Dispose()
            _branchSwitchBusy = False
            ' On success the lost and paused flags and the coordinator are cleared. On failure
            ' with the link still lost, _branchLost is set so that the next attempt passes the
            ' check before the forms are closed. On failure with the link back while paused,
            ' CompanyLinkChanged runs to resume. The status bar is refreshed in every case.
            If opened Then
                _branchLost = False
                _periodicPaused = False
                _branchCoordinator = Nothing
                ReapplySessionBranchIndicator()
            ElseIf SilaCompanyLinkState.IsLost Then
                _branchLost = True
            ElseIf _periodicPaused Then
                CompanyLinkChanged(Me, EventArgs.Empty)
            End If
            ApplyBranchStatus(VelratoConnectionSettings.LocalCopyActive)
        End Try
    End Sub

    ' تحقق آمن للاتصال بالشركة دون إعادة تهيئة ودون تغيير OBJ.SQLconn أثناء النسخة.
    Private Async Sub ProbeOnlineWhileLocal()
        ' The probe is skipped while another probe or any switch is running.
        If _branchOnlineProbeBusy OrElse _branchSwitchBusy Then Return
        Dim lp As SilaBranchLocalProfile = VelratoConnectionSettings.LocalCopy
        If lp Is Nothing OrElse VelratoBranchSync.ReturnQuestionsOff(True, lp.CompanyDatabase) Then Return
        _branchOnlineProbeBusy = True
        Try
            Dim result As SilaBranchProbeResult = Await SilaBranchFallback.ProbeOnlineAsync(lp.CompanyDatabase, 4)
            ' Results that arrive after the form was disposed, or after LocalCopy was replaced by
            ' another profile object during the Await, are dropped.
            If IsDisposed OrElse Not ReferenceEquals(lp, VelratoConnectionSettings.LocalCopy) Then Return
            If result = SilaBranchProbeResult.Online Then
                ' Readiness is set only when CountReturnProbe(True) returns True. An Online result
                ' that the counter does not accept leaves _branchReturnReady as it was.
                If SilaBranchFallback.CountReturnProbe(True) Then _branchReturnReady = True
            Else
                ' Any result other than Online clears readiness and the asked flag and hides the
                ' return item.
                SilaBranchFallback.CountReturnProbe(False)
                _branchReturnReady = False
                _branchReturnAsked = False
                If _branchItems IsNot Nothing Then _branchItems.ShowReturn(False)
            End If
            ' Readiness stays set until a failed probe or a switch clears it, so OfferReturn runs
            ' again on each probe that follows while it is set.
            If _branchReturnReady Then OfferReturn()
        Finally
            _branchOnlineProbeBusy = False
        End Try
    End Sub

    ' ترسل مستندات الفرع إلى الشركة ثم تفتح اتصال الشركة سحابيًا أو مباشرة وتعود إليها.
    Private Async Sub ReturnOnlineAsync()
        If _branchSwitchBusy OrElse VelratoStartupCoordinator.IsCoordinatedStartup OrElse IsDisposed Then Return
        Dim lp As SilaBranchLocalProfile = VelratoConnectionSettings.LocalCopy
        If lp Is Nothing Then Return
        _branchSwitchBusy = True
        Dim returnedFromWaitForm As Boolean
        Dim returnOpenedConnection As SqlConnection = Nothing
        Try
            ' A fresh probe runs before sending anything; any result other than Online resets the
            ' counter and the flags so that the offer cycle starts over.
            Dim probe As SilaBranchProbeResult = Await SilaBranchFallback.ProbeOnlineAsync(lp.CompanyDatabase, 4)
            If probe <> SilaBranchProbeResult.Online Then
                SilaBranchFallback.ResetReturnCounter()
                _branchReturnReady = False
                _branchReturnAsked = False
                Return
            End If
            ' This is the first of two checks. The second one, after the Awaits below, is needed
            ' because documents can be opened or edited while the outbox is being sent.
            If SilaBranchFallback.SaveInProgress() OrElse SilaBranchFallback.AnyDocumentDirty(Me) Then
                ' The trace calls both checks again, so the logged values are read a second time.
                Trace.TraceInformation("SILA_BRANCH_RETURN_BLOCKED saving=" & SilaBranchFallback.SaveInProgress().ToString() & " dirty=" & SilaBranchFallback.AnyDocumentDirty(Me).ToString())
                VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل", "أغلق المستندات المفتوحة أو احفظها ثم أعد المحاولة.", VelratoOfflineDialogs.DialogIcon.Information)
                _branchReturnAsked = False
                Return
            End If

            ' The outbox is sent to this target from the local profile, and ReadAnswersAfterReturn
            ' uses the same target after a successful switch.
            Dim onlineTarget As String = lp.ConnectionString(30)
            Try
                ' Showing the wait form may fail; the flag records whether it has to be closed.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm("العودة إلى الشركة", "يجري إرسال مستنداتك إلى الشركة...")
                returnedFromWaitForm = True
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                returnedFromWaitForm = False
            End Try
            ' The send races a 120-second delay. If the delay finishes first, the send keeps
            ' running and the return continues. Only a send that completed with Status exactly
            ' "transport" (ordinal comparison) stops the return; a faulted send or any other
            ' status lets it go on.
            Dim sendTask As Task(Of SilaBranchOutboxSendResult) = Task.Run(Function() VelratoStartupCoordinator.SendQuietReturnOutbox(onlineTarget))
            Dim completedTask As Task = Await Task.WhenAny(sendTask, Task.Delay(TimeSpan.FromSeconds(120)))
            If returnedFromWaitForm Then
                Try
                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                End Try
                ' Clearing the flag keeps the Finally block from closing the wait form a second
                ' time.
                returnedFromWaitForm = False
            End If
            If ReferenceEquals(completedTask, sendTask) AndAlso sendTask.Status = TaskStatus.RanToCompletion AndAlso sendTask.Result IsNot Nothing AndAlso String.Equals(sendTask.Result.Status, "transport", StringComparison.Ordinal) Then
                SilaBranchFallback.ResetReturnCounter()
                _branchReturnReady = False
                _branchReturnAsked = False
                Return
            End If

            Dim companyDb As String = lp.CompanyDatabase
            Dim returnConnectionString As String
            Dim registryConnectionString As String
            ' For a cloud binding the company open is authorized with a 15-second cancellation
            ' token; a cancellation or failure goes to the outer Catch.
            If SilaCloudRuntime.IsOnlineBinding Then
                Using reopenCancel As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(15))
                    Await SilaCloudRuntime.AuthorizeCompanyOpenAsync(companyDb, reopenCancel.Token)
                End Using
                returnConnectionString = SilaCompanyLinkState.SessionConnectionString(SilaCloudRuntime.ConnectionString(companyDb), companyDb)
                registryConnectionString = SilaCloudRuntime.ConnectionString(SilaCloudRuntime.Profile.RegistryDatabase)
            Else
                returnConnectionString = VelratoConnectionSettings.OnlineCompanyConnectionString(companyDb, 15)
                registryConnectionString = SilaBranchStartupIdentity.OnlineRegistryConnection()
            End If

            ' A failure to open throws to the outer Catch. When the open succeeds, the Finally
            ' block disposes the connection.
            returnOpenedConnection = Await SilaBranchFallback.OpenSwitchTargetAsync(returnConnectionString, 12)
            Dim returnConn As SqlConnection = returnOpenedConnection
            ' The server name is read as in SwitchToLocalAsync, with no identity comparison; any
            ' error gives "".
            Dim returnedServer As String = Await Task.Run(Function()
                                                              Try
                                                                  Dim name As String = ""
                                                                  Using cmd As New SqlCommand("SELECT @@SERVERNAME", returnConn)
                                                                      cmd.CommandTimeout = 4
                                                                      Dim value = cmd.ExecuteScalar()
                                                                      If value IsNot Nothing Then name = value.ToString()
                                                                  End Using
                                                                  Return name
                                                              Catch
                                                                  Return ""
                                                              End Try
                                                          End Function)

            ' Because OrElse short-circuits, forms are closed only when nothing is saving or
            ' dirty. If CloseBusinessForms returns False, the return stops.
            If SilaBranchFallback.SaveInProgress() OrElse SilaBranchFallback.AnyDocumentDirty(Me) OrElse
               Not SilaCompanyNavigation.CloseBusinessForms(Me, My.Forms.FrmChoseCombany) Then
                VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل", "أغلق المستندات المفتوحة أو احفظها ثم أعد المحاولة.", VelratoOfflineDialogs.DialogIcon.Information)
                _branchReturnAsked = False
                Return
            End If

            _branchReturnReady = False
            _branchReturnAsked = False
            ' The pending fields are reset before the switch, whatever its outcome.
            _branchPending = -1
            _branchPendingStamp = Date.MinValue
            Dim switched As Boolean = Await VelratoStartupCoordinator.SwitchSessionConnection(Me, registryConnectionString, companyDb, Function() SilaBranchSession.BindOpenedConnectionAsync(returnConn, companyDb), returnedServer, False, Nothing)
            If switched Then
                ReapplySessionBranchIndicator()
                ' After a successful switch the answers are read from the profile target, and the
                ' returned documents are shown through the new company connection string.
                ReadAnswersAfterReturn(onlineTarget)
                Await ShowReturnedDocumentsAsync(companyDb, returnConnectionString)
            ElseIf Not IsDisposed AndAlso Not VelratoStartupCoordinator.IsFinalExitRequested Then
                ' If the branch copy is still active, the counter is reset so that the return is
                ' offered again later; otherwise the user is told to choose the company again.
                If VelratoConnectionSettings.LocalCopyActive Then
                    SilaBranchFallback.ResetReturnCounter()
                    VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل", "تعذرت العودة إلى الشركة الآن. تكمل العمل على الفرع، وسنسألك عن العودة مرة أخرى حين يستقر الاتصال.", VelratoOfflineDialogs.DialogIcon.Information)
                Else
                    VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل", "تعذرت العودة إلى الشركة الآن. اختر الشركة من القائمة وادخل من جديد.", VelratoOfflineDialogs.DialogIcon.Information)
                End If
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure clears the return state and leaves the user on the branch.
            Trace.TraceWarning("SILA_BRANCH_RETURN_FAILED " & ex.GetType().Name)
            _branchReturnReady = False
            _branchReturnAsked = False
            SilaBranchFallback.ResetReturnCounter()
            If _branchItems IsNot Nothing Then _branchItems.ShowNotice("تعذرت العودة إلى الشركة. يمكنك مواصلة العمل على الفرع.")
        Finally
            If returnOpenedConnection IsNot Nothing Then returnOpenedConnection.Dispose()
            ' The wait form is still marked as shown only when an exception was thrown between
            ' showing it and the first close.
            If returnedFromWaitForm Then
                Try
                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                End Try
            End If
            _branchSwitchBusy = False
            ' The busy flag is cleared and the branch status refreshed on every exit path.
            ApplyBranchStatus(VelratoConnectionSettings.LocalCopyActive)
        End Try
    End Sub

End Class
