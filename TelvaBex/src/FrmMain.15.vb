' Opens and routes the main window's workspace dashboards. Each Open…Dashboard method first tries
' to re-activate an existing module tab by key. Otherwise it resolves the catalog module and a
' title, and passes OpenOrActivateWorkspaceModule a factory lambda that builds the dashboard form.
' The …Requested handlers take callbacks from those dashboards (owner form, document type, IDs or
' a data row). Each records the current route with SetWorkspaceCommandRoute or
' SetWorkspaceDocumentRoute before opening the target document, report or detail form, either in a
' main tab or as a floating window owned by the dashboard. Two Select Case tables turn document
' type numbers back into ribbon button names, so a recorded route names the command that would
' have opened the same form.
Imports DevExpress.XtraBars.Docking2010.Views
Imports Bunifu
Imports Renci.SshNet
Imports Telegram.Bot
Imports System.Data.OleDb
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors.ButtonPanel
Imports System.IO
Imports Newtonsoft.Json
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Net.WebRequestMethods
Imports File = System.IO.File
Imports DevExpress.XtraScheduler.Timeline
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports System.ComponentModel
Imports Renci.SshNet.Security
Imports DevExpress.XtraCharts
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Mail
Imports ZaldaTorCore = ZaldaTor.Core
Imports TelvaBex.My.Resources
Imports Newtonsoft.Json.Linq
Imports System.Text.Json
Imports DevExpress.XtraPrinting
Imports Forms = System.Windows.Forms
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the designer component container is released here, and only on an explicit Dispose
        ' call; a finalizer call (disposing False) skips it and goes straight to the base class.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    Private Shared Function IsWorkspaceDirectAdministrationCommand(command As VelratoWorkspaceCommandDefinition) As Boolean
        ' A missing command is never treated as a direct administration command.
        If command Is Nothing Then
            Return False
        End If

        ' The ribbon item's Name wins over Key when the command was built from a ribbon item. For
        ' example, SourceItem Nothing with Key "BarHelp" returns True, but a SourceItem named
        ' otherwise returns False even if Key is "BarHelp".
        Select Case If(command.SourceItem Is Nothing, command.Key, command.SourceItem.Name)
            Case "BarHelp", "BarGuide", "BarLogout", "BarActiveInfo", "BarBackups", "BarWhatsApp", "BarUpdate"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A missing definition counts as not being a dashboard module.
    ''' </summary>
    Private Shared Function IsWorkspaceDashboardCommandModule(moduleDefinition As VelratoWorkspaceModuleDefinition) As Boolean
        If moduleDefinition Is Nothing Then
            Return False
        End If

        ' Keys mix shared constants and string literals; any key not in this list, including a new
        ' module key, returns False until it is added here.
        Select Case moduleDefinition.Key
            Case SalesModuleType, PurchasesModuleType, "StockDocuments", InventoryModuleType, ManufacturingModuleType,
                 "Collections", PaymentsModuleType, SettlementsModuleType, "ForeignCurrency", "Accounting",
                 "FixedAssets", "Projects", "Branches"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub OpenWorkspaceSalesDashboard()
        ' Re-activating first stops a second request from building a duplicate dashboard for the
        ' same module key.
        If TryActivateWorkspaceModule(SalesModuleType) Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule(SalesModuleType)
        ' The second argument is the Arabic fallback caption supplied alongside the ribbon group;
        ' unlike Accounting, the catalog caption is not consulted for the title here.
        Dim moduleTitle As String = GetRibbonGroupText(RibbonPageGroup_Pay, "المبيعات")
        ' Construction is deferred to the lambda, so the catalog module (possibly Nothing) and
        ' title are captured now and used only when OpenOrActivateWorkspaceModule builds the form.
        OpenOrActivateWorkspaceModule(SalesModuleType, moduleTitle,
                                               Function() New FrmWorkspaceSales(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub OpenWorkspacePurchasesDashboard()
        If TryActivateWorkspaceModule(PurchasesModuleType) Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule(PurchasesModuleType)
        Dim moduleTitle As String = GetRibbonGroupText(RibbonPageGroup_Shra, "المشتريات")
        OpenOrActivateWorkspaceModule(PurchasesModuleType, moduleTitle,
                                               Function() New FrmWorkspacePurchases(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub FrmWorkspacePurchases_ReportRequested(ownerForm As Forms.Form, documentType As Integer)
        ' The route is recorded under the report ribbon button before delegating, so the report
        ' search sees the purchases document type as the current route.
        SetWorkspaceCommandRoute(ownerForm, BarFatoraHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, documentType)
        FrmSearchFatora_ModuleReportRequested(ownerForm, PurchasesModuleType, documentType)
    End Sub

    Private Sub OpenWorkspaceStockDocumentsDashboard()
        If TryActivateWorkspaceModule("StockDocuments") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("StockDocuments")
        ' The stock documents group has no direct field reference, so it is located through
        ' FindWorkspaceStockDocumentsGroup before reading its text.
        Dim moduleTitle As String = GetRibbonGroupText(FindWorkspaceStockDocumentsGroup(), "المستندات المخزنية")
        OpenOrActivateWorkspaceModule("StockDocuments", moduleTitle,
                                               Function() New FrmWorkspaceStockDocuments(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub OpenWorkspaceInventoryDashboard()
        If TryActivateWorkspaceModule(InventoryModuleType) Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule(InventoryModuleType)
        Dim moduleTitle As String = GetRibbonPageText(RibbonPageAlmakhzon, "إدارة المخزون")
        OpenOrActivateWorkspaceModule(InventoryModuleType, moduleTitle,
                                               Function() New FrmWorkspaceInventory(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub FrmWorkspaceInventory_ReportRequested(ownerForm As Forms.Form, documentType As Integer)
        ' Only document types 15 and 16 produce a report from the inventory dashboard; any other
        ' value is ignored without feedback. These reports are sent under SalesModuleType, not
        ' InventoryModuleType.
        If documentType = 15 OrElse documentType = 16 Then
            SetWorkspaceCommandRoute(ownerForm, BarFatoraHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, documentType)
            FrmSearchFatora_ModuleReportRequested(ownerForm, SalesModuleType, documentType)
        End If
    End Sub

    Private Sub OpenWorkspaceManufacturingDashboard()
        If TryActivateWorkspaceModule(ManufacturingModuleType) Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule(ManufacturingModuleType)
        Dim moduleTitle As String = GetRibbonPageText(RibbonPage_GarmetraAmal, "أوامر العمل والتصنيع")
        OpenOrActivateWorkspaceModule(ManufacturingModuleType, moduleTitle,
                                               Function() New FrmWorkspaceManufacturing(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub FrmWorkspaceManufacturing_ReportRequested(ownerForm As Forms.Form, documentType As Integer)
        ' Manufacturing reports are routed under their own ribbon button rather than
        ' BarFatoraHaraka.
        SetWorkspaceCommandRoute(ownerForm, BarGarmetraAmalHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, documentType)
        FrmSearchFatora_ModuleReportRequested(ownerForm, ManufacturingModuleType, documentType)
    End Sub

    Private Sub OpenWorkspaceAccountingDashboard()
        If TryActivateWorkspaceModule("Accounting") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("Accounting")
        Dim moduleTitle As String = GetRibbonPageText(RibbonPageHesabat, "الحسابات")
        ' A non-blank catalog caption overrides the ribbon page text and is trimmed, e.g. "
        ' Ledger " becomes "Ledger"; a blank or missing one keeps the ribbon text.
        If catalogModule IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(catalogModule.Caption) Then
            moduleTitle = catalogModule.Caption.Trim()
        End If

        OpenOrActivateWorkspaceModule("Accounting", moduleTitle,
                                               Function() New FrmWorkspaceAccounting(catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub FrmWorkspaceAccounting_JournalRequested(ownerForm As Forms.Form, sheetID As Integer, sheetName As String, selectedQaidID As Long, selectedQaidMalyID As Long)
        ' Both the ribbon permission check and a positive sheet ID are required; a sheet ID of 0
        ' or less opens nothing.
        If Not CanUseWorkspaceRibbonButton(BarQaidMaly) OrElse sheetID <= 0 Then
            Return
        End If

        ' The document route is set with form type 11, the same value the journal form receives
        ' below, before the form is created.
        SetWorkspaceDocumentRoute(ownerForm, 11, sheetID, BarQaidMaly.Name)
        Dim frmTitle As String = If(String.IsNullOrWhiteSpace(sheetName), BarQaidMaly.Caption, sheetName.Trim())
        ' Only the detail ID is appended to the title, e.g. sheetName "Journal" with
        ' selectedQaidMalyID 42 gives "Journal - 42"; selectedQaidID never affects the title.
        If selectedQaidMalyID > 0 Then frmTitle += " - " & selectedQaidMalyID.ToString()
        Dim frm As New FrmQaidMaly With {.FormType_Number = 11, .DocumentType_Sheet = sheetID, .SelectedQaidID = selectedQaidID, .SelectedQaidMalyID = selectedQaidMalyID}
        OpenFormInMainTab(frm, frmTitle, ownerForm, Nothing)
    End Sub

    Private Sub FrmWorkspaceAccounting_ReportRequested(ownerForm As Forms.Form, allowedSheetIDs As Integer())
        If Not CanUseWorkspaceRibbonButton(BarQaidHaraka) Then
            Return
        End If

        ' The route uses document type 0, and sheet choice is left to the report form through
        ' WorkspaceAllowSheetSelection.
        SetWorkspaceCommandRoute(ownerForm, BarQaidHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, 0)
        Dim frm As New FrmQaidHaraka With {
            .WorkspaceAllowSheetSelection = True,
            .WorkspaceReportTitle = BarQaidHaraka.Caption
        }

        OpenFormInMainTab(frm, BarQaidHaraka.Caption, ownerForm, Nothing)
    End Sub

    Private Sub OpenWorkspaceReceiptDashboard(profile As VelratoWorkspaceReceiptProfile)
        ' A profile with no document types cannot drive a receipt dashboard, so nothing opens.
        If profile Is Nothing OrElse profile.DocumentTypes Is Nothing OrElse profile.DocumentTypes.Length = 0 Then
            Return
        End If
        If TryActivateWorkspaceModule(profile.ModuleKey) Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule(profile.ModuleKey)
        ' The profile caption is the default; a non-blank catalog caption replaces it, trimmed.
        Dim moduleTitle As String = profile.ModuleCaption
        If catalogModule IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(catalogModule.Caption) Then
            moduleTitle = catalogModule.Caption.Trim()
        End If

        OpenOrActivateWorkspaceModule(profile.ModuleKey, moduleTitle,
                                               Function() New FrmWorkspaceReceipts(profile, catalogModule, Nothing, moduleTitle) With {.WindowState = FormWindowState.Maximized})
    End Sub

    Private Sub OpenWorkspaceForeignCurrencyDashboard()
        If TryActivateWorkspaceModule("ForeignCurrency") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("ForeignCurrency")
        ' Unlike Sales or Purchases, this dashboard needs a catalog module; without one nothing
        ' opens. Its untrimmed caption becomes the tab title and the form starts in Normal window
        ' state.
        If catalogModule Is Nothing Then
            Return
        End If

        OpenOrActivateWorkspaceModule("ForeignCurrency", catalogModule.Caption,
                                               Function() New FrmWorkspaceForeignCurrency(catalogModule) With {.WindowState = FormWindowState.Normal})
    End Sub

    Private Sub OpenWorkspaceFixedAssetsDashboard()
        If TryActivateWorkspaceModule("FixedAssets") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("FixedAssets")
        ' Same rule as ForeignCurrency: no catalog module means no dashboard.
        If catalogModule Is Nothing Then
            Return
        End If

        OpenOrActivateWorkspaceModule("FixedAssets", catalogModule.Caption,
                                               Function() New FrmWorkspaceFixedAssets(catalogModule) With {.WindowState = FormWindowState.Normal})
    End Sub

    Private Sub FrmWorkspaceFixedAssets_DetailRequested(ownerForm As Forms.Form, row As DataRow)
        ' The row must come from a table with a FixedAssetID column; otherwise the request is
        ' dropped.
        If ownerForm Is Nothing OrElse row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains("FixedAssetID") Then
            Return
        End If

        Dim rowID As Long = OBJ.ToDec(row("FixedAssetID"), Nothing)
        ' Non-positive IDs are rejected before any form is created.
        If rowID <= 0 Then
            Return
        End If

        Dim frm As New FrmFixedAssetCard
        frm.OpenAsset(rowID)
        ' The card is attached and placed before Show(ownerForm), so it opens as an owned floating
        ' window over the dashboard, then is raised and focused.
        AttachWorkspaceFloatingForm(frm, ownerForm)
        VelratoFormPlacement.CenterOnOwner(frm, ownerForm, False)
        frm.Show(ownerForm)
        frm.BringToFront()
        frm.Activate()
    End Sub

    Private Sub OpenWorkspaceProjectsDashboard()
        If TryActivateWorkspaceModule("Projects") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("Projects")
        ' Same rule: without a catalog module nothing opens.
        If catalogModule Is Nothing Then
            Return
        End If

        OpenOrActivateWorkspaceModule("Projects", catalogModule.Caption,
                                               Function() New FrmWorkspaceProjects(catalogModule) With {.WindowState = FormWindowState.Normal})
    End Sub

    Private Sub FrmWorkspaceProjects_DetailRequested(ownerForm As Forms.Form, row As DataRow)
        ' The row must carry a ProjectID column; the name column is optional and checked
        ' separately below.
        If ownerForm Is Nothing OrElse row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains("ProjectID") Then
            Return
        End If

        Dim rowID As Long = OBJ.ToDec(row("ProjectID"), Nothing)
        ' The ID is validated before the permission check, and both must pass.
        If rowID <= 0 OrElse Not CanUseWorkspaceRibbonButton(BarProjectHaraka) Then
            Return
        End If

        ' The period comes from the hosting hub. When the owner is not a hub, or the hub has no
        ' dashboard, both initial dates stay Nothing.
        Dim selectedPeriod = WorkspaceHubPeriod(ownerForm)

        ' .Date drops the time of day from each period bound; a missing name column gives an empty
        ' initial name.
        Dim frm As New FrmProjectHaraka With {
            .InitialProjectID = rowID,
            .InitialProjectName = If(row.Table.Columns.Contains("المشروع"), Convert.ToString(row("المشروع")), String.Empty),
            .InitialPeriodFrom = If(selectedPeriod Is Nothing, CType(Nothing, Date?), New Date?(selectedPeriod.FromDate.Date)),
            .InitialPeriodTo = If(selectedPeriod Is Nothing, CType(Nothing, Date?), New Date?(selectedPeriod.ToDate.Date))
        }
        AttachWorkspaceFloatingForm(frm, ownerForm)
        VelratoFormPlacement.CenterOnOwner(frm, ownerForm, False)
        frm.Show(ownerForm)
        frm.BringToFront()
        frm.Activate()
    End Sub

    Private Sub OpenWorkspaceBranchesDashboard()
        If TryActivateWorkspaceModule("Branches") Then
            Return
        End If

        Dim catalogModule = GetWorkspaceCatalogModule("Branches")
        ' Same rule: without a catalog module nothing opens.
        If catalogModule Is Nothing Then
            Return
        End If

        OpenOrActivateWorkspaceModule("Branches", catalogModule.Caption,
                                               Function() New FrmWorkspaceBranches(catalogModule) With {.WindowState = FormWindowState.Normal})
    End Sub

    Private Sub FrmWorkspaceBranches_DetailRequested(ownerForm As Forms.Form, row As DataRow)
        ' Opening branch reports needs the ribbon permission as well as a non-null owner and row.
        If ownerForm Is Nothing OrElse row Is Nothing OrElse Not CanUseWorkspaceRibbonButton(BarBranchReports) Then
            Return
        End If

        Dim selectedPeriod = WorkspaceHubPeriod(ownerForm)

        ' Only the hub's selected period is passed to the branch reports form, with times stripped
        ' by .Date.
        Dim frm As New FrmBranchReports With {
            .InitialPeriodFrom = If(selectedPeriod Is Nothing, CType(Nothing, Date?), New Date?(selectedPeriod.FromDate.Date)),
            .InitialPeriodTo = If(selectedPeriod Is Nothing, CType(Nothing, Date?), New Date?(selectedPeriod.ToDate.Date))
        }
        AttachWorkspaceFloatingForm(frm, ownerForm)
        VelratoFormPlacement.CenterOnOwner(frm, ownerForm, False)
        frm.Show(ownerForm)
        frm.BringToFront()
        frm.Activate()
    End Sub

    Private Shared Function WorkspaceHubPeriod(ownerForm As Forms.Form) As VelratoWorkspaceDateRangeSelection
        ' TryCast returns Nothing for any owner that is not a module hub, and the function then
        ' returns Nothing as well.
        Dim hub = TryCast(ownerForm, FrmWorkspaceModuleHub)
        If hub Is Nothing OrElse hub.moduleDashboard Is Nothing Then Return Nothing
        Return hub.moduleDashboard.CurrentDateRangeSelection
    End Function

    Private Sub FrmWorkspaceReceipt_ReportRequested(ownerForm As Forms.Form, moduleType As String)
        ' The receipt report button's permission gates the whole request.
        If Not CanUseWorkspaceRibbonButton(BarEsalHaraka) Then
            Return
        End If

        SetWorkspaceCommandRoute(ownerForm, BarEsalHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, 0)
        ' The module type chooses the profile that supplies both the document type list and the
        ' report title.
        Dim profile As VelratoWorkspaceReceiptProfile = GetReceiptProfile(moduleType)
        Dim frm As New FrmEsalHaraka With {
            .WorkspaceDocumentTypes = profile.DocumentTypes,
            .WorkspaceLoadAllSheets = True,
            .WorkspaceAllowSheetSelection = True,
            .WorkspaceReportTitle = profile.ReportCaption
        }
        OpenFormInMainTab(frm, profile.ReportCaption, ownerForm, Nothing)
    End Sub

    Private Shared Function GetReceiptProfile(moduleType As String) As VelratoWorkspaceReceiptProfile
        ' Comparisons are ordinal and ignore case, so a module type differing only in letter case
        ' from PaymentsModuleType still selects payments.
        If String.Equals(moduleType, PaymentsModuleType, System.StringComparison.OrdinalIgnoreCase) Then
            Return VelratoWorkspaceReceiptProfile.CreatePayments()
        End If
        If String.Equals(moduleType, SettlementsModuleType, System.StringComparison.OrdinalIgnoreCase) Then
            Return VelratoWorkspaceReceiptProfile.CreateSettlements()
        End If
        If String.Equals(moduleType, "ForeignCurrency", System.StringComparison.OrdinalIgnoreCase) Then
            Return VelratoWorkspaceReceiptProfile.CreateForeignCurrency()
        End If
        ' Any other value, including Nothing or an unknown key, falls back to the collections
        ' profile.
        Return VelratoWorkspaceReceiptProfile.CreateCollections()
    End Function

    Private Sub FrmWorkspaceReceipt_EsalRequested(ownerForm As Forms.Form, formTypeNumber As Integer, formTitle As String, selectedEsalID As Long, selectedDocumentTypeSheet As Integer)
        ' The route is recorded before dispatch; a form type missing from
        ' WorkspaceReceiptSourceCommandName is recorded with an empty command name.
        SetWorkspaceDocumentRoute(ownerForm, formTypeNumber, selectedDocumentTypeSheet, WorkspaceReceiptSourceCommandName(formTypeNumber))
        If formTypeNumber = 25 Then
            ' Type 25 goes to OpenFinancialVoucher with the sheet and ID; the last two arguments
            ' are fixed at 0 and an empty string.
            OpenFinancialVoucher(ownerForm, selectedDocumentTypeSheet,
                                 selectedEsalID, 0, "")
        ElseIf formTypeNumber = 19 OrElse formTypeNumber = 20 Then
            ' Types 19 and 20 open the currency voucher form; every other type goes to the generic
            ' receipt handler.
            ShowCurrencyEsalFromWorkspace(ownerForm, formTypeNumber, formTitle, selectedEsalID, selectedDocumentTypeSheet)
        Else
            FrmSearchEsal_WorkspaceEsalRequested(ownerForm, formTypeNumber, formTitle, selectedEsalID, selectedDocumentTypeSheet)
        End If
    End Sub

    Private Sub ShowCurrencyEsalFromWorkspace(ownerForm As Forms.Form, formTypeNumber As Integer, formTitle As String, selectedEsalID As Long, selectedDocumentTypeSheet As Integer)
        ' A blank title is replaced by one of two Arabic captions: 19 gets the first, and any
        ' other type gets the second.
        Dim frmTitle As String = If(String.IsNullOrWhiteSpace(formTitle), If(formTypeNumber = 19, "إذن شراء عملة", "إذن بيع عملة"), formTitle.Trim())

        ' Only new documents (ID 0) reuse an open window. An existing window matches when it has
        ' the same owner reference, form type and exact title; it is activated instead of opening
        ' a duplicate.
        If selectedEsalID = 0 Then
            For Each openForm As Forms.Form In My.Application.OpenForms
                Dim existing = TryCast(openForm, FrmCurrencyEsal)
                If existing IsNot Nothing AndAlso
                   ReferenceEquals(existing.Owner, ownerForm) AndAlso
                   existing.FormType_Number = formTypeNumber AndAlso
                   String.Equals(existing.Text, frmTitle, StringComparison.Ordinal) Then
                    ActivateWorkspaceFloatingForm(existing)
                    Exit Sub
                End If
            Next
        End If

        Dim frm As New FrmCurrencyEsal With {
            .FormType_Number = formTypeNumber,
            .DocumentType_Sheet = selectedDocumentTypeSheet,
            .SelectedEsalID = selectedEsalID,
            .Text = frmTitle
        }
        OpenFormInMainTab(frm, frmTitle, ownerForm, Nothing)
    End Sub

    Private Sub FrmWorkspaceSalesDocumentRequested(ownerForm As Forms.Form, formTypeNumber As Integer, formTitle As String, selectedFatoraID As Long, selectedDocumentTypeSheet As Integer)
        ' Sales documents get their own handler; their route uses the same type-to-button table as
        ' the other invoice documents below.
        SetWorkspaceDocumentRoute(ownerForm, formTypeNumber, selectedDocumentTypeSheet, WorkspaceFatoraSourceCommandName(formTypeNumber))
        FrmWorkspaceSales_FatoraRequested(ownerForm, formTypeNumber, formTitle, selectedFatoraID, selectedDocumentTypeSheet)
    End Sub

    Private Sub FrmWorkspaceFatoraDocumentRequested(ownerForm As Forms.Form, formTypeNumber As Integer, formTitle As String, selectedFatoraID As Long, selectedDocumentTypeSheet As Integer)
        ' Non-sales invoice documents go to the shared search handler after the route is recorded.
        SetWorkspaceDocumentRoute(ownerForm, formTypeNumber, selectedDocumentTypeSheet, WorkspaceFatoraSourceCommandName(formTypeNumber))
        FrmSearchFatora_ModuleFatoraRequested(ownerForm, formTypeNumber, formTitle, selectedFatoraID, selectedDocumentTypeSheet)
    End Sub

    Private Sub FrmWorkspaceSalesReportRequested(ownerForm As Forms.Form, documentType As Integer)
        ' The sales report route is recorded under BarFatoraHaraka, as for purchases, before the
        ' sales dashboard's own report handler runs.
        SetWorkspaceCommandRoute(ownerForm, BarFatoraHaraka.Name, SilaWorkspaceShortcutTargetKind.Report, documentType)
        FrmWorkspaceSales_ReportRequested(ownerForm, documentType)
    End Sub

    Private Sub FrmWorkspaceCommandRequested(ownerForm As Forms.Form, command As VelratoWorkspaceCommandDefinition)
        ' A command without a route cannot be authorized against a module, so it is dropped.
        If command Is Nothing OrElse command.Route Is Nothing Then
            Exit Sub
        End If

        Dim commandModule = GetWorkspaceCatalogModule(command.Route.ModuleKey)
        ' Authorization is refreshed for the route's module on every request. A Nothing result or
        ' a disallowed command name ends the request silently.
        Dim authorization = RefreshWorkspaceAuthorization(commandModule)
        If authorization Is Nothing OrElse Not authorization.IsCommandAllowed(WorkspaceCommandName(command), True) Then
            Exit Sub
        End If

        ' The current route is set before the hub handler runs, so the handler acts under this
        ' command's route.
        SetWorkspaceCurrentRoute(command.Route)
        WorkspaceModuleHub_CommandRequested(ownerForm, command)
    End Sub

    Private Function WorkspaceFatoraSourceCommandName(documentType As Integer) As String
        ' Numbers not listed, such as 8 or 11, return String.Empty, so the recorded route then
        ' names no ribbon command.
        Select Case documentType
            Case 1 : Return BarFatoraPay.Name
            Case 2 : Return BarFatoraShra.Name
            Case 3 : Return BarFatoraReturnPay.Name
            Case 4 : Return BarFatoraReturnShra.Name
            Case 5 : Return BarFatoraTempPay.Name
            Case 6 : Return BarFatoraFirst.Name
            Case 7 : Return BarItemJard.Name
            Case 10 : Return BarFatoraStore.Name
            Case 13 : Return BarFatoraTempShra.Name
            Case 14 : Return BarFatoraEntaj.Name
            Case 15 : Return BarFatoraSarf.Name
            Case 16 : Return BarFatoraEstelam.Name
            Case 17 : Return BarFatoraGarmetraPayNo.Name
            Case 18 : Return BarFatoraGarmetraShraNo.Name
            Case 24 : Return BarItemJardMemo.Name
            Case Else : Return String.Empty
        End Select
    End Function

    Private Function WorkspaceReceiptSourceCommandName(documentType As Integer) As String
        ' Only these six receipt-side types map to a button; 25 is listed before 19 and 20, but
        ' Select Case order has no effect because every case is a distinct constant.
        Select Case documentType
            Case 8 : Return BarEsalQabd.Name
            Case 9 : Return BarEsalSarf.Name
            Case 12 : Return BarEsalTahweel.Name
            Case 25 : Return BarFinancialTxn.Name
            Case 19 : Return BarCurrencyEsalShra.Name
            Case 20 : Return BarCurrencyEsalPay.Name
            Case Else : Return String.Empty
        End Select
    End Function

End Class
