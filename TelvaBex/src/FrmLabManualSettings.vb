' Maintains manual laboratory settings for one department, for users allowed to configure the
' laboratory: instruments, measurement profiles tied to a result field, reagent lots, reference
' ranges and quality-control runs. Each of the five kinds has its own tab with a grid and a hidden
' side editor. Context flows top-down: the department filters the service list, the chosen
' service's template supplies result fields, the field supplies profiles, and the chosen profile
' supplies QC lots and gates adding lots, references and QC runs. Each level's change handler
' clears everything below it before reloading, and RefreshCatalog rebinds the visible tab's grid
' from LabManualConfigurationService using the search text and filters. The shared loadingContext
' flag marks changes made by code so the change handlers skip them, and ConfirmContextSwitch asks
' before a selection or tab change discards an open editor.
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

Public Class FrmLabManualSettings
    ''' <summary>
    ''' Caller may preset these before showing the form. SettingsShown uses them as the initial
    ''' department, service and field, and the handlers then keep them in step with the selectors.
    ''' </summary>
    Public Property ConnectionString As String = ""
    Public Property TemplateFieldID As Long
    Public Property ClinicID As Long
    Public Property FieldCaption As String = ""
    Public Property ServiceID As Long

    ''' <summary>
    ''' True while code, not the user, changes selectors, filters or grid bindings. Every change
    ''' handler returns early while it is set, which stops cascades such as a rebind re-firing focus
    ''' handlers or clearing one selector resetting another.
    ''' </summary>
    Private loadingContext As Boolean
    ''' <summary>
    ''' The working profile, set from ProfileSelector or from focusing a row in the profile grid.
    ''' Zero means none, and SelectedProfile then falls back to the selector's value.
    ''' </summary>
    Private selectedProfileId As Long
    ''' <summary>
    ''' Full service list for all departments the user can see, read once on Shown.
    ''' LoadClinicContext filters it per department, and ClinicChanged ignores changes until it is
    ''' loaded.
    ''' </summary>
    Private services As DataTable

    ''' <summary>
    ''' Read anew on every access and passed to each service call as the acting user.
    ''' </summary>
    Private ReadOnly Property CurrentUser As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    ''' <summary>
    ''' Checks permission first and closes the form without loading anything if the user may not
    ''' configure the laboratory.
    ''' </summary>
    Private Sub SettingsShown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        TitleLabel.Text = If(String.IsNullOrWhiteSpace(FieldCaption), "دليل إعداد المختبر", "إعداد التحليل: " & FieldCaption)
        MedicalServicePermissions.Configure()
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            XtraMessageBox.Show(Me, "إعداد أجهزة المختبر يتطلب صلاحية «إعداد المختبر» أو «الأقسام والعيادات».", "المختبر", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Return
        End If
        Try
            ' An empty ConnectionString falls back to the shared clinical connection.
            If String.IsNullOrWhiteSpace(ConnectionString) Then ConnectionString = MedicalClinicalSql.ConnectionString()
            ' Held true so that assigning the department data source and value below does not fire
            ' ClinicChanged before the services are loaded.
            loadingContext = True
            Dim departmentValues = LabResultService.ReadDepartments(ConnectionString, CurrentUser)
            ClinicSelector.Properties.DataSource = departmentValues
            services = LabTemplateSettingsService.ReadServices(ConnectionString, CurrentUser)
            ' When no department was requested and the user sees exactly one, that department is
            ' chosen automatically. With two or more, the user must pick.
            If ClinicID <= 0 AndAlso departmentValues.Rows.Count = 1 Then ClinicID = Convert.ToInt64(departmentValues.Rows(0)("EiadaNo"), Globalization.CultureInfo.InvariantCulture)
            If ClinicID > 0 Then ClinicSelector.EditValue = ClinicID
            ' The requested service and field are captured here because LoadClinicContext resets
            ' ServiceID and TemplateFieldID to zero.
            Dim requestedServiceId = ServiceID
            Dim requestedFieldId = TemplateFieldID
            ' Cleared before LoadClinicContext so the assignments after it fire ServiceChanged and
            ' FieldChanged normally. The service must be set first because ServiceChanged fills
            ' the field list that the field value then selects from.
            loadingContext = False
            LoadClinicContext()
            If requestedServiceId > 0 Then ServiceSelector.EditValue = requestedServiceId
            If requestedFieldId > 0 Then FieldSelector.EditValue = requestedFieldId
        Catch ex As Exception
            loadingContext = False
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a lookup's value as a Long through its invariant text form. For example, an EditValue
    ''' of 42 gives "42" and then 42, while Nothing or non-numeric text gives 0, which callers treat
    ''' as no selection.
    ''' </summary>
    Private Shared Function EditorId(ByVal editor As GridLookUpEdit) As Long
        Dim parsedId As Long
        If editor.EditValue Is Nothing OrElse Not Long.TryParse(Convert.ToString(editor.EditValue, Globalization.CultureInfo.InvariantCulture), parsedId) Then Return 0
        Return parsedId
    End Function

    ''' <summary>
    ''' Rebuilds everything that depends on the department: it clears the search, service, field and
    ''' profile choices, filters services to the department and reloads its instruments. The flag is
    ''' held for the whole reset so the cleared selectors do not run their own handlers.
    ''' </summary>
    Private Sub LoadClinicContext()
        loadingContext = True
        Try
            ClinicID = EditorId(ClinicSelector)
            CatalogSearch.Text = String.Empty
            ServiceSelector.EditValue = Nothing
            ServiceID = 0
            FieldSelector.EditValue = Nothing
            ProfileSelector.EditValue = Nothing
            TemplateFieldID = 0
            selectedProfileId = 0
            ' Clone copies only the schema, so clinicServices starts empty and ImportRow adds just
            ' the rows whose EiadaNo matches the department. With no department chosen (ClinicID
            ' 0), only rows with EiadaNo 0 would match.
            Dim clinicServices = services.Clone()
            For Each serviceRow As DataRow In services.Rows
                If Convert.ToInt64(serviceRow("EiadaNo"), Globalization.CultureInfo.InvariantCulture) = ClinicID Then clinicServices.ImportRow(serviceRow)
            Next
            ServiceSelector.Properties.DataSource = clinicServices
            FieldSelector.Properties.DataSource = Nothing
            ProfileSelector.Properties.DataSource = Nothing
            If ClinicID > 0 Then
                Dim instruments = LabManualConfigurationService.ReadInstruments(ConnectionString, CurrentUser, ClinicID)
                ' The selector used when adding a profile lists only active instruments through a
                ' filtered view on a copy. The catalog filter keeps the full table so inactive
                ' instruments can still be filtered on. The copy keeps the RowFilter off the table
                ' bound to the filter.
                Dim activeInstruments = instruments.Copy()
                activeInstruments.DefaultView.RowFilter = "IsActive=true"
                InstrumentSelector.Properties.DataSource = activeInstruments.DefaultView
                InstrumentFilter.Properties.DataSource = instruments
            Else
                InstrumentSelector.Properties.DataSource = Nothing
                InstrumentFilter.Properties.DataSource = Nothing
            End If
        Finally
            ' Reset in Finally so a failed instrument read cannot leave every handler disabled.
            ' The hint and catalog refresh run afterwards with the flag clear, and their
            ' exceptions reach the caller.
            loadingContext = False
        End Try
        UpdateContextHint()
        RefreshCatalog()
    End Sub

    ''' <summary>
    ''' Fills the field list from the template of the chosen service, looked up by ItemID in the
    ''' department-filtered service table. When no row or more than one row matches, the current
    ''' field list is left as is. A TemplateID of zero or less clears it.
    ''' </summary>
    Private Sub LoadFields(ByVal selectedServiceId As Long)
        Dim serviceSource = TryCast(ServiceSelector.Properties.DataSource, DataTable)
        If serviceSource IsNot Nothing Then
            Dim serviceRows = serviceSource.Select("ItemID=" & selectedServiceId.ToString(Globalization.CultureInfo.InvariantCulture))
            If serviceRows.Length = 1 Then
                Dim templateId = Convert.ToInt64(serviceRows(0)("TemplateID"), Globalization.CultureInfo.InvariantCulture)
                FieldSelector.Properties.DataSource = If(templateId > 0, LabTemplateSettingsService.ReadFields(ConnectionString, templateId, CurrentUser), Nothing)
            End If
        End If
    End Sub

    Private Sub ClinicChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ClinicSelector.EditValueChanged
        ' Ignores changes made by code and any change before SettingsShown has loaded the
        ' services.
        If loadingContext OrElse services Is Nothing Then Return
        ' If the user keeps the open editor, the selector is put back to the stored ClinicID (or
        ' empty when it is zero) under the flag so this handler does not run again.
        If Not ConfirmContextSwitch() Then
            loadingContext = True
            ClinicSelector.EditValue = If(ClinicID > 0, CObj(ClinicID), Nothing)
            loadingContext = False
            Return
        End If
        Try
            LoadClinicContext()
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same revert-on-decline pattern as ClinicChanged, restoring the stored ServiceID.
    ''' </summary>
    Private Sub ServiceChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ServiceSelector.EditValueChanged
        If loadingContext Then Return
        If Not ConfirmContextSwitch() Then
            loadingContext = True
            ServiceSelector.EditValue = If(ServiceID > 0, CObj(ServiceID), Nothing)
            loadingContext = False
            Return
        End If
        Try
            ' Flag held so clearing the field and profile selectors does not fire FieldChanged or
            ' ProfileSelectionChanged. Their state is reset directly instead.
            loadingContext = True
            ServiceID = EditorId(ServiceSelector)
            FieldSelector.EditValue = Nothing
            ProfileSelector.EditValue = Nothing
            TemplateFieldID = 0
            selectedProfileId = 0
            LoadFields(EditorId(ServiceSelector))
        Catch ex As Exception
            Fail(ex)
        Finally
            loadingContext = False
        End Try
        ' Runs after the flag is cleared. With TemplateFieldID now zero, the catalog is no longer
        ' narrowed to a result field.
        RefreshCatalog()
    End Sub

    ''' <summary>
    ''' A new result field invalidates the chosen profile. ReloadProfiles(0) loads that field's
    ''' profiles with none selected.
    ''' </summary>
    Private Sub FieldChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FieldSelector.EditValueChanged
        If loadingContext Then Return
        If Not ConfirmContextSwitch() Then
            loadingContext = True
            FieldSelector.EditValue = If(TemplateFieldID > 0, CObj(TemplateFieldID), Nothing)
            loadingContext = False
            Return
        End If
        Try
            TemplateFieldID = EditorId(FieldSelector)
            selectedProfileId = 0
            ReloadProfiles(0)
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Taking the profile from the selector replaces any profile picked earlier from the grid, then
    ''' reloads lots and the catalog for it.
    ''' </summary>
    Private Sub ProfileSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ProfileSelector.EditValueChanged
        If loadingContext Then Return
        If Not ConfirmContextSwitch() Then
            loadingContext = True
            ProfileSelector.EditValue = If(selectedProfileId > 0, CObj(selectedProfileId), Nothing)
            loadingContext = False
            Return
        End If
        selectedProfileId = EditorId(ProfileSelector)
        ReloadSelectedProfile()
    End Sub

    ''' <summary>
    ''' Maps the selected tab's position to the category name that ReadCatalog receives and that the
    ''' other handlers compare against. Positions 0 to 3 are instrument, profile, lot and reference,
    ''' and any other index, including -1, gives qc. CurrentView and CurrentGrid follow the same
    ''' order, so the three must change together with the tab order.
    ''' </summary>
    Private Function CurrentCategory() As String
        Select Case Tabs.TabPages.IndexOf(Tabs.SelectedTabPage)
            Case 0 : Return "instrument"
            Case 1 : Return "profile"
            Case 2 : Return "lot"
            Case 3 : Return "reference"
            Case Else : Return "qc"
        End Select
    End Function

    Private Function CurrentView() As GridView
        Select Case Tabs.TabPages.IndexOf(Tabs.SelectedTabPage)
            Case 0 : Return InstrumentView
            Case 1 : Return ProfileView
            Case 2 : Return LotView
            Case 3 : Return ReferenceView
            Case Else : Return QcView
        End Select
    End Function

    Private Function CurrentGrid() As GridControl
        Select Case Tabs.TabPages.IndexOf(Tabs.SelectedTabPage)
            Case 0 : Return InstrumentGrid
            Case 1 : Return ProfileGrid
            Case 2 : Return LotGrid
            Case 3 : Return ReferenceGrid
            Case Else : Return QcGrid
        End Select
    End Function

    ''' <summary>
    ''' Reloads the visible tab's grid for the department using the search text, active filter,
    ''' instrument filter, chosen result field and, on the lot tab only, an expiry limit. focusId,
    ''' when positive, re-focuses the row with that IDNumber after binding.
    ''' </summary>
    Private Sub RefreshCatalog(Optional ByVal focusId As Long = 0)
        ' Stopping the debounce timer here keeps a pending search from reloading the grid a second
        ' time.
        SearchTimer.Stop()
        Dim grid = CurrentGrid()
        If ClinicID <= 0 Then
            grid.DataSource = Nothing
            StatusLabel.Text = "اختر قسم المختبر لعرض الإعدادات."
            Return
        End If
        Try
            ' ActiveFilter index 1 asks for active rows, index 2 for inactive rows, and index 0 or
            ' anything else sends no filter (null).
            Dim active As Boolean? = If(ActiveFilter.SelectedIndex = 1, True, If(ActiveFilter.SelectedIndex = 2, False, New Boolean?()))
            Dim expiryBefore As Date? = Nothing
            If CurrentCategory() = "lot" AndAlso ExpiryFilter.EditValue IsNot Nothing Then
                ' The chosen day is moved to the start of the following day, so expiryBefore
                ' reaches the end of the selected day rather than its midnight.
                Dim selectedExpiry = Convert.ToDateTime(ExpiryFilter.EditValue, Globalization.CultureInfo.CurrentCulture).Date
                expiryBefore = selectedExpiry.AddDays(1)
            End If
            ' Zero instrument and zero TemplateFieldID mean the catalog is not narrowed by
            ' instrument or field.
            Dim instrumentId = If(InstrumentFilter.EditValue Is Nothing, 0L, Convert.ToInt64(InstrumentFilter.EditValue, Globalization.CultureInfo.InvariantCulture))
            Dim rows = LabManualConfigurationService.ReadCatalog(ConnectionString, CurrentUser, ClinicID, CurrentCategory(), CatalogSearch.Text, active, instrumentId, TemplateFieldID, expiryBefore)
            ' When more than 500 rows come back, the row at index 500 is removed. For example, 501
            ' rows leave 500 shown, and the status line below reports the gap against TotalCount.
            If rows.Rows.Count > 500 Then rows.Rows.RemoveAt(500)
            ' Rebinding changes the focused row. The flag stops ProfileFocused from treating that
            ' as a user choice and reloading in a loop.
            loadingContext = True
            Try
                BindGrid(grid, CurrentView(), rows, "IDNumber", "TotalCount", "InstrumentID", "TemplateFieldID", "ProfileID")
                If focusId > 0 Then
                    Dim rowIndex = CurrentView().LocateByValue("IDNumber", focusId)
                    ' LocateByValue returns a negative handle when the row is not in the result,
                    ' and focus is then left where binding put it.
                    If rowIndex >= 0 Then CurrentView().FocusedRowHandle = rowIndex
                End If
            Finally
                loadingContext = False
            End Try
            ' The total is read from the first row's TotalCount, which may exceed the rows
            ' returned. An empty result counts as zero without reading any row.
            Dim totalCount = If(rows.Rows.Count = 0, 0, Convert.ToInt32(rows.Rows(0)("TotalCount"), Globalization.CultureInfo.InvariantCulture))
            ' For example, 500 shown with a TotalCount of 1200 reads as 500 of 1200 with a hint to
            ' narrow the search. A zero total adds a hint to change the query or clear filters.
            StatusLabel.Text = If(totalCount > rows.Rows.Count, "المعروض: " & rows.Rows.Count & " من " & totalCount & "؛ ضيّق البحث لرؤية البقية.", "النتائج: " & totalCount & If(totalCount = 0, "؛ جرّب كلمة أخرى أو امسح الفلاتر.", ""))
            ' Drops the red colour Fail may have set, so a successful reload shows normal text.
            StatusLabel.Appearance.Options.UseForeColor = False
        Catch ex As Exception
            grid.DataSource = Nothing
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Debounces typing: each keystroke restarts the timer, so the catalog reloads once after the
    ''' user pauses. Text cleared by code under the flag does not start it.
    ''' </summary>
    Private Sub QueryChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CatalogSearch.TextChanged
        If loadingContext Then Return
        SearchTimer.Stop()
        SearchTimer.Start()
    End Sub

    Private Sub SearchTick(ByVal sender As Object, ByVal e As EventArgs) Handles SearchTimer.Tick
        ' RefreshCatalog stops the timer itself, so each pause produces a single reload.
        RefreshCatalog()
    End Sub

    ''' <summary>
    ''' Stops and disposes the timer so no tick reaches controls after the form has closed.
    ''' </summary>
    Private Sub SettingsClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        SearchTimer.Stop()
        SearchTimer.Dispose()
    End Sub

    Private Sub FiltersChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ActiveFilter.SelectedIndexChanged, InstrumentFilter.EditValueChanged, ExpiryFilter.EditValueChanged
        ' IsHandleCreated skips changes raised while the form is still being built. The flag skips
        ' batch resets, which call RefreshCatalog once themselves.
        If Not IsHandleCreated OrElse loadingContext Then Return
        RefreshCatalog()
    End Sub

    Private Sub TabChanging(ByVal sender As Object, ByVal e As TabPageChangingEventArgs) Handles Tabs.SelectedPageChanging
        If Not IsHandleCreated OrElse loadingContext Then Return
        ' Cancelling the change keeps the user on the current tab with the editor and its input
        ' intact.
        If Not ConfirmContextSwitch() Then e.Cancel = True
    End Sub

    Private Sub TabChanged(ByVal sender As Object, ByVal e As TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        If Not IsHandleCreated Then Return
        ' Editors on every page are hidden. If the user agreed in TabChanging, their input was
        ' already cleared there.
        CloseEditor()
        ' Search and active filter are reset under the flag so neither the debounce timer nor
        ' FiltersChanged fires. The single RefreshCatalog at the end then reloads for the new tab.
        loadingContext = True
        CatalogSearch.Text = String.Empty
        ' Reference and QC records have no active toggle here, so the active filter is forced to
        ' all and disabled for them. The expiry filter applies only to lots.
        If CurrentCategory() = "reference" OrElse CurrentCategory() = "qc" Then ActiveFilter.SelectedIndex = 0
        loadingContext = False
        ActiveFilter.Enabled = CurrentCategory() <> "reference" AndAlso CurrentCategory() <> "qc"
        ExpiryFilter.Enabled = CurrentCategory() = "lot"
        ' Matches ToggleSelectedClicked, which can deactivate only instruments, profiles and lots.
        BtnToggleSelected.Enabled = CurrentCategory() = "instrument" OrElse CurrentCategory() = "profile" OrElse CurrentCategory() = "lot"
        UpdateContextHint()
        RefreshCatalog()
    End Sub

    ''' <summary>
    ''' Resets every filter under the flag so the individual change handlers stay quiet, then
    ''' reloads once.
    ''' </summary>
    Private Sub ClearSearchClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClearSearch.Click
        loadingContext = True
        Try
            CatalogSearch.Text = ""
            ActiveFilter.SelectedIndex = 0
            InstrumentFilter.EditValue = Nothing
            ExpiryFilter.EditValue = Nothing
        Finally
            loadingContext = False
        End Try
        RefreshCatalog()
    End Sub

    ''' <summary>
    ''' Relies on each tab page holding the editor panel added by AddPage as its first PanelControl.
    ''' First throws when a page has none.
    ''' </summary>
    Private Function CurrentEditor() As PanelControl
        Return Tabs.SelectedTabPage.Controls.OfType(Of PanelControl)().First()
    End Function

    ''' <summary>
    ''' Hides the editor panel on every page, not only the visible one, and disables the close
    ''' button.
    ''' </summary>
    Private Sub CloseEditor()
        For Each page As XtraTabPage In Tabs.TabPages
            For Each panel As PanelControl In page.Controls.OfType(Of PanelControl)()
                panel.Visible = False
            Next
        Next
        BtnCloseEditor.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns True when nothing would be lost or the user agrees to discard the open editor. On
    ''' agreement it hides the editors and clears the inputs of all five editors back to their
    ''' defaults: empty text, no expiry, today's reference date, first sex option, QC passed, and no
    ''' instrument or QC lot.
    ''' </summary>
    Private Function ConfirmContextSwitch() As Boolean
        If Not CurrentEditor().Visible Then Return True
        If XtraMessageBox.Show(Me, "تغيير الاختيار أو التبويب سيلغي إدخال الإضافة الحالي. هل تريد المتابعة؟", "إعداد المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        CloseEditor()
        For Each entry As TextEdit In {InstrumentName, InstrumentModel, InstrumentSerial, ProfileName, SpecimenType, MethodName, UnitName, ReagentName, LotNumber, AgeFrom, AgeTo, ReferenceText, NormalLow, NormalHigh, CriticalLow, CriticalHigh, ReferenceSource, QcControl, QcTarget, QcObserved, QcNotes}
            entry.Text = String.Empty
        Next
        LotExpiry.EditValue = Nothing
        ReferenceDate.EditValue = Date.Today
        ReferenceSex.SelectedIndex = 0
        QcPassed.Checked = True
        InstrumentSelector.EditValue = Nothing
        QcLot.EditValue = Nothing
        Return True
    End Function

    Private Sub UpdateContextHint()
        ' Shows the working profile when there is one. Otherwise it shows a hint on what the
        ' current tab needs before adding.
        If SelectedProfile() > 0 Then
            Dim selectedProfileName = ProfileSelector.Text
            Dim focusedProfile = ProfileView.GetFocusedDataRow()
            ' When the selector shows no text, for example because the profile came from a grid
            ' row, the name is taken from the focused profile row, but only if its IDNumber
            ' matches the working profile. If neither gives a name, the numeric ID is shown.
            If String.IsNullOrWhiteSpace(selectedProfileName) AndAlso focusedProfile IsNot Nothing AndAlso Convert.ToInt64(focusedProfile("IDNumber"), Globalization.CultureInfo.InvariantCulture) = SelectedProfile() Then selectedProfileName = Convert.ToString(focusedProfile("ProfileName"), Globalization.CultureInfo.CurrentCulture)
            CurrentProfileLabel.Text = "طريقة القياس المختارة: " & If(String.IsNullOrWhiteSpace(selectedProfileName), SelectedProfile().ToString(Globalization.CultureInfo.CurrentCulture), selectedProfileName)
        ElseIf CurrentCategory() = "instrument" Then
            CurrentProfileLabel.Text = "اعرض الأجهزة أو ابحث عنها؛ اختر القسم قبل إضافة جهاز جديد."
        ElseIf CurrentCategory() = "profile" Then
            CurrentProfileLabel.Text = "لإضافة طريقة قياس، اختر خدمة التحليل وحقل النتيجة أولاً."
        Else
            CurrentProfileLabel.Text = "لإضافة كاشف أو مرجع أو ضبط جودة، اختر طريقة القياس من القائمة أعلاه."
        End If
    End Sub

    ''' <summary>
    ''' Opens the current tab's editor only when its prerequisites hold. Every category needs a
    ''' department, profiles need a result field, and lots, references and QC runs need a working
    ''' profile. Otherwise it explains in the status line and focuses the missing selector.
    ''' </summary>
    Private Sub NewClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        If ClinicID <= 0 Then
            StatusLabel.Text = "اختر قسم المختبر أولاً."
            Return
        End If
        If CurrentCategory() = "profile" AndAlso TemplateFieldID <= 0 Then
            StatusLabel.Text = "اختر خدمة التحليل وحقل نتيجتها قبل إضافة طريقة القياس."
            FieldSelector.Focus()
            Return
        ElseIf CurrentCategory() <> "instrument" AndAlso CurrentCategory() <> "profile" AndAlso SelectedProfile() <= 0 Then
            StatusLabel.Text = "اختر طريقة القياس قبل إضافة هذا السجل."
            ProfileSelector.Focus()
            Return
        End If
        ' The editor panel is shown and the first input of the category receives focus.
        CurrentEditor().Visible = True
        BtnCloseEditor.Enabled = True
        Select Case CurrentCategory()
            Case "instrument" : InstrumentName.Focus()
            Case "profile" : ProfileName.Focus()
            Case "lot" : ReagentName.Focus()
            Case "reference" : ReferenceText.Focus()
            Case Else : QcControl.Focus()
        End Select
    End Sub

    Private Sub CloseEditorClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCloseEditor.Click
        CloseEditor()
    End Sub

    ''' <summary>
    ''' Routes the shared toggle button to the category's own toggle handler. Reference and QC tabs
    ''' only get a message, since those records are corrected by adding a new one.
    ''' </summary>
    Private Sub ToggleSelectedClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnToggleSelected.Click
        Select Case CurrentCategory()
            Case "instrument" : BtnToggleInstrument.PerformClick()
            Case "profile" : BtnToggleProfile.PerformClick()
            Case "lot" : BtnToggleLot.PerformClick()
            Case Else : StatusLabel.Text = "تعطيل المراجع وسجلات الجودة غير متاح؛ أضف سجلاً جديداً عند التصحيح."
        End Select
    End Sub

    ''' <summary>
    ''' Rebinds a grid to a result table. Columns are regenerated from the data on every bind, then
    ''' internal ID and count columns named in hiddenColumns are hidden from the grid and from the
    ''' customization form, and captions and widths are set by field name.
    ''' </summary>
    Private Shared Sub BindGrid(ByVal grid As GridControl, ByVal view As GridView, ByVal data As DataTable, ParamArray hiddenColumns As String())
        grid.DataSource = data
        view.PopulateColumns()
        For Each internalField In hiddenColumns
            Dim hiddenColumn = view.Columns.ColumnByFieldName(internalField)
            If hiddenColumn IsNot Nothing Then
                hiddenColumn.Visible = False
                hiddenColumn.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
        ' One memo editor per grid is reused across binds. Searching the existing repository items
        ' first keeps each refresh from adding another.
        Dim memoEditor As RepositoryItemMemoEdit = Nothing
        For Each repositoryItem As RepositoryItem In grid.RepositoryItems
            If TypeOf repositoryItem Is RepositoryItemMemoEdit Then memoEditor = CType(repositoryItem, RepositoryItemMemoEdit) : Exit For
        Next
        If memoEditor Is Nothing Then
            memoEditor = New RepositoryItemMemoEdit()
            grid.RepositoryItems.Add(memoEditor)
        End If
        For Each gridColumn As GridColumn In view.Columns
            gridColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            gridColumn.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
            gridColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            gridColumn.AppearanceCell.Options.UseTextOptions = True
            gridColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
            gridColumn.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
            gridColumn.AppearanceHeader.Options.UseTextOptions = True
            ' String columns use the memo editor so long text wraps, working with the row
            ' auto-height set in AddPage.
            If data.Columns.Contains(gridColumn.FieldName) AndAlso data.Columns(gridColumn.FieldName).DataType Is GetType(String) Then gridColumn.ColumnEdit = memoEditor
            Select Case gridColumn.FieldName
                Case "InstrumentName" : gridColumn.Caption = "الجهاز"
                Case "ModelName" : gridColumn.Caption = "الموديل"
                Case "SerialNumber" : gridColumn.Caption = "الرقم التسلسلي"
                Case "IsActive" : gridColumn.Caption = "نشط"
                Case "FieldLabel" : gridColumn.Caption = "التحليل"
                Case "ProfileName" : gridColumn.Caption = "اسم الطريقة"
                Case "SpecimenType" : gridColumn.Caption = "نوع العينة"
                Case "MethodName" : gridColumn.Caption = "طريقة القياس"
                Case "UnitLabel" : gridColumn.Caption = "الوحدة"
                Case "ReagentName" : gridColumn.Caption = "الكاشف"
                Case "LotNumber" : gridColumn.Caption = "رقم الدفعة"
                Case "ExpiryDate" : gridColumn.Caption = "تاريخ الصلاحية"
                Case "Sex" : gridColumn.Caption = "الجنس"
                Case "AgeFromDays" : gridColumn.Caption = "العمر من (يوم)"
                Case "AgeToDays" : gridColumn.Caption = "العمر إلى (يوم)"
                Case "ExpectedText" : gridColumn.Caption = "المرجع المعروض"
                Case "NumericLow" : gridColumn.Caption = "حد طبيعي أدنى"
                Case "NumericHigh" : gridColumn.Caption = "حد طبيعي أعلى"
                Case "CriticalLow" : gridColumn.Caption = "حد حرج أدنى"
                Case "CriticalHigh" : gridColumn.Caption = "حد حرج أعلى"
                Case "EffectiveFrom" : gridColumn.Caption = "يسري من"
                Case "EffectiveTo" : gridColumn.Caption = "يسري إلى"
                Case "SourceNote" : gridColumn.Caption = "المصدر"
                Case "RunAt" : gridColumn.Caption = "وقت الضبط"
                Case "ControlName" : gridColumn.Caption = "اسم الضبط"
                Case "TargetText" : gridColumn.Caption = "المستهدف"
                Case "ObservedText" : gridColumn.Caption = "المرصود"
                Case "Passed" : gridColumn.Caption = "ناجح"
                Case "Notes" : gridColumn.Caption = "الملاحظات"
            End Select
            ' Widths are set only for visible columns. Text-heavy fields get 190, flag-like fields
            ' 75, and all others 115.
            If gridColumn.Visible Then
                Select Case gridColumn.FieldName
                    Case "InstrumentName", "ProfileName", "ReagentName", "ExpectedText", "Notes", "FieldLabel" : gridColumn.MinWidth = 150 : gridColumn.Width = 190
                    Case "IsActive", "Passed", "Sex" : gridColumn.MinWidth = 65 : gridColumn.Width = 75
                    Case Else : gridColumn.MinWidth = 95 : gridColumn.Width = 115
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-reads the department's instruments after an add or toggle, splitting active ones for the
    ''' profile editor and all of them for the filter as LoadClinicContext does. The grid is
    ''' reloaded only when the instrument tab is showing.
    ''' </summary>
    Private Sub ReloadInstruments()
        Dim instruments = LabManualConfigurationService.ReadInstruments(ConnectionString, CurrentUser, ClinicID)
        Dim activeInstruments = instruments.Copy()
        activeInstruments.DefaultView.RowFilter = "IsActive=true"
        InstrumentSelector.Properties.DataSource = activeInstruments.DefaultView
        InstrumentFilter.Properties.DataSource = instruments
        If CurrentCategory() = "instrument" Then RefreshCatalog()
    End Sub

    ''' <summary>
    ''' Loads the profiles of the chosen result field, or clears the list when no field is chosen,
    ''' then selects selectId (zero for none). The flag keeps this assignment from firing
    ''' ProfileSelectionChanged, and ReloadSelectedProfile then applies the new choice.
    ''' </summary>
    Private Sub ReloadProfiles(ByVal selectId As Long)
        Dim profiles = If(TemplateFieldID > 0, LabManualConfigurationService.ReadProfilesForField(ConnectionString, CurrentUser, TemplateFieldID), Nothing)
        loadingContext = True
        ProfileSelector.Properties.DataSource = profiles
        ProfileSelector.EditValue = If(selectId > 0, CObj(selectId), Nothing)
        selectedProfileId = selectId
        loadingContext = False
        ReloadSelectedProfile()
    End Sub

    ''' <summary>
    ''' An explicitly set working profile wins. Otherwise the selector's value is used, and zero
    ''' means no profile.
    ''' </summary>
    Private Function SelectedProfile() As Long
        If selectedProfileId <= 0 Then Return EditorId(ProfileSelector)
        Return selectedProfileId
    End Function

    ''' <summary>
    ''' Focusing a row in the profile grid makes that row the working profile, even if the selector
    ''' shows another. Focus moves made by rebinding are skipped through the flag.
    ''' </summary>
    Private Sub ProfileFocused(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles ProfileView.FocusedRowChanged
        If Not IsHandleCreated OrElse loadingContext Then Return
        Dim focusedProfile = ProfileView.GetFocusedDataRow()
        If focusedProfile Is Nothing Then Return
        selectedProfileId = Convert.ToInt64(focusedProfile("IDNumber"), Globalization.CultureInfo.InvariantCulture)
        ReloadSelectedProfile()
    End Sub

    ''' <summary>
    ''' Applies the working profile: it enables adding lots, references and QC runs only when there
    ''' is one, loads that profile's lots for the QC lot picker and reloads the catalog. With no
    ''' profile, it clears the lot picker and reloads only when a department is chosen.
    ''' </summary>
    Private Sub ReloadSelectedProfile()
        Dim profileId = SelectedProfile()
        UpdateContextHint()
        BtnAddLot.Enabled = profileId > 0
        BtnAddReference.Enabled = profileId > 0
        BtnAddQc.Enabled = profileId > 0
        If profileId <= 0 Then
            QcLot.Properties.DataSource = Nothing
            If ClinicID > 0 Then RefreshCatalog()
            Return
        End If
        Try
            Dim lots = LabManualConfigurationService.ReadLots(ConnectionString, CurrentUser, profileId)
            ' Adds a display column built as reagent name, bar, lot number. For example, reagent X
            ' with lot 12 shows as "X | 12".
            lots.Columns.Add("LotDisplay", GetType(String))
            For Each lotRow As DataRow In lots.Rows
                lotRow("LotDisplay") = Convert.ToString(lotRow("ReagentName"), Globalization.CultureInfo.CurrentCulture) & " | " & Convert.ToString(lotRow("LotNumber"), Globalization.CultureInfo.CurrentCulture)
            Next
            ' The QC lot picker lists only active lots, through a filtered view on a copy of the
            ' table.
            Dim activeLots = lots.Copy()
            activeLots.DefaultView.RowFilter = "IsActive=true"
            QcLot.Properties.DataSource = activeLots.DefaultView
            ' On the profile tab, the working profile's row is re-focused after reload. Other tabs
            ' pass zero and keep default focus.
            RefreshCatalog(If(CurrentCategory() = "profile", profileId, 0L))
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The editor closes only after the save succeeds. A failure goes to Fail and leaves the typed
    ''' input in place for correction.
    ''' </summary>
    Private Sub AddedInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddInstrument.Click
        Try
            LabManualConfigurationService.AddInstrument(ConnectionString, CurrentUser, ClinicID, InstrumentName.Text, InstrumentModel.Text, InstrumentSerial.Text)
            ReloadInstruments()
            CloseEditor()
            StatusLabel.Text = "حُفظ الجهاز للإعداد اليدوي؛ لم يبدأ أي اتصال به."
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the IDNumber of the focused grid row, or 0 when no data row is focused.
    ''' </summary>
    Private Shared Function SelectedGridId(ByVal view As GridView) As Long
        Dim selectedRow = view.GetFocusedDataRow()
        If selectedRow IsNot Nothing Then Return Convert.ToInt64(selectedRow("IDNumber"), Globalization.CultureInfo.InvariantCulture)
        Return 0
    End Function

    ''' <summary>
    ''' True only when a data row is focused and its IsActive is true, so with no row the toggle
    ''' treats the record as inactive.
    ''' </summary>
    Private Shared Function SelectedGridActive(ByVal view As GridView) As Boolean
        Dim selectedRow = view.GetFocusedDataRow()
        Return selectedRow IsNot Nothing AndAlso CBool(selectedRow("IsActive"))
    End Function

    ''' <summary>
    ''' The question depends on the current state: an active record is offered for deactivation, an
    ''' inactive one for reactivation. Only a Yes answer returns True.
    ''' </summary>
    Private Function ConfirmToggle(ByVal active As Boolean) As Boolean
        Return XtraMessageBox.Show(Me, If(active, "تعطيل هذا الإعداد؟ النتائج المحفوظة لن تتغير.", "إعادة تفعيل هذا الإعداد؟"), "إعداد المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    ''' <summary>
    ''' Flips the focused instrument's active state after confirmation. A missing selection is
    ''' thrown as ArgumentException so its message reaches the status line through Fail.
    ''' </summary>
    Private Sub ToggleInstrument(ByVal sender As Object, ByVal e As EventArgs) Handles BtnToggleInstrument.Click
        Try
            Dim id = SelectedGridId(InstrumentView)
            If id <= 0 Then Throw New ArgumentException("اختر جهازاً من الجدول.")
            Dim active = SelectedGridActive(InstrumentView)
            If Not ConfirmToggle(active) Then Return
            LabManualConfigurationService.SetInstrumentActive(ConnectionString, CurrentUser, id, Not active)
            ReloadInstruments()
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Private Sub ToggleProfile(ByVal sender As Object, ByVal e As EventArgs) Handles BtnToggleProfile.Click
        Try
            Dim id = SelectedGridId(ProfileView)
            If id <= 0 Then Throw New ArgumentException("اختر طريقة من الجدول.")
            Dim active = SelectedGridActive(ProfileView)
            If Not ConfirmToggle(active) Then Return
            LabManualConfigurationService.SetProfileActive(ConnectionString, CurrentUser, id, Not active)
            ' Reloads the profile list with the toggled profile still selected.
            ReloadProfiles(id)
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Private Sub ToggleLot(ByVal sender As Object, ByVal e As EventArgs) Handles BtnToggleLot.Click
        Try
            Dim id = SelectedGridId(LotView)
            If id <= 0 Then Throw New ArgumentException("اختر دفعة كاشف من الجدول.")
            Dim active = SelectedGridActive(LotView)
            If Not ConfirmToggle(active) Then Return
            LabManualConfigurationService.SetLotActive(ConnectionString, CurrentUser, id, Not active)
            ' Lot state changes affect the QC lot picker and the lot grid, both of which
            ' ReloadSelectedProfile rebuilds.
            ReloadSelectedProfile()
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Private Sub AddedProfile(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddProfile.Click
        Try
            ' The instrument is optional for a profile, and no choice is sent as zero. The
            ' returned new profile ID becomes the selection through ReloadProfiles.
            Dim instrumentId = If(InstrumentSelector.EditValue Is Nothing, 0L, Convert.ToInt64(InstrumentSelector.EditValue, Globalization.CultureInfo.InvariantCulture))
            Dim profileId = LabManualConfigurationService.AddProfile(ConnectionString, CurrentUser, TemplateFieldID, instrumentId, ProfileName.Text, SpecimenType.Text, MethodName.Text, UnitName.Text, ClinicID)
            ReloadProfiles(profileId)
            CloseEditor()
            StatusLabel.Text = "حُفظت طريقة قياس جديدة. النتائج القديمة لم تتغير."
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Private Sub AddedLot(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddLot.Click
        Try
            Dim expiryDate As Date? = Nothing
            ' Blank expiry, either Nothing or DBNull, is sent as no date. Otherwise only the date
            ' part is kept.
            If LotExpiry.EditValue IsNot Nothing AndAlso Not Convert.IsDBNull(LotExpiry.EditValue) Then expiryDate = Convert.ToDateTime(LotExpiry.EditValue, Globalization.CultureInfo.CurrentCulture).Date
            LabManualConfigurationService.AddLot(ConnectionString, CurrentUser, SelectedProfile(), ReagentName.Text, LotNumber.Text, expiryDate)
            ReloadSelectedProfile()
            CloseEditor()
            StatusLabel.Text = "حُفظت دفعة الكاشف؛ لا حركة مخزون من هذه الشاشة."
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Blank input means no limit (Nothing). Otherwise the trimmed text must be a whole number in
    ''' the current culture, so " 30 " gives 30 and "3.5" throws an ArgumentException whose message
    ''' reaches the status line.
    ''' </summary>
    Private Shared Function OptionalInteger(ByVal value As String) As Integer?
        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        Dim parsed As Integer
        If Not Integer.TryParse(value.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.CurrentCulture, parsed) Then Throw New ArgumentException("العمر يُدخل بالأيام كرقم صحيح.")
        Return parsed
    End Function

    ''' <summary>
    ''' Blank input gives Nothing. Otherwise the text is parsed in the current culture first and,
    ''' only if that fails, in the invariant culture. Failing both throws ArgumentException.
    ''' </summary>
    Private Shared Function OptionalDecimal(ByVal value As String) As Decimal?
        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        Dim parsed As Decimal
        If Not Decimal.TryParse(value.Trim(), Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, parsed) AndAlso Not Decimal.TryParse(value.Trim(), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, parsed) Then Throw New ArgumentException("حدود المجال تُدخل كأرقام صحيحة.")
        Return parsed
    End Function

    Private Sub AddedReference(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddReference.Click
        Try
            ' Sex index 1 maps to "M", index 2 to "F", and anything else to an empty string.
            Dim selectedSex = If(ReferenceSex.SelectedIndex = 1, "M", If(ReferenceSex.SelectedIndex = 2, "F", ""))
            Dim effectiveDate = If(ReferenceDate.EditValue Is Nothing, Date.Today, Convert.ToDateTime(ReferenceDate.EditValue, Globalization.CultureInfo.CurrentCulture).Date)
            ' A reviewer confirmation is required before saving. Number parsing happens in the
            ' argument list after it, so bad age or limit text is reported through Fail and the
            ' service is never called.
            If XtraMessageBox.Show(Me, "هل راجع مسؤول المختبر المجال والوحدة والطريقة والمصدر؟", "اعتماد مجال مرجعي", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            LabManualConfigurationService.AddReference(ConnectionString, CurrentUser, SelectedProfile(), selectedSex, OptionalInteger(AgeFrom.Text), OptionalInteger(AgeTo.Text), ReferenceText.Text, OptionalDecimal(NormalLow.Text), OptionalDecimal(NormalHigh.Text), OptionalDecimal(CriticalLow.Text), OptionalDecimal(CriticalHigh.Text), effectiveDate, ReferenceSource.Text)
            ReloadSelectedProfile()
            CloseEditor()
            StatusLabel.Text = "اعتمد مجال جديد لهذه الطريقة. لن يتغير مرجع نتيجة محفوظة سابقاً."
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    Private Sub AddedQc(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddQc.Click
        Try
            ' The QC run is stamped with the local current time. No lot chosen is sent as zero.
            Dim selectedLot = If(QcLot.EditValue Is Nothing, 0L, Convert.ToInt64(QcLot.EditValue, Globalization.CultureInfo.InvariantCulture))
            LabManualConfigurationService.AddQc(ConnectionString, CurrentUser, SelectedProfile(), selectedLot, Date.Now, QcControl.Text, QcTarget.Text, QcObserved.Text, QcPassed.Checked, QcNotes.Text)
            ReloadSelectedProfile()
            CloseEditor()
            StatusLabel.Text = If(QcPassed.Checked, "سُجل ضبط الجودة الناجح.", "سُجل ضبط جودة فاشل؛ سيظهر تحذير عند إدخال النتائج.")
        Catch ex As Exception
            Fail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message from VelratoFailureDiagnostics in red. The next successful RefreshCatalog
    ''' restores the normal colour.
    ''' </summary>
    Private Sub Fail(ByVal ex As Exception)
        StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabManualSettings.Fail", ex.Message)
        StatusLabel.Appearance.ForeColor = Color.FromArgb(160, 40, 35)
        StatusLabel.Appearance.Options.UseForeColor = True
    End Sub

    Private Shared Sub MakeText(ByVal editor As TextEdit, ByVal maxLength As Integer)
        editor.Properties.MaxLength = maxLength
    End Sub

    ''' <summary>
    ''' Sets a fixed 145 by 38 size and loads the SVG icon stored under iconKey in the form's
    ''' resources, converting the resource text to UTF-8 bytes for SvgImage.
    ''' </summary>
    Private Shared Sub MakeButton(ByVal button As SimpleButton, ByVal caption As String, Optional ByVal iconKey As String = "SaveSvg")
        button.Text = caption
        button.ToolTip = caption
        button.Size = New System.Drawing.Size(145, 38)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmLabManualSettings))
        button.ImageOptions.SvgImage = SvgImage.FromStream(New System.IO.MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' Sets up a grid lookup whose popup shows one column, the display field captioned with the
    ''' hint. The find panel is always visible and searches the listed fields.
    ''' </summary>
    Private Shared Sub ConfigureSearchLookup(ByVal editor As GridLookUpEdit, ByVal view As GridView, ByVal hint As String, ByVal display As String, ByVal value As String, ByVal fields As String)
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4)
        editor.Properties.AutoHeight = False
        editor.Properties.NullText = hint
        editor.Properties.DisplayMember = display
        editor.Properties.ValueMember = value
        editor.Properties.PopupFormSize = New System.Drawing.Size(500, 360)
        editor.Properties.PopupView = view
        view.Columns.AddVisible(display, hint)
        SilaGridAlignment.CenterAllColumns(view)
        view.OptionsFind.AlwaysVisible = True
        view.OptionsFind.FindFilterColumns = fields
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
    End Sub

    Private Shared Sub ConfigurePageIcon(ByVal page As XtraTabPage, ByVal iconKey As String)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmLabManualSettings))
        page.ImageOptions.SvgImage = SvgImage.FromStream(New System.IO.MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' Builds one tab: a hidden 340-pixel editor docked right, with one 60-pixel row per field
    ''' entry (caption above, editor below) and the save button at the bottom, beside a read-only
    ''' grid filling the rest. CurrentEditor later finds this editor panel, and NewClicked and
    ''' CloseEditor toggle its visibility.
    ''' </summary>
    Private Shared Sub AddPage(ByVal page As XtraTabPage, ByVal grid As GridControl, ByVal view As GridView, ByVal headerHeight As Integer, ByVal entries() As FieldEntry, ByVal button As SimpleButton, Optional ByVal secondary As SimpleButton = Nothing)
        Dim editorPanel As New PanelControl() With {.Name = page.Name & "EditorPanel", .Dock = System.Windows.Forms.DockStyle.Right, .Width = 340, .Visible = False}
        Dim fieldGrid As New TableLayoutPanel() With {.Dock = System.Windows.Forms.DockStyle.Fill, .Padding = New System.Windows.Forms.Padding(10), .ColumnCount = 1, .RowCount = entries.Length, .AutoScroll = True}
        fieldGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For Each entry In entries
            fieldGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
            Dim entryPanel As New Panel() With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 56, .Margin = New System.Windows.Forms.Padding(4)}
            Dim captionLabel As New LabelControl() With {.Text = entry.Caption & ":", .Dock = System.Windows.Forms.DockStyle.Top, .AutoSizeMode = LabelAutoSizeMode.None, .Height = 22}
            captionLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Near
            captionLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
            captionLabel.Appearance.Options.UseTextOptions = True
            entry.Editor.Dock = System.Windows.Forms.DockStyle.Bottom
            entry.Editor.Height = 28
            entryPanel.Controls.Add(entry.Editor)
            entryPanel.Controls.Add(captionLabel)
            fieldGrid.Controls.Add(entryPanel)
        Next
        Dim buttonPanel As New Panel() With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 52, .Padding = New System.Windows.Forms.Padding(10, 4, 10, 6)}
        button.Dock = System.Windows.Forms.DockStyle.Fill
        buttonPanel.Controls.Add(button)
        editorPanel.Controls.Add(fieldGrid)
        editorPanel.Controls.Add(buttonPanel)
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.GridControl = grid
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowAutoFilterRow = False
        view.OptionsView.RowAutoHeight = True
        ' Columns stretch to the grid width only for tabs with three or fewer editor fields. Wider
        ' tabs scroll horizontally.
        view.OptionsView.ColumnAutoWidth = entries.Length <= 3
        view.HorzScrollVisibility = ScrollVisibility.Auto
        view.OptionsView.ShowIndicator = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsView.ShowFooter = True
        view.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.Row.Options.UseTextOptions = True
        view.Appearance.HeaderPanel.Options.UseTextOptions = True
        page.Controls.Add(grid)
        page.Controls.Add(editorPanel)
    End Sub

    ''' <summary>
    ''' Pairs an editor control with the caption AddPage places above it.
    ''' </summary>
    Private NotInheritable Class FieldEntry
        Public ReadOnly Caption As String
        Public ReadOnly Editor As Control
        Public ReadOnly Width As Integer
        Public Sub New(ByVal captionValue As String, ByVal editorValue As Control, ByVal widthValue As Integer)
            Caption = captionValue
            Editor = editorValue
            Width = widthValue
        End Sub
    End Class

End Class
