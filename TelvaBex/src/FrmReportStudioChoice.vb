' Runs a selection dialog in one of three modes: picking one entity from a grid, choosing users
' and groups to share a report with, or searching a lookup whose results refill that grid.
' ConfigureEntities loads id/label rows into the grid. ConfigureSharing hides the grid and fills a
' checked list, recording each entry's kind and id in targets. ConfigureLookup shows a search
' panel so that the Shown event or the search controls run SearchChoices. Apply copies the outcome
' into the Selected properties and sets DialogResult to OK.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json.Linq

Public Class FrmReportStudioChoice

    Private lookupContext As VelratoReportStudioContext
    Private lookupKey As String
    Private lookupPeriod As Long?
    Private lookupCaption As String
    ''' <summary>
    ''' Set while SearchChoices is running so that a second Enter, click or Shown event cannot start
    ''' an overlapping search.
    ''' </summary>
    Private searching As Boolean
    Friend Property SelectedLabel As String
    Private sharing As Boolean
    ''' <summary>
    ''' A grid row counts as chosen only after a row click or Space on the focused row. Any focus
    ''' change clears this flag, so moving with the arrow keys alone never enables Apply.
    ''' </summary>
    Private explicitlySelected As Boolean
    ''' <summary>
    ''' Holds the kind ("users" or "groups") and id of each ShareChoices item, in the order the
    ''' items were added. Apply relies on this, since a checked index i reads targets(i).
    ''' </summary>
    Private ReadOnly targets As New List(Of Tuple(Of String, String))
    Friend Property SelectedId As String
    Friend Property SelectedUsers As JArray
    Friend Property SelectedGroups As JArray

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from objects carrying "id" and "label". The Arabic column name is also the
    ''' key Apply reads the label back with.
    ''' </summary>
    Friend Sub ConfigureEntities(caption As String, items As JArray)

        sharing = False
        explicitlySelected = False
        HeaderLabel.Text = caption
        DescriptionLabel.Text = "اختر الاسم المطلوب ثم اضغط اعتماد الاختيار."

        Dim labels As New DataTable()
        labels.Columns.Add("id")
        labels.Columns.Add("الاسم")
        For Each item As JObject In items
            labels.Rows.Add(CStr(item("id")), CStr(item("label")))
        Next

        ChoiceGrid.DataSource = labels
        ChoiceView.PopulateColumns()
        ChoiceView.Columns("id").Visible = False
        ' Leaves no row focused, so the user must pick a row before Apply is enabled.
        ChoiceView.FocusedRowHandle = Integer.MinValue
        ApplyButton.Enabled = False

    End Sub

    Friend Sub ConfigureSharing(lookup As JObject, saved As JObject)

        sharing = True
        ChoiceGrid.Visible = False
        ShareChoices.Visible = True
        HeaderLabel.Text = "مشاركة التقرير"
        DescriptionLabel.Text = "حدد المستخدمين والمجموعات الذين تريد مشاركة التقرير معهم."
        ApplyButton.Text = "حفظ المشاركة"

        For Each target In {"users", "groups"}
            ' Saved shares are read from top-level "users"/"groups", falling back to the same keys
            ' under "report". For example, {"report":{"groups":["4"]}} pre-checks group 4.
            Dim [shared] As JArray = TryCast(saved(target), JArray)
            If [shared] Is Nothing AndAlso TypeOf saved("report") Is JObject Then
                [shared] = TryCast(saved("report")(target), JArray)
            End If

            For Each choice As JObject In CType([lookup](target), JArray)
                Dim id As String = CType(choice("id"), String)
                targets.Add(Tuple.Create(target, id))
                ' Ids are compared as strings, so a saved numeric 4 and a lookup id "4" still
                ' match.
                ShareChoices.Items.Add(If(target = "users", "مستخدم: ", "مجموعة: ") & CStr(choice("name")), If([shared] IsNot Nothing AndAlso [shared].Any(Function(v) CType(v, String) = id), CheckState.Checked, CheckState.Unchecked))
            Next
        Next

    End Sub

    Private Sub ChoiceClicked(sender As Object, e As RowClickEventArgs) Handles ChoiceView.RowClick
        If e.RowHandle >= 0 Then
            explicitlySelected = True
            ApplyButton.Enabled = True
        End If
    End Sub

    Private Sub ChoiceKey(sender As Object, e As KeyEventArgs) Handles ChoiceGrid.KeyDown

        If e.KeyCode = Keys.Space AndAlso ChoiceView.FocusedRowHandle >= 0 Then
            explicitlySelected = True
            ApplyButton.Enabled = True
        End If

    End Sub

    Private Sub ChoiceFocusChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles ChoiceView.FocusedRowChanged
        explicitlySelected = False
        ApplyButton.Enabled = False
    End Sub

    Private Sub Apply(sender As Object, e As EventArgs) Handles ApplyButton.Click

        If sharing Then
            SelectedUsers = New JArray()
            SelectedGroups = New JArray()
            For Each index As Integer In ShareChoices.CheckedIndices
                If targets(index).Item1 = "users" Then
                    SelectedUsers.Add(targets(index).Item2)
                Else
                    SelectedGroups.Add(targets(index).Item2)
                End If
            Next
        Else
            ' A negative handle means no data row is focused.
            If Not explicitlySelected OrElse ChoiceView.FocusedRowHandle < 0 Then
                StatusLabel.Text = "اختر الاسم المطلوب أولًا."
                Return
            End If
            Dim selected As DataRow = ChoiceView.GetDataRow(ChoiceView.FocusedRowHandle)
            If selected Is Nothing Then Return
            SelectedId = CStr(selected("id"))
            SelectedLabel = CStr(selected("الاسم"))
        End If
        DialogResult = DialogResult.OK

    End Sub

    Friend Sub ConfigureLookup(context As VelratoReportStudioContext, key As String, caption As String, period As Long?)

        lookupContext = context
        lookupKey = key
        lookupPeriod = period
        lookupCaption = caption
        SearchPanel.Visible = True
        ' An empty list gives the grid its columns and a disabled Apply before any results arrive.
        ConfigureEntities(caption, New JArray())
        DescriptionLabel.Text = "ابحث بالاسم أو الرقم الظاهر في الدليل، ثم اختر النتيجة المطلوبة."

    End Sub

    Private Async Sub LookupShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Only a form set up through ConfigureLookup searches when it first appears.
        If lookupContext Is Nothing Then Return
        Await SearchChoices()
    End Sub

    Private Async Sub SearchClick(sender As Object, e As EventArgs) Handles SearchButton.Click
        Await SearchChoices()
    End Sub

    Private Async Sub SearchKey(sender As Object, e As KeyEventArgs) Handles SearchTextBox.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        ' Stops the Enter key from reaching the text box after it has started the search.
        e.SuppressKeyPress = True
        Await SearchChoices()
    End Sub

    Private Async Function SearchChoices() As Task

        If lookupContext Is Nothing OrElse searching Then Return
        searching = True
        ApplyButton.Enabled = False : SearchButton.Enabled = False : SearchTextBox.Enabled = False
        Try
            Dim searchText As String = SearchTextBox.Text.Trim()
            ' The search text is trimmed on the UI thread, and the resolution calls run on a
            ' worker thread.
            Dim items As JArray = Await Task.Run(Function()
                                                     Dim resolved As JArray = VelratoReportStudioEntityResolution.Choices(lookupContext, lookupKey, searchText, lookupPeriod)
                                                     If searchText = "" Then
                                                         ' With an empty search, the result of ResolveChoice
                                                         ' for 0L, if any, is placed first in the list.
                                                         Dim selected As JObject = VelratoReportStudioEntityResolution.ResolveChoice(lookupContext, lookupKey, 0L, lookupPeriod)
                                                         If selected IsNot Nothing Then resolved.Insert(0, selected)
                                                     End If
                                                     Return resolved
                                                 End Function)
            ' The form may have been closed while the search awaited, and then its controls must
            ' not be touched.
            If IsDisposed Then Return
            ' Refilling the grid resets explicitlySelected, so a choice made before the search
            ' must be made again.
            ConfigureEntities(lookupCaption, items)
            StatusLabel.Text = If(items.Count = 0, "لم يظهر الاسم المطلوب؛ جرّب الاسم كاملًا أو رقمه في الدليل.", "اختر الاسم المطلوب. يمكنك تضييق النتائج بكتابة جزء من الاسم.")
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Native.ChoiceSearch", "", Nothing)
            If Not IsDisposed Then
                StatusLabel.Text = "تعذر البحث. أعد المحاولة أو أعد فتح شاشة التقارير."
            End If
        Finally
            searching = False
            ' Apply is deliberately not re-enabled here. It stays off until the user picks a row
            ' from the new results.
            If Not IsDisposed Then
                SearchButton.Enabled = True
                SearchTextBox.Enabled = True
            End If
        End Try

    End Function

End Class
