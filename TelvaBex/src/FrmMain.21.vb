' Connects the main form's ribbon to the workspace home and opens or reuses document screens on
' its behalf. ApplyNewModuleSecurityLegacy turns ribbon pages, groups and buttons into module
' definitions and binds them to workspaceHome. It then syncs the warning and notification buttons
' and traces side-panel buttons that the home does not show. Module hubs and search screens raise
' requests that the handlers here resolve to a document type and title, then route to the matching
' invoice, receipt, stock-count or report screen. Each new screen goes through OpenFormInMainTab,
' which reuses a matching open form when one exists and otherwise places, registers and shows the
' new one.
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars
Imports DevExpress.XtraLayout.Store
Imports DevExpress.XtraEditors
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.PivotGrid
Imports System.Windows.Forms

Partial Public Class FrmMain
    Inherits RibbonForm


    ''' <summary>
    ''' Rebuilds the whole module list from the ribbon each time it runs. WorkspaceModules is
    ''' cleared first so entries from an earlier call do not pile up. Modules are bound in the order
    ''' added, which is the order this code gives the home. Nothing happens until workspaceHome
    ''' exists.
    ''' </summary>
    Private Sub ApplyNewModuleSecurityLegacy()
        If workspaceHome Is Nothing Then Return

        Dim modules As New List(Of VelratoWorkspaceModuleDefinition)

        WorkspaceModules.Clear()

        ' Sales and purchases are utility modules built from individual buttons, so their caption
        ' text comes from the button's ribbon group. Most other modules are built from a page's
        ' text plus whole ribbon groups.
        AddWorkspaceUtilityModule(modules, SalesModuleType, GetRibbonGroupText(RibbonPageGroup_Pay, BarFatoraPay.Caption), GetRibbonGroupText(RibbonPageGroup_Pay, BarFatoraPay.Caption), BarFatoraPay, BarFatoraReturnPay, BarFatoraTempPay, BarFatoraGarmetraPayNo)
        AddWorkspaceUtilityModule(modules, PurchasesModuleType, GetRibbonGroupText(RibbonPageGroup_Shra, BarFatoraShra.Caption), GetRibbonGroupText(RibbonPageGroup_Shra, BarFatoraShra.Caption), BarFatoraShra, BarFatoraReturnShra, BarFatoraTempShra, BarFatoraGarmetraShraNo)
        AddWorkspaceModule(modules, InventoryModuleType, GetRibbonPageText(RibbonPageAlmakhzon, BarItem.Caption), BarItem, GetRibbonPageGroup(RibbonPageFatora, 2), RibbonPageGroup_Makhzon, RibbonPageGroup_MakhzonFatora, RibbonPageGroup_MakhzonReports)
        AddWorkspaceModule(modules, "Collections", GetRibbonPageText(RibbonPageAlEsalat, BarEsalQabd.Caption), BarEsalQabd, RibbonPageGroup_Esal, RibbonPageGroup_Curr, RibbonPageGroup_EsalReports, RibbonPageGroup_Hajez, RibbonPageGroup_Welvezo)
        AddWorkspaceModule(modules, "AccountCards", GetRibbonPageText(RibbonPageCards, BarTree.Caption), BarTree, RibbonPageGroup_TreeCards, RibbonPageGroup_Customer)
        AddWorkspaceModule(modules, "Accounting", GetRibbonPageText(RibbonPageHesabat, BarQaidMaly.Caption), BarQaidMaly, RibbonPageGroup_HesabatReport, RibbonPageGroup_ShiftAccounting, RibbonPageGroup_Hesabat)
        AddWorkspaceModule(modules, ManufacturingModuleType, GetRibbonPageText(RibbonPage_GarmetraAmal, BarFatoraEntaj.Caption), BarFatoraEntaj, RibbonPageGroup_GarmetraAmal, RibbonPageGroup_Factory)
        AddWorkspaceModule(modules, "Rooms", GetRibbonPageText(RibbonPageRoom, BarRoom.Caption), BarRoom, RibbonPageGroup_Rooms, RibbonPageGroup_RoomReports)
        AddWorkspaceModule(modules, "HospitalManagement", GetRibbonPageText(RibbonPageHospitalCard, BarHospitalCompany.Caption), BarHospitalCompany, RibbonPageGroup_HosbitalCards, RibbonPageGroup_Haraka, RibbonPageGroup_HospitalReport)
        AddWorkspaceModule(modules, "FixedAssets", GetRibbonPageText(RibbonPageFixedAssets, BarFixedAssetCard.Caption), BarFixedAssetCard, RibbonPageGroup_FixedAssetCards, RibbonPageGroup_FixedAssetOperations, RibbonPageGroup_FixedAssetReports)
        AddWorkspaceModule(modules, "Payroll", GetRibbonPageText(RibbonPagePayroll, BarPayrollRun.Caption), BarPayrollRun, RibbonPageGroup_Payroll)
        AddWorkspaceModule(modules, "Security", GetRibbonPageText(RibbonPageSecurity, BarSecurity.Caption), BarSecurity, RibbonPageGroup_Security)
        ' The Tools module has fixed Arabic caption and subtitle strings rather than ribbon text,
        ' and it gathers unrelated toolbar buttons.
        AddWorkspaceUtilityModule(modules, "Tools", "أدوات العمل", "أدوات سريعة", BarButtonItem1, BarBarcodeReader, BarScheduler, BarQuery, BarHelp, BarGuide, BarClearPrinting)
        AddWorkspaceModule(modules, "Settings", GetRibbonPageText(RibbonPageSetting, BarSetting.Caption), BarSetting, RibbonPageGroup_Setting, RibbonPageGroup_ShiftSetting)

        workspaceHome.BindModules(modules)
        ' Utility state is pushed only after BindModules, and the coverage check runs last so it
        ' reports on the final layout.
        workspaceHome.ConfigureUtilityButtons(BtnWarning.ImageOptions.SvgImage, BtnNotification.ImageOptions.SvgImage, Nothing, False)
        RefreshWorkspaceUtilityState()
        ValidateWorkspaceUtilityButtonCoverage()
        ' Falls back to the form's own Text when the company-name caption is blank or whitespace.
        workspaceHome.WorkspaceSubtitle = If(String.IsNullOrWhiteSpace(BarSysCompanyName.Caption), Text, BarSysCompanyName.Caption)
    End Sub

    ''' <summary>
    ''' Copies the live state of the side-panel warning and notification buttons onto the workspace
    ''' home, so it can be called again whenever those buttons change. It returns quietly if the
    ''' home was never created or has been disposed.
    ''' </summary>
    Private Sub RefreshWorkspaceUtilityState()
        If workspaceHome Is Nothing OrElse workspaceHome.IsDisposed Then Exit Sub

        workspaceHome.ConfigureUtilityButtons(BtnWarning.ImageOptions.SvgImage, BtnNotification.ImageOptions.SvgImage, Nothing, False)
        ' The warning button passes its real Visible value, but the notification slot is always
        ' passed as visible with only its Enabled and ToolTip copied. The remaining flags are
        ' fixed at False with an empty string.
        workspaceHome.RefreshUtilityState(BtnWarning.Visible,
                                          BtnWarning.Enabled,
            BtnWarning.ToolTip,
            True,
                                          BtnNotification.Enabled,
            BtnNotification.ToolTip,
            False,
            False,
            String.Empty)
    End Sub

    ''' <summary>
    ''' Diagnostic only: it changes nothing and writes a trace warning for each SimpleButton on
    ''' SidePanel4 that the workspace home has no counterpart for.
    ''' </summary>
    Private Sub ValidateWorkspaceUtilityButtonCoverage()
        If SidePanel4 Is Nothing Then Exit Sub

        ' The comparison ignores case, so a button named "btnwarning" still counts as covered. Add
        ' a name here whenever a new side-panel button is mirrored on the home.
        Dim sidePanelUtilityButtons As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "BtnWarning",
            "BtnNotification"
        }

        For Each control As Control In SidePanel4.Controls
            ' Controls that are not SimpleButton, such as labels or panels, are ignored.
            Dim utilityButton = TryCast(control, SimpleButton)
            If utilityButton Is Nothing Then Continue For

            If Not sidePanelUtilityButtons.Contains(utilityButton.Name) Then
                Trace.TraceWarning("Workspace utility coverage: SidePanel4 button '" & utilityButton.Name &
                    "' is not represented on the Workspace home.")
            End If
        Next
    End Sub


    ''' <summary>
    ''' Sizes a top-level form to cover exactly the screen rectangle of the fill panel, so it looks
    ''' like part of the main window.
    ''' </summary>
    Private Sub FitFormToWorkspaceArea(frm As Form)
        If frm Is Nothing Then Exit Sub

        ' ClientRectangle is converted to screen coordinates because Bounds of an unowned form is
        ' in screen space.
        Dim workspaceBounds As Rectangle = SidePanelFill.RectangleToScreen(SidePanelFill.ClientRectangle)
        ' A zero or negative size, for example when the panel has not been laid out, falls back to
        ' the working area of the monitor showing the main form.
        If workspaceBounds.Width <= 0 OrElse workspaceBounds.Height <= 0 Then
            workspaceBounds = Screen.FromControl(Me).WorkingArea
        End If

        ' Manual is required, otherwise Windows applies its own start position and ignores the
        ' bounds set next.
        frm.StartPosition = FormStartPosition.Manual
        frm.Bounds = workspaceBounds
    End Sub

    ''' <summary>
    ''' Looks for an already open form with the same Name and the same exact title, and brings it
    ''' forward. It returns True when one is found, so callers can discard the new instance. When
    ''' ownerForm is given, only forms that belong to that owner are considered, so the same screen
    ''' may be open once per module hub.
    ''' </summary>
    Private Function ActivateOpenTab(formName As String,
                                     formTitle As String,
                                     Optional ownerForm As Form = Nothing,
                                     Optional existingFormAction As Action(Of Form) = Nothing) As Boolean
        For Each openForm As Form In My.Application.OpenForms
            If openForm Is Me Then Continue For
            If ownerForm IsNot Nothing AndAlso Not WorkspaceFormBelongsToOwner(openForm, ownerForm) Then Continue For

            ' The name match ignores case, but the title match is ordinal. "Sales - 12" and "Sales
            ' - 13" are therefore separate tabs of the same form.
            If String.Equals(openForm.Name, formName, StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(openForm.Text, formTitle, StringComparison.Ordinal) Then
                ' MDI children are maximized to fill the tab area. Floating forms owned by a hub
                ' go through the workspace activation path. Other forms are only restored if
                ' minimized.
                If openForm.MdiParent IsNot Nothing Then
                    openForm.WindowState = FormWindowState.Maximized
                ElseIf UseSilaWorkspace AndAlso ownerForm IsNot Nothing Then
                    ActivateWorkspaceFloatingForm(openForm)
                Else
                    If openForm.WindowState = FormWindowState.Minimized Then
                        openForm.WindowState = FormWindowState.Normal
                    End If
                End If

                ' The action runs on the existing form before it is activated, letting a caller
                ' push new parameters into a reused screen, as the invoice-movement report does
                ' with its document type.
                If existingFormAction IsNot Nothing Then existingFormAction(openForm)

                If UseSilaWorkspace AndAlso openForm.MdiParent Is Me Then
                    SelectWorkspaceTabPage(openForm)
                Else
                    ' Toggling TopMost on and off raises the window to the front of the z-order
                    ' without leaving it permanently on top.
                    openForm.TopMost = True
                    openForm.TopMost = False
                    openForm.Activate()
                End If
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Central entry for showing a screen. The caller hands over frm, and this method disposes it
    ''' whenever it is not shown: when branch mode refuses it, or when an equivalent form is already
    ''' open. Callers must not use frm after this returns.
    ''' </summary>
    Private Sub OpenFormInMainTab(frm As Form,
                                  tabTitle As String,
                                  Optional ownerForm As Form = Nothing,
                                  Optional existingFormAction As Action(Of Form) = Nothing)
        If frm Is Nothing Then Exit Sub

        ' The branch-mode check runs before reuse, so a refused screen is never even activated
        ' from an earlier instance.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseScreen(frm, Me) Then
            frm.Dispose()
            Exit Sub
        End If

        If ActivateOpenTab(frm.Name, tabTitle, ownerForm, existingFormAction) Then
            frm.Dispose()
            Exit Sub
        End If

        ' Registration happens before MDI preparation. It happens even when
        ' PrepareWorkspaceMdiForm then takes over, in which case the method stops without setting
        ' Text or showing the form here.
        RegisterWorkspaceLiteFormModule(frm, ownerForm)

        If PrepareWorkspaceMdiForm(frm, tabTitle, ownerForm) Then Exit Sub

        ' The title is set before Show because ActivateOpenTab later matches reused forms by this
        ' exact Text.
        frm.Text = tabTitle

        If ownerForm Is Nothing Then
            ' Invoice forms keep their designed size and are centred on the main form. Other
            ' unowned screens are stretched over the workspace area.
            If TypeOf frm Is FrmFatora Then
                VelratoFormPlacement.CenterOnOwner(frm, Me, False)
            Else
                FitFormToWorkspaceArea(frm)
            End If
            RegisterWorkspaceTopLevelForm(frm)
        Else
            PrepareWorkspaceOwnedForm(frm, ownerForm)
            VelratoFormPlacement.CenterOnOwner(frm, ownerForm, False)
        End If
        ' The form is shown with ownerForm as its owner when given, otherwise with the main form,
        ' so it stays above its owner.
        frm.Show(If(ownerForm, Me))
        frm.Activate()

    End Sub

    ''' <summary>
    ''' Maps a numeric document type to a default window title. Some codes use a fixed Arabic string
    ''' and others defer to SilaDocumentTypeNames. Any unlisted code, including 0, gets a generic
    ''' invoice title. Case order does not matter here.
    ''' </summary>
    Private Function GetFatoraTitleByDocumentType(documentType As Integer) As String
        Select Case documentType
            Case 1
                Return "فاتورة مبيعات"
            Case 2
                Return "فاتورة مشتريات"
            Case 3
                Return "فاتورة مردودات مبيعات"
            Case 4
                Return "فاتورة مردودات مشتريات"
            Case 5
                Return SilaDocumentTypeNames.Name(5)
            Case 6
                Return "مخزون أول المدة"
            Case 7
                Return SilaDocumentTypeNames.Name(7)
            Case 24
                Return "مذكرة جرد"
            Case 10
                Return "مذكرة مخزون"
            Case 13
                Return SilaDocumentTypeNames.Name(13)
            Case 14
                Return "فاتورة تصنيع"
            Case 15
                Return SilaDocumentTypeNames.Name(15)
            Case 16
                Return SilaDocumentTypeNames.Name(16)
            Case 17
                Return SilaDocumentTypeNames.Name(17)
            Case 18
                Return "أمر شراء"
            Case Else
                Return "فاتورة"
        End Select
    End Function

    ''' <summary>
    ''' Same idea for receipts: 8, 9 and 12 have their own titles, and every other value gets the
    ''' generic receipt title.
    ''' </summary>
    Private Function GetEsalTitleByDocumentType(documentType As Integer) As String
        Select Case documentType
            Case 8
                Return "إيصال قبض"
            Case 9
                Return "إيصال صرف"
            Case 12
                Return "إيصال تحويل"
            Case Else
                Return "إيصال"
        End Select
    End Function

    ''' <summary>
    ''' Reads the DocumentType of a sheet row to find the base type behind a custom sheet. A sheetID
    ''' of 0 skips the query. Any failure in the lookup or conversion is swallowed, and a lookup
    ''' result of 0 also falls back. For example, sheet 42 whose row holds 3 yields 3, while a
    ''' failed query yields fallbackDocumentType.
    ''' </summary>
    Private Function GetBaseDocumentTypeFromSheet(sheetID As Integer, fallbackDocumentType As Integer) As Integer
        If sheetID = 0 Then Return fallbackDocumentType

        Try
            Dim documentTypeValue As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) DocumentType FROM TblSheet WHERE SheetID=" & sheetID, "DocumentType"), Nothing)
            If documentTypeValue <> 0 Then Return CInt(documentTypeValue)
        Catch
        End Try

        Return fallbackDocumentType
    End Function

    ''' <summary>
    ''' Builds a per-document tab title so two open invoices get distinct titles. For example, title
    ''' "Invoice" with id 123 becomes "Invoice - 123". Invariant culture keeps the digits free of
    ''' locale grouping, and an id of 0 or less returns the plain title.
    ''' </summary>
    Private Function GetModuleInvoiceTabTitle(formTitle As String, selectedFatoraID As Long) As String
        If selectedFatoraID <= 0 Then Return formTitle
        Return formTitle & " - " & selectedFatoraID.ToString(Global.System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function GetModuleEsalTabTitle(formTitle As String, selectedEsalID As Long) As String
        If selectedEsalID <= 0 Then Return formTitle
        Return formTitle & " - " & selectedEsalID.ToString(Global.System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds the type only when the ribbon item may feed the workspace, so the list mirrors the
    ''' user's permissions.
    ''' </summary>
    Private Sub AddAllowedDocumentType(documentTypes As List(Of Integer),
                                       documentType As Integer,
                                       item As BarButtonItem)
        If CanProjectWorkspaceDocumentSource(item) Then documentTypes.Add(documentType)
    End Sub


    ''' <summary>
    ''' Wraps a ribbon button as a workspace command that copies its name, caption and image. The
    ''' large image is preferred over the small raster one.
    ''' </summary>
    Private Sub AddAllowedWorkspaceCommand(commands As List(Of SilaWorkspaceRibbonCommand),
                                           documentType As Integer,
                                           item As BarButtonItem,
                                           Optional allowMultiple As Boolean = False)
        If commands Is Nothing OrElse Not CanProjectWorkspaceDocumentSource(item) Then Exit Sub

        ' A button hidden in the ribbon has no meaningful enabled state there, so Enabled then
        ' falls back to the item's baseline. The command is usable on its own only when the button
        ' is both visible and enabled in the ribbon. Visible is always True on the command.
        Dim visibleInRibbon As Boolean = GetWorkspaceRibbonButtonVisibilityForUse(item) <> BarItemVisibility.Never
        Dim enabledInRibbon As Boolean = GetWorkspaceRibbonItemEnabledForUse(item)
        Dim standaloneCommandEnabled As Boolean = visibleInRibbon AndAlso enabledInRibbon

        commands.Add(New SilaWorkspaceRibbonCommand With {
            .SourceBarItemName = item.Name,
            .DocumentType = documentType,
            .Caption = item.Caption,
            .SvgImage = item.ImageOptions.SvgImage,
            .RasterImage = If(item.ImageOptions.LargeImage, item.ImageOptions.Image),
            .Enabled = If(visibleInRibbon, enabledInRibbon, GetItemBaseline(item)),
            .Visible = True,
            .CanUseAsStandaloneCommand = standaloneCommandEnabled,
            .AllowMultiple = allowMultiple
        })
    End Sub

    ''' <summary>
    ''' Opens the invoice search screen in workspace mode, limited to the allowed document types. A
    ''' Nothing list becomes an empty array rather than failing.
    ''' </summary>
    Private Sub OpenFatoraWorkspaceModule(moduleType As String,
                                          tabTitle As String,
                                          documentTypes As List(Of Integer),
                                          defaultDocumentType As Integer,
                                          Optional workspaceCommands As List(Of SilaWorkspaceRibbonCommand) = Nothing,
                                          Optional ownerForm As Form = Nothing)
        If documentTypes Is Nothing Then documentTypes = New List(Of Integer)

        Dim frm As New FrmSearchFatora With {
            .WorkspaceMode = True,
            .ModuleType = moduleType,
            .ModuleDocumentTypes = documentTypes.ToArray,
            .WorkspaceRibbonCommands = workspaceCommands,
            .DocumentType_Sheet = defaultDocumentType
        }
        ' The handlers are attached before OpenFormInMainTab. If an equivalent form is already
        ' open, this instance is disposed there and the existing form keeps its own handlers.
        AddHandler frm.ModuleFatoraRequested, AddressOf FrmSearchFatora_ModuleFatoraRequested
        AddHandler frm.ModuleReportRequested, AddressOf FrmSearchFatora_ModuleReportRequested
        OpenFormInMainTab(frm, tabTitle, ownerForm)
    End Sub


    ''' <summary>
    ''' Produces the sales document types and commands the current user may use, as new lists
    ''' returned through ByRef. Both lists are built with the same permission check, so a type is in
    ''' one list exactly when its command is in the other. Only type 17 allows multiple open
    ''' instances.
    ''' </summary>
    Private Sub BuildSalesWorkspaceContext(ByRef documentTypes As List(Of Integer),
                                           ByRef workspaceCommands As List(Of SilaWorkspaceRibbonCommand))
        documentTypes = New List(Of Integer)
        workspaceCommands = New List(Of SilaWorkspaceRibbonCommand)

        AddAllowedDocumentType(documentTypes, 1, BarFatoraPay)
        AddAllowedDocumentType(documentTypes, 3, BarFatoraReturnPay)
        AddAllowedDocumentType(documentTypes, 5, BarFatoraTempPay)
        AddAllowedDocumentType(documentTypes, 17, BarFatoraGarmetraPayNo)

        AddAllowedWorkspaceCommand(workspaceCommands, 1, BarFatoraPay)
        AddAllowedWorkspaceCommand(workspaceCommands, 3, BarFatoraReturnPay)
        AddAllowedWorkspaceCommand(workspaceCommands, 5, BarFatoraTempPay)
        AddAllowedWorkspaceCommand(workspaceCommands, 17, BarFatoraGarmetraPayNo, True)
    End Sub

    ''' <summary>
    ''' Opens sales invoice search for a hub form. An unpermitted default is replaced by the first
    ''' allowed type. For example, a request for 5 when only 1 and 3 are allowed opens on 1. With no
    ''' allowed types the requested default is kept.
    ''' </summary>
    Private Sub OpenSalesSearchModule(ownerForm As Form, Optional defaultDocumentType As Integer = 1)
        Dim documentTypes As List(Of Integer) = Nothing
        Dim workspaceCommands As List(Of SilaWorkspaceRibbonCommand) = Nothing
        BuildSalesWorkspaceContext(documentTypes, workspaceCommands)
        If Not documentTypes.Contains(defaultDocumentType) AndAlso documentTypes.Count > 0 Then
            defaultDocumentType = documentTypes(0)
        End If

        OpenFatoraWorkspaceModule(SalesModuleType,
                                  GetRibbonGroupText(RibbonPageGroup_Pay, "المبيعات"),
                                  documentTypes,
                                  defaultDocumentType,
                                  workspaceCommands,
                                  ownerForm)
    End Sub

    ''' <summary>
    ''' Opens the sales hub only if at least one sales button is usable, and reuses an already
    ''' active sales module instead of building a second one.
    ''' </summary>
    Private Sub OpenSalesModule()
        If Not CanUseAnyWorkspaceRibbonButton(BarFatoraPay, BarFatoraReturnPay, BarFatoraTempPay, BarFatoraGarmetraPayNo) Then Exit Sub
        If TryActivateWorkspaceModule(SalesModuleType) Then Exit Sub

        Dim documentTypes As List(Of Integer) = Nothing
        Dim workspaceCommands As List(Of SilaWorkspaceRibbonCommand) = Nothing
        BuildSalesWorkspaceContext(documentTypes, workspaceCommands)

        ' The report entry is tied to the invoice-movement button's permission, caption and icon.
        ' Amount visibility is decided once, when the hub is created.
        Dim salesForm As New FrmWorkspaceSales With {.WorkspaceRibbonCommands = workspaceCommands,
                                                     .CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts(),
                                                     .CanOpenReport = CanUseRibbonButton(BarFatoraHaraka),
                                                     .ReportSvgImage = BarFatoraHaraka.ImageOptions.SvgImage,
                                                     .ReportCaption = BarFatoraHaraka.Caption}
        AddHandler salesForm.SearchRequested, AddressOf FrmWorkspaceSales_SearchRequested
        AddHandler salesForm.FatoraRequested, AddressOf FrmWorkspaceSales_FatoraRequested
        AddHandler salesForm.ReportRequested, AddressOf FrmWorkspaceSales_ReportRequested

        OpenFormInMainTab(salesForm, GetRibbonGroupText(RibbonPageGroup_Pay, "المبيعات"))
    End Sub

    ''' <summary>
    ''' Every module tile on the home is routed through the lite-module activation path.
    ''' </summary>
    Private Sub workspaceHome_ModuleRequested(moduleKey As String) Handles workspaceHome.ModuleRequested
        ActivateWorkspaceLiteModule(moduleKey)
    End Sub

    ''' <summary>
    ''' Modules without commands are ignored. An already active module is brought forward. Otherwise
    ''' a form is created through the definition's own factory.
    ''' </summary>
    Private Sub OpenWorkspaceModuleHub(moduleDefinition As VelratoWorkspaceModuleDefinition)
        If moduleDefinition Is Nothing OrElse Not moduleDefinition.HasCommands Then Return
        If TryActivateWorkspaceModule(moduleDefinition.Key) Then Return

        OpenOrActivateWorkspaceModule(moduleDefinition.Key, moduleDefinition.Caption, AddressOf moduleDefinition.CreateForm)
    End Sub

    ''' <summary>
    ''' Runs a hub command. A disabled command is refused, except the report studio when it is
    ''' available by its own check. Register-style commands run first, and on success they end any
    ''' pending command adoption instead of clicking a ribbon button.
    ''' </summary>
    Private Sub WorkspaceModuleHub_CommandRequested(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
        If command Is Nothing OrElse command.SourceItem Is Nothing Then Exit Sub

        If Not command.Enabled Then
            If Not String.Equals(command.SourceItem.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) OrElse
               Not ReportStudioCommandAvailable() Then
                ShowWorkspaceRibbonDenial(command.SourceItem)
                Exit Sub
            End If
        End If

        If TryExecuteWorkspaceRegisterCommand(ownerForm, command) Then
            StopWorkspaceCommandAdoption()
            Exit Sub
        End If

        ExecuteWorkspaceRibbonCommand(command.SourceItem, ownerForm)
    End Sub

    ''' <summary>
    ''' Replays a ribbon button on behalf of a hub after a fresh permission check. Adoption is
    ''' started with ownerForm only if none is pending, so nested commands share the first root.
    ''' </summary>
    Private Sub ExecuteWorkspaceRibbonCommand(sourceItem As BarItem, ownerForm As Form)
        If sourceItem Is Nothing Then Exit Sub
        If Not CanUseWorkspaceRibbonItem(sourceItem) Then
            ShowWorkspaceRibbonDenial(sourceItem)
            Exit Sub
        End If

        If _workspacePendingCommandRoot Is Nothing Then BeginWorkspaceCommandAdoption(ownerForm)

        If String.Equals(sourceItem.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
            OpenReportStudio(Nothing, Nothing)
        Else
            sourceItem.PerformClick()
        End If

        ' The adoption timer handler is called directly once, so forms opened by the click are
        ' processed immediately rather than on the next tick.
        WorkspaceMdiAdoptionTimer_Tick(Nothing, EventArgs.Empty)
    End Sub

    Private Sub workspaceHome_WarningRequested() Handles workspaceHome.WarningRequested
        ShowSystemAlertsCenter("Warning")
    End Sub

    Private Sub workspaceHome_NotificationRequested() Handles workspaceHome.NotificationRequested
        ShowSystemAlertsCenter("Notification")
    End Sub

    Private Sub FrmWorkspaceSales_SearchRequested(ownerForm As Form, documentType As Integer)
        OpenSalesSearchModule(ownerForm, documentType)
    End Sub

    ''' <summary>
    ''' A blank title falls back to the type's default title. The sales hub turns on the extra flag
    ''' only for type 17.
    ''' </summary>
    Private Sub FrmWorkspaceSales_FatoraRequested(ownerForm As Form, formTypeNumber As Integer, formTitle As String, selectedFatoraID As Long, selectedDocumentTypeSheet As Integer)
        Dim resolvedTitle As String = If(String.IsNullOrWhiteSpace(formTitle), GetFatoraTitleByDocumentType(formTypeNumber), formTitle)
        ShowFatoraFromMain(formTypeNumber, resolvedTitle, formTypeNumber = 17, True, selectedFatoraID, selectedDocumentTypeSheet, ownerForm)
    End Sub

    Private Sub FrmWorkspaceSales_ReportRequested(ownerForm As Form, documentType As Integer)
        FrmSearchFatora_ModuleReportRequested(ownerForm, SalesModuleType, documentType)
    End Sub

    ''' <summary>
    ''' A type of 0 means the search screen only knew the sheet, so the base type is read from
    ''' TblSheet with the sheet id itself as fallback. Types 7 and 24 open stock-count screens, and
    ''' every other type opens an invoice with the flag set for 17 and 18.
    ''' </summary>
    Private Sub FrmSearchFatora_ModuleFatoraRequested(ownerForm As Form, formTypeNumber As Integer, formTitle As String, selectedFatoraID As Long, selectedDocumentTypeSheet As Integer)
        Dim resolvedType As Integer = If(formTypeNumber = 0, GetBaseDocumentTypeFromSheet(selectedDocumentTypeSheet, selectedDocumentTypeSheet), formTypeNumber)
        Dim resolvedTitle As String = If(String.IsNullOrWhiteSpace(formTitle), GetFatoraTitleByDocumentType(resolvedType), formTitle)

        If resolvedType = 7 Then
            ShowItemJardFromMain(resolvedTitle, True, selectedFatoraID, selectedDocumentTypeSheet, ownerForm)
        ElseIf resolvedType = 24 Then
            ShowItemJardMemoFromMain(resolvedTitle, True, selectedFatoraID, selectedDocumentTypeSheet, ownerForm)
        Else
            ShowFatoraFromMain(resolvedType, resolvedTitle, resolvedType = 17 OrElse resolvedType = 18, True, selectedFatoraID, selectedDocumentTypeSheet, ownerForm)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the movement report by module. Inventory and stores share the stock report,
    ''' manufacturing has its own, and every other module gets the invoice report. Each report is
    ''' gated by its own ribbon button, and a refusal opens nothing without showing any message.
    ''' </summary>
    Private Sub FrmSearchFatora_ModuleReportRequested(ownerForm As Form,
                                                      moduleType As String,
                                                      Optional documentType As Integer = 0)
        If String.Equals(moduleType, InventoryModuleType, StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(moduleType, StoresModuleType, StringComparison.OrdinalIgnoreCase) Then
            If CanUseRibbonButton(BarMakhzonHaraka) Then OpenFormInMainTab(New FrmMakhzonHaraka(), "تقرير حركة المخزون", ownerForm)
        ElseIf String.Equals(moduleType, ManufacturingModuleType, StringComparison.OrdinalIgnoreCase) Then
            If CanUseRibbonButton(BarGarmetraAmalHaraka) Then OpenFormInMainTab(New FrmGarmetraAmalHaraka(), "تقرير حركة أوامر العمل", ownerForm)
        Else
            If Not CanUseRibbonButton(BarFatoraHaraka) Then Exit Sub

            Dim frm As New FrmFatoraHaraka With {.WorkspaceDocumentType = documentType}
            ' If the invoice report is already open for this owner, the lambda retargets it to the
            ' requested document type instead of opening a second copy.
            OpenFormInMainTab(frm, "تقرير حركة الفواتير", ownerForm, Sub(existingForm)
                                                                         Dim reportForm As FrmFatoraHaraka = CType(existingForm, FrmFatoraHaraka)
                                                                         reportForm.WorkspaceDocumentType = documentType
                                                                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Same type and title resolution as for invoices, but using receipt titles, then the receipt
    ''' screen opens for the hub.
    ''' </summary>
    Private Sub FrmSearchEsal_WorkspaceEsalRequested(ownerForm As Form, formTypeNumber As Integer, formTitle As String, selectedEsalID As Long, selectedDocumentTypeSheet As Integer)
        Dim resolvedType As Integer = If(formTypeNumber = 0, GetBaseDocumentTypeFromSheet(selectedDocumentTypeSheet, selectedDocumentTypeSheet), formTypeNumber)
        Dim resolvedTitle As String = If(String.IsNullOrWhiteSpace(formTitle), GetEsalTitleByDocumentType(resolvedType), formTitle)
        ShowEsalFromMain(resolvedType, resolvedTitle, True, selectedEsalID, selectedDocumentTypeSheet, ownerForm)
    End Sub

    ''' <summary>
    ''' Any taswyaType other than "QaidTaswyaCard", matched case-insensitively, opens the cash-box
    ''' settlement, each gated by its own ribbon button.
    ''' </summary>
    Private Sub FrmSearchEsal_WorkspaceTaswyaRequested(ownerForm As Form, taswyaType As String, formTitle As String)
        If String.Equals(taswyaType, "QaidTaswyaCard", StringComparison.OrdinalIgnoreCase) Then
            If CanUseWorkspaceRibbonButton(BarQaidTaswyaCard) Then
                OpenQaidTaswyaFromMain("QaidTaswyaCard", formTitle, True, ownerForm)
            End If
        ElseIf CanUseWorkspaceRibbonButton(BarQaidTaswya) Then
            OpenQaidTaswyaFromMain("QaidTaswyaKhazena", formTitle, True, ownerForm)
        End If
    End Sub

    Private Sub FrmSearchEsal_WorkspaceReportRequested(ownerForm As Form, moduleType As String)
        If CanUseRibbonButton(BarEsalHaraka) Then OpenFormInMainTab(New FrmEsalHaraka(), "تقرير حركة الإيصالات", ownerForm)
    End Sub

    ''' <summary>
    ''' Finds an open FrmFatora with the given type number and brings it forward, returning True if
    ''' found. A blank or whitespace formTitle matches any title of that type, otherwise the title
    ''' must match exactly. Unlike ActivateOpenTab, Activate is called on every match, MDI children
    ''' included.
    ''' </summary>
    Private Function ActivateOpenFatora(formTypeNumber As Integer,
                                        formTitle As String,
                                        Optional ownerForm As Form = Nothing) As Boolean
        For Each openForm As Form In My.Application.OpenForms
            Dim frm As FrmFatora = TryCast(openForm, FrmFatora)
            If frm Is Nothing Then Continue For
            If ownerForm IsNot Nothing AndAlso Not WorkspaceFormBelongsToOwner(openForm, ownerForm) Then Continue For

            If frm.FormType_Number = formTypeNumber AndAlso
               (formTitle.Trim = String.Empty OrElse String.Equals(frm.Text, formTitle, StringComparison.Ordinal)) Then
                If openForm.MdiParent IsNot Nothing Then
                    openForm.WindowState = FormWindowState.Maximized
                ElseIf UseSilaWorkspace AndAlso ownerForm IsNot Nothing Then
                    ActivateWorkspaceFloatingForm(openForm)
                Else
                    If openForm.WindowState = FormWindowState.Minimized Then openForm.WindowState = FormWindowState.Normal
                    openForm.TopMost = True
                    openForm.TopMost = False
                End If

                openForm.Activate()
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Receipt counterpart of ActivateOpenFatora with the same matching rules. A non-MDI,
    ''' non-workspace match is always set to Normal state, not only when minimized.
    ''' </summary>
    Private Function ActivateOpenEsal(formTypeNumber As Integer,
                                      formTitle As String,
                                      Optional ownerForm As Form = Nothing) As Boolean
        For Each openForm As Form In My.Application.OpenForms
            Dim esal As FrmEsal = TryCast(openForm, FrmEsal)
            If esal Is Nothing Then
            Else
                If ownerForm IsNot Nothing AndAlso Not WorkspaceFormBelongsToOwner(openForm, ownerForm) Then
                Else
                    If esal.FormType_Number = formTypeNumber AndAlso
                            (formTitle.Trim = String.Empty OrElse String.Equals(esal.Text, formTitle, StringComparison.Ordinal)) Then

                        If openForm.MdiParent IsNot Nothing Then
                            openForm.WindowState = FormWindowState.Maximized
                        ElseIf UseSilaWorkspace AndAlso ownerForm IsNot Nothing Then
                            ActivateWorkspaceFloatingForm(openForm)
                        Else
                            openForm.WindowState = FormWindowState.Normal
                            openForm.TopMost = True
                            openForm.TopMost = False
                        End If

                        openForm.Activate()
                        Return True
                    End If

                End If

            End If
        Next

        Return False
    End Function

End Class
