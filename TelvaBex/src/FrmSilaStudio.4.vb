' Handles the studio form's save, send, tab, keyboard, choice and suggestion events, and most of
' them lead into SendPromptAsync. That method shows the user's turn, runs DoSend through Work
' under a cancellable token, then shows the reply and records it or shows a failure message. The
' handlers share the busy, loading, context, pendingChoices and history state, and return early
' while busy.
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Drawing
Imports DevExpress.XtraTab
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits XtraForm

    Private Async Sub SaveClicked(sender As Object, e As EventArgs) Handles SaveButton.Click
        If busy OrElse context Is Nothing Then Return
        Dim pkg As String
        ' The definition is built on the UI thread before Work runs; an ArgumentException from
        ' ComposeDefinition is shown in the status and stops the save.
        Try
            pkg = ComposeDefinition().ToString()
        Catch ex As ArgumentException
            Status(ex.Message)
            Return
        End Try
        Await Work(Function() DoSave(pkg))
    End Sub

    Private Async Sub SendClicked(sender As Object, e As EventArgs) Handles SendButton.Click
        Await SendPromptAsync(PromptBox.Text)
    End Sub

    Private Async Sub TabChanged(sender As Object, e As TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Loads the library only the first time its page is selected, and not while loading is
        ' set, with no context, or during another operation.
        If loading OrElse context Is Nothing OrElse e.Page IsNot LibraryPage OrElse libraryLoaded OrElse busy Then Return
        Await Work(AddressOf RefreshLibraryAsync)
    End Sub

    Private Async Sub PromptKeyDown(sender As Object, e As KeyEventArgs) Handles PromptBox.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Not e.Shift Then
            ' Enter sends and SuppressKeyPress keeps it out of the box; Shift+Enter is left to the
            ' editor.
            e.SuppressKeyPress = True
            If Not busy Then Await SendPromptAsync(PromptBox.Text)
        End If
    End Sub

    Friend Async Function SendPromptAsync(text As String, Optional shown As String = Nothing) As Task
        If busy OrElse String.IsNullOrWhiteSpace(text) Then Return
        Dim user = text.Trim()
        ' Retries a failed studio load before sending, except in hostless mode.
        If loadFailure IsNot Nothing AndAlso Not hostless Then
            Await LoadStudioAsync()
        End If
        ' The await may finish after the form has closed.
        If IsDisposed Then Return
        ' If loading still failed or generation is not allowed, the turn and an explanation are
        ' shown, nothing is sent and the prompt text is kept.
        If loadFailure IsNot Nothing OrElse Not GenerateAllowed() Then
            AppendTurn(SpeakerUser, If(String.IsNullOrWhiteSpace(shown), user, shown))
            Dim say = If(loadFailure IsNot Nothing, LoadFailureText(), AiReasonText() & " التقارير الجاهزة والمحفوظة تعمل كما هي.")
            AppendTurn(SpeakerVelrato, say)
            Status(say)
            Return
        End If
        AppendTurn(SpeakerUser, If(String.IsNullOrWhiteSpace(shown), user, shown))
        ' Clearing the box under the loading flag marks the change as programmatic for handlers
        ' that check it.
        loading = True
        Try : PromptBox.Text = "" : Finally : loading = False : End Try
        HideChoices()
        ClearSteps()
        ' Each send gets a fresh source linked to the form's lifetime, so closing the form also
        ' cancels the request.
        requestCancel = CancellationTokenSource.CreateLinkedTokenSource(lifetime.Token)
        Dim token = requestCancel.Token
        Dim replyText As String = Nothing
        ' Work reports success; the reply comes back through the captured replyText.
        Dim ok = Await Work(Async Function()
                                replyText = Await DoSend(user, token)
                            End Function)
        If IsDisposed Then Return
        FinishSteps(Not ok)
        If ok Then
            AppendTurn(SpeakerVelrato, replyText)
            history.Add(New JObject(New JProperty("user", user), New JProperty("reply", If(replyText, ""))))
            ' Only the six most recent exchanges are kept, oldest removed first.
            While history.Count > 6
                history.RemoveAt(0)
            End While
        Else
            AppendTurn(SpeakerVelrato, If(String.IsNullOrWhiteSpace(lastFailure), "لم يكتمل الطلب الآن. أعد المحاولة بعد قليل.", lastFailure))
            ' Typed text is restored only when it was not a choice and the user has not typed
            ' something new.
            If String.IsNullOrWhiteSpace(shown) AndAlso PromptBox.Text = "" Then
                loading = True
                Try : PromptBox.Text = user : Finally : loading = False : End Try
            End If
        End If
        If PromptPanel.Visible AndAlso PromptBox.CanFocus Then PromptBox.Focus()
    End Function

    Private Async Sub ChoiceClicked(sender As Object, e As EventArgs) Handles ChoiceButton1.Click, ChoiceButton2.Click, ChoiceButton3.Click, ChoiceButton4.Click
        If busy OrElse pendingChoices Is Nothing Then Return
        Dim all = ChoiceButtons()
        Dim index = Array.IndexOf(all, DirectCast(sender, SimpleButton))
        If index < 0 Then Return
        Dim choice As JObject
        ' With more choices than buttons, the last button opens a picker: for 6 choices and 4
        ' buttons, indexes 0 to 2 pick directly and index 3 opens the full list.
        If pendingChoices.Count > all.Length AndAlso index = all.Length - 1 Then
            choice = PickFromAllChoices()
            If choice Is Nothing Then Return
        Else
            choice = DirectCast(pendingChoices(index), JObject)
        End If
        Dim value = If(CStr(choice("value")), "")
        Dim label = If(CStr(choice("label")), "")
        ' The value is sent and the label is displayed; an empty value falls back to the label.
        Await SendPromptAsync(If(value = "", label, value), label)
    End Sub

    Private Async Sub SuggestionClicked(sender As Object, e As EventArgs) Handles SuggestionButton1.Click, SuggestionButton2.Click, SuggestionButton3.Click, SuggestionButton4.Click
        ' The button's caption is the prompt itself.
        Dim text = DirectCast(sender, SimpleButton).Text
        If busy OrElse String.IsNullOrWhiteSpace(text) Then Return
        Await SendPromptAsync(text)
    End Sub

End Class
