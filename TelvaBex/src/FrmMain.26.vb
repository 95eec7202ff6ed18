' Wires the ribbon commands of the main shell form: hospital operations, the lab worklist, the CRM
' page, the archive recording indicator, and the shell shown after login. The CRM ribbon page and
' its buttons are built in code, not by the designer. ApplyMainNavigationEntries first creates
' them through InitializeCrmNavigation and then shows or hides them according to availability and
' scope. A look-and-feel handler keeps the CRM icons, the page image and the workspace module tile
' in step with the current skin. The recording timer and the window activation handlers together
' keep the indicator current while an archive recording is open.
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010.ViewInfo
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Web
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraTreeList
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Drawing
Imports DevExpress.Xpo
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Threading
Imports System.Net.Sockets
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraScheduler

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' A new form is built first only to read its Name and Text. If an open form matches both, that
    ''' form is restored and brought forward and the new one is disposed. Otherwise the new form is
    ''' shown through ShowWorkspaceAwareForm.
    ''' </summary>
    Private Sub BarHospitalAmalyaHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalAmalyaHaraka.ItemClick
        Dim x As New FrmHarakatAmalyat
        For Each openform As Form In My.Application.OpenForms()
            If openform.Name = x.Name And x.Text = openform.Text Then
                openform.WindowState = FormWindowState.Normal
                ' Setting TopMost to True and then back to False raises the window above the
                ' others without leaving it pinned on top.
                openform.TopMost = True
                openform.TopMost = False
                x.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(x, Me)
    End Sub
    Private Sub BarHospitalLabResult_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalLabResult.ItemClick
        ' The worklist gets a delegate to OpenHospitalServiceInvoiceFromLab, so it can ask the
        ' main form to open an invoice for a new request.
        Dim labForm As New FrmLabWorklist With {
            .OpenNewRequest = AddressOf OpenHospitalServiceInvoiceFromLab
        }

        For Each openform As Form In My.Application.OpenForms()
            If openform.Name = labForm.Name And labForm.Text = openform.Text Then
                openform.WindowState = FormWindowState.Normal
                openform.TopMost = True
                openform.TopMost = False
                labForm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(labForm, Me)
    End Sub

    ''' <summary>
    ''' Builds the CRM items first, so every reference used below exists before its visibility is
    ''' set.
    ''' </summary>
    Private Sub ApplyMainNavigationEntries()
        InitializeCrmNavigation()
        ' CRM needs both desktop availability and the CRM scope. Because of AndAlso, the scope is
        ' not checked when the desktop is unavailable.
        Dim canOpenCrm As Boolean =
            SilaCrmDesktop.Available() AndAlso
            VelratoModuleAccessService.ScopeAvailable("CRM")
        crmButton.Enabled = canOpenCrm
        crmButton.Visibility = If(canOpenCrm, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        ' The sub-buttons are guarded against Nothing, and each one takes the same enabled state
        ' and visibility as the main CRM button.
        For Each item As DevExpress.XtraBars.BarButtonItem In {crmCustomerFileButton, crmDealsButton, crmCasesButton}
            If item IsNot Nothing Then
                item.Enabled = canOpenCrm
                item.Visibility = If(canOpenCrm, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
            End If
        Next
        ' Hiding the page alone is not relied on: each of its groups is hidden as well.
        crmRibbonPage.Visible = canOpenCrm
        For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In crmRibbonPage.Groups
            group.Visible = canOpenCrm
        Next

        ' Archive security is applied last, after the CRM gating has changed the ribbon.
        ApplyArchiveCenterSecurity()
    End Sub
    ''' <summary>
    ''' In workspace mode, the module keyed "RibbonPageCRM" is opened or activated, and a factory is
    ''' passed instead of a ready form. Otherwise a new form is shown, owned by this window.
    ''' </summary>
    Friend Sub OpenCrmWorkspace(service As SilaCrmService)
        If UseSilaWorkspace Then
            OpenOrActivateWorkspaceModule("RibbonPageCRM", "علاقات العملاء", Function() New FrmCrmToday(service))
        Else
            Dim crmToday As New FrmCrmToday(service)
            crmToday.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Can be called more than once. On later calls it only refreshes the enabled state and the
    ''' page icon. That enabled state reflects availability alone, and ApplyMainNavigationEntries
    ''' then narrows it by scope.
    ''' </summary>
    Private Sub InitializeCrmNavigation()
        If crmButton IsNot Nothing Then
            crmButton.Enabled = SilaCrmDesktop.Available()
            ApplyCrmRibbonPageIcon()
            Return
        End If

        ' All CRM buttons are created against the ribbon's own BarManager, so they can be linked
        ' into the page group further down.
        crmButton = New DevExpress.XtraBars.BarButtonItem(RibbonControl1.Manager, "علاقات العملاء") With {
            .Name = "BarCRM",
            .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large,
            .Enabled = SilaCrmDesktop.Available()
        }
        crmButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Crm")

        crmDealsButton = New DevExpress.XtraBars.BarButtonItem(RibbonControl1.Manager, "الفرص") With {
            .Name = "BarCrmDeals",
            .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large,
            .Enabled = SilaCrmDesktop.Available()
        }
        crmDealsButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Deal")
        crmCasesButton = New DevExpress.XtraBars.BarButtonItem(RibbonControl1.Manager, "خدمة العملاء") With {
            .Name = "BarCrmCases",
            .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large,
            .Enabled = SilaCrmDesktop.Available()
        }
        crmCasesButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Case")
        crmCustomerFileButton = New DevExpress.XtraBars.BarButtonItem(RibbonControl1.Manager, "ملف العميل") With {
            .Name = "BarCrmCustomerFile",
            .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large,
            .Enabled = SilaCrmDesktop.Available()
        }
        crmCustomerFileButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Party")
        ' On every skin change, the SVG icons are fetched again so they match the new skin.
        Dim styleChangedHandler As EventHandler =
            Sub(sender As Object, e As EventArgs)
                If Not IsDisposed Then
                    crmButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Crm")
                    crmDealsButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Deal")
                    crmCasesButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Case")
                    crmCustomerFileButton.ImageOptions.SvgImage = VelratoCrmUi.Icon("Party")
                    ApplyCrmRibbonPageIcon()
                    ' Syncing the workspace tile is skipped while the login presentation is being
                    ' prepared, while a product theme is being applied, or while the shell is
                    ' hidden.
                    If Not _preparingAuthenticatedPresentation AndAlso Not VelratoProductThemePolicy.IsApplying AndAlso ShellDisplayState <> SilaMainShellDisplayState.Hidden Then
                        Dim crmModule As VelratoWorkspaceModuleDefinition = GetWorkspaceCatalogModule("RibbonPageCRM")
                        If crmModule IsNot Nothing Then
                            crmModule.SvgImage = crmButton.ImageOptions.SvgImage
                            crmModule.RefreshTileImage()
                            For Each commandGroup As VelratoWorkspaceCommandGroupDefinition In crmModule.Groups
                                For Each command As VelratoWorkspaceCommandDefinition In commandGroup.Commands
                                    ' Only the command whose key equals crmButton's Name
                                    ' ("BarCRM") takes the refreshed image.
                                    If command.Key = "BarCRM" Then
                                        command.SvgImage = crmModule.SvgImage
                                        command.RefreshTileImage()
                                    End If
                                Next
                            Next
                            If workspaceHome IsNot Nothing AndAlso Not workspaceHome.IsDisposed Then
                                workspaceHome.BindModules(WorkspaceModules.Values)
                            End If
                        End If
                    End If
                End If
            End Sub
        ' Default is a shared object. Removing the handler when the form is disposed stops it from
        ' holding this form or running after disposal.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, styleChangedHandler
        AddHandler Me.Disposed, Sub(sender As Object, e As EventArgs) RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, styleChangedHandler

        crmRibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage("علاقات العملاء") With {
            .Name = "RibbonPageCRM"
        }
        ApplyCrmRibbonPageIcon()
        Dim crmGroup As New DevExpress.XtraBars.Ribbon.RibbonPageGroup("العملاء والفرص والمتابعات") With {
            .Name = "RibbonPageGroupCRM"
        }
        crmGroup.ItemLinks.Add(crmButton)
        crmGroup.ItemLinks.Add(crmDealsButton)
        crmGroup.ItemLinks.Add(crmCasesButton)
        crmGroup.ItemLinks.Add(crmCustomerFileButton)
        crmRibbonPage.Groups.Add(crmGroup)
        ' The CRM page is inserted at the archive page's index, so it appears just before that
        ' page.
        RibbonControl1.Pages.Insert(RibbonControl1.Pages.IndexOf(RibbonPageArchive), crmRibbonPage)

        AddHandler crmButton.ItemClick, Sub() SilaCrmDesktop.Open(Me)
        AddHandler crmDealsButton.ItemClick, Sub() SilaCrmDesktop.OpenDeals(Me)
        AddHandler crmCasesButton.ItemClick, Sub() SilaCrmDesktop.OpenCases(Me)
        AddHandler crmCustomerFileButton.ItemClick, Sub() OpenCrmCustomerFileFromRibbon()
    End Sub

    ''' <summary>
    ''' Returns silently when there is no licence, when the picker is cancelled, or when the chosen
    ''' party id is zero or negative. Any exception is shown in the error details dialog instead of
    ''' being thrown.
    ''' </summary>
    Private Sub OpenCrmCustomerFileFromRibbon()
        Try
            If Not SilaCrmDesktop.HasLicense() Then
                Return
            End If
            Using picker As New FrmCrmPickParty()
                If picker.ShowDialog(Me) <> DialogResult.OK OrElse picker.SelectedPartyId <= 0 Then
                    Return
                End If
                FrmCrmCustomerFile.OpenForParty(Me, picker.SelectedPartyId)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmMain.OpenCrmCustomerFileFromRibbon", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing until both the page and the CRM button exist. Once they do, the page image
    ''' mirrors the button's image at 18×18.
    ''' </summary>
    Private Sub ApplyCrmRibbonPageIcon()
        If crmRibbonPage IsNot Nothing AndAlso crmButton IsNot Nothing Then
            crmRibbonPage.ImageOptions.SvgImage = crmButton.ImageOptions.SvgImage
            crmRibbonPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        End If
    End Sub

    ''' <summary>
    ''' The indicator is shown only while a current archive recording exists. When there is none,
    ''' the timer turns itself off, and SyncRecordingStatusTimer turns it back on.
    ''' </summary>
    Private Sub ShowRecordingState(sender As Object, e As EventArgs) Handles RecordingStatusTimer.Tick
        Dim archiveAudio = FrmArchiveAudio.Current
        RecordingIndicator.Visible = archiveAudio IsNot Nothing
        If archiveAudio IsNot Nothing Then
            RecordingIndicator.Text = archiveAudio.IndicatorText & "  —  اضغط للعودة إلى التسجيل"
        ElseIf RecordingStatusTimer.Enabled Then
            RecordingStatusTimer.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on both activation and deactivation. It restarts the timer when a recording exists and
    ''' refreshes the indicator at once instead of waiting for the first tick.
    ''' </summary>
    Private Sub SyncRecordingStatusTimer(sender As Object, e As EventArgs) Handles Me.Activated, Me.Deactivate
        If Not RecordingStatusTimer.Enabled AndAlso FrmArchiveAudio.Current IsNot Nothing Then
            RecordingStatusTimer.Enabled = True
            ShowRecordingState(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Clicking the indicator restores the recording window and gives it focus.
    ''' </summary>
    Private Sub OpenCurrentRecording(sender As Object, e As EventArgs) Handles RecordingIndicator.Click
        Dim archiveAudio = FrmArchiveAudio.Current
        If archiveAudio IsNot Nothing Then
            archiveAudio.WindowState = FormWindowState.Normal
            archiveAudio.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Holds the outcome of one reminder round. NextSeconds stays at -1 until it is assigned.
    ''' </summary>
    Private NotInheritable Class ReminderRoundResult
        Public Property Delivered As List(Of VelratoReminderItem) = New List(Of VelratoReminderItem)
        Public Property Remaining As Integer
        Public Property NextSeconds As Integer = -1
        Public Property Sound As Boolean
        Public Property StoreOrdersActive As Boolean
    End Class

    ''' <summary>
    ''' Records where a ribbon command came from: its page, group, item and link, together with its
    ''' order and caption.
    ''' </summary>
    Private NotInheritable Class WorkspaceExpectedRibbonCommand
        Public Property SourcePage As DevExpress.XtraBars.Ribbon.RibbonPage
        Public Property SourceGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Public Property SourceItem As DevExpress.XtraBars.BarItem
        Public Property SourceLink As DevExpress.XtraBars.BarItemLink
        Public Property ItemOrder As Integer
        Public Property Caption As String
    End Class

    ''' <summary>
    ''' The mode argument is replaced by the resolver's result after the feature refresh, so the
    ''' resolved mode is the one applied. The method returns early if the form is being disposed or
    ''' a final exit has been requested.
    ''' </summary>
    Public Async Function ApplyAuthenticatedShellForLoginAsync(mode As SilaMainShellMode) As System.Threading.Tasks.Task
        Await VelratoPrivateFeatures.RefreshAsync()
        If IsDisposed OrElse Disposing OrElse VelratoStartupCoordinator.IsFinalExitRequested Then
            Return
        End If
        mode = VelratoMainShellModeResolver.Resolve()
        BeginWorkspaceLoginPresentation()
        ' The current presentation is captured so that later checks can tell whether a newer login
        ' has replaced it.
        Dim presentation = _workspaceStartupPresentation
        Try
            ApplyAuthenticatedShell(mode)
            If presentation Is Nothing OrElse Not UseSilaWorkspace Then
                Return
            End If
            ' Completion continues only while the same presentation is still current and the
            ' session cache key has not changed since this point.
            Dim sessionKey = VelratoSessionContext.Current.CacheKey
            Await presentation.CompleteAsync(
                _workspaceHomePreparation,
                Function(cancellation As System.Threading.CancellationToken) workspaceHome.SettlePresentationAsync(cancellation),
                Function() _workspaceStartupPresentation Is presentation AndAlso Object.Equals(VelratoSessionContext.Current.CacheKey, sessionKey))
        Finally
            ' The presentation is cancelled only if it is still the current one, so a newer
            ' login's presentation is never cancelled here.
            If _workspaceStartupPresentation Is presentation Then
                CancelWorkspaceLoginPresentation()
            End If
        End Try
    End Function

    End Class
