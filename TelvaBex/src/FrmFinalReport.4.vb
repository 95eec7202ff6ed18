' Holds event handlers and year-end rollover helpers for the final report form. A grid
' double-click opens the movement window for the selected account row, the cost-center box opens a
' picker, and the mouse wheel moves the focused row one step per notch. For fixed assets,
' CaptureFixedAssetOpeningSnapshot reads each undeleted asset's balances into a DataTable, and
' RestoreFixedAssetOpeningBalances writes that table back as opening acquisition movements plus a
' single depreciation run, so the capture has to run first, while TblFixedAsset still holds its
' figures. Other helpers check the annual financial period, build the filter for clearing
' balances, and quote table names. The rollover button opens the fiscal closing wizard only for
' users holding one of its permissions.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSplashScreen
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports System.Globalization
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraRichEdit.Commands
Imports System.Web

Partial Public Class FrmFinalReport
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView5_DoubleClick(sender As Object, e As EventArgs) Handles GridView5.DoubleClick
        ' Only a row with a non-zero tree ID opens anything, so blank or total rows are ignored.
        If OBJ.ToDec(GridView5.GetFocusedRowCellValue(colAldakhlTreeID), Nothing) <> 0 Then
            Try
                Dim CurrentTreeID As Object = OBJ.ToDec(GridView5.GetFocusedRowCellValue(colAldakhlTreeID), Nothing)
                If CurrentTreeID = 0 Then Exit Sub
                Dim FRM As FrmTreeHaraka = New FrmTreeHaraka
                ' An open FrmTreeHaraka is reused when its Name and Text match the new instance;
                ' the comparison uses the fresh form's default Text, because SelectedTreeID has
                ' not been assigned yet.
                For Each OpenedForm As System.Windows.Forms.Form In My.Application.OpenForms
                    If OpenedForm.Name = FRM.Name And FRM.Text = OpenedForm.Text Then
                        OpenedForm.WindowState = FormWindowState.Normal
                        ' Setting TopMost on and then straight off brings the existing window to
                        ' the front without leaving it always on top.
                        OpenedForm.TopMost = True
                        OpenedForm.TopMost = False
                        ' The unused new instance is disposed before leaving, so only the existing
                        ' window stays alive.
                        FRM.Dispose()
                        Exit Sub
                    End If
                Next
                FRM.SelectedTreeID = CurrentTreeID
                FRM.MinimizeBox = False
                FRM.Show(Me)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinalReport.GridView5_DoubleClick", Me,
                    ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub
    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' The delete button reuses the Delete-key path in KeyDown to clear both the name and the
        ' ID. MarkDeleteButtonClick flags the sender so that the Click event raised by the same
        ' press is consumed in TreeCostName_Click instead of opening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Return
        End If

        ' A read-only box never opens the picker.
        If Not TreeCostName.ReadOnly Then
            Dim Name As String = Me.TreeCostName.Text.Trim
            Dim FRM As FrmTreeCost = New FrmTreeCost
            FRM.FormBorderStyle = FormBorderStyle.FixedToolWindow
            FRM.ShowDialog()
            ' The picker leaves ReturnedNo at 0 when nothing is chosen, so the current ID and name
            ' are kept in that case.
            If FRM.ReturnedNo <> 0 Then
                TreeCostID.Text = FRM.ReturnedNo
                Me.TreeCostName.Text = FRM.ReturnedName
                Me.TreeCostName.Text.Trim()
            End If
            FRM.Dispose()
        End If
    End Sub
    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Enter on an empty box, or Up or Down, opens the cost-center picker through the button
        ' handler, which receives Nothing for both arguments.
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso CType(TreeCostName.Properties, RepositoryItemButtonEdit).TextEditStyle <> TextEditStyles.Standard Then
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' Skips the click raised by the delete button, which ButtonClick has already handled.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        ' Outside Standard text mode the box works as a selector, so any click on it opens the
        ' picker.
        If CType(TreeCostName.Properties, RepositoryItemButtonEdit).TextEditStyle <> TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        ' An empty grid is left alone and the wheel event is not marked handled.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRowIndex As Integer = GridView1.FocusedRowHandle
            Dim scrollDelta As Integer = e.Delta

            ' A positive delta (wheel up) moves focus up one row and a negative one moves it down
            ' one row, whatever the size of the delta. Focus stops at the first and last rows, so
            ' for example wheeling down on the last of 10 rows (handle 9) leaves focus on handle
            ' 9.
            If scrollDelta > 0 Then
                If currentRowIndex > 0 Then GridView1.FocusedRowHandle = currentRowIndex - 1
            Else
                If currentRowIndex < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = currentRowIndex + 1
            End If
            ' Marking the event handled stops the grid's own wheel scrolling, so only the one-row
            ' focus move takes effect.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Function BuildTarheelKeepTables() As HashSet(Of String)
        ' Table names are matched with OrdinalIgnoreCase, so a lookup of "tblitem" finds
        ' "TblItem".
        Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "TblGarmetraAmal",
            "TblGarmetraAmalAndTree",
            "TblGarmetraAmalNo",
            "TblBarcode",
            "TblBarcodeCreator",
            "TblCurrency",
            "TblCustomerGroup",
            "TblCustomerGroupTree",
            "TblDocumentType",
            "TblWelvezoNaqlList",
            "TblWelvezoNaqlListPrice",
            "TblWelvezoNaqlCity",
            "TblWelvezoDriver",
            "TblGroupAndSheet",
            "TblInfo",
            "TblItem",
            "TblItemGift",
            "TblItemCategory",
            "TblItemCategoryAndSheet",
            "TblItemFilterGroup",
            "TblItemFilterClassification",
            "TblItemFilterGroupAndSheet",
            "TblItemGroup",
            "TblItemClassification",
            "TblItemGroupAndSheet",
            "TblSchemaMigration",
            "TblItemCodeSeries",
            "TblItemLegacyTaxonomy",
            "TblItemNisba",
            "TblProgSetting",
            "TblReports",
            "TblSecurity",
            "TblSerialNumber",
            "TblSheet",
            "TblShippingCompany",
            "TblShortCut",
            "TblSlahiaDate",
            "TblStore",
            "TblStoreItem",
            "TblTabControl",
            "TblTarkeba",
            "TblTree",
            "TblTreeCost",
            "TblTreeMelsavel",
            "TblTreeStatic",
            "TblUnity",
            "TblUser",
            "TblSick",
            "TblSickNo",
            "TblFingerPrint",
            "TblEiada",
            "TblEiadaType",
            "TblDoctor",
            "TblDocType",
            "TblDocEiada",
            "TblCompany",
            "TblAlqesm",
            "TblRoom",
            "TblLabMahlol",
            "TblLabNormalValue",
            "TblMachine",
            "TblNisba",
            "TblPrice",
            "TblPriceCom",
            "TblPriceExam",
            "TblPriceExamNo",
            "TblPresDose",
            "TblPresDuration",
            "TblPresFrquency",
            "TblPresName",
            "TblPresRoute",
            "TblMedicalTextTemplate",
            "TblMedicalSpecialtyModule",
            "TblMedicalFormDefinition",
            "TblMedicalFormSection",
            "TblMedicalFieldDefinition",
            "TblMedicalFieldOption",
            "TblPatientProblemList",
            "TblPatientSurgicalHistory",
            "TblPatientAllergy",
            "TblPatientMedication",
            "TblPatientFamilyHistory",
            "TblPatientSocialHistory",
            "TblPatientHistoryReview",
            "TblDentalToothCurrentState",
            "TblPregnancyEpisode",
            "TblPayrollComponentType",
            "TblPayrollEmployeeComponent",
            "TblFoodlySetting",
            "TblFoodlySyncState",
            "TblFoodlyItemMap",
            "TblFoodlyCustomerMap",
            "TblFixedAssetType",
            "TblFixedAsset",
            "TblCashFlowAccountMap",
            "TblFinancialStatementPeriod",
            "TblFinancialStatementAccountMap",
            "TblFinancialStatementLine",
            "TblFinancialStatementNoteTemplate",
            "TblFinancialStatementPeriodNote",
            "TblFinancialStatementEquityMovementMap",
            "TblFinancialStatementIssue",
            "TblFinancialStatementIssueLine",
            "TblFinancialStatementIssueNote",
            "TblFinancialStatementIssueDiagnostic",
            "TblFiscalYearRollover",
            "TblFiscalYearRolloverBalance",
            "TblFiscalYearRolloverInventory",
            "TblFiscalYearAdjustment",
            "TblFiscalYearAdjustmentLine",
            "TblFiscalYearDatabaseState"
        }
    End Function

    Private Function ValidateFinancialPackageForTarheel(ByRef periodID As Long) As Boolean
        ' periodID is reset first, so the date-check failure returns 0 through the ByRef argument.
        ' After the readiness check fails it still holds the period that was found.
        periodID = 0
        ' Both dates must be present and parse as dates before any period lookup is made.
        If Not IsDate(FromDate.EditValue) OrElse Not IsDate(ToDate.EditValue) Then
            XtraMessageBox.Show("حدد تاريخ بداية ونهاية السنة المالية قبل الترحيل.", "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Only the date part is used, so a time of day on either editor does not affect the period
        ' match.
        Dim periodDate As Date = CDate(FromDate.EditValue).Date
        Dim periodToDate As Date = CDate(ToDate.EditValue).Date
        periodID = SilaFinancialStatementsService.FindAnnualPeriod(periodDate, periodToDate)
        ' A result of 0 means no annual period matches these exact dates. The statements window is
        ' then opened on the same range so the period can be created.
        If periodID = 0 Then
            XtraMessageBox.Show("لا توجد فترة مالية سنوية معرفة بهذه التواريخ. افتح القوائم المالية وأنشئ الفترة ثم أعدها واعتمدها.", "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            OpenFinancialStatementsForTarheel(periodDate, periodToDate)
            Return False
        End If

        ' Even when a period exists, the service must also report it ready; otherwise its message
        ' is shown together with the need for an approved package that matches the current
        ' entries.
        Dim statusResult As SilaFinancialOperationResult = SilaFinancialStatementsService.ValidateTarheelReady(periodID)
        If Not statusResult.Success Then
            XtraMessageBox.Show(statusResult.Message & vbCrLf & "يجب اعتماد حزمة مطابقة لبصمة القيود الحالية قبل ترحيل الأرصدة.", "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            OpenFinancialStatementsForTarheel(periodDate, periodToDate)
            Return False
        End If

        Return True
    End Function

    Private Sub OpenFinancialStatementsForTarheel(periodFrom As Date, periodTo As Date)
        ' The first open FrmFinancialStatements is reused as it is, whatever its dates. The given
        ' dates only seed a new instance.
        For Each OpenedForm As Form In My.Application.OpenForms
            Dim FRM As FrmFinancialStatements = TryCast(OpenedForm, FrmFinancialStatements)
            If FRM IsNot Nothing Then
                ' A minimized window is restored first, because Activate alone leaves it
                ' minimized.
                If FRM.WindowState = FormWindowState.Minimized Then FRM.WindowState = FormWindowState.Normal
                FRM.Activate()
                FRM.BringToFront()
                Exit Sub
            End If
        Next

        Dim FRMNew As New FrmFinancialStatements With {
            .InitialFromDate = periodFrom,
            .InitialToDate = periodTo
        }
        FRMNew.Show(Me)
    End Sub

    Private Function TarheelTableExists(tableName As String) As Boolean
        ' Single quotes are doubled because the name is embedded in an N'...' literal. A Nothing
        ' or blank name returns False without querying.
        tableName = (If(tableName, "")).Trim().Replace("'", "''")
        If tableName = "" Then Return False
        ' Only base tables count, so a view with the same name gives False. The schema is not
        ' filtered, so a match in any schema counts.
        Return OBJ.CheckRecordExsist("SELECT TOP(1) TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE='BASE TABLE' AND TABLE_NAME=N'" & tableName & "'")
    End Function

    Private Function TarheelTableSqlName(schemaName As String, tableName As String) As String
        ' A Nothing or blank schema falls back to dbo. Closing brackets are doubled inside the
        ' brackets, so ("sales", "Order]X") gives [sales].[Order]]X].
        schemaName = (If(schemaName, "dbo")).Trim()
        tableName = (If(tableName, "")).Trim()
        If schemaName = "" Then schemaName = "dbo"
        Return "[" & schemaName.Replace("]", "]]") & "].[" & tableName.Replace("]", "]]") & "]"
    End Function

    Private Function TarheelRootIdList(ParamArray rootIds() As Object) As String
        Dim ids As New List(Of String)()
        ' Each value goes through OBJ.ToDec and then to Long, and zeros and repeats are dropped.
        ' For example, inputs 5, 0, 5, 7 give "5,7".
        For Each rootObj As Object In rootIds
            Dim rootID As Long = CLng(OBJ.ToDec(rootObj, Nothing))
            Dim rootText As String = rootID.ToString(CultureInfo.InvariantCulture)
            If rootID <> 0 AndAlso Not ids.Contains(rootText) Then ids.Add(rootText)
        Next
        ' An empty result (no non-zero IDs) is returned as "", which callers must treat as "no
        ' list".
        Return String.Join(",", ids.ToArray())
    End Function

    Private Function BuildTarheelClearTreeMelsavelFilter() As String
        ' The result is a WHERE fragment on TreeID_1. When TreeType is 1, the configured root IDs
        ' in TreeDr are excluded; for example, roots 10 and 20 give "TreeID_1 NOT IN (10,20)".
        If OBJ.ToDec(ProgDr("TreeType"), Nothing) = 1 Then
            Dim rootList As String = TarheelRootIdList(
                TreeDr("TreeID_Customer"),
                TreeDr("TreeID_Supplier"),
                TreeDr("TreeID_Employee"),
                TreeDr("TreeID_Khazena"),
                TreeDr("TreeID_Bank"),
                TreeDr("TreeID_Mandob"))
            ' With no non-zero roots an empty string is returned rather than an invalid "NOT IN
            ' ()".
            If rootList.Trim() = "" Then Return ""
            Return "TreeID_1 NOT IN (" & rootList & ")"
        ElseIf OBJ.ToDec(ProgDr("TreeType"), Nothing) = 2 Then
            ' When TreeType is 2, the excluded roots are top-level TblTree rows (TreeParentID null
            ' or 0) whose trimmed TreeNum starts with 1, 2 or 5.
            Return "TreeID_1 NOT IN (SELECT TreeID FROM TblTree WHERE ISNULL(TreeParentID,0)=0 AND LEFT(LTRIM(RTRIM(CONVERT(nvarchar(max),TreeNum))),1) IN (N'1',N'2',N'5'))"
        End If
        ' Any other TreeType returns "", meaning no exclusion.
        Return ""
    End Function

    Private Function CaptureFixedAssetOpeningSnapshot(ByRef err As String) As DataTable
        err = ""
        ' A missing TblFixedAsset returns Nothing with err left empty, which the caller has to
        ' tell apart from a failure, where err is set.
        If Not TarheelTableExists("TblFixedAsset") Then Return Nothing
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(False) Then
            err = "لم يتم تجهيز جداول الأصول الثابتة قبل الترحيل."
            Return Nothing
        End If

        ' ISNULL defaults every numeric column to 0 and the status to an empty string, so the cost
        ' and depreciation helpers read no DBNull. Rows with Del=1 are left out.
        Dim sql As String = "
SELECT
    FixedAssetID,
    ISNULL(AssetStatus,N'') AS AssetStatus,
    ISNULL(OriginalCost,0) AS OriginalCost,
    ISNULL(CapitalizedCost,0) AS CapitalizedCost,
    ISNULL(DisposedCost,0) AS DisposedCost,
    ISNULL(AccumulatedDepreciation,0) AS AccumulatedDepreciation,
    ISNULL(CurrentBookValue,0) AS CurrentBookValue,
    ISNULL(SalvageValue,0) AS SalvageValue,
    ISNULL(TreeCostID,0) AS TreeCostID,
    ISNULL(DepExpenseTreeID,0) AS DepExpenseTreeID,
    ISNULL(AccumDepTreeID,0) AS AccumDepTreeID
FROM TblFixedAsset
WHERE ISNULL(Del,0)<>1"
        Dim dt As DataTable = OBJ.GetDataTable(sql)
        ' A Nothing table from the query is reported through err and also returned as Nothing.
        If dt Is Nothing Then err = "تعذر قراءة أرصدة الأصول الثابتة قبل الترحيل."
        Return dt
    End Function

    Private Function TarheelFixedAssetHasBalanceStatus(assetStatus As String) As Boolean
        assetStatus = (If(assetStatus, "")).Trim()
        ' The status is trimmed and compared ignoring case against four values; Nothing or any
        ' other status gives False.
        Return String.Equals(assetStatus, "InStoreNotInUse", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(assetStatus, "Active", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(assetStatus, "Suspended", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(assetStatus, "HeldForSale", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function TarheelFixedAssetOpeningCost(assetRow As DataRow) As Decimal
        Dim capitalized As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("CapitalizedCost"))
        Dim disposed As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("DisposedCost"))
        Dim accumulatedDep As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("AccumulatedDepreciation"))
        Dim bookValue As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("CurrentBookValue"))
        Dim originalCost As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("OriginalCost"))

        ' The cost starts as capitalized minus disposed. If book value plus accumulated
        ' depreciation is positive and differs from it by more than 0.01, the components win. For
        ' example, capitalized 1000 and disposed 200 give 800, but book 500 plus depreciation 400
        ' gives 900, so 900 is used.
        Dim openingCost As Decimal = capitalized - disposed
        Dim componentsCost As Decimal = bookValue + accumulatedDep
        If componentsCost > 0D AndAlso Math.Abs(componentsCost - openingCost) > 0.01D Then
            openingCost = componentsCost
        End If
        ' When nothing positive remains, an asset in a balance-holding status falls back to
        ' OriginalCost. For example, an Active asset with all other figures 0 and original cost
        ' 1200 gets 1200.
        If openingCost <= 0D AndAlso originalCost > 0D AndAlso TarheelFixedAssetHasBalanceStatus(Convert.ToString(assetRow("AssetStatus"))) Then
            openingCost = originalCost
        End If
        If openingCost < 0D Then openingCost = 0D
        ' Negative results are clamped to 0, then rounded to 3 decimals with midpoint values
        ' rounded away from zero.
        Return Math.Round(openingCost, 3, MidpointRounding.AwayFromZero)
    End Function

    Private Function TarheelFixedAssetOpeningDep(assetRow As DataRow, openingCost As Decimal) As Decimal
        ' An asset with no opening cost carries no opening depreciation, so the two helpers always
        ' agree on which assets are skipped.
        If openingCost <= 0D Then Return 0D
        Dim accumulatedDep As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("AccumulatedDepreciation"))
        If accumulatedDep < 0D Then accumulatedDep = 0D
        Return Math.Round(accumulatedDep, 3, MidpointRounding.AwayFromZero)
    End Function

    Private Function RestoreFixedAssetOpeningBalances(fixedAssetOpeningDT As DataTable) As String
        ' A Nothing or empty snapshot is a no-op returning "", the same value that means success.
        If fixedAssetOpeningDT Is Nothing OrElse fixedAssetOpeningDT.Rows.Count = 0 Then Return ""
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(False) Then Return "لم يتم تجهيز جداول الأصول الثابتة بعد التصفير."

        ' The opening movements, the run period, and the run's dates all use today's date.
        Dim openingDate As Date = Date.Today
        Dim openingDateSql As String = FendaTraedAssetService.SqlDate(openingDate)
        Dim today As String = FendaTraedAssetService.SqlDate(Date.Today)
        Dim saveTime As String = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        Dim saveUser As Long = FendaTraedAssetService.ToLong(User)

        Dim openingDepTotal As Decimal = 0D
        ' The first pass only totals depreciation, to decide whether a run header is needed. For
        ' example, assets with depreciation 400 and 0 give a total of 400, and that becomes
        ' TotalDepreciation.
        For Each assetOpeningRow As DataRow In fixedAssetOpeningDT.Rows
            Dim openingCost As Decimal = TarheelFixedAssetOpeningCost(assetOpeningRow)
            openingDepTotal += TarheelFixedAssetOpeningDep(assetOpeningRow, openingCost)
        Next

        Dim depRunID As Long = 0
        If openingDepTotal > 0D Then
            ' The header is written as Posted with no journal entry linked (QaidID 0) and
            ' RunSource Adjustment.
            Dim depRunSql As String = "INSERT INTO TblFixedAssetDepRun(DepYear, DepMonth, PeriodStart, PeriodEnd, RunDate, RunSource, RunStatus, QaidID, QaidDocumentType, QaidDocumentID, TotalDepreciation, DocumentWait, RunNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" _
                & openingDate.Year & ", " _
                & openingDate.Month & ", " _
                & openingDateSql & ", " _
                & openingDateSql & ", " _
                & today & ", " _
                & FendaTraedAssetService.SqlText("Adjustment") & ", N'Posted', 0, 0, 0, " _
                & openingDepTotal.ToString(CultureInfo.InvariantCulture) & ", 0, " _
                & FendaTraedAssetService.SqlText("رصيد افتتاحي لمجمع إهلاك الأصول بعد الترحيل") & ", " _
                & saveUser & ", " _
                & today & ", '" & saveTime & "', 0)"
            Dim depRunErr As String = OBJ.SqlCommand(depRunSql, False)
            If depRunErr IsNot Nothing AndAlso depRunErr.Trim() <> "" Then Return depRunErr

            ' The new header's ID is taken as the newest Adjustment run saved by this user, so it
            ' depends on no later run being inserted between the insert and this lookup.
            Dim depRunLookup As String = "SELECT TOP(1) DepRunID FROM TblFixedAssetDepRun WHERE SaveUser=" & saveUser & " AND RunSource=N'Adjustment' ORDER BY DepRunID DESC"
            depRunID = FendaTraedAssetService.ToLong(OBJ.GetValue(depRunLookup, "DepRunID"))
            If depRunID = 0 Then Return "تعذر إنشاء رأس افتتاح مجمع إهلاك الأصول."
        End If

        For Each assetRow As DataRow In fixedAssetOpeningDT.Rows
            Dim assetID As Long = FendaTraedAssetService.ToLong(assetRow("FixedAssetID"))
            Dim openingCost As Decimal = TarheelFixedAssetOpeningCost(assetRow)
            Dim openingDep As Decimal = TarheelFixedAssetOpeningDep(assetRow, openingCost)
            ' Assets with ID 0 or no positive opening cost get no movement and no depreciation
            ' line.
            If assetID = 0 OrElse openingCost <= 0D Then Continue For

            Dim treeCostID As Long = FendaTraedAssetService.ToLong(assetRow("TreeCostID"))
            ' Book value is cost minus opening depreciation, for example 900 - 400 = 500.
            Dim bookValue As Decimal = openingCost - openingDep

            ' Each asset is re-created with an AcquireDirect movement dated today that carries the
            ' opening cost and book value. Any error text ends the whole restore at that asset, so
            ' later assets are not processed.
            Dim moveErr As String = FendaTraedAssetService.AddMovement(
                assetID, "AcquireDirect", openingDate, openingCost,
                0D, bookValue, 0D, 0D,
                0, 0, 0, 0, 0, 0,
                treeCostID,
                False, "رصيد افتتاحي للأصل بعد الترحيل",
                0, 0)
            If moveErr IsNot Nothing AndAlso moveErr.Trim() <> "" Then Return moveErr

            If depRunID <> 0 AndAlso openingDep > 0D Then
                Dim depExpenseTreeID As Long = FendaTraedAssetService.ToLong(assetRow("DepExpenseTreeID"))
                Dim accumulatedTreeID As Long = FendaTraedAssetService.ToLong(assetRow("AccumDepTreeID"))
                Dim salvageValue As Decimal = FendaTraedAssetService.ToDecimalSafe(assetRow("SalvageValue"))
                ' The line records a jump from nothing to the opening figures: accumulated 0 and
                ' book value equal to cost before, then the opening depreciation and cost minus it
                ' after. The amount also goes into ManualDepAmount, with OriginalDepAmount left at
                ' 0.
                Dim depLineSql As String = "INSERT INTO TblFixedAssetDepLine(DepRunID, FixedAssetID, PeriodStart, PeriodEnd, CostAmount, SalvageValue, AccumulatedBefore, BookValueBefore, DepAmount, LineType, OriginalDepAmount, ManualDepAmount, ManualReason, AccumulatedAfter, BookValueAfter, TreeCostID, DepExpenseTreeID, AccumDepTreeID, QaidID, QaidDocumentType, QaidDocumentID, Del) VALUES(" _
                    & depRunID & ", " _
                    & assetID & ", " _
                    & openingDateSql & ", " _
                    & openingDateSql & ", " _
                    & openingCost.ToString(CultureInfo.InvariantCulture) & ", " _
                    & salvageValue.ToString(CultureInfo.InvariantCulture) & ", " _
                    & "0, " & openingCost.ToString(CultureInfo.InvariantCulture) & ", " _
                    & openingDep.ToString(CultureInfo.InvariantCulture) & ", " _
                    & FendaTraedAssetService.SqlText("Adjustment") & ", 0, " _
                    & openingDep.ToString(CultureInfo.InvariantCulture) & ", " _
                    & FendaTraedAssetService.SqlText("رصيد افتتاحي لمجمع الإهلاك بعد الترحيل") & ", " _
                    & openingDep.ToString(CultureInfo.InvariantCulture) & ", " _
                    & bookValue.ToString(CultureInfo.InvariantCulture) & ", " _
                    & treeCostID & ", " & depExpenseTreeID & ", " & accumulatedTreeID & ", 0, 0, 0, 0)"
                Dim depLineErr As String = OBJ.SqlCommand(depLineSql, False)
                If depLineErr IsNot Nothing AndAlso depLineErr.Trim() <> "" Then Return depLineErr
            End If

            ' Balances are recalculated per asset after its movement and optional depreciation
            ' line, so the stored totals reflect both.
            Dim recalcErr As String = FendaTraedAssetService.RecalculateAssetBalances(assetID)
            If recalcErr IsNot Nothing AndAlso recalcErr.Trim() <> "" Then Return recalcErr
        Next

        Return ""
    End Function

    Private Shared Function CanOpenFiscalClosingWizard() As Boolean
        ' Any one of the four permissions is enough to open the wizard.
        Return VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing) _
            OrElse VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing) _
            OrElse VelratoFinancialStatementsSchemaService.HasPermission("AllowReopenFiscalYear", Nothing) _
            OrElse VelratoFinancialStatementsSchemaService.HasPermission("AllowPostPriorYearAdjustment", Nothing)
    End Function

    Private Sub BtnTarhel_Click(sender As Object, e As EventArgs) Handles BtnTarhel.Click
        If CanOpenFiscalClosingWizard() Then
            Dim initialPeriodID As Long
            ' The period ID stays 0 when either date is invalid or no annual period matches. The
            ' wizard then opens without a preselected period.
            If IsDate(FromDate.EditValue) AndAlso IsDate(ToDate.EditValue) Then initialPeriodID = SilaFinancialStatementsService.FindAnnualPeriod(CDate(FromDate.EditValue).Date, CDate(ToDate.EditValue).Date)
            ' The wizard always starts in SeparateDatabase mode, and Using disposes it once the
            ' modal dialog closes.
            Using closeWizard As New FrmFiscalYearClosingWizard() With {
                .InitialPeriodID = initialPeriodID,
                .InitialMode = SilaFiscalYearClosingMode.SeparateDatabase
            }
                closeWizard.ShowDialog(Me)
            End Using
            ' A user without any of the permissions gets no action and no message from this
            ' button.
            Exit Sub
        End If
    End Sub

End Class
