' Manages the studio form's saved-report library and its actions on saved and ready reports.
' Refreshing asks SilaReportStudioRepository for the "list" result on a background task, then
' rebuilds the source filter and rebinds the library rows on the UI thread. The click handlers
' pass their async work through Work, and most of them skip when context is Nothing. Running a
' ready report first resets the current report state and shows its parameters, then runs it only
' when every required parameter has a value.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function RefreshLibraryAsync() As Task
        Dim result = Await Task.Run(Function() SilaReportStudioRepository.Execute(context, "list", New JObject()), lifetime.Token)
        ' The form may have closed while the background call ran, so it stops here before touching
        ' any control.
        If IsDisposed Then Return
        reports.Clear()
        ' A missing or non-array "reports" value yields an empty library rather than an error, and
        ' entries that are not objects are skipped.
        For Each report In If(TryCast(result("reports"), JArray), New JArray()).OfType(Of JObject)()
            reports.Add(report)
        Next
        libraryLoaded = True

        ' Keeps the previous filter key so it can be reselected after the rebuild; an out-of-range
        ' index falls back to "all".
        Dim selectedSource As String = If(LibrarySourceBox.SelectedIndex >= 0 AndAlso LibrarySourceBox.SelectedIndex < librarySources.Count, librarySources(LibrarySourceBox.SelectedIndex), "all")
        ' The flag stays True only while the filter is rebuilt, and Finally clears it even if
        ' rebuilding throws.
        libraryBinding = True
        Try
            ' librarySources and the combo items stay parallel: index 0 is "all", and each later
            ' key's display text sits at the same index.
            librarySources.Clear()
            librarySources.Add("all")
            LibrarySourceBox.Properties.Items.Clear()
            LibrarySourceBox.Properties.Items.Add("كل المصادر")
            For Each report In reports
                Dim source = LibrarySource(report)
                ' Each source key is added once, so three reports from one source give a single
                ' filter entry.
                If Not librarySources.Contains(source.Item1) Then
                    librarySources.Add(source.Item1)
                    LibrarySourceBox.Properties.Items.Add(source.Item2)
                End If
            Next
            ' IndexOf returns -1 when the previous source no longer exists, and Math.Max turns
            ' that into 0, which selects "all".
            LibrarySourceBox.SelectedIndex = Math.Max(0, librarySources.IndexOf(selectedSource))
        Finally
            libraryBinding = False
        End Try
        BindLibraryRows()
        Status(If(reports.Count = 0, "لا توجد تقارير محفوظة بعد. شغّل تقريرًا ثم اضغط «حفظ».", "التقارير المحفوظة: " & reports.Count.ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Async Sub LibraryRefreshClicked(sender As Object, e As EventArgs) Handles LibraryRefreshButton.Click
        If context Is Nothing Then Return
        Await Work(AddressOf RefreshLibraryAsync)
    End Sub

    Private Async Sub LibraryOpenClicked(sender As Object, e As EventArgs) Handles LibraryView.DoubleClick, LibraryOpenButton.Click
        If context Is Nothing OrElse busy Then Return
        Await OpenSelectedSavedAsync()
    End Sub

    Private Async Function OpenSelectedSavedAsync() As Task
        Dim report = SelectedLibraryReport()
        If report Is Nothing Then
            Status("حدد تقريرًا من القائمة أولًا.")
            Return
        End If
        ClearSteps()
        Await Work(Function() OpenReportAsync(CLng(report("id"))))
    End Function

    Private Async Sub RestoreClicked(sender As Object, e As EventArgs) Handles RestoreButton.Click
        If context Is Nothing Then Return
        Await Work(AddressOf RestoreSelectedRevisionAsync)
    End Sub

    Private Async Sub ShareClicked(sender As Object, e As EventArgs) Handles ShareButton.Click
        If context Is Nothing Then Return
        Await Work(AddressOf ShareReportAsync)
    End Sub

    Private Async Sub FavouriteClicked(sender As Object, e As EventArgs) Handles FavouriteButton.Click
        If context Is Nothing Then Return
        Await Work(AddressOf ToggleFavouriteAsync)
    End Sub

    Private Async Sub ReadyDoubleClicked(sender As Object, e As EventArgs) Handles ReadyView.DoubleClick
        If busy Then Return
        ' Only a double-click on a real data row runs the report; hits outside a row or on
        ' negative row handles are ignored.
        Dim hit = ReadyView.CalcHitInfo(ReadyGrid.PointToClient(MousePosition))
        If Not hit.InRow OrElse hit.RowHandle < 0 Then Return
        Await RunSelectedReadyAsync()
    End Sub

    Private Async Function RunSelectedReadyAsync() As Task
        Dim source = SelectedReadySource()
        If source Is Nothing Then
            Status("حدد تقريرًا من القائمة أولًا.")
            Return
        End If
        Dim definition = DefinitionFromSource(source)
        ClearSteps()
        ' Zeroing reportId and revision and clearing the revision list detaches the view from any
        ' previously opened saved report.
        reportId = 0
        revision = 0
        RevisionsBox.Properties.Items.Clear()
        currentDefinition = definition

        currentRun = Nothing
        rendered = Nothing
        ShowEmptyResult()
        ResultTitleLabel.Text = CStr(source("title"))
        ShowParameters(definition)
        Tabs.SelectedTabPage = ResultPage
        RefreshCommandState()
        Dim missing As String = MissingRequiredParameter()
        ' An empty result means every required parameter is filled; otherwise the run stops and
        ' the status names the missing one.
        If missing <> "" Then
            Status("اختر «" + missing + "» ثم اضغط «تشغيل».")
            Return
        End If

        Await RunCurrentAsync()
    End Function

End Class
