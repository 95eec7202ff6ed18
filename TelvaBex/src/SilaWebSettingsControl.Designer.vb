Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SilaWebSettingsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents SimpleView As Windows.Forms.Panel
    Friend WithEvents RightColumn As Windows.Forms.Panel
    Friend WithEvents EventsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EventsMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents EventsMenu As Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyEventsItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents EventsTimer As Windows.Forms.Timer
    Friend WithEvents RunGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RunLayout As Windows.Forms.TableLayoutPanel
    Friend WithEvents RunBody As Windows.Forms.Panel
    Friend WithEvents RunGap As Windows.Forms.Panel
    Friend WithEvents StateValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LinkValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StepsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LinkQr As DevExpress.XtraEditors.BarCodeControl
    Friend WithEvents UsersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UsersGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents UsersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColUserNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColWebEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPasswordNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents WebEnabledCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents ColAiEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AiEnabledCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents SeatsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AdvancedView As Windows.Forms.Panel
    Friend WithEvents ServiceGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ServiceLayout As Windows.Forms.TableLayoutPanel
    Friend WithEvents EnabledEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PublicPriceEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PollEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents ShareLinksEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ShareDaysEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents ShareRelayEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ShareRelayNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DictationEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ServiceNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalServerGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LocalServerLayout As Windows.Forms.TableLayoutPanel
    Friend WithEvents LocalStateValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalMainDeviceValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalVersionValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalUrlValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SecureLinkGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SecureLinkLayout As Windows.Forms.TableLayoutPanel
    Friend WithEvents SlugEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SecureUrlValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SecureStateValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SecureNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As Windows.Forms.TableLayoutPanel
    Friend WithEvents RunButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelRunButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LocalCopyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LocalOpenButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SyncCenterButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AdvancedButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents LocalCommands As Windows.Forms.TableLayoutPanel
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SecureLinkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RenewButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TunnelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LocalStartButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LocalStopButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LocalSetupButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusButton As DevExpress.XtraEditors.SimpleButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(SilaWebSettingsControl))
        Me.components = New System.ComponentModel.Container()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SimpleView = New System.Windows.Forms.Panel()
        Me.RightColumn = New System.Windows.Forms.Panel()
        Me.EventsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.EventsMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.EventsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyEventsItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EventsTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RunGroup = New DevExpress.XtraEditors.GroupControl()
        Me.RunLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.RunBody = New System.Windows.Forms.Panel()
        Me.RunGap = New System.Windows.Forms.Panel()
        Me.StateValue = New DevExpress.XtraEditors.LabelControl()
        Me.LinkValue = New DevExpress.XtraEditors.LabelControl()
        Me.StepsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LinkQr = New DevExpress.XtraEditors.BarCodeControl()
        Me.UsersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.UsersGrid = New DevExpress.XtraGrid.GridControl()
        Me.UsersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColUserNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColWebEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAiEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPasswordNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.WebEnabledCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.AiEnabledCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.SeatsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AdvancedView = New System.Windows.Forms.Panel()
        Me.ServiceGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ServiceLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.EnabledEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.PublicPriceEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.PollEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.ShareLinksEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.ShareDaysEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.ShareRelayEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.ShareRelayNote = New DevExpress.XtraEditors.LabelControl()
        Me.DictationEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ServiceNote = New DevExpress.XtraEditors.LabelControl()
        Me.LocalServerGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LocalServerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LocalStateValue = New DevExpress.XtraEditors.LabelControl()
        Me.LocalMainDeviceValue = New DevExpress.XtraEditors.LabelControl()
        Me.LocalVersionValue = New DevExpress.XtraEditors.LabelControl()
        Me.LocalUrlValue = New DevExpress.XtraEditors.LabelControl()
        Me.LocalNote = New DevExpress.XtraEditors.LabelControl()
        Me.SecureLinkGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SecureLinkLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SlugEditor = New DevExpress.XtraEditors.TextEdit()
        Me.SecureUrlValue = New DevExpress.XtraEditors.LabelControl()
        Me.SecureStateValue = New DevExpress.XtraEditors.LabelControl()
        Me.SecureNote = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.RunButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelRunButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LocalCopyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LocalOpenButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SyncCenterButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AdvancedButton = New DevExpress.XtraEditors.CheckButton()
        Me.LocalCommands = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SecureLinkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RenewButton = New DevExpress.XtraEditors.SimpleButton()
        Me.TunnelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LocalStartButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LocalStopButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LocalSetupButton = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'SilaWebSettingsControl
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Name = "SilaWebSettingsControl"
        Me.Size = New System.Drawing.Size(900, 560)
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        '
        'SimpleView
        '
        Me.SimpleView.Name = "SimpleView"
        Me.SimpleView.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'RightColumn
        '
        Me.RightColumn.Name = "RightColumn"
        Me.RightColumn.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightColumn.Width = 340
        '
        'RunGroup
        '
        ConfigureGroup(Me.RunGroup, "RunGroup", "سيلا ويب لهذه الشركة")
        Me.RunGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.RunGroup.Height = 240
        '
        'EventsGroup
        '
        ConfigureGroup(Me.EventsGroup, "EventsGroup", "آخر الأحداث")
        Me.EventsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'EventsMemo
        '
        Me.EventsMemo.Name = "EventsMemo"
        Me.EventsMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventsMemo.Properties.ReadOnly = True
        Me.EventsMemo.Properties.WordWrap = True
        Me.EventsMemo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.EventsMemo.Properties.NullValuePrompt = "تظهر هنا خطوات سيلا ويب وما يعيده سيلا تلقائيًا في الخلفية."
        Me.EventsMemo.Properties.NullValuePromptShowForEmptyValue = True
        Me.EventsMemo.TabStop = False
        Me.EventsMemo.ContextMenuStrip = Me.EventsMenu
        '
        'CopyEventsItem
        '
        Me.CopyEventsItem.Name = "CopyEventsItem"
        Me.CopyEventsItem.Text = "نسخ السجل"
        '
        'EventsMenu
        '
        Me.EventsMenu.Name = "EventsMenu"
        Me.EventsMenu.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.EventsMenu.Items.Add(Me.CopyEventsItem)
        '
        'EventsTimer
        '
        Me.EventsTimer.Interval = 5000
        '
        'EventsGroup.Controls
        '
        Me.EventsGroup.Controls.Add(Me.EventsMemo)
        '
        'RightColumn.Controls
        '
        Me.RightColumn.Controls.Add(Me.EventsGroup)
        Me.RightColumn.Controls.Add(Me.RunGroup)
        '
        'RunGap
        '
        Me.RunGap.Name = "RunGap"
        Me.RunGap.Dock = System.Windows.Forms.DockStyle.Right
        Me.RunGap.Width = 6
        '
        'RunLayout
        '
        Me.RunLayout.Name = "RunLayout"
        Me.RunLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RunLayout.ColumnCount = 2
        Me.RunLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.RunLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RunLayout.RowCount = 3
        Me.RunLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.RunLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.RunLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RunLayout.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        '
        'RunLayout -> الحالة و الرابط
        '
        AddValueRow(Me.RunLayout, 0, "الحالة :", Me.StateValue, "StateValue")
        Me.StateValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.StateValue.Appearance.Options.UseFont = True
        AddValueRow(Me.RunLayout, 1, "الرابط :", Me.LinkValue, "LinkValue")
        Me.LinkValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LinkValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        '
        'RunBody
        '
        Me.RunBody.Name = "RunBody"
        Me.RunBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RunBody.Margin = New System.Windows.Forms.Padding(3, 6, 3, 2)
        Me.RunLayout.Controls.Add(Me.RunBody, 0, 2)
        Me.RunLayout.SetColumnSpan(Me.RunBody, 2)
        '
        'StepsLabel
        '
        Me.StepsLabel.Name = "StepsLabel"
        Me.StepsLabel.Text = ""
        Me.StepsLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StepsLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StepsLabel.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.StepsLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StepsLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        '
        'LinkQr
        '
        Dim runQr As DevExpress.XtraPrinting.BarCode.QRCodeGenerator = New DevExpress.XtraPrinting.BarCode.QRCodeGenerator()
        runQr.CompactionMode = DevExpress.XtraPrinting.BarCode.QRCodeCompactionMode.Byte
        runQr.ErrorCorrectionLevel = DevExpress.XtraPrinting.BarCode.QRCodeErrorCorrectionLevel.H
        runQr.Version = DevExpress.XtraPrinting.BarCode.QRCodeVersion.AutoVersion
        Me.LinkQr.Name = "LinkQr"
        Me.LinkQr.Symbology = runQr
        Me.LinkQr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LinkQr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkQr.Padding = New System.Windows.Forms.Padding(6)
        Me.LinkQr.AutoModule = True
        Me.LinkQr.ShowText = False
        Me.LinkQr.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.LinkQr.HorizontalAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LinkQr.VerticalAlignment = DevExpress.Utils.VertAlignment.Top
        Me.LinkQr.Text = ""
        Me.LinkQr.Visible = False
        '
        'RunBody.Controls
        '
        Me.RunBody.Controls.Add(Me.LinkQr)
        Me.RunBody.Controls.Add(Me.StepsLabel)
        '
        'RunGroup.Controls
        '
        Me.RunGroup.Controls.Add(Me.RunLayout)
        '
        'UsersGroup
        '
        ConfigureGroup(Me.UsersGroup, "UsersGroup", "من يدخل من الويب (بنفس اسمه وكلمة مروره وصلاحياته في سيلا)")
        Me.UsersGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'UsersGrid
        '
        Me.UsersGrid.Name = "UsersGrid"
        Me.UsersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsersGrid.MainView = Me.UsersView
        Me.UsersGrid.RepositoryItems.Add(Me.WebEnabledCheck)
        Me.UsersGrid.RepositoryItems.Add(Me.AiEnabledCheck)
        Me.UsersGrid.ViewCollection.Add(Me.UsersView)
        '
        'UsersView
        '
        Me.UsersView.Name = "UsersView"
        Me.UsersView.GridControl = Me.UsersGrid
        Me.UsersView.OptionsView.ShowGroupPanel = False
        Me.UsersView.OptionsView.ShowIndicator = False
        Me.UsersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.UsersView.OptionsCustomization.AllowGroup = False
        Me.UsersView.OptionsView.ColumnAutoWidth = True
        '
        'ColUserNo / ColUserName / ColWebEnabled / ColAiEnabled / ColPasswordNote
        '
        ConfigureColumn(Me.ColUserNo, "ColUserNo", "UserNo", "الرقم", 0, 70)
        ConfigureColumn(Me.ColUserName, "ColUserName", "UserName", "المستخدم", 1, 180)
        ConfigureColumn(Me.ColWebEnabled, "ColWebEnabled", "WebEnabled", "سيلا ويب", 2, 110)
        ConfigureColumn(Me.ColAiEnabled, "ColAiEnabled", "AiEnabled", "سيلا AI", 3, 110)
        ConfigureColumn(Me.ColPasswordNote, "ColPasswordNote", "PasswordNote", "ملاحظة", 4, 300)
        Me.ColWebEnabled.ColumnEdit = Me.WebEnabledCheck
        Me.ColAiEnabled.ColumnEdit = Me.AiEnabledCheck
        Me.ColUserNo.OptionsColumn.AllowEdit = False
        Me.ColUserName.OptionsColumn.AllowEdit = False
        Me.ColPasswordNote.OptionsColumn.AllowEdit = False
        Me.UsersView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColUserNo, Me.ColUserName, Me.ColWebEnabled, Me.ColAiEnabled, Me.ColPasswordNote})
        CenterGrid(Me.UsersView)
        '
        'WebEnabledCheck / AiEnabledCheck
        '
        Me.WebEnabledCheck.Name = "WebEnabledCheck"
        Me.AiEnabledCheck.Name = "AiEnabledCheck"
        '
        'SeatsLabel
        '
        Me.SeatsLabel.Name = "SeatsLabel"
        Me.SeatsLabel.Text = ""
        Me.SeatsLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeatsLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SeatsLabel.Size = New Drawing.Size(560, 56)
        Me.SeatsLabel.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.SeatsLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SeatsLabel.Appearance.Options.UseFont = True
        Me.SeatsLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SeatsLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'UsersGroup.Controls
        '
        Me.UsersGroup.Controls.Add(Me.UsersGrid)
        Me.UsersGroup.Controls.Add(Me.SeatsLabel)
        '
        'SimpleView.Controls
        '
        Me.SimpleView.Controls.Add(Me.UsersGroup)
        Me.SimpleView.Controls.Add(Me.RunGap)
        Me.SimpleView.Controls.Add(Me.RightColumn)
        '
        'AdvancedView
        '
        Me.AdvancedView.Name = "AdvancedView"
        Me.AdvancedView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvancedView.AutoScroll = True
        Me.AdvancedView.Visible = False
        '
        'ServiceGroup
        '
        ConfigureGroup(Me.ServiceGroup, "ServiceGroup", "الإعدادات")
        Me.ServiceGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ServiceGroup.Height = 484
        '
        'ServiceLayout
        '
        Me.ServiceLayout.Name = "ServiceLayout"
        Me.ServiceLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceLayout.ColumnCount = 3
        Me.ServiceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.ServiceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 420.0!))
        Me.ServiceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ServiceLayout.RowCount = 10
        For Each rowHeight As Single In {38.0!, 36.0!, 38.0!, 38.0!, 36.0!, 38.0!, 44.0!, 36.0!, 130.0!}
            Me.ServiceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, rowHeight))
        Next
        Me.ServiceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ServiceLayout.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        '
        'EnabledEditor
        '
        Me.EnabledEditor.Name = "EnabledEditor"
        Me.EnabledEditor.Properties.Caption = "سيلا ويب يعمل لهذه الشركة (إطفاؤه يوقف الدخول من الويب وترحيل طلباته)"
        Me.EnabledEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnabledEditor.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.EnabledEditor.Properties.Appearance.Options.UseFont = True
        Me.ServiceLayout.Controls.Add(Me.EnabledEditor, 0, 0)
        Me.ServiceLayout.SetColumnSpan(Me.EnabledEditor, 3)
        '
        'PollEditor
        '
        Me.PollEditor.Name = "PollEditor"
        Me.PollEditor.Properties.Buttons.Clear()
        Me.PollEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinUp))
        Me.PollEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinDown))
        Me.PollEditor.Properties.MinValue = 1D
        Me.PollEditor.Properties.MaxValue = 30D
        Me.PollEditor.Properties.IsFloatValue = False
        Me.PollEditor.EditValue = 3D
        AddRow(Me.ServiceLayout, 1, "فحص الطلبات كل (ثانية) :", Me.PollEditor)
        '
        'PublicPriceEditor
        '
        Me.PublicPriceEditor.Name = "PublicPriceEditor"
        Me.PublicPriceEditor.Properties.Caption = "كاشف الأسعار العام بلا دخول: يعرض لأي زائر يفتح عنوان الشركة السعر الأول واسم الصنف ووحدته فقط"
        Me.PublicPriceEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceLayout.Controls.Add(Me.PublicPriceEditor, 0, 2)
        Me.ServiceLayout.SetColumnSpan(Me.PublicPriceEditor, 3)
        '
        'ShareLinksEditor
        '
        Me.ShareLinksEditor.Name = "ShareLinksEditor"
        Me.ShareLinksEditor.Properties.Caption = "الروابط العامة للمستندات: يرسل الموظف للعميل رابطًا يفتح الفاتورة أو الإيصال أو الكشف بلا دخول"
        Me.ShareLinksEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceLayout.Controls.Add(Me.ShareLinksEditor, 0, 3)
        Me.ServiceLayout.SetColumnSpan(Me.ShareLinksEditor, 3)
        '
        'ShareDaysEditor
        '
        Me.ShareDaysEditor.Name = "ShareDaysEditor"
        Me.ShareDaysEditor.Properties.Buttons.Clear()
        Me.ShareDaysEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinUp))
        Me.ShareDaysEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinDown))
        Me.ShareDaysEditor.Properties.MinValue = 1D
        Me.ShareDaysEditor.Properties.MaxValue = 30D
        Me.ShareDaysEditor.Properties.IsFloatValue = False
        Me.ShareDaysEditor.EditValue = 10D
        AddRow(Me.ServiceLayout, 4, "صلاحية الرابط (يوم) :", Me.ShareDaysEditor)
        '
        'ShareRelayEditor
        '
        Me.ShareRelayEditor.Name = "ShareRelayEditor"
        Me.ShareRelayEditor.Properties.Caption = "روابط العملاء من السحابة: يفتح العميل الرابط من أي مكان"
        Me.ShareRelayEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceLayout.Controls.Add(Me.ShareRelayEditor, 0, 5)
        Me.ServiceLayout.SetColumnSpan(Me.ShareRelayEditor, 3)
        '
        'ShareRelayNote
        '
        Me.ShareRelayNote.Name = "ShareRelayNote"
        Me.ShareRelayNote.Text = "تُحفظ نسخة من المستند (البيانات وملف PDF والشعار) على سحابة سيلا طوال مدة الرابط ثم تُحذف تلقائيًا. المدة 10 أيام افتراضيًا و30 يومًا على الأكثر"
        Me.ShareRelayNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShareRelayNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ShareRelayNote.Padding = New System.Windows.Forms.Padding(0, 0, 22, 0)
        Me.ShareRelayNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ShareRelayNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.ServiceLayout.Controls.Add(Me.ShareRelayNote, 0, 6)
        Me.ServiceLayout.SetColumnSpan(Me.ShareRelayNote, 3)
        '
        'DictationEditor
        '
        Me.DictationEditor.Name = "DictationEditor"
        Me.DictationEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DictationEditor.Properties.Items.AddRange(New Object() {"تلقائي (سحابة سيلا إن توفرت وإلا هذا الجهاز)", "سحابة سيلا", "هذا الجهاز الرئيسي"})
        Me.DictationEditor.SelectedIndex = 0
        AddRow(Me.ServiceLayout, 7, "محرك الإملاء الصوتي :", Me.DictationEditor)
        '
        'ServiceNote
        '
        Me.ServiceNote.Name = "ServiceNote"
        Me.ServiceNote.Text =
            "يعمل كل مستخدم من الويب بدفاتره وخزنته ومخزنه في صلاحيات سيلا، فلا توجد دفاتر خاصة بالويب. إن أردت للويب دفاتر مختلفة فافتح للموظف مستخدمًا آخر (مثل «أحمد ويب») وأعطه دفاتره وصلاحياته." & vbCrLf &
            "تُرحَّل المستندات على الجهاز الرئيسي، فأبقِ سيلا أو «خدمات سيلا» يعمل عليه. المرتجع والمشتريات والقيود تُحفظ معلّقة ويعتمدها المسؤول من شاشتها." & vbCrLf &
            "كاشف الأسعار يراه كل من يصل لعنوان الشركة دون اسم مستخدم، فلا تفعّله إلا إن كانت أسعارك الأولى معلنة للزبائن." & vbCrLf &
            "الرابط العام يفتحه كل من يصله الرابط حتى تنتهي مدته؛ يلغيه الموظف من «الروابط العامة» في الويب، وإطفاء الخيار يوقف كل الروابط فورًا."
        Me.ServiceNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ServiceNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ServiceNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ServiceLayout.Controls.Add(Me.ServiceNote, 0, 8)
        Me.ServiceLayout.SetColumnSpan(Me.ServiceNote, 3)
        '
        'ServiceGroup.Controls
        '
        Me.ServiceGroup.Controls.Add(Me.ServiceLayout)
        '
        'LocalServerGroup
        '
        ConfigureGroup(Me.LocalServerGroup, "LocalServerGroup", "خادم سيلا ويب على هذا الجهاز")
        Me.LocalServerGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.LocalServerGroup.Height = 250
        '
        'LocalServerLayout
        '
        Me.LocalServerLayout.Name = "LocalServerLayout"
        Me.LocalServerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LocalServerLayout.ColumnCount = 3
        Me.LocalServerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.LocalServerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 420.0!))
        Me.LocalServerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LocalServerLayout.RowCount = 6
        For Each rowHeight As Single In {34.0!, 34.0!, 34.0!, 34.0!, 64.0!}
            Me.LocalServerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, rowHeight))
        Next
        Me.LocalServerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LocalServerLayout.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        '
        'LocalServerLayout rows
        '
        AddValueRow(Me.LocalServerLayout, 0, "الحالة :", Me.LocalStateValue, "LocalStateValue")
        Me.LocalStateValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.LocalStateValue.Appearance.Options.UseFont = True
        AddValueRow(Me.LocalServerLayout, 1, "الجهاز الرئيسي :", Me.LocalMainDeviceValue, "LocalMainDeviceValue")
        AddValueRow(Me.LocalServerLayout, 2, "الإصدار :", Me.LocalVersionValue, "LocalVersionValue")
        AddValueRow(Me.LocalServerLayout, 3, "الرابط على الشبكة :", Me.LocalUrlValue, "LocalUrlValue")
        Me.LocalUrlValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LocalUrlValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        '
        'LocalNote
        '
        Me.LocalNote.Name = "LocalNote"
        Me.LocalNote.Text = "على الشبكة الداخلية يعمل من الهاتف كل شيء عدا كاميرا الباركود وزر «ثبّت التطبيق»، فهما يحتاجان الرابط الآمن (https). خادم واحد يخدم شركة واحدة؛ «إعادة الربط» ينقله إلى هذه الشركة."
        Me.LocalNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LocalNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LocalNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LocalNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LocalServerLayout.Controls.Add(Me.LocalNote, 0, 4)
        Me.LocalServerLayout.SetColumnSpan(Me.LocalNote, 3)
        '
        'LocalServerGroup.Controls
        '
        Me.LocalServerGroup.Controls.Add(Me.LocalServerLayout)
        '
        'SecureLinkGroup
        '
        ConfigureGroup(Me.SecureLinkGroup, "SecureLinkGroup", "الرابط الآمن للهواتف (https)")
        Me.SecureLinkGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.SecureLinkGroup.Height = 260
        '
        'SecureLinkLayout
        '
        Me.SecureLinkLayout.Name = "SecureLinkLayout"
        Me.SecureLinkLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecureLinkLayout.ColumnCount = 3
        Me.SecureLinkLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.SecureLinkLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 420.0!))
        Me.SecureLinkLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SecureLinkLayout.RowCount = 6
        For Each rowHeight As Single In {34.0!, 34.0!, 34.0!, 45.0!, 64.0!}
            Me.SecureLinkLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, rowHeight))
        Next
        Me.SecureLinkLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SecureLinkLayout.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        '
        'SecureLinkLayout rows
        '
        Me.SlugEditor.Name = "SlugEditor"
        Me.SlugEditor.Properties.NullValuePrompt = "alnoor"
        Me.SlugEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.SlugEditor.Properties.MaxLength = 30
        Me.SlugEditor.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SlugEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SlugEditor.ToolTip = "يختاره سيلا تلقائيًا من اسم الشركة. لتغييره: حروف لاتينية صغيرة وأرقام وشرطة في الوسط، من 3 إلى 30 رمزًا، ثم «تغيير الاسم»"
        AddEditorRow(Me.SecureLinkLayout, 0, "اسم الرابط :", Me.SlugEditor)
        AddValueRow(Me.SecureLinkLayout, 1, "الرابط الآمن :", Me.SecureUrlValue, "SecureUrlValue")
        Me.SecureUrlValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SecureUrlValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        AddValueRow(Me.SecureLinkLayout, 2, "الشهادة :", Me.SecureStateValue, "SecureStateValue")
        Me.SecureStateValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SecureStateValue.Appearance.Options.UseFont = True
        ConfigureCommand(Me.TunnelButton, "TunnelButton", "الرابط الموحد", "تفعيل رابط سيلا ويب الموحد داخل الشركة وخارجها: رابط واحد يفتح من أي مكان، ولا ينتظر شهادة الرابط الداخلي؛ يطلب ويندوز إذن المسؤول مرة واحدة", "TunnelSvg", resources, 124)
        Me.SecureLinkLayout.Controls.Add(Me.TunnelButton, 1, 3)
        '
        'SecureNote
        '
        Me.SecureNote.Name = "SecureNote"
        Me.SecureNote.Text = "رابط ثابت باسم شركتك يفتح بـ https على الهواتف، فتعمل الكاميرا الحية وزر «ثبّت التطبيق» والإملاء. يحتاج الهاتف إلى الإنترنت ليعرف الاسم، ثم يتصل بالخادم داخل الشبكة. الشهادة تُجدَّد تلقائيًا على الجهاز الرئيسي."
        Me.SecureNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecureNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SecureNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SecureNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SecureLinkLayout.Controls.Add(Me.SecureNote, 0, 4)
        Me.SecureLinkLayout.SetColumnSpan(Me.SecureNote, 3)
        '
        'SecureLinkGroup.Controls
        '
        Me.SecureLinkGroup.Controls.Add(Me.SecureLinkLayout)
        '
        'AdvancedView.Controls
        '
        Me.AdvancedView.Controls.Add(Me.SecureLinkGroup)
        Me.AdvancedView.Controls.Add(Me.LocalServerGroup)
        Me.AdvancedView.Controls.Add(Me.ServiceGroup)
        '
        'Body.Controls
        '
        Me.Body.Controls.Add(Me.SimpleView)
        Me.Body.Controls.Add(Me.AdvancedView)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Text = ""
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Size = New Drawing.Size(900, 32)
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.ColumnCount = 8
        For columnIndex As Integer = 0 To 6
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'RunButton
        '
        ConfigureCommand(Me.RunButton, "RunButton", "تشغيل سيلا ويب", "تشغيل سيلا ويب لهذه الشركة بضغطة واحدة: يجهّز قاعدة البيانات ويفعّلها، وعلى الجهاز الرئيسي ينزّل الخادم ويثبّته ويربطه ويجهّز الرابط الآمن", "RunSvg", resources, 150)
        ConfigureCommand(Me.CancelRunButton, "CancelRunButton", "إلغاء", "إيقاف التشغيل الجاري بعد الخطوة الحالية (خطوة إذن المسؤول لا تُلغى بعد الموافقة)", "CancelSvg", resources, 150)
        Me.CancelRunButton.Visible = False
        ConfigureCommand(Me.LocalCopyButton, "LocalCopyButton", "نسخ الرابط", "نسخ رابط سيلا ويب لإرساله للموظفين", "CopyLinkSvg", resources, 150)
        ConfigureCommand(Me.LocalOpenButton, "LocalOpenButton", "فتح الرابط", "فتح رابط سيلا ويب في المتصفح", "OpenLinkSvg", resources, 150)
        ConfigureCommand(Me.RefreshButton, "RefreshButton", "تحديث", "إعادة قراءة الحالة والمستخدمين", "RefreshSvg", resources, 150)
        ConfigureCommand(Me.SyncCenterButton, "SyncCenterButton", "مركز المزامنة", "كل طلبات الويب والهاتف والعمل بلا اتصال: الحالة ونص الخطأ، وإعادة المحاولة والإلغاء والتعديل والإعادة", "SyncCenterSvg", resources, 150)
        Me.SyncCenterButton.Visible = False
        ConfigureCommand(Me.AdvancedButton, "AdvancedButton", "خيارات متقدمة", "الإعدادات، وخادم سيلا ويب على هذا الجهاز، واسم الرابط الآمن وتجديده", "AdvancedSvg", resources, 150)
        Me.Commands.Controls.Add(Me.RunButton, 0, 0)
        Me.Commands.Controls.Add(Me.CancelRunButton, 1, 0)
        Me.Commands.Controls.Add(Me.LocalCopyButton, 2, 0)
        Me.Commands.Controls.Add(Me.LocalOpenButton, 3, 0)
        Me.Commands.Controls.Add(Me.RefreshButton, 4, 0)
        Me.Commands.Controls.Add(Me.SyncCenterButton, 5, 0)
        Me.Commands.Controls.Add(Me.AdvancedButton, 6, 0)
        '
        'LocalCommands
        '
        Me.LocalCommands.Name = "LocalCommands"
        Me.LocalCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LocalCommands.Height = 49
        Me.LocalCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.LocalCommands.RowCount = 1
        Me.LocalCommands.ColumnCount = 8
        For columnIndex As Integer = 0 To 6
            Me.LocalCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.LocalCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LocalCommands.Visible = False
        '
        'SaveButton
        '
        ConfigureCommand(Me.SaveButton, "SaveButton", "حفظ", "حفظ الإعدادات أعلاه", "SaveSvg", resources, 124)
        ConfigureCommand(Me.SecureLinkButton, "SecureLinkButton", "تغيير الاسم", "تسجيل الرابط الآمن باسم الرابط المكتوب أعلاه بدل الاسم الذي اختاره سيلا (يطلب صلاحية المسؤول على الجهاز الرئيسي)", "SecureLinkSvg", resources, 124)
        ConfigureCommand(Me.RenewButton, "RenewButton", "تجديد الشهادة", "تجديد شهادة الرابط الآمن الآن (تُجدَّد تلقائيًا قبل انتهائها بثلاثين يومًا)", "RenewSvg", resources, 124)
        ConfigureCommand(Me.LocalStartButton, "LocalStartButton", "تشغيل الخادم", "تشغيل خادم سيلا ويب على هذا الجهاز", "ServerStartSvg", resources, 124)
        ConfigureCommand(Me.LocalStopButton, "LocalStopButton", "إيقاف الخادم", "إيقاف خادم سيلا ويب؛ لن تصل إليه الهواتف حتى تشغّله", "ServerStopSvg", resources, 124)
        ConfigureCommand(Me.LocalSetupButton, "LocalSetupButton", "إعادة الربط", "ربط هذه الشركة بخادم سيلا ويب على هذا الجهاز من جديد (ينقله إليها إن كان يخدم شركة أخرى؛ يطلب ويندوز إذن المسؤول لهذه الخطوة)", "ServerSetupSvg", resources, 124)
        ConfigureCommand(Me.StatusButton, "StatusButton", "حالة الخدمة", "حالة عامل الترحيل والطلبات المعلقة، تُكتب في «آخر الأحداث»", "StatusSvg", resources, 124)
        Me.LocalCommands.Controls.Add(Me.SaveButton, 0, 0)
        Me.LocalCommands.Controls.Add(Me.SecureLinkButton, 1, 0)
        Me.LocalCommands.Controls.Add(Me.RenewButton, 2, 0)
        Me.LocalCommands.Controls.Add(Me.LocalStartButton, 3, 0)
        Me.LocalCommands.Controls.Add(Me.LocalStopButton, 4, 0)
        Me.LocalCommands.Controls.Add(Me.LocalSetupButton, 5, 0)
        Me.LocalCommands.Controls.Add(Me.StatusButton, 6, 0)
        '
        'SilaWebSettingsControl.Controls
        '
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.LocalCommands)
        Me.Controls.Add(Me.Commands)
        Me.ResumeLayout(False)

    End Sub

End Class
