' Loads the studio's capability catalog and runs reports for the form, keeping slow work off the
' UI thread with Task.Run. LoadStudioAsync captures the shared context that later calls reuse.
' Work is the single busy-guarded runner: it demands the context, runs an action and turns
' failures into status text. The Run button chooses a path by the selected tab; a definition run
' shows its result and then starts reconciliation in the background, which reports back only if
' its run is still current.
Imports System.Threading
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Load + catalog"

    ''' <summary>
    ''' On failure the form still opens, with empty capabilities and the failure text shown in the
    ''' prompt area.
    ''' </summary>
    Private Async Function LoadStudioAsync() As Task
        loadFailure = Nothing
        SetBusy(True)
        Status("يجهّز الاستوديو…")
        Try
            context = VelratoReportStudioContext.CaptureNative()
            ' A local copy keeps the background lambda on the captured context even if the field
            ' changes later.
            Dim ctx = context
            Dim caps = Await Task.Run(Function() SilaReportStudioService.Catalog(ctx))
            ' The form may have closed during the await, so controls are left untouched.
            If IsDisposed OrElse lifetime.IsCancellationRequested Then Return
            ApplyCatalog(caps)
            Status(If(GenerateAllowed(),
                "اكتب ما تريد أن تعرفه ثم اضغط Enter، أو اختر تقريرًا من «تقارير جاهزة».",
                "اختر تقريرًا من «تقارير جاهزة» أو من «تقاريري» ثم اضغط «تشغيل»."))
        Catch ex As Exception
            loadFailure = ex
            VelratoFailureDiagnostics.Capture(ex, "SilaStudio.Load", "", Nothing)
            If IsDisposed Then Return
            ' An empty JObject lets ApplyCapabilities run without a catalog.
            capabilities = New JObject()
            ApplyCapabilities()
            PromptPanel.Visible = True
            AiReasonLabel.Text = LoadFailureText()
            AiReasonLabel.Visible = True
            Status(LoadFailureText())
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Function

#End Region

#Region "Work runner"

#Disable Warning BC42105
    ''' <summary>
    ''' Returns True only when the action completes; a busy form or any failure returns False, with
    ''' the message kept in lastFailure and shown as status.
    ''' </summary>
    Private Async Function Work(ByVal action As Func(Of Task)) As Task(Of Boolean)
        ' A second request while one is running is dropped, not queued.
        If busy Then Return False
        lastFailure = Nothing
        SetBusy(True)
        Try
            If context IsNot Nothing Then
                Dim ctx = context
                Await Task.Run(Sub() SilaReportStudioService.Demand(ctx))
            End If
            Await action()
            Return True
        Catch ex As OperationCanceledException
            lastFailure = "أُوقف الطلب."
        Catch ex As Exception
            lastFailure = FriendlyError(ex)
        Finally
            ' requestCancel is released on every exit path, so each request needs a fresh source.
            If requestCancel IsNot Nothing Then
                requestCancel.Dispose()
                requestCancel = Nothing
            End If
            If Not IsDisposed Then SetBusy(False)
        End Try
        ' Reached only after a failure, because success returns inside Try.
        If Not IsDisposed Then Status(lastFailure)
        Return False
    End Function
#Enable Warning BC42105

#End Region

#Region "Generate"

#End Region

#Region "Run path"

    Private Async Sub RunClicked(sender As Object, e As EventArgs) Handles RunButton.Click
        If busy Then Return
        If Tabs.SelectedTabPage Is ReadyPage Then
            Await RunSelectedReadyAsync()
        ElseIf Tabs.SelectedTabPage Is LibraryPage Then
            Await OpenSelectedSavedAsync()
        ElseIf currentDefinition Is Nothing Then
            Status("اكتب طلبك أولًا، أو اختر تقريرًا من «تقارير جاهزة».")
        Else
            Await RunCurrentAsync()
        End If
    End Sub

    Private Async Function RunCurrentAsync() As Task
        Dim composed As JObject
        Try
            ' An invalid composition is reported directly and never reaches Work.
            composed = ComposeDefinition()
        Catch bad As ArgumentException
            Status(bad.Message)
            Return
        End Try
        Dim explanation = ExplainBox.Text
        Await Work(Function() RunDefinitionAsync(composed, explanation, lifetime.Token))
    End Function

    Private Async Function RunDefinitionAsync(ByVal definition As JObject,
                                              ByVal explanation As String,
                                              ByVal token As CancellationToken,
                                              Optional ByVal prebuilt As VelratoReportRunResult = Nothing) As Task
        If definition Is Nothing Then Throw New ArgumentException("لا يوجد تقرير لتشغيله.")
        Dim run As VelratoReportRunResult
        ' A prebuilt result is reused only when it succeeded and has an output table; otherwise
        ' the test hook runs, else the real report runs in the background.
        If prebuilt IsNot Nothing AndAlso prebuilt.Ok AndAlso prebuilt.OutputTable IsNot Nothing Then
            run = prebuilt
        ElseIf TestRunner IsNot Nothing Then
            run = TestRunner.Invoke(definition)
        Else
            Dim ctx = context
            Status("يقرأ البيانات ويحسب التقرير…")
            run = Await Task.Run(Function()
                                     Return SilaReportStudio.Run(ctx, definition, token)
                                 End Function, token)
        End If
        If IsDisposed Then Return
        If run Is Nothing OrElse Not run.Ok Then
            ' Throwing lets Work turn the run's message (empty if none) into lastFailure.
            Throw New InvalidOperationException(If(run IsNot Nothing, If(run.Message, ""), ""))
        End If
        ShowResult(definition, run, explanation)
        Tabs.SelectedTabPage = ResultPage
        ' Async Sub, so reconciliation continues after this method returns.
        StartReconciliation(run)
    End Function

    Private Async Sub StartReconciliation(ByVal run As VelratoReportRunResult)
        ' Only real runs whose current definition carries the free badge are reconciled.
        If context Is Nothing OrElse TestRunner IsNot Nothing OrElse run Is Nothing OrElse
           BadgeFor(currentDefinition) <> BadgeFree Then Return
        Dim ctx = context
        Dim token = lifetime.Token
        ' Cancellation and disposal end silently; other errors are logged and shown.
        Try
            Status("يطابق النتيجة بالرقم الرسمي…")
            Dim badge As String = Await Task.Run(
                    Function() SilaReportStudioReconcile.Line(ctx, run, token), token)
            ' A newer run replaces currentRun, so a late badge is dropped.
            If IsDisposed OrElse currentRun IsNot run Then Return
            SetReconciliation(badge)
            Status(ResultSummaryText())
        Catch ex As OperationCanceledException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "SilaStudio.Reconcile", "", Nothing)
            If Not IsDisposed Then Status(FriendlyError(ex))
        End Try
    End Sub

#End Region

End Class
