' Holds the control fields, run state and swappable dependencies of a DevExpress form that
' declares one tab control, three tab pages with table layouts, and a shared row of Back and Next
' buttons with a status line. Four step numbers, 0 to 3, index both the StepNames table and the
' _stepLines array, so the constants and both arrays must keep the same count. Outside work is
' reached through Friend delegate properties that default to real methods and can be reassigned
' before they are invoked. The constructor only builds the controls, and Dispose releases the
' designer's component container.
Imports ZaldaTor.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new control to a
    ''' field moves any Handles-bound handlers to it, so replace controls through these fields
    ''' rather than through local variables.
    ''' </summary>
    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblStep As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Steps As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageMain As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MainLayout As TableLayoutPanel
    Friend WithEvents LblOnline As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchChoice As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelDevice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CheckMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelInstaller As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InstallerFile As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BtnPrepare As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOffline As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SeedProgress As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents LabelSteps As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ResultMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LinkRow As TableLayoutPanel
    Friend WithEvents LabelMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AlwaysLocalToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ModeNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LinkAdvanced As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents LinkStop As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents LinkClean As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents PageAdvanced As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AdvancedLayout As TableLayoutPanel
    Friend WithEvents LabelServer As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelSignIn As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UseWindows As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SqlUser As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SqlPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBackupFile As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BackupFile As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelSecondPath As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SecondPath As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents AdvancedNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PageDone As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DoneLayout As TableLayoutPanel
    Friend WithEvents LblDone As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DoneInfo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblNextHead As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNext1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNext2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLine As DevExpress.XtraEditors.LabelControl

    Private Const Caption As String = "العمل دون اتصال"

    ' The guided flow's steps, in the order the dialog walks them.
    Friend Const StepDevice As Integer = 0
    Friend Const StepCopy As Integer = 1
    Friend Const StepServices As Integer = 2
    ''' <summary>
    ''' StepRegister is the highest step, and it must equal the upper bound of _stepLines and the
    ''' last index of StepNames.
    ''' </summary>
    Friend Const StepRegister As Integer = 3

    ''' <summary>
    ''' These start False and zero, because Visual Basic initializes fields to their type defaults.
    ''' </summary>
    Private _busy As Boolean
    Private _hold As Integer
    Private _runId As Integer

    Private _report As VelratoBranchMachineReport
    ''' <summary>
    ''' Nullable, so besides True and False it can hold Nothing, a third state that the code can
    ''' tell apart from both.
    ''' </summary>
    Private _serverSeeded As Boolean?

    Private _existingRow As VelratoBranchServerRow

    Private _online As Boolean
    Private _onBranchDatabase As Boolean
    Private _settingEngine As Boolean
    Private _engineTyped As Boolean

    ''' <summary>
    ''' Created with each form instance, so the list is empty but never Nothing when the form
    ''' starts.
    ''' </summary>
    Private _localEngines As New List(Of String)

    Private _profile As SilaBranchLocalProfile

    Private _modeLoading As Boolean

    Private _checkedServer As String = String.Empty

    Private _done As Boolean

    Private _finished As Boolean

    Private _running As Boolean

    ' One line per step, at the step's own number.
    ReadOnly _stepLines(3) As String

    ''' <summary>
    ''' The initializer runs once per form instance, so each form gets its own runner unless the
    ''' property is reassigned.
    ''' </summary>
    Friend Property ElevatedRunner As ISilaBranchElevatedRunner = New VelratoBranchServerMachine.RunAsRunner()
    Friend Property TestTargetDatabase As String = String.Empty
    Friend Property TestRegistryDatabase As String = String.Empty
    Friend Property TestWorkFolder As String = String.Empty
    Friend Property TestLoginName As String = String.Empty
    ''' <summary>
    ''' Each delegate below points at a concrete method by default, so assigning another delegate of
    ''' the same signature changes what the form calls without touching the calling code.
    ''' </summary>
    Friend Property MainDeviceInstaller As Func(Of Boolean, Integer) = AddressOf InstallMainDeviceService
    Friend Property ServiceStateReader As Func(Of VelratoServiceInstaller.ServiceState) = AddressOf VelratoServiceInstaller.QueryState
    Friend Property ServiceElevatedRunner As Func(Of String, String, Integer) = AddressOf RunServiceElevated
    ''' <summary>
    ''' A lambda, so My.Settings.IsMainServer is read on each call and a setting changed after the
    ''' form opens is still seen.
    ''' </summary>
    Friend Property MainDeviceMarkReader As Func(Of Boolean) = Function() My.Settings.IsMainServer
    Friend Property MainDeviceKeeper As Action = AddressOf KeepMainDeviceMark
    Friend Property BranchOnlyMarkReader As Func(Of Boolean) = AddressOf VelratoServicePaths.BranchOnlyMarked
    Friend Property MainDeviceReleaser As Func(Of Boolean) = AddressOf VelratoBranchMigration.ReleaseMainMarkOfBranchPc
    Friend Property ServiceIdentityGranter As Func(Of String, Boolean) = AddressOf VelratoBranchRemoteCopy.GrantServiceIdentity
    Friend Property ServiceReconfigurer As Func(Of Integer) = AddressOf ReconfigureService
    Friend Property CompanyLinkAdopter As Func(Of String, SilaBranchCompanyLinkResult) = AddressOf SilaBranchCompanyLink.TryAdopt
    Friend Property CompanyConnectionReader As Func(Of String) = AddressOf ReadCompanyConnection
    ''' <summary>
    ''' Unlike its neighbours, this holds a value, not a delegate, and it starts at Unknown until
    ''' something sets it.
    ''' </summary>
    Friend Property ExistingCopyVerdict As SilaBranchBinding.Verdict = SilaBranchBinding.Verdict.Unknown
    Friend Property OpenCompanyReader As Func(Of String) = AddressOf ReadOpenCompany
    Friend Property SessionBranchReader As Func(Of Long) = AddressOf ReadSessionBranch
    Friend Property RemoteCopyRunner As Func(Of String, SilaBranchLocalProfile, IProgress(Of String), System.Threading.CancellationToken, VelratoBranchRemoteCopyResult) = AddressOf VelratoBranchRemoteCopy.PullAndRefresh
    ''' <summary>
    ''' Also a lambda, so SilaCloudRuntime.IsOnline is read fresh on each invocation rather than
    ''' once at construction.
    ''' </summary>
    Friend Property CloudCompanyCheck As Func(Of Boolean) = Function() SilaCloudRuntime.IsOnline
    ''' <summary>
    ''' A lambda rather than AddressOf, so VelratoBranchRemoteCopy.CloudDeviceRegistrar is read on
    ''' every call and a later reassignment of it is still picked up.
    ''' </summary>
    Friend Property CloudDeviceRegistrar As Func(Of String, Long, System.Threading.CancellationToken, VelratoBranchCloudDeviceData) = Function(database, branchId, token) VelratoBranchRemoteCopy.CloudDeviceRegistrar.Invoke(database, branchId, token)
    Friend Property CloudDeviceRemover As Func(Of String, Boolean) = AddressOf VelratoBranchRemoteCopy.RemoveCloudDevice
    Friend Property ProfileLoader As Func(Of String, SilaBranchLocalProfile) = AddressOf VelratoBranchProfileStore.TryLoad
    Friend Property ProfileSaver As Action(Of SilaBranchLocalProfile, String) = AddressOf VelratoBranchProfileStore.Save
    Friend Property ProfileRemover As Action(Of String) = AddressOf VelratoBranchProfileStore.Remove
    Friend Property ModeWriter As Func(Of String, Boolean, Boolean) = AddressOf VelratoBranchProfileStore.SetAlwaysLocal
    Friend Property RegistryWriter As Action(Of String, VelratoBranchLocalCopyEntry) = AddressOf VelratoBranchLocalCopyRegistry.Register
    Friend Property RegistryRemover As Func(Of String, Integer, Integer) = AddressOf VelratoBranchLocalCopyRegistry.Unregister

    Private _modeSaving As Boolean

    ''' <summary>
    ''' Always yields the same three columns (bigint BranchID, nvarchar name, int IsMain) whatever
    ''' the schema is. If dbo.TblBranch is missing, WHERE 1=0 returns an empty set of that shape. If
    ''' IsMainBranch is missing, every row gets IsMain 0. Otherwise IsMain is 1 only for a nonzero
    ''' value, so a NULL becomes 0 and a 5 becomes 1. The column queries go through sp_executesql so
    ''' they compile only on the branch that runs, and a missing column does not fail the whole
    ''' batch. Rows whose Del is nonzero are dropped, a NULL Del counts as 0, and rows are ordered
    ''' by BranchID.
    ''' </summary>
    Private Const BranchesSql As String = "IF OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL SELECT CONVERT(bigint,0) BranchID,CONVERT(nvarchar(200),N'') BranchName,CONVERT(int,0) IsMain WHERE 1=0 ELSE IF COL_LENGTH(N'dbo.TblBranch',N'IsMainBranch') IS NULL EXEC sys.sp_executesql N'SELECT CONVERT(bigint,BranchID),CONVERT(nvarchar(200),BranchName),CONVERT(int,0) FROM dbo.TblBranch WHERE ISNULL(Del,0)=0 ORDER BY BranchID' ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,BranchID),CONVERT(nvarchar(200),BranchName),CONVERT(int,CASE WHEN ISNULL(IsMainBranch,0)<>0 THEN 1 ELSE 0 END) FROM dbo.TblBranch WHERE ISNULL(Del,0)=0 ORDER BY BranchID'"

    ''' <summary>
    ''' Four names, one per step constant, read by step number, so entry 0 belongs to StepDevice and
    ''' entry 3 to StepRegister.
    ''' </summary>
    Private Shared ReadOnly StepNames As String() = New String() {"الجهاز", "النسخة الأولى من الشركة", "خدمات سيلا", "التسجيل في الشركة"}

    ''' <summary>
    ''' The WithEvents fields stay Nothing until InitializeComponent assigns them, so no control is
    ''' touched before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if releasing the component
        ' container throws.
        Try
            ' components is Nothing when the designer created no container-owned components, hence
            ' the guard, and only a disposing call releases managed parts.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
