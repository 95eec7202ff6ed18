' Drives the lab device center's detail panel and its toolbar actions. The detail panel shows a
' message's result preview and, on its tab, its raw text. Every load copies the connection string,
' user and options on the UI thread, then runs the service read off it. It touches controls only
' if the form is still live and its version counter still matches. The link action shows a tube
' picker, asks the user to confirm, restages the message, marks code lookups stale and reloads the
' inbox.
Option Strict On
Option Explicit On
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmLabDeviceCenter
    Inherits XtraForm

    ' ══════════════════════════════════════════════════════════════════════════
    '  Detail panel (preview · raw text)
    ' ══════════════════════════════════════════════════════════════════════════

    Private Async Function LoadDetailsAsync() As Task
        ' Each call takes a fresh token. If load A gets 5 and a newer focus change gets 6,
        ' detailVersion reads 6 when A's read finishes, so A's stale result is dropped.
        Dim version As Integer = System.Threading.Interlocked.Increment(detailVersion)
        Dim id As Long = FocusedId(MessageView)

        ' Clears a spinner that a superseded load may have left showing.
        ResultView.HideLoadingPanel()

        ' A non-positive id means no message is focused. With no connection string, nothing can be
        ' read, so the panel is emptied instead.
        If id <= 0 OrElse String.IsNullOrEmpty(ConnectionString) Then
            ClearDetails()
            Return
        End If

        ' Capture on the UI thread; the reads below run off it.
        Dim connectionStringSnapshot As String = ConnectionString
        Dim userSnapshot = CurrentUser
        Dim showSupersede As Boolean = ShowSupersededCheck.Checked
        ShowLoading(ResultView, ResultGrid)

        Dim preview As DataTable
        Try
            preview = Await Task.Run(Function() LabDeviceConfigurationService.ReadMessageResults(
                connectionStringSnapshot, userSnapshot, id, showSupersede))

            ' The form may have closed, or a newer load may have started, while the read was
            ' running.
            If Not IsLive() OrElse version <> detailVersion Then
                Return
            End If

            ResultView.HideLoadingPanel()
            ' EndDataUpdate sits in Finally so the grid is never left locked if assigning the data
            ' source throws.
            ResultView.BeginDataUpdate()
            Try
                ResultGrid.DataSource = preview
            Finally
                ResultView.EndDataUpdate()
            End Try
        Catch ex As Exception
            ' Failures of superseded loads are swallowed silently, so an old error never
            ' overwrites the current status.
            If IsLive() AndAlso version = detailVersion Then
                ResultView.HideLoadingPanel()
                SetStatus(ex.Message, True)
            End If
            Return
        End Try

        ' The raw text is read only while its tab is showing, and only once
        ' per message.
        If DetailTabs.SelectedTabPage IsNot RawPage OrElse rawMessageId = id Then
            Return
        End If
        ' Only the cropped preview is loaded automatically. The full text waits for an explicit
        ' request.
        Await LoadRawAsync(id, full:=False)
    End Function

    ''' <summary>
    ''' Loads raw text into the memo, either cropped to RawPreviewChars or in full. Setting
    ''' rawMessageId lets LoadDetailsAsync skip refetching the same message.
    ''' </summary>
    Private Async Function LoadRawAsync(id As Long, full As Boolean) As Task
        Dim version As Integer = System.Threading.Interlocked.Increment(rawVersion)
        Dim connectionStringSnapshot As String = ConnectionString
        Dim userSnapshot = CurrentUser
        ' Stays disabled after a full read or an untruncated preview. Only a truncated preview
        ' turns it back on.
        BtnFullRaw.Enabled = False
        RawInfo.Text = "جارٍ قراءة النص الخام…"

        Try
            If full Then
                Dim fullText As String = Await Task.Run(
                    Function() LabDeviceConfigurationService.ReadRawText(connectionStringSnapshot, userSnapshot, id))
                ' Also requires the focused message to still be this id, so text for a message the
                ' user has left is never shown.
                If IsLive() AndAlso version = rawVersion AndAlso FocusedId(MessageView) = id Then
                    RawMemo.Text = fullText
                    rawMessageId = id
                    RawInfo.Text = "النص الخام كاملًا: " & fullText.Length.ToString("N0", CultureInfo.CurrentCulture) & " حرفًا."
                End If
            Else
                ' The preview crops server-side, so a huge blob never comes
                ' down in full just to paint a preview.
                Dim preview As LabDeviceRawPreview = Await Task.Run(
                    Function() LabDeviceConfigurationService.ReadRawTextPreview(
                        connectionStringSnapshot, userSnapshot, id, RawPreviewChars))
                If IsLive() AndAlso version = rawVersion AndAlso FocusedId(MessageView) = id Then
                    RawMemo.Text = preview.Text
                    rawMessageId = id
                    ' Whether more text exists decides whether the full-text button is offered.
                    BtnFullRaw.Enabled = preview.Truncated
                    RawInfo.Text = If(Not preview.Truncated,
                        "النص الخام كاملًا: " & preview.TotalLength.ToString("N0", CultureInfo.CurrentCulture) & " حرفًا.",
                        "يُعرض أول " & RawPreviewChars.ToString("N0", CultureInfo.CurrentCulture) &
                        " حرف من " & preview.TotalLength.ToString("N0", CultureInfo.CurrentCulture) &
                        "؛ «النص كاملًا» يقرأ الباقي.")
                End If
            End If
        Catch ex As Exception
            ' Unlike the success path, this does not check the focused id, only liveness and
            ' version.
            If IsLive() AndAlso version = rawVersion Then
                RawInfo.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                    ex, "FrmLabDeviceCenter.LoadRawAsync",
                    "تعذرت قراءة النص الخام: " & ex.Message)
            End If
        End Try
    End Function

    ' ══════════════════════════════════════════════════════════════════════════
    '  Toolbar actions
    ' ══════════════════════════════════════════════════════════════════════════

    Private Async Sub ReloadInboxClicked(sender As Object, e As EventArgs) _
        Handles BtnReloadInbox.Click
        Try
            ' Refresh the sidebar counters first, then the inbox itself.
            Await RefreshInstrumentCountsAsync()
            If Not IsLive() Then Return
            ' Inbox reload runs only after the counters finish, and stops if the form closed in
            ' between.
            Await LoadInboxAsync(True)
            If Not IsLive() Then Return
            UpdateListenerInfo()
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

    Private Async Sub LinkSpecimenClicked(sender As Object, e As EventArgs) _
        Handles BtnLinkSpecimen.Click

        ' With no focused row there is nothing to link, and the Finally below is not reached.
        Dim row As DataRow = MessageView.GetFocusedDataRow()
        If row Is Nothing Then Return

        Try
            ' Linking is always done BY the lab: a message arrives without any
            ' patient/specimen identity (that is why it is in the inbox) and the
            ' operator binds it to its specimen here.
            Dim scannedCode As String =
                Convert.ToString(row("SampleID"), CultureInfo.CurrentCulture)

            Dim chosenCode As String
            Using picker As New FrmLabTubePicker() With {
                .ConnectionString = ConnectionString,
                .ClinicID = ClinicID,
                .SampleHint = scannedCode
            }
                ' Cancelling the picker returns before any write. The Finally still runs
                ' ApplyMessageActions.
                If picker.ShowDialog(Me) <> DialogResult.OK Then Return
                chosenCode = picker.SelectedSampleCode
            End Using
            ' A blank selection is treated like a cancel.
            If String.IsNullOrWhiteSpace(chosenCode) Then Return

            Dim connectionStringSnapshot As String = ConnectionString
            Dim userSnapshot = CurrentUser
            Dim messageId As Long = Convert.ToInt64(row("IDNumber"),
                                                     CultureInfo.InvariantCulture)
            ' The same trimmed code feeds both the confirmation lookup and the restage, so the
            ' prompt names exactly what gets linked.
            Dim chosenSnapshot As String = chosenCode.Trim()

            ' ApplyMessageActions in Finally runs on every exit after this point, including the
            ' early returns and failures.
            BtnLinkSpecimen.Enabled = False
            ' A read-only lookup that fetches the specimen label for the confirmation prompt
            ' before anything is changed.
            Dim specimenLabel As String = Await RunWriteResultAsync(Function() LabDeviceIngestService.DescribeLinkTarget(
                connectionStringSnapshot, userSnapshot, messageId, chosenSnapshot))
            If Not IsLive() Then Return

            If XtraMessageBox.Show(Me,
                    "ستُربط الرسالة بالعينة " & specimenLabel & "." & Environment.NewLine & "هل هذه هي العينة الصحيحة؟",
                    "ربط الرسالة بعينة",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                ' Declining leaves the message unlinked and reports that as a non-error status.
                SetStatus("لم تُربط الرسالة.", False)
                Return
            End If

            ' Decrypt, deserialize and re-parse: keep the UI thread free.
            Dim linkOutcome As String = Await RunWriteResultAsync(Function() LabDeviceIngestService.Restage(
                connectionStringSnapshot, userSnapshot, messageId, chosenSnapshot))
            Dim resultingStatus As String = linkOutcome
            If Not IsLive() Then Return

            ' Re-running the parse on the stored message binds every code and
            ' may create symbolic/derived rows, so memoized code lookups are
            ' stale from here on.
            codesStale = True

            Await LoadInboxAsync(True)

            ' Any outcome other than "Parsed" is shown flagged as an error, with the message that
            ' some values still need attention.
            SetStatus(If(resultingStatus = "Parsed",
                "رُبطت الرسالة بالعينة؛ القيم جاهزة للمراجعة في شاشة الطلب.",
                "رُبطت الرسالة لكن بعض القيم ما زالت تحتاج تدخلاً (كود غير مربوط أو تحليل غير مطلوب)."),
                resultingStatus <> "Parsed")
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر الربط: " & ex.Message, True)
        Finally
            If IsLive() Then
                ApplyMessageActions()
            End If
        End Try
    End Sub

    Private Async Sub ReprocessClicked(sender As Object, e As EventArgs) _
        Handles BtnReprocess.Click
        Try
            ' Errors from the reprocess pass surface in the status bar rather than escaping the
            ' event handler.
            Await ReprocessRecent(True)
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

End Class
