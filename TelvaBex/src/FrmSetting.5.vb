' Reads and applies program settings from TblProgSetting, either for one user group (ProgGroupNo)
' or for the global row, whose group number is null or zero. A setting row is found by IDNumber
' first, then loaded into the form's editors, and separate toggles are read column by column
' because older schemas may lack those columns. The cached column set from
' RefreshProgSettingColumns serves those checks when present. The hospital bootstrap part stores
' the global row in _hospitalGlobalRow before anything reads it, and shows the bootstrap button
' only for system type 6 while the global scope is being edited.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports ZaldaTor.Core


Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The SaveStatus lambdas are evaluated when status is read, not here, so they report the field
    ''' values at that moment; the identity stays empty until RememberSettingsStatusScope marks a
    ''' group known, and group 3 then yields "settings:3".
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SaveStatus.RecordIdentity = Function() If(_statusSettingsGroupKnown,
                                                "settings:" & _statusSettingsGroupNo.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                                "")
        ' The record state text is non-empty only while _SettingsLoadFailed is set.
        SaveStatus.RecordState = Function() If(_SettingsLoadFailed, "تعذر القراءة", "")

    End Sub

    ''' <summary>
    ''' Records which settings group the status lambdas describe and whether a stored row exists for
    ''' it, and marks that scope as pending.
    ''' </summary>
    Private Sub RememberSettingsStatusScope(ByVal groupNo As Decimal, ByVal stored As Boolean)
        _statusSettingsGroupKnown = True
        _statusSettingsGroupNo = groupNo
        _statusSettingsScopeStored = stored
        _statusSettingsScopePending = True
    End Sub

    Private _Frm_load As Long = 0
    Public Property Frm_load() As Long
        Get
            Return _Frm_load
        End Get
        Set(ByVal value As Long)
            _Frm_load = value
        End Set
    End Property

    ''' <summary>
    ''' Compared with the current database through HospitalBootstrapUi.IsCurrentDatabase; while it
    ''' is empty, the bootstrap paths depend on how that check treats an empty value.
    ''' </summary>
    Private _hospitalSettingsConnection As String = ""
    Private _LoadingSettings As Boolean = False
    Private _SettingsLoadFailed As Boolean = False
    Private _cashierAgentLoading As Boolean = False
    Private _cashierAgentBusy As Boolean = False

    ''' <summary>
    ''' Returns one of three kinds of result: -1 when the query fails or its result is unusable, 0
    ''' when the scope has no row, or the positive IDNumber of the first row (the highest one when
    ''' newestFirst is set); scopeQuery must begin with a space and a WHERE clause, as
    ''' BuildProgSettingScopeQuery produces.
    ''' </summary>
    Private Function ResolveProgSettingID(ByVal scopeQuery As String,
                                          Optional ByVal newestFirst As Boolean = False) As Decimal
        Dim orderSql As String = If(newestFirst, " ORDER BY IDNumber DESC", " ORDER BY IDNumber")
        Dim dt As DataTable = Nothing
        Try
            dt = OBJ.GetDataTable("SELECT TOP(1) IDNumber FROM TblProgSetting" & scopeQuery & orderSql)
        Catch
            Return -1D
        End Try

        If IsNothing(dt) Then Return -1D
        If Not dt.Columns.Contains("IDNumber") Then Return -1D
        ' An empty result is kept apart from a failure so callers can tell a missing row from a
        ' broken read.
        If dt.Rows.Count = 0 Then Return 0D
        If IsDBNull(dt.Rows(0)("IDNumber")) Then Return -1D

        Dim rawID As Object = OBJ.ToDec(dt.Rows(0)("IDNumber"))
        ' A zero or negative ID is treated the same as a failed read, so 0 keeps its meaning of no
        ' row.
        If rawID <= 0D Then Return -1D
        Return CDec(rawID)
    End Function

    ''' <summary>
    ''' Group 5 gives " WHERE ProgGroupNo=5", and the invariant culture keeps the number free of
    ''' local separators; group 0 matches the global row, including rows whose ProgGroupNo is NULL.
    ''' </summary>
    Private Function BuildProgSettingScopeQuery(ByVal groupNo As Decimal) As String
        If groupNo <> 0 Then
            Return " WHERE ProgGroupNo=" & groupNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return " WHERE ISNULL(ProgGroupNo,0)=0"
    End Function

    ''' <summary>
    ''' A negative user number denies management before the BarSetting permission is evaluated.
    ''' </summary>
    Private Function AllowSettingsManagement() As Boolean
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() < 0 Then Return False
        Return SilaPermissionEvaluator.EvaluateLegacyPermission("BarSetting", True).ExecuteAllowed
    End Function

    ''' <summary>
    ''' The form itself is passed to the row helper; the CurrName subquery adds the currency name
    ''' next to the row's own columns, and an exception becomes its message text, so callers receive
    ''' a string either way.
    ''' </summary>
    Private Function LoadProgSettingRowIntoControls(ByVal idNumber As Decimal) As String
        Try
            Return OBJ.GetDataRowByQuery(
                "SELECT *, (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName " &
                "FROM TblProgSetting a WHERE IDNumber=" & idNumber.ToString(System.Globalization.CultureInfo.InvariantCulture),
                Me)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns False and leaves the toggle untouched when the read fails or does not give exactly
    ''' one row; NULL means off, and only the value 1 turns it on, so a stored 2 shows as off.
    ''' </summary>
    Private Function ApplyLoadedGroupTalabyaPrinter(ByVal idNumber As Decimal) As Boolean
        Dim dt As DataTable = Nothing
        Try
            dt = OBJ.GetDataTable("SELECT GroupTalabyaPrinter FROM TblProgSetting WHERE IDNumber=" & idNumber.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Catch
            Return False
        End Try

        If IsNothing(dt) OrElse Not dt.Columns.Contains("GroupTalabyaPrinter") OrElse dt.Rows.Count <> 1 Then Return False

        Dim rawValue As Object = dt.Rows(0)("GroupTalabyaPrinter")
        GroupTalabyaPrinter.IsOn = If(IsDBNull(rawValue), False, OBJ.ToDec(rawValue) = 1D)
        Return True
    End Function

    ''' <summary>
    ''' Unlike the printer toggle, a missing column forces the toggle on, NULL also means on, and
    ''' any nonzero value counts as on; exceptions are swallowed and leave the current state.
    ''' </summary>
    Private Sub ApplyLoadedDiagnosticsToggle(ByVal idNumber As Decimal)
        Try
            If Not ProgSettingColumnExists("SendDiagnosticsToSila") Then
                SendDiagnosticsToSila.IsOn = True
                Return
            End If

            Dim dt As DataTable = OBJ.GetDataTable("SELECT SendDiagnosticsToSila FROM TblProgSetting WHERE IDNumber=" & idNumber.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If IsNothing(dt) OrElse dt.Rows.Count <> 1 Then Return
            Dim rawValue As Object = dt.Rows(0)("SendDiagnosticsToSila")
            SendDiagnosticsToSila.IsOn = If(IsDBNull(rawValue), True, OBJ.ToDec(rawValue) <> 0D)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Auto-update toggle defaults ON when the stored value is NULL or the
    ''' column is missing.
    ''' </summary>
    Private Sub ApplyLoadedAutoUpdateToggle(ByVal idNumber As Decimal)
        Try
            If Not ProgSettingColumnExists("AutoUpdateCheck") Then
                AutoUpdateCheck.IsOn = True
                Return
            End If

            Dim dt As DataTable = OBJ.GetDataTable("SELECT AutoUpdateCheck FROM TblProgSetting WHERE IDNumber=" & idNumber.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' If the row is not found exactly once, the toggle keeps whatever state it already
            ' had, unlike the missing-column case, which forces it on.
            If IsNothing(dt) OrElse dt.Rows.Count <> 1 Then Return
            Dim rawValue As Object = dt.Rows(0)("AutoUpdateCheck")
            AutoUpdateCheck.IsOn = If(IsDBNull(rawValue), True, OBJ.ToDec(rawValue) <> 0D)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the shared ProgDt and ProgDr, using the logged-in user's GroupNo scope when it is
    ''' nonzero, and falls back to the global row when that group has no row of its own.
    ''' </summary>
    Private Function RefreshRuntimeProgramSettings() As Boolean
        Dim scopeQuery As String = " WHERE ISNULL(ProgGroupNo,0)=0"
        If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("GroupNo")) <> 0 Then
            scopeQuery = BuildProgSettingScopeQuery(CDec(OBJ.ToDec(UserDr("GroupNo"))))
        End If

        ProgDt = OBJ.GetDataTable("SELECT TOP(1) * FROM TblProgSetting" & scopeQuery & " ORDER BY IDNumber")
        If IsNothing(ProgDt) OrElse ProgDt.Rows.Count = 0 Then
            ProgDt = OBJ.GetDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        End If

        If IsNothing(ProgDt) OrElse ProgDt.Rows.Count = 0 Then
            ProgDr = Nothing
            XtraMessageBox.Show("تـوجـد مـشـكـلـة فـي مـلـف تـحـمـيـل مـلـف الإعـدادات, الرجاء الإتصال بمسـؤول النظـام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' DBNull cells are replaced with 0 so later reads of ProgDr see a number; a cell that
        ' rejects an integer keeps its DBNull, because each failure is swallowed separately.
        For i As Integer = 0 To ProgDt.Rows.Count - 1
            For r As Integer = 0 To ProgDt.Columns.Count - 1
                Try
                    If IsDBNull(ProgDt.Rows(i).Item(r)) Then
                        ProgDt.Rows(i).Item(r) = 0
                    End If
                Catch
                End Try
            Next
        Next

        ProgDr = ProgDt.Rows(0)
        Return True
    End Function


    ''' <summary>
    ''' The global row must be read first because the Refresh calls after it and
    ''' ReadGlobalSystemType all use _hospitalGlobalRow; any exception quietly leaves the controls
    ''' as they were set up to that point.
    ''' </summary>
    Private Sub RefreshHospitalBootstrapVisibility()
        Try
            _hospitalGlobalRow = ReadGlobalProgSettingRow()
            RefreshExpirySetting()
            RefreshProjectsSetting()
            RefreshBranchesSetting()
            RefreshOrderWorkflowSetting()
            RefreshDocumentClassificationSetting()
            EnterFatoraGarmetra.Visible = SilaLegacyOrderLink.UiVisible()
            RefreshClassicShellSetting()
            RefreshCostCentersSetting()
            RefreshManufacturingCorrectionSetting()
            RefreshAskCurrencyRateSetting()
            RefreshOfflineWorkSetting()

            ' The button is hidden before the checks so it stays hidden when the database check
            ' exits early or an exception is thrown.
            BtnHospitalBootstrap.Visible = False
            BtnHospitalBootstrap.Enabled = False
            If Not HospitalBootstrapUi.IsCurrentDatabase(_hospitalSettingsConnection) Then Exit Sub

            Dim savedSystemType As Integer = ReadGlobalSystemType()
            ' The value is true only while the global scope (ProgGroupNo 0) is open; SystemType is
            ' editable only then, and a group scope shows the global value read-only.
            Dim groupDefaults As Object = OBJ.ToDec(ProgGroupNo.Text) = 0
            SystemType.Enabled = CBool(groupDefaults)
            If Not groupDefaults Then SystemType.SelectedIndex = savedSystemType

            ' With a saved type of 6, group 0 and save enabled, the button is visible and enabled;
            ' with group 2 it is visible but disabled; with no global row the type is -1 and the
            ' button stays hidden.
            BtnHospitalBootstrap.Visible = savedSystemType = 6
            BtnHospitalBootstrap.Enabled = BtnHospitalBootstrap.Visible AndAlso
                                           CBool(groupDefaults) AndAlso
                                           btn_save.Enabled
            RefreshHospitalInpatientTab(savedSystemType = 6)
        Catch
        End Try
    End Sub

    Private Function ReadGlobalProgSettingRow() As DataRow
        Dim dt As DataTable = OBJ.GetDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Returns "" when the row is missing or lacks the column, and Convert.ToString also turns
    ''' DBNull into "".
    ''' </summary>
    Private Shared Function GlobalSettingText(globalRow As DataRow, columnName As String) As String
        If IsNothing(globalRow) OrElse Not globalRow.Table.Columns.Contains(columnName) Then Return ""
        Return Convert.ToString(globalRow(columnName))
    End Function

    ''' <summary>
    ''' Returns -1 without a global row and 0 for a NULL value; if the cached row lacks SystemType,
    ''' the value is asked of HospitalBootstrapUi for the stored connection instead.
    ''' </summary>
    Private Function ReadGlobalSystemType() As Integer
        If IsNothing(_hospitalGlobalRow) Then Return -1
        If Not _hospitalGlobalRow.Table.Columns.Contains("SystemType") Then
            Return HospitalBootstrapUi.ReadGlobalSystemType(_hospitalSettingsConnection)
        End If

        Dim rawValue As Object = _hospitalGlobalRow("SystemType")
        If IsDBNull(rawValue) Then Return 0
        Return Convert.ToInt32(rawValue, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs only for the global scope, with a resolvable company and user, on the matching
    ''' database, for system type 6, and once TryBeginAutomaticOffer agrees; it stays quiet when the
    ''' base is ready and the template version matches, and the Finally refreshes the button state
    ''' on every path.
    ''' </summary>
    Private Sub OfferHospitalBootstrapAfterSave()
        Dim connection As String = ""
        Dim userNo As Long = 0
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 OrElse
           Not HospitalBootstrapUi.TryGetCurrentContext(connection, userNo) OrElse
           Not HospitalBootstrapUi.IsCurrentDatabase(_hospitalSettingsConnection) Then Exit Sub
        Try
            If HospitalBootstrapUi.ReadGlobalSystemType(connection) <> 6 Then Exit Sub
            If Not HospitalBootstrapUi.TryBeginAutomaticOffer(connection) Then Exit Sub

            Dim state As HospitalBootstrapState = HospitalBootstrapUi.RunWithProgress(
                Of HospitalBootstrapState)(Me,
                                           "جار فحص حالة الإعداد الطبي...",
                                           Function() HospitalBootstrapService.GetState(connection))
            If Not state Is Nothing AndAlso state.BaseReady AndAlso
               state.TemplateVersion = HospitalBootstrapService.LoadTemplate().Version Then Exit Sub
            HospitalBootstrapUi.Run(Me, connection, userNo, True)
        Catch
            XtraMessageBox.Show(Me,
                                "تم حفظ الإعدادات، لكن تعذر فحص الإعداد الطبي. يمكن استكماله من زر الدليل الطبي بعد تحديث قاعدة البيانات والتحقق من الاتصال.",
                                "إعداد النظام الطبي",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
        Finally
            RefreshHospitalBootstrapVisibility()
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the button's enabling rule so a click on a stale button cannot start setup for a
    ''' group scope or without save rights.
    ''' </summary>
    Private Sub BtnHospitalBootstrap_Click(sender As Object, e As EventArgs) Handles BtnHospitalBootstrap.Click
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 OrElse Not btn_save.Enabled Then Exit Sub

        Dim connection As String = ""
        Dim userNo As Long = 0
        If Not HospitalBootstrapUi.TryGetCurrentContext(connection, userNo) OrElse
           Not HospitalBootstrapUi.IsCurrentDatabase(_hospitalSettingsConnection) Then
            XtraMessageBox.Show(Me,
                                "تعذر تحديد الشركة أو المستخدم الحالي. أعد فتح الشركة ثم الإعدادات.",
                                "إعداد النظام الطبي",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The button is disabled while setup runs to block a second click, and the Finally
        ' recomputes its real state.
        BtnHospitalBootstrap.Enabled = False
        Try
            If Not HospitalBootstrapUi.ReadGlobalSystemType(connection) = 6 Then Exit Sub
            HospitalBootstrapUi.Run(Me, connection, userNo, False)
        Catch
            XtraMessageBox.Show(Me,
                                "تعذر بدء الإعداد الطبي. تحقق من اتصال الشركة وتحديث قاعدة البيانات ثم أعد المحاولة.",
                                "إعداد النظام الطبي",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
        Finally
            RefreshHospitalBootstrapVisibility()
        End Try
    End Sub

    ''' <summary>
    ''' The cashier toggle also stays disabled while _cashierAgentBusy is set; StoreSettingsShown is
    ''' called with no sender so the store settings area can react to the new eligibility.
    ''' </summary>
    Private Sub ApplySilaPrivateFeatureVisibility()
        Dim eligible As Boolean = VelratoPrivateFeatures.IsEligible()
        Me.BtnMainDevice.Visible = eligible
        Me.BtnMainDevice.Enabled = eligible
        Me.CashierAgentGroup.Visible = eligible
        Me.CashierAgentToggle.Enabled = eligible AndAlso Not _cashierAgentBusy
        ApplySilaAiTab()
        RefreshSilaWebSettingsVisibility()
        StoreSettingsShown(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Prefers the owning main form and otherwise takes the first open FrmMain; callers skip their
    ''' refresh when Nothing comes back.
    ''' </summary>
    Private Function GetOpenMainForm() As FrmMain
        Dim ownerMain As FrmMain = TryCast(Me.Owner, FrmMain)
        If ownerMain IsNot Nothing Then Return ownerMain

        For Each openForm As Form In Application.OpenForms
            Dim main As FrmMain = TryCast(openForm, FrmMain)
            If main IsNot Nothing Then Return main
        Next

        Return Nothing
    End Function

    Private Sub ApplyUseSilaWorkspaceToMainForm()
        Dim mainForm As FrmMain = GetOpenMainForm()
        If mainForm IsNot Nothing Then mainForm.RefreshMainShellModeFromSettings(True)
    End Sub

    Private Sub ApplyMarbleRibbonToMainForm()
        Dim mainForm As FrmMain = GetOpenMainForm()
        If mainForm IsNot Nothing Then mainForm.RefreshMarbleRibbonFromSettings()
    End Sub

    ''' <summary>
    ''' The cache is cleared first so that a failed or empty read leaves Nothing, which makes
    ''' ProgSettingColumnExists fall back to a query per column.
    ''' </summary>
    Private Sub RefreshProgSettingColumns()
        _progSettingColumns = Nothing

        Dim dt As DataTable = Nothing
        Try
            dt = OBJ.GetDataTable("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'TblProgSetting')")
        Catch
            Exit Sub
        End Try

        If IsNothing(dt) OrElse Not dt.Columns.Contains("name") OrElse dt.Rows.Count = 0 Then Exit Sub

        ' Compares names without regard to case, so "sendDiagnosticsToSila" matches the stored
        ' column name.
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In dt.Rows
            If Not IsDBNull(row("name")) Then columns.Add(Convert.ToString(row("name")))
        Next

        If columns.Count > 0 Then _progSettingColumns = columns
    End Sub

    ''' <summary>
    ''' In the fallback query, single quotes in the name are doubled so the name stays inside its
    ''' string literal.
    ''' </summary>
    Private Function ProgSettingColumnExists(columnName As String) As Boolean
        If Not _progSettingColumns Is Nothing Then Return _progSettingColumns.Contains(columnName)
        Return OBJ.CheckRecordExsist("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS " &
                                     "WHERE TABLE_NAME='TblProgSetting' AND COLUMN_NAME=N'" & columnName.Replace("'", "''") & "'")
    End Function

    Private Sub ApplySilaAiTab()
        Dim eligible As Boolean = VelratoPrivateFeatures.IsEligible()
        XtraTabPage4.PageVisible = eligible
        If eligible Then LabelSilaAiStatus.Text = VelratoAiSettingsStatus.BuildLine()
    End Sub

    ''' <summary>
    ''' The toggle is editable only when the column exists and the global scope is open, and its
    ''' value always comes from the global row, even in a group scope; without the column, it shows
    ''' SilaExpiryDateSettings.IsEnabled and an explanatory tooltip.
    ''' </summary>
    Private Sub RefreshExpirySetting()
        Dim available As Boolean = ProgSettingColumnExists("UseItemExpiryDates")
        UseItemExpiryDatesToggle.Enabled = available AndAlso OBJ.ToDec(ProgGroupNo.Text) = 0
        If available Then
            UseItemExpiryDatesToggle.IsOn = SilaExpiryDateSettings.IsOn(GlobalSettingText(_hospitalGlobalRow,
                                                                                        "UseItemExpiryDates"))
            Exit Sub
        End If

        UseItemExpiryDatesToggle.IsOn = SilaExpiryDateSettings.IsEnabled()
        UseItemExpiryDatesToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
    End Sub

End Class
