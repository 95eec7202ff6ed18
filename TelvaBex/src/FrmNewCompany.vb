' Builds the two-page new-company wizard and holds the state the creation code in the other
' partial file relies on. InitializeComponent creates every control, styles it through
' SilaStoreChrome helpers, places the company fields and the admin fields into two table grids,
' and then uses LabelAt to pick each caption label back out of its grid cell. The Steps tab
' control holds CompanyPage and AdminPage. Only Next is visible at first, which matches what
' SyncButtons shows for page 0.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmNewCompany
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Loaded once in InitializeComponent from the form's resources. ShowPasswordImage is the
    ''' starting image of ShowPasswordButton.
    ''' </summary>
    Private ShowPasswordImage As DevExpress.Utils.Svg.SvgImage
    ''' <summary>
    ''' ShowPasswordButton_Click puts this image on the button while the passwords are visible, and
    ''' puts ShowPasswordImage back when they are hidden again.
    ''' </summary>
    Private HidePasswordImage As DevExpress.Utils.Svg.SvgImage

    ''' <summary>
    ''' createconfig opens this connection string to create the COMPANY registry table.
    ''' </summary>
    Public str_connection_config As String
    ''' <summary>
    ''' Schema finalisation, provisioning, SaveNewCompanySystemType and ReadNewCompanyUserId all
    ''' connect through this string. The Finish handler also keeps it as the cleanup target once the
    ''' create-database step has passed.
    ''' </summary>
    Public str_connection_newdatabase As String

    ''' <summary>
    ''' Set True at the start of Finish, including during validation, and cleared in its Finally
    ''' block. While it is True, Esc and a second Finish are ignored.
    ''' </summary>
    Private _creatingCompany As Boolean
    ''' <summary>
    ''' Set only after insert_config returns and never cleared, so any later Finish just closes the
    ''' form.
    ''' </summary>
    Private _companyRegistered As Boolean
    ''' <summary>
    ''' Holds the last stage name the Finish handler reached, which is written as the Step= entry of
    ''' the startup log when creation fails.
    ''' </summary>
    Private _creationStep As String = "start"
    ''' <summary>
    ''' Starts False to match UseSystemPasswordChar being True on both password fields.
    ''' </summary>
    Private _passwordShown As Boolean

    Public Sub New()

        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only when disposing is True. The Nothing check
        ' covers InitializeComponent failing before the container was created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNewCompany))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Steps = New DevExpress.XtraTab.XtraTabControl()
        Me.CompanyPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AdminPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CompanyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.AdminGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CompanyGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.AdminGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.TXT_NAME = New DevExpress.XtraEditors.TextEdit()
        Me.TXT_DATABASE = New DevExpress.XtraEditors.TextEdit()
        Me.SystemType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.YearStartDate = New DevExpress.XtraEditors.DateEdit()
        Me.CmbTreeType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CompanyNote = New DevExpress.XtraEditors.LabelControl()
        Me.Txt_UserName = New DevExpress.XtraEditors.TextEdit()
        Me.TXT_PASS = New DevExpress.XtraEditors.TextEdit()
        Me.TxtPassConfirm = New DevExpress.XtraEditors.TextEdit()
        Me.ShowPasswordButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AdminNote = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.NextButton = New DevExpress.XtraEditors.SimpleButton()
        Me.FinishButton = New DevExpress.XtraEditors.SimpleButton()
        Me.BackButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Steps.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.TXT_NAME.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TXT_DATABASE.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SystemType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YearStartDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YearStartDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbTreeType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Txt_UserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TXT_PASS.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPassConfirm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "الشركات | إنشاء شركة جديدة")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "خطوتان: بيانات الشركة، ثم مدير النظام. لا يُنشأ شيء قبل «إنشاء الشركة».")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'Steps
        '
        Me.Steps.Name = "Steps"
        Me.Steps.Dock = System.Windows.Forms.DockStyle.Fill
        SilaStoreChrome.ConfigurePage(Me.CompanyPage, "CompanyPage", "1. بيانات الشركة", "TabCompanySvg", resources)
        SilaStoreChrome.ConfigurePage(Me.AdminPage, "AdminPage", "2. مدير النظام", "TabAdminSvg", resources)
        Me.Steps.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.CompanyPage, Me.AdminPage})
        Me.Steps.SelectedTabPage = Me.CompanyPage
        '
        'CompanyGroup
        '
        Dim companyRows As Integer() = New Integer() {34, 34, 34, 52}
        SilaStoreChrome.ConfigureGroup(Me.CompanyGroup, "CompanyGroup", "بيانات الشركة الجديدة", companyRows)
        '
        'CompanyGrid
        '
        SilaStoreChrome.ConfigurePairs(Me.CompanyGrid, "CompanyGrid", 2, 130, companyRows)
        '
        'TXT_NAME
        '
        SilaStoreChrome.ConfigureText(Me.TXT_NAME, "TXT_NAME", "", False, False)
        Me.TXT_NAME.TabIndex = 0
        Me.TXT_NAME.EnterMoveNextControl = True
        Me.TXT_NAME.Properties.NullValuePrompt = "اسم الشركة كما سيظهر في القائمة"
        Me.TXT_NAME.Properties.NullValuePromptShowForEmptyValue = True
        SilaStoreChrome.PlaceField(Me.CompanyGrid, "اسم الشركة :", Me.TXT_NAME, 0, 0, 1)
        Me.LabelCompanyName = LabelAt(Me.CompanyGrid, 0, 0, "LabelCompanyName")
        '
        'TXT_DATABASE
        '
        SilaStoreChrome.ConfigureText(Me.TXT_DATABASE, "TXT_DATABASE", "", True, False)
        Me.TXT_DATABASE.TabIndex = 1
        Me.TXT_DATABASE.EnterMoveNextControl = True
        Me.TXT_DATABASE.ToolTip = "اسم تقني لقاعدة بيانات الشركة على الخادم، ولا يتكرر."
        SilaStoreChrome.PlaceField(Me.CompanyGrid, "اسم قاعدة البيانات :", Me.TXT_DATABASE, 1, 0, 1)
        Me.LabelDatabaseName = LabelAt(Me.CompanyGrid, 1, 0, "LabelDatabaseName")
        '
        'SystemType
        '
        Me.SystemType.Name = "SystemType"
        Me.SystemType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SystemType.Properties.Items.AddRange(New Object() {"نظام تجاري", "نظام خدمي", "نظام صناعي", "نظام تجاري صناعي", "نظام محاسبي", "نظام مخازن ومستودعات", "نظام طبي", "نظام فندقي"})
        Me.SystemType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SystemType.SelectedIndex = 0
        Me.SystemType.TabIndex = 2
        Me.SystemType.EnterMoveNextControl = True
        Me.SystemType.Tag = "index"
        Me.SystemType.ToolTip = "نوع نشاط الشركة الجديدة"
        SilaStoreChrome.PlaceField(Me.CompanyGrid, "نوع النشاط :", Me.SystemType, 0, 1, 1)
        Me.LabelActivityType = LabelAt(Me.CompanyGrid, 0, 1, "LabelActivityType")
        '
        'YearStartDate
        '
        Me.YearStartDate.Name = "YearStartDate"
        Me.YearStartDate.EditValue = Nothing
        Me.YearStartDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.YearStartDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.YearStartDate.TabIndex = 3
        Me.YearStartDate.EnterMoveNextControl = True
        Me.YearStartDate.ToolTip = "تاريخ أول يوم في السنة المالية (انقر مرتين لإعادته إلى 1 يناير من السنة الحالية)"
        SilaStoreChrome.PlaceField(Me.CompanyGrid, "بداية العام المالي :", Me.YearStartDate, 1, 1, 1)
        Me.LabelFiscalStart = LabelAt(Me.CompanyGrid, 1, 1, "LabelFiscalStart")
        '
        'CmbTreeType
        '
        Me.CmbTreeType.Name = "CmbTreeType"
        Me.CmbTreeType.Enabled = False
        Me.CmbTreeType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbTreeType.Properties.Items.AddRange(New Object() {"بــــدون دليل حسابات", "دلـيل تجاري مصغر", "دلـيل حسابــات محاسبي"})
        Me.CmbTreeType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbTreeType.TabIndex = 4
        SilaStoreChrome.PlaceField(Me.CompanyGrid, "نوع دليل الحسابات :", Me.CmbTreeType, 0, 2, 1)
        Me.LabelChartType = LabelAt(Me.CompanyGrid, 0, 2, "LabelChartType")
        '
        'CompanyNote
        '
        SilaStoreChrome.ConfigureNote(Me.CompanyNote, "CompanyNote", "اسم قاعدة البيانات اسم تقني للقاعدة على الخادم، يُفضّل أن يكون بأحرف إنجليزية وبلا مسافات، ولا يتكرر؛ أما اسم الشركة فهو الذي يعرفه المستخدمون. نوع دليل الحسابات ثابت: دليل حسابات محاسبي كامل.")
        SilaStoreChrome.PlaceWide(Me.CompanyGrid, Me.CompanyNote, 3)
        Me.CompanyGroup.Controls.Add(Me.CompanyGrid)
        Me.CompanyPage.Controls.Add(Me.CompanyGroup)
        '
        'AdminGroup
        '
        Dim adminRows As Integer() = New Integer() {34, 34, 34, 52}
        SilaStoreChrome.ConfigureGroup(Me.AdminGroup, "AdminGroup", "مدير النظام: أول مستخدم يدخل به", adminRows)
        '
        'AdminGrid
        '
        SilaStoreChrome.ConfigurePairs(Me.AdminGrid, "AdminGrid", 2, 130, adminRows)
        '
        'Txt_UserName
        '
        SilaStoreChrome.ConfigureText(Me.Txt_UserName, "Txt_UserName", "", False, False)
        Me.Txt_UserName.TabIndex = 0
        Me.Txt_UserName.EnterMoveNextControl = True
        SilaStoreChrome.PlaceField(Me.AdminGrid, "اسم المستخدم :", Me.Txt_UserName, 0, 0, 1)
        Me.LabelUserName = LabelAt(Me.AdminGrid, 0, 0, "LabelUserName")
        '
        'TXT_PASS
        '
        SilaStoreChrome.ConfigureText(Me.TXT_PASS, "TXT_PASS", "", False, False)
        Me.TXT_PASS.Properties.UseSystemPasswordChar = True
        Me.TXT_PASS.TabIndex = 1
        Me.TXT_PASS.EnterMoveNextControl = True
        SilaStoreChrome.PlaceField(Me.AdminGrid, "كلمة المرور :", Me.TXT_PASS, 0, 1, 1)
        Me.LabelPassword = LabelAt(Me.AdminGrid, 0, 1, "LabelPassword")
        '
        'TxtPassConfirm
        '
        SilaStoreChrome.ConfigureText(Me.TxtPassConfirm, "TxtPassConfirm", "", False, False)
        Me.TxtPassConfirm.Properties.UseSystemPasswordChar = True
        Me.TxtPassConfirm.TabIndex = 2
        Me.TxtPassConfirm.EnterMoveNextControl = True
        Me.TxtPassConfirm.ToolTip = "أعد كتابة كلمة المرور نفسها للتأكد منها؛ لا تُحفظ في أي مكان."
        SilaStoreChrome.PlaceField(Me.AdminGrid, "تأكيد كلمة المرور :", Me.TxtPassConfirm, 1, 1, 1)
        Me.LabelPasswordConfirm = LabelAt(Me.AdminGrid, 1, 1, "LabelPasswordConfirm")
        '
        'ShowPasswordButton
        '
        ShowPasswordImage = SilaStoreChrome.LoadSvg(resources, "ShowPasswordSvg")
        HidePasswordImage = SilaStoreChrome.LoadSvg(resources, "HidePasswordSvg")
        Me.ShowPasswordButton.Name = "ShowPasswordButton"
        Me.ShowPasswordButton.AccessibleName = "إظهار كلمة المرور"
        Me.ShowPasswordButton.Text = "إظهار كلمة المرور"
        Me.ShowPasswordButton.ToolTip = "إظهار كلمتي المرور للتأكد منهما، وإخفاؤهما بالنقر مرة أخرى"
        Me.ShowPasswordButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowPasswordButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ShowPasswordButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ShowPasswordButton.ImageOptions.SvgImage = ShowPasswordImage
        Me.ShowPasswordButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ShowPasswordButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.ShowPasswordButton.TabIndex = 3
        Me.AdminGrid.Controls.Add(Me.ShowPasswordButton, 1, 2)
        '
        'AdminNote
        '
        SilaStoreChrome.ConfigureNote(Me.AdminNote, "AdminNote", "هذا المستخدم من مجموعة «الإدارة» بكل الصلاحيات، وتدخل به أول مرة إلى الشركة. تأكد من كلمة المرور بكتابتها مرتين؛ ويمكن تغييرها بعد الدخول.")
        SilaStoreChrome.PlaceWide(Me.AdminGrid, Me.AdminNote, 3)
        Me.AdminGroup.Controls.Add(Me.AdminGrid)
        Me.AdminPage.Controls.Add(Me.AdminGroup)
        Me.Body.Controls.Add(Me.Steps)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'NextButton
        '
        SilaStoreChrome.ConfigureCommand(Me.NextButton, "NextButton", "التالي", "الانتقال إلى خطوة مدير النظام", "NextSvg", resources, 130)
        '
        'FinishButton
        '
        SilaStoreChrome.ConfigureCommand(Me.FinishButton, "FinishButton", "إنشاء الشركة", "إنشاء قاعدة الشركة الجديدة وتسجيلها في قائمة الشركات", "FinishSvg", resources, 130)
        '
        'BackButton
        '
        SilaStoreChrome.ConfigureCommand(Me.BackButton, "BackButton", "رجوع", "العودة إلى خطوة بيانات الشركة", "BackSvg", resources, 130)
        Me.BackButton.Visible = False
        Me.FinishButton.Visible = False
        '
        'Commands
        '
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.NextButton, Me.FinishButton}, New System.Windows.Forms.Control() {Me.BackButton})
        '
        'FrmNewCompany
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmNewCompany", "إنشاء شركة جديدة", New System.Drawing.Size(760, 520), New System.Drawing.Size(700, 480))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.MaximizeBox = False
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Steps.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.TXT_NAME.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_DATABASE.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SystemType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YearStartDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YearStartDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbTreeType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Txt_UserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_PASS.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPassConfirm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private Shared Function LabelAt(ByVal table As System.Windows.Forms.TableLayoutPanel, ByVal pair As Integer, ByVal row As Integer, ByVal name As String) As DevExpress.XtraEditors.LabelControl
        ' Reads the label from column pair * 2 of the given row, so pair 1, row 1 reads column 2.
        ' Any other control type there makes DirectCast throw InvalidCastException. An empty cell
        ' gives Nothing, and setting label.Name then throws NullReferenceException.
        Dim label As DevExpress.XtraEditors.LabelControl = DirectCast(table.GetControlFromPosition(pair * 2, row), DevExpress.XtraEditors.LabelControl)
        label.Name = name
        Return label
    End Function

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on Steps_SelectedPageChanged, and those on the
    ''' buttons and YearStartDate below, attach to these controls.
    ''' </summary>
    Friend WithEvents Steps As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents CompanyPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AdminPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CompanyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents AdminGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CompanyGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AdminGrid As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' These label fields are never created with New. LabelAt takes them from the grids after
    ''' PlaceField, so each one is Nothing until its field has been placed.
    ''' </summary>
    Friend WithEvents LabelCompanyName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelDatabaseName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelActivityType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelFiscalStart As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelChartType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelUserName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelPasswordConfirm As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TXT_NAME As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TXT_DATABASE As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' Creation uses its index, not its text. Index 6, the seventh item added in
    ''' InitializeComponent, forces tree type 2 and runs medical setup.
    ''' </summary>
    Friend WithEvents SystemType As DevExpress.XtraEditors.ComboBoxEdit
    ''' <summary>
    ''' Starts as Nothing, so Finish rejects it until a date is entered or a double-click fills in 1
    ''' January.
    ''' </summary>
    Friend WithEvents YearStartDate As DevExpress.XtraEditors.DateEdit
    ''' <summary>
    ''' Starts disabled with no index set here. Finish sets index 2 for activity index 6 and rejects
    ''' a negative index.
    ''' </summary>
    Friend WithEvents CmbTreeType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CompanyNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Txt_UserName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TXT_PASS As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtPassConfirm As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ShowPasswordButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AdminNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Back and Finish start hidden, and SyncButtons changes these three buttons' visibility on
    ''' every page change.
    ''' </summary>
    Friend WithEvents NextButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FinishButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BackButton As DevExpress.XtraEditors.SimpleButton

End Class
