' Routes ribbon commands into the workspace's document registers and manages which workspace root
' each form belongs to. TryExecuteWorkspaceRegisterCommand maps a command's source item name to a
' register opener. Each opener pairs document type numbers with their ribbon items and then opens
' a register form with a preferred type. The form-hosting members share the _workspaceFormRoots
' map, _workspaceModuleForms and the navigation service. Top-level module forms become MDI tabs
' and act as their own roots. Forms opened from an owner float, owned by the owner's root, and are
' re-synchronised with the selected tab's root.
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports System.Runtime.Remoting.Proxies
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.EventArgs
Imports DevExpress.XtraScheduler.Services
Imports System.Text.Json
Imports System.Drawing.Imaging
Imports System.Windows.Forms.Design
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports VB = Microsoft.VisualBasic
Imports System.Globalization.CultureInfo
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports Newtonsoft.Json.Linq
Imports TelvaBex.History
Imports TelvaBex.Payrolls

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
    ''' <summary>
    ''' Returns True only when the command was routed to a register, screen or dashboard. Returns
    ''' False when the workspace is off, the command has no source item, or the name matches
    ''' nothing, so the command is left to be handled some other way.
    ''' </summary>
    Private Function TryExecuteWorkspaceRegisterCommand(ownerForm As Form, command As VelratoWorkspaceCommandDefinition) As Boolean
        If Not UseSilaWorkspace OrElse command Is Nothing OrElse command.SourceItem Is Nothing Then
            Return False
        End If

        Dim sourceName As String = If(command.SourceItem.Name, String.Empty)
        Dim moduleRoot = TryCast(ownerForm, ISilaWorkspaceModuleRoot)
        ' Falls back to an empty key when the owner is not a module root or has no module
        ' definition.
        Dim moduleType As String = If(moduleRoot Is Nothing OrElse moduleRoot.ModuleDefinition Is Nothing, String.Empty, moduleRoot.ModuleDefinition.Key)

        ' Module-scoped checks come first. A source name that matches none of them still reaches
        ' the Select Case below, which routes by name alone, whatever the owner's module is.
        If String.Equals(moduleType, InventoryModuleType, StringComparison.OrdinalIgnoreCase) AndAlso
           IsWorkspaceSource(sourceName, "BarFatoraSarf", "BarFatoraEstelam") Then
            OpenWorkspaceInventoryRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
            Return True
        End If

        If String.Equals(moduleType, ManufacturingModuleType, StringComparison.OrdinalIgnoreCase) AndAlso
           IsWorkspaceSource(sourceName, "BarFatoraEntaj") Then
            OpenWorkspaceManufacturingRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
            Return True
        End If

        If String.Equals(moduleType, PurchasesModuleType, StringComparison.OrdinalIgnoreCase) AndAlso
           IsWorkspaceSource(sourceName, "BarFatoraShra", "BarFatoraReturnShra", "BarFatoraTempShra", "BarFatoraGarmetraShraNo") Then
            OpenWorkspacePurchasesRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
            Return True
        End If

        If String.Equals(moduleType, "StockDocuments", StringComparison.OrdinalIgnoreCase) AndAlso
           IsWorkspaceSource(sourceName, "BarFatoraStore", "BarFatoraFirst") Then
            OpenWorkspaceStockDocumentsRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
            Return True
        End If

        If String.Equals(moduleType, "ForeignCurrency", StringComparison.OrdinalIgnoreCase) AndAlso
           IsWorkspaceSource(sourceName, "BarCurrencyEsalShra", "BarCurrencyEsalPay") Then
            OpenWorkspaceForeignCurrencyDashboard()
            Return True
        End If

        If IsWorkspaceReceiptModule(moduleType) AndAlso
           IsWorkspaceSource(sourceName, "BarEsalQabd", "BarEsalSarf", "BarEsalTahweel", "BarQaidTaswya", "BarQaidTaswyaCard") Then
            OpenWorkspaceTreasuryRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
            Return True
        End If

        ' Fallback routing by source name only. Sales sources go to the sales search module
        ' instead of a register.
        Select Case sourceName
            Case "BarOrderTrackingShra", "BarOrderTrackingPay", "BarOrderQueueFulfil",
                 "BarOrderQueueBillShra", "BarOrderQueueBillPay", "BarOrderQueueProduce",
                 "BarOrderProductionTracking", "BarPurchaseAnalysis",
                 "BarSupplierPerformance", "BarSupplierPriceList"
                OpenOrderWorkflowScreen(sourceName)
                Return True
            Case "BarFatoraPay", "BarFatoraReturnPay", "BarFatoraTempPay", "BarFatoraGarmetraPayNo"
                Dim salesDocumentType = GetWorkspaceDocumentType(sourceName)
                OpenSalesSearchModule(ownerForm, salesDocumentType)
                Return True
            Case "BarFatoraShra", "BarFatoraReturnShra", "BarFatoraTempShra", "BarFatoraGarmetraShraNo"
                OpenWorkspacePurchasesRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
                Return True
            Case "BarFatoraStore", "BarFatoraFirst"
                OpenWorkspaceStockDocumentsRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
                Return True
            Case "BarFatoraSarf", "BarFatoraEstelam"
                OpenWorkspaceInventoryRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
                Return True
            Case "BarFatoraEntaj"
                OpenWorkspaceManufacturingRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
                Return True
            Case "BarEsalQabd", "BarEsalSarf", "BarEsalTahweel", "BarQaidTaswya", "BarQaidTaswyaCard"
                OpenWorkspaceTreasuryRegister(ownerForm, GetWorkspaceDocumentType(sourceName))
                Return True
            Case "BarCurrencyEsalShra", "BarCurrencyEsalPay"
                OpenWorkspaceForeignCurrencyDashboard()
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Ordinal, case-insensitive membership test. With no candidates it returns False. sourceName
    ''' is never Nothing here because the caller coalesces it to an empty string.
    ''' </summary>
    Private Shared Function IsWorkspaceSource(sourceName As String, ParamArray candidates As String()) As Boolean
        For Each candidate In candidates
            If String.Equals(sourceName, candidate, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Shared Function IsWorkspaceReceiptModule(moduleKey As String) As Boolean
        Return String.Equals(moduleKey, "Collections", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(moduleKey, PaymentsModuleType, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(moduleKey, SettlementsModuleType, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(moduleKey, "ForeignCurrency", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The resolved number is only a preference. Each register replaces it with its first allowed
    ''' type when it is not in that register's list.
    ''' </summary>
    Private Shared Function GetWorkspaceDocumentType(sourceName As String) As Integer
        Return SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(sourceName, Nothing, 0)
    End Function

    ''' <summary>
    ''' Each type number is paired with the ribbon item it belongs to, both for the allowed type
    ''' list and for the command list. Type 18 is the only one passed with True as the last flag.
    ''' </summary>
    Private Sub OpenWorkspacePurchasesRegister(ownerForm As Form, preferredDocumentType As Integer)
        Dim documentTypes As New List(Of Integer)
        Dim workspaceCommands As New List(Of SilaWorkspaceRibbonCommand)

        AddAllowedDocumentType(documentTypes, 2, BarFatoraShra)
        AddAllowedDocumentType(documentTypes, 4, BarFatoraReturnShra)
        AddAllowedDocumentType(documentTypes, 13, BarFatoraTempShra)
        AddAllowedDocumentType(documentTypes, 18, BarFatoraGarmetraShraNo)

        AddAllowedWorkspaceCommand(workspaceCommands, 2, BarFatoraShra, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 4, BarFatoraReturnShra, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 13, BarFatoraTempShra, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 18, BarFatoraGarmetraShraNo, True)

        OpenWorkspaceFatoraRegister(PurchasesModuleType, GetWorkspaceOwnerCaption(ownerForm, "المشتريات"), documentTypes, preferredDocumentType, workspaceCommands, ownerForm)
    End Sub

    ''' <summary>
    ''' Stock documents open under InventoryModuleType, not under a key of their own.
    ''' </summary>
    Private Sub OpenWorkspaceStockDocumentsRegister(ownerForm As Form, preferredDocumentType As Integer)
        Dim documentTypes As New List(Of Integer)
        Dim workspaceCommands As New List(Of SilaWorkspaceRibbonCommand)

        AddAllowedDocumentType(documentTypes, 10, BarFatoraStore)
        AddAllowedDocumentType(documentTypes, 6, BarFatoraFirst)

        AddAllowedWorkspaceCommand(workspaceCommands, 10, BarFatoraStore, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 6, BarFatoraFirst, False)

        OpenWorkspaceFatoraRegister(InventoryModuleType, GetWorkspaceOwnerCaption(ownerForm, "المستندات المخزنية"), documentTypes, preferredDocumentType, workspaceCommands, ownerForm)
    End Sub

    Private Sub OpenWorkspaceInventoryRegister(ownerForm As Form, preferredDocumentType As Integer)
        Dim documentTypes As New List(Of Integer)
        Dim workspaceCommands As New List(Of SilaWorkspaceRibbonCommand)

        AddAllowedDocumentType(documentTypes, 15, BarFatoraSarf)
        AddAllowedDocumentType(documentTypes, 16, BarFatoraEstelam)
        AddAllowedDocumentType(documentTypes, 7, BarItemJard)
        AddAllowedDocumentType(documentTypes, 24, BarItemJardMemo)

        AddAllowedWorkspaceCommand(workspaceCommands, 15, BarFatoraSarf, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 16, BarFatoraEstelam, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 7, BarItemJard, False)
        AddAllowedWorkspaceCommand(workspaceCommands, 24, BarItemJardMemo, False)

        OpenWorkspaceFatoraRegister(InventoryModuleType, GetWorkspaceOwnerCaption(ownerForm, "إدارة المخزون"), documentTypes, preferredDocumentType, workspaceCommands, ownerForm)
    End Sub

    Private Sub OpenWorkspaceManufacturingRegister(ownerForm As Form, preferredDocumentType As Integer)
        Dim documentTypes As New List(Of Integer)
        Dim workspaceCommands As New List(Of SilaWorkspaceRibbonCommand)

        AddAllowedDocumentType(documentTypes, 14, BarFatoraEntaj)
        AddAllowedWorkspaceCommand(workspaceCommands, 14, BarFatoraEntaj, False)

        OpenWorkspaceFatoraRegister(ManufacturingModuleType, GetWorkspaceOwnerCaption(ownerForm, "أوامر العمل والتصنيع"), documentTypes, preferredDocumentType, workspaceCommands, ownerForm)
    End Sub

    ''' <summary>
    ''' An empty or missing type list means nothing opens and no error is raised. Example: allowed
    ''' types {2, 4} with preferred 99 opens with 2 selected.
    ''' </summary>
    Private Sub OpenWorkspaceFatoraRegister(moduleType As String, title As String, documentTypes As List(Of Integer), preferredDocumentType As Integer, commands As List(Of SilaWorkspaceRibbonCommand), ownerForm As Form)
        If documentTypes Is Nothing OrElse documentTypes.Count = 0 Then
            Return
        End If

        If Not documentTypes.Contains(preferredDocumentType) Then
            preferredDocumentType = documentTypes(0)
        End If

        OpenFatoraWorkspaceModule(moduleType, title, documentTypes, preferredDocumentType, commands, ownerForm)
    End Sub

    ''' <summary>
    ''' The preferred type chooses the profile: 9 gives payments; 12, 11 and 1011 give settlements;
    ''' anything else, 8 included, gives collections. The profile then decides which types and
    ''' commands are offered.
    ''' </summary>
    Private Sub OpenWorkspaceTreasuryRegister(ownerForm As Form, preferredDocumentType As Integer)
        Dim receiptProfile As VelratoWorkspaceReceiptProfile
        Select Case preferredDocumentType
            Case 9
                receiptProfile = VelratoWorkspaceReceiptProfile.CreatePayments()
            Case 12, 11, 1011
                receiptProfile = VelratoWorkspaceReceiptProfile.CreateSettlements()
            Case Else
                receiptProfile = VelratoWorkspaceReceiptProfile.CreateCollections()
        End Select
        Dim documentTypes As New List(Of Integer)
        Dim workspaceCommands As New List(Of SilaWorkspaceRibbonCommand)

        ' Only types 8, 9 and 12 from the profile are mapped to a ribbon item. Any other number in
        ' the profile's list is ignored here.
        For Each documentType In receiptProfile.DocumentTypes
            Select Case documentType
                Case 8
                    AddAllowedDocumentType(documentTypes, 8, BarEsalQabd)
                    AddAllowedWorkspaceCommand(workspaceCommands, 8, BarEsalQabd, False)
                Case 9
                    AddAllowedDocumentType(documentTypes, 9, BarEsalSarf)
                    AddAllowedWorkspaceCommand(workspaceCommands, 9, BarEsalSarf, False)
                Case 12
                    AddAllowedDocumentType(documentTypes, 12, BarEsalTahweel)
                    AddAllowedWorkspaceCommand(workspaceCommands, 12, BarEsalTahweel, False)
            End Select
        Next

        ' The settlement types 11 and 1011 get commands only, through the profile's flags. They
        ' are not added to documentTypes directly.
        If receiptProfile.IncludeCashSettlement Then
            AddAllowedWorkspaceCommand(workspaceCommands, 11, BarQaidTaswya, False)
        End If

        If receiptProfile.IncludeCardSettlement Then
            AddAllowedWorkspaceCommand(workspaceCommands, 1011, BarQaidTaswyaCard, False)
        End If

        ' The allowed list starts as a copy of the receipt types. 11 or 1011 is appended only when
        ' a command for that type actually made it into workspaceCommands. Example: preferred 1011
        ' with card settlement included keeps 1011; without it, 1011 falls back to the first
        ' allowed type.
        Dim allowedDocumentTypes As New List(Of Integer)(documentTypes)
        For Each optionalDocumentType In {11, 1011}
            If workspaceCommands.Exists(Function(c) c.DocumentType = optionalDocumentType) Then
                allowedDocumentTypes.Add(optionalDocumentType)
            End If
        Next

        ' No allowed types means no receipt form is created at all.
        If allowedDocumentTypes.Count = 0 Then
            Return
        End If

        If Not allowedDocumentTypes.Contains(preferredDocumentType) Then
            preferredDocumentType = allowedDocumentTypes(0)
        End If

        ' The form is fully configured, and its workspace events are wired to FrmMain's handlers,
        ' before it is placed in a tab. This way no request raised while opening is missed.
        Dim receiptForm As New FrmSearchEsal() With {
            .WorkspaceMode = True,
            .ModuleType = receiptProfile.ModuleType,
            .WorkspaceDocumentTypes = allowedDocumentTypes.ToArray(),
            .WorkspaceRibbonCommands = workspaceCommands,
            .DocumentType_Sheet = preferredDocumentType
        }
        AddHandler receiptForm.WorkspaceEsalRequested, AddressOf FrmSearchEsal_WorkspaceEsalRequested
        AddHandler receiptForm.WorkspaceTaswyaRequested, AddressOf FrmSearchEsal_WorkspaceTaswyaRequested
        AddHandler receiptForm.WorkspaceReportRequested, AddressOf FrmWorkspaceReceipt_ReportRequested
        OpenFormInMainTab(receiptForm, GetWorkspaceOwnerCaption(ownerForm, receiptProfile.ModuleCaption), ownerForm, Nothing)
    End Sub

    ''' <summary>
    ''' Prefers the owner's trimmed caption. A missing owner, or a caption that is empty or
    ''' whitespace, yields the fallback text.
    ''' </summary>
    Private Shared Function GetWorkspaceOwnerCaption(ownerForm As Form, fallbackText As String) As String
        If ownerForm IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ownerForm.Text) Then
            Return ownerForm.Text.Trim()
        End If

        Return fallbackText
    End Function

    ''' <summary>
    ''' Makes the form its own root and registers its route and module key when it exposes a module
    ''' definition. Each handler is removed before it is added, so calling this again for the same
    ''' form never attaches a handler twice.
    ''' </summary>
    Private Sub RegisterWorkspaceTopLevelForm(frm As Form)
        If Not UseSilaWorkspace OrElse frm Is Nothing Then Return

        _workspaceModuleForms.Add(frm)
        _workspaceFormRoots(frm) = frm

        Dim moduleRoot = TryCast(frm, ISilaWorkspaceModuleRoot)
        If moduleRoot IsNot Nothing AndAlso moduleRoot.ModuleDefinition IsNot Nothing Then
            RegisterWorkspaceRoute(frm, moduleRoot.ModuleDefinition.Route)
            _workspaceNavigationService.Register(moduleRoot.ModuleDefinition.Key, frm)
        End If

        ' KeyPreview lets the form-level KeyDown handler see keys before the focused control does.
        frm.KeyPreview = True
        RemoveHandler frm.FormClosing, AddressOf WorkspaceTopLevelForm_FormClosing
        RemoveHandler frm.FormClosed, AddressOf WorkspaceTopLevelForm_FormClosed
        RemoveHandler frm.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
        AddHandler frm.FormClosing, AddressOf WorkspaceTopLevelForm_FormClosing
        AddHandler frm.FormClosed, AddressOf WorkspaceTopLevelForm_FormClosed
        AddHandler frm.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
    End Sub

    ''' <summary>
    ''' Returns True only when the form became a maximized MDI tab. With an owner, the form instead
    ''' becomes a floating child of the owner's root and the result is False, even when registration
    ''' succeeds.
    ''' </summary>
    Private Function PrepareWorkspaceMdiForm(frm As Form, tabTitle As String, ownerForm As Form) As Boolean
        If Not UseSilaWorkspace OrElse frm Is Nothing Then Return False

        If ownerForm IsNot Nothing Then
            Try
                frm.Text = tabTitle
                Dim rootForm = ResolveWorkspaceRoot(ownerForm)
                ' When no root can be resolved for the owner, the owner itself acts as the root.
                If rootForm Is Nothing Then rootForm = ownerForm
                RegisterWorkspaceFloatingChild(frm, rootForm)
            Catch
                ' A failed floating registration only drops the root mapping; the exception is
                ' swallowed.
                _workspaceFormRoots.Remove(frm)
            End Try
            Return False
        End If

        Try
            EnsureWorkspaceHomeTab()
            frm.Text = tabTitle
            Dim rootForm As Form = frm
            RegisterWorkspaceTopLevelForm(frm)
            _workspaceFormRoots(frm) = rootForm
            ' The disposable returned here is released even if showing or presenting the tab
            ' throws.
            Using BeginWorkspaceContentTransition()
                frm.MdiParent = Me
                frm.WindowState = FormWindowState.Maximized
                frm.Show()
                ApplyWorkspaceTabPresentation(frm, rootForm)
                SelectWorkspaceTabPage(frm)
            End Using
            Return True
        Catch
            ' Undoes all three registrations so a form that failed to open is not left tracked as
            ' a workspace module.
            _workspaceFormRoots.Remove(frm)
            _workspaceModuleForms.Remove(frm)
            _workspaceNavigationService.Remove(frm)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps the form to its root and hooks visibility, size, close, shown and key events. The
    ''' remove-then-add pairs keep repeated calls from stacking handlers.
    ''' </summary>
    Private Sub RegisterWorkspaceFloatingChild(frm As Form, rootForm As Form)
        If frm Is Nothing OrElse rootForm Is Nothing Then Return

        _workspaceFormRoots(frm) = rootForm
        RemoveHandler frm.VisibleChanged, AddressOf WorkspaceInteractionChanged
        AddHandler frm.VisibleChanged, AddressOf WorkspaceInteractionChanged
        RemoveHandler frm.SizeChanged, AddressOf WorkspaceInteractionChanged
        AddHandler frm.SizeChanged, AddressOf WorkspaceInteractionChanged

        RememberWorkspaceFloatingWindowState(frm)
        frm.KeyPreview = True
        RemoveHandler frm.FormClosed, AddressOf WorkspaceChildForm_FormClosed
        AddHandler frm.FormClosed, AddressOf WorkspaceChildForm_FormClosed
        RemoveHandler frm.Shown, AddressOf WorkspaceFloatingChild_Shown
        AddHandler frm.Shown, AddressOf WorkspaceFloatingChild_Shown
        RemoveHandler frm.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
        AddHandler frm.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
    End Sub

    ''' <summary>
    ''' Modal, disposed or root-less forms are left alone. Otherwise the form is registered, reowned
    ''' by the root, prepared, and synchronised against the root of the currently selected tab.
    ''' </summary>
    Private Sub AttachWorkspaceFloatingForm(frm As Form, rootForm As Form)
        If Not UseSilaWorkspace OrElse frm Is Nothing OrElse frm.IsDisposed OrElse frm.Modal Then
            Return
        End If
        If rootForm Is Nothing OrElse rootForm.IsDisposed Then Return

        Try
            RegisterWorkspaceFloatingChild(frm, rootForm)

            ' Detaching from the previous owner first leaves the form owned by the root alone.
            If frm.Owner IsNot rootForm Then
                Dim previousOwner = frm.Owner
                If previousOwner IsNot Nothing Then previousOwner.RemoveOwnedForm(frm)
                rootForm.AddOwnedForm(frm)
            End If

            PrepareWorkspaceOwnedForm(frm, rootForm)
            SynchronizeWorkspaceFloatingForms(GetSelectedWorkspaceRoot())
        Catch
            ' Opening an independent form never fails just because a root closed first.
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for code outside this class; it adds nothing beyond AttachWorkspaceFloatingForm.
    ''' </summary>
    Friend Sub RegisterWorkspaceFloatingForm(frm As Form, rootForm As Form)
        AttachWorkspaceFloatingForm(frm, rootForm)
    End Sub

    ''' <summary>
    ''' Re-synchronises once the form is actually shown, since its visibility changes after
    ''' registration.
    ''' </summary>
    Private Sub WorkspaceFloatingChild_Shown(sender As Object, e As EventArgs)
        Dim frm = TryCast(sender, Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Return
        SynchronizeWorkspaceFloatingForms(GetSelectedWorkspaceRoot())
    End Sub

    ''' <summary>
    ''' The tab manager's selected page wins; ActiveMdiChild is used only when no page is selected.
    ''' The home form is treated as its own root.
    ''' </summary>
    Private Function GetSelectedWorkspaceRoot() As Form
        If Not UseSilaWorkspace Then Return Nothing

        Dim selectedChild As Form = Nothing
        If XtraTabbedMdiManager1 IsNot Nothing AndAlso XtraTabbedMdiManager1.SelectedPage IsNot Nothing Then
            selectedChild = XtraTabbedMdiManager1.SelectedPage.MdiChild
        End If
        If selectedChild Is Nothing Then selectedChild = ActiveMdiChild
        If selectedChild Is Nothing OrElse selectedChild.IsDisposed Then Return Nothing
        If selectedChild Is _workspaceHomeForm Then Return _workspaceHomeForm

        Return GetOrRegisterWorkspaceRoot(selectedChild)
    End Function

    ''' <summary>
    ''' Resolution order: a cached mapping whose root is still alive, then self-rooting for module
    ''' forms, then the owner chain. A mapping whose root was disposed is overwritten by the later
    ''' steps.
    ''' </summary>
    Private Function GetOrRegisterWorkspaceRoot(candidate As Form) As Form
        If candidate Is Nothing OrElse candidate.IsDisposed Then Return Nothing
        If candidate Is _workspaceHomeForm Then Return _workspaceHomeForm

        Dim rootForm As Form = Nothing
        If _workspaceFormRoots.TryGetValue(candidate, rootForm) AndAlso rootForm IsNot Nothing AndAlso Not rootForm.IsDisposed Then
            Return rootForm
        End If

        ' Forms implementing ISilaWorkspaceModuleRoot become roots on first sight even if they
        ' were never registered.
        If _workspaceModuleForms.Contains(candidate) OrElse TypeOf candidate Is ISilaWorkspaceModuleRoot Then
            _workspaceModuleForms.Add(candidate)
            _workspaceFormRoots(candidate) = candidate
            Return candidate
        End If

        ' Ordinary forms inherit the root resolved from their owner, and the result is cached only
        ' when one is found.
        rootForm = ResolveWorkspaceRoot(candidate.Owner)
        If rootForm IsNot Nothing Then _workspaceFormRoots(candidate) = rootForm
        Return rootForm
    End Function

    ''' <summary>
    ''' Only selects an already registered, undisposed module form; it never creates one.
    ''' </summary>
    Private Function TryActivateWorkspaceModule(moduleKey As String) As Boolean
        If Not UseSilaWorkspace OrElse String.IsNullOrWhiteSpace(moduleKey) Then Return False

        Dim existingForm As Form = Nothing
        If Not _workspaceNavigationService.TryGet(moduleKey, existingForm) OrElse existingForm Is Nothing OrElse existingForm.IsDisposed Then
            Return False
        End If

        EnsureWorkspaceHomeTab()
        SelectWorkspaceTabPage(existingForm)
        Return True
    End Function

    ''' <summary>
    ''' Returns the existing module form, or a newly created one, or Nothing when the workspace is
    ''' off, the key is blank, the factory is missing or the form comes back disposed.
    ''' </summary>
    Private Function OpenOrActivateWorkspaceModule(moduleKey As String, tabTitle As String, factory As Func(Of Form)) As Form
        Dim createdNew As Boolean = False
        If Not UseSilaWorkspace OrElse String.IsNullOrWhiteSpace(moduleKey) OrElse factory Is Nothing Then
            Return Nothing
        End If

        Dim frm As Form = Nothing
        Try
            ' The flag is set inside the factory lambda, so it is True only when the navigation
            ' service actually invoked the factory rather than returning a registered form.
            frm = _workspaceNavigationService.OpenOrActivate(moduleKey, Function()
                                                                              Dim createdOwner As Form = factory()
                                                                              createdNew = True
                                                                              Return createdOwner
                                                                          End Function)
            If frm Is Nothing OrElse frm.IsDisposed Then Return Nothing

            ' New forms go through OpenFormInMainTab with no owner, which hosts them as top-level
            ' tabs. Existing ones are just brought to front.
            If createdNew Then
                OpenFormInMainTab(frm, tabTitle, Nothing, Nothing)
            Else
                EnsureWorkspaceHomeTab()
                SelectWorkspaceTabPage(frm)
            End If

            Return frm
        Catch
            ' Only a form created in this call is unregistered and disposed. The exception is then
            ' rethrown with its original stack.
            If createdNew AndAlso frm IsNot Nothing Then
                _workspaceNavigationService.Remove(frm)
                If Not frm.IsDisposed Then frm.Dispose()
            End If
            Throw
        End Try
    End Function

End Class
