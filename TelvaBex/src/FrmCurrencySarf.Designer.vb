<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCurrencySarf
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCurrencySarf))
    Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
    Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
    Me.Body = New System.Windows.Forms.Panel()
    Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
    Me.Editors = New System.Windows.Forms.TableLayoutPanel()
    Me.CurrNameLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrName = New DevExpress.XtraEditors.TextEdit()
    Me.CurrNoLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrNo = New DevExpress.XtraEditors.TextEdit()
    Me.CurrIDLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrID = New DevExpress.XtraEditors.TextEdit()
    Me.CurrSarfLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrSarf = New DevExpress.XtraEditors.TextEdit()
    Me.CurrCostLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrCost = New DevExpress.XtraEditors.TextEdit()
    Me.CurrMelsavelLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrMelsavel = New DevExpress.XtraEditors.TextEdit()
    Me.CurrDetailsLabel = New DevExpress.XtraEditors.LabelControl()
    Me.CurrDetails = New DevExpress.XtraEditors.MemoExEdit()
    Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
    Me.Del = New DevExpress.XtraEditors.LabelControl()
    Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
    Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
    Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
    Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
    Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colCurrID = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrNo = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrSarf = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrCost = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrDetails = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCurrTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
    Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
    Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
    Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
    Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
    Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
    Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
    Me.SaveStatus = New SilaSaveStatusBar()
    CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.GroupControl1.SuspendLayout()
    Me.Editors.SuspendLayout()
    CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrSarf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CurrDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.HiddenFields.SuspendLayout()
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelControl1.SuspendLayout()
    Me.Body.SuspendLayout()
    Me.SuspendLayout()
    '
    'HeaderLabel
    '
    Me.HeaderLabel.Name = "HeaderLabel"
    Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
    Me.HeaderLabel.Height = 34
    Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
    Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
    Me.HeaderLabel.Appearance.Options.UseFont = True
    Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    Me.HeaderLabel.Appearance.Options.UseTextOptions = True
    Me.HeaderLabel.Text = "العملات"
    '
    'DescriptionLabel
    '
    Me.DescriptionLabel.Name = "DescriptionLabel"
    Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
    Me.DescriptionLabel.Height = 26
    Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
    Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
    Me.DescriptionLabel.Text = "العملات التي تتعامل بها الشركة وسعر صرف كل منها، وتُستعمل في القيود والفواتير " & _
    "والإيصالات بعملات متعددة."
    '
    'Body
    '
    Me.Body.Name = "Body"
    Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
    '
    'GroupControl1
    '
    Call ConfigureGroup(Me.GroupControl1, "GroupControl1", "بيانات العملة")
    Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
    Me.GroupControl1.Height = 150
    '
    'Editors
    '
    Me.Editors.Name = "Editors"
    Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Editors.Padding = New Padding(8, 6, 8, 4)
    Me.Editors.ColumnCount = 6
    Me.Editors.RowCount = 4
    For index = 0 To 2
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
    Next
    For index = 0 To 2
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
    Next
    Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    '
    'CurrNameLabel
    '
    Call ConfigureLabel(Me.CurrNameLabel, "CurrNameLabel", "اسم العملة :")
    '
    'CurrName
    '
    Call ConfigureEditor(Me.CurrName, "CurrName")
    Me.CurrName.EnterMoveNextControl = True
    Me.CurrName.Tag = "*"
    '
    'CurrNoLabel
    '
    Call ConfigureLabel(Me.CurrNoLabel, "CurrNoLabel", "الرقم التسلسلي :")
    '
    'CurrNo
    '
    Call ConfigureEditor(Me.CurrNo, "CurrNo")
    Me.CurrNo.EnterMoveNextControl = True
    Me.CurrNo.Tag = "ItemAdadInForma"
    '
    'CurrIDLabel
    '
    Call ConfigureLabel(Me.CurrIDLabel, "CurrIDLabel", "رقم العملة :")
    '
    'CurrID
    '
    Call ConfigureEditor(Me.CurrID, "CurrID")
    Me.CurrID.EnterMoveNextControl = True
    Me.CurrID.Properties.ReadOnly = True
    Me.CurrID.TabStop = False
    Me.CurrID.ToolTip = "رقم العملة؛ يُعطى تلقائيًا عند التخزين"
    '
    'CurrSarfLabel
    '
    Call ConfigureLabel(Me.CurrSarfLabel, "CurrSarfLabel", "سعر الصرف :")
    '
    'CurrSarf
    '
    Call ConfigureEditor(Me.CurrSarf, "CurrSarf")
    Me.CurrSarf.Tag = "التصنيف"
    '
    'CurrCostLabel
    '
    Call ConfigureLabel(Me.CurrCostLabel, "CurrCostLabel", "سعر التكلفة :")
    '
    'CurrCost
    '
    Call ConfigureEditor(Me.CurrCost, "CurrCost")
    Me.CurrCost.Properties.ReadOnly = True
    Me.CurrCost.TabStop = False
    Me.CurrCost.Tag = "التصنيف"
    '
    'CurrMelsavelLabel
    '
    Call ConfigureLabel(Me.CurrMelsavelLabel, "CurrMelsavelLabel", "رصيد العملة :")
    '
    'CurrMelsavel
    '
    Call ConfigureEditor(Me.CurrMelsavel, "CurrMelsavel")
    Me.CurrMelsavel.Properties.ReadOnly = True
    Me.CurrMelsavel.TabStop = False
    Me.CurrMelsavel.Tag = "التصنيف"
    '
    'CurrDetailsLabel
    '
    Call ConfigureLabel(Me.CurrDetailsLabel, "CurrDetailsLabel", "بيانات إضافية :")
    '
    'CurrDetails
    '
    Call ConfigureEditor(Me.CurrDetails, "CurrDetails")
    Me.CurrDetails.EnterMoveNextControl = True
    Me.CurrDetails.Properties.Buttons.Clear()
    Me.CurrDetails.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
    Me.CurrDetails.Properties.ShowIcon = False
    Me.Editors.Controls.Add(Me.CurrNameLabel, 0, 0)
    Me.Editors.Controls.Add(Me.CurrName, 1, 0)
    Me.Editors.Controls.Add(Me.CurrNoLabel, 2, 0)
    Me.Editors.Controls.Add(Me.CurrNo, 3, 0)
    Me.Editors.Controls.Add(Me.CurrIDLabel, 4, 0)
    Me.Editors.Controls.Add(Me.CurrID, 5, 0)
    Me.Editors.Controls.Add(Me.CurrSarfLabel, 0, 1)
    Me.Editors.Controls.Add(Me.CurrSarf, 1, 1)
    Me.Editors.Controls.Add(Me.CurrCostLabel, 2, 1)
    Me.Editors.Controls.Add(Me.CurrCost, 3, 1)
    Me.Editors.Controls.Add(Me.CurrMelsavelLabel, 4, 1)
    Me.Editors.Controls.Add(Me.CurrMelsavel, 5, 1)
    Me.Editors.Controls.Add(Me.CurrDetailsLabel, 0, 2)
    Me.Editors.Controls.Add(Me.CurrDetails, 1, 2)
    Me.Editors.SetColumnSpan(Me.CurrDetails, 5)
    '
    'HiddenFields
    '
    Me.HiddenFields.Name = "HiddenFields"
    Me.HiddenFields.ShowCaption = False
    Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.HiddenFields.Height = 32
    Me.HiddenFields.Visible = False
    '
    'Del
    '
    Me.Del.Name = "Del"
    Me.Del.Text = "Del"
    Me.Del.Location = New System.Drawing.Point(16, 10)
    '
    'SaveUser
    '
    Me.SaveUser.Name = "SaveUser"
    Me.SaveUser.Text = "SaveUser"
    Me.SaveUser.Location = New System.Drawing.Point(48, 10)
    '
    'SaveDate
    '
    Me.SaveDate.Name = "SaveDate"
    Me.SaveDate.Text = "SaveDate"
    Me.SaveDate.Location = New System.Drawing.Point(120, 10)
    '
    'SaveTime
    '
    Me.SaveTime.Name = "SaveTime"
    Me.SaveTime.Text = "SaveTime"
    Me.SaveTime.Location = New System.Drawing.Point(192, 10)
    '
    'HiddenFields add items
    '
    Me.HiddenFields.Controls.Add(Me.Del)
    Me.HiddenFields.Controls.Add(Me.SaveUser)
    Me.HiddenFields.Controls.Add(Me.SaveTime)
    Me.HiddenFields.Controls.Add(Me.SaveDate)
    Me.GroupControl1.Controls.Add(Me.Editors)
    Me.GroupControl1.Controls.Add(Me.HiddenFields)
    '
    'Tab order
    '
    Me.CurrName.TabIndex = 0
    Me.CurrNo.TabIndex = 1
    Me.CurrID.TabIndex = 2
    Me.CurrSarf.TabIndex = 3
    Me.CurrCost.TabIndex = 4
    Me.CurrMelsavel.TabIndex = 5
    Me.CurrDetails.TabIndex = 6
    '
    'colCurrID
    '
    Call ConfigureColumn(Me.colCurrID, "colCurrID", "CurrID", "رقم العملة", 0, 91, 70)
    '
    'colCurrNo
    '
    Call ConfigureColumn(Me.colCurrNo, "colCurrNo", "CurrNo", "رمز العملة", -1, 80, 70)
    '
    'colCurrName
    '
    Call ConfigureColumn(Me.colCurrName, "colCurrName", "CurrName", "اسم العملة", 1, 202, 140)
    '
    'colCurrSarf
    '
    Call ConfigureColumn(Me.colCurrSarf, "colCurrSarf", "CurrSarf", "سعر الصرف", 2, 94, 80)
    '
    'colCurrCost
    '
    Call ConfigureColumn(Me.colCurrCost, "colCurrCost", "CurrCost", "سعر التكلفة", 3, 94, 80)
    '
    'colCurrMelsavel
    '
    Call ConfigureColumn(Me.colCurrMelsavel, "colCurrMelsavel", "CurrMelsavel", "رصيد العملة", 4, 94, 80)
    '
    'colCurrDetails
    '
    Call ConfigureColumn(Me.colCurrDetails, "colCurrDetails", "CurrDetails", "بيانات اضافية", 5, 107, 90)
    '
    'colCurrTreeID
    '
    Call ConfigureColumn(Me.colCurrTreeID, "colCurrTreeID", "CurrTreeID", "CurrTreeID", -1, 80, 70)
    Me.colCurrTreeID.OptionsColumn.ShowInCustomizationForm = False
    '
    'colCurrTreeName
    '
    Call ConfigureColumn(Me.colCurrTreeName, "colCurrTreeName", "CurrTreeName", "اسم الحساب", -1, 135, 100)
    Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCurrID, Me.colCurrNo, Me.colCurrName, Me.colCurrSarf, Me.colCurrCost, Me.colCurrMelsavel, Me.colCurrDetails, Me.colCurrTreeID, Me.colCurrTreeName})
    Me.GridView1.GridControl = Me.GridControl1
    Me.GridView1.Name = "GridView1"
    Me.GridView1.OptionsFind.AlwaysVisible = True
    Me.GridView1.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
    Me.GridView1.OptionsFind.FindNullPrompt = "ابحث في العملات..."
    Me.GridView1.OptionsFind.ShowClearButton = True
    Me.GridView1.OptionsFind.ShowFindButton = False
    Me.GridView1.OptionsPrint.PrintDetails = True
    Me.GridView1.OptionsPrint.PrintFilterInfo = True
    Me.GridView1.OptionsPrint.PrintPreview = True
    Me.GridView1.OptionsView.ShowAutoFilterRow = True
    Me.GridView1.OptionsView.ShowGroupPanel = False
    Me.GridView1.OptionsView.ShowIndicator = False
    Me.GridView1.OptionsView.ColumnAutoWidth = True
    Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
    Me.GridView1.OptionsCustomization.AllowGroup = False
    Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
    Me.GridView1.RowHeight = 28
    Call CenterGrid(Me.GridView1)
    '
    'GridControl1
    '
    Me.GridControl1.Name = "GridControl1"
    Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GridControl1.MainView = Me.GridView1
    Me.GridControl1.TabStop = False
    Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
    '
    'Body add controls
    '
    Me.Body.Controls.Add(Me.GridControl1)
    Me.Body.Controls.Add(Me.GroupControl1)
    '
    'PanelControl1
    '
    Me.PanelControl1.Name = "PanelControl1"
    Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
    Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
    Me.PanelControl1.Size = New System.Drawing.Size(940, 45)
    Call ConfigureIconCommand(Me.BtnArsheef, "BtnArsheef", "الأرشيف الإلكتروني", "ArchiveSvg", resources)
    Call ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة قائمة العملات", "PrintSvg", resources)
    Call ConfigureIconCommand(Me.BtnNew, "BtnNew", "جديد", "NewSvg", resources)
    Call ConfigureIconCommand(Me.BtnDelete, "BtnDelete", "حذف", "DeleteSvg", resources)
    Call ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين", "SaveSvg", resources)
    Me.BtnSave.TabStop = True
    Me.PanelControl1.Controls.Add(Me.BtnArsheef)
    Me.PanelControl1.Controls.Add(Me.BtnPrint)
    Me.PanelControl1.Controls.Add(Me.BtnNew)
    Me.PanelControl1.Controls.Add(Me.BtnDelete)
    Me.PanelControl1.Controls.Add(Me.BtnSave)
    '
    'StatusLabel
    '
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.StatusLabel.Height = 32
    Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
    Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.StatusLabel.Appearance.Options.UseTextOptions = True
    Me.StatusLabel.Text = "انقر مرتين على عملة في القائمة لتعديلها، أو اكتب عملة جديدة ثم «تخزين»."
    '
    'SaveStatus
    '
    Me.SaveStatus.Name = "SaveStatus"
    Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.SaveStatus.Height = 28
    Me.SaveStatus.RecordNumberControlName = "CurrNo"
    Me.SaveStatus.RecordTitleControlName = "CurrName"
    Me.SaveStatus.TrackedInputControlNames = "CurrNo;CurrName;CurrSarf;CurrCost;CurrDetails"
    '
    'FrmCurrencySarf
    '
    Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(940, 560)
    Me.MinimumSize = New System.Drawing.Size(760, 562)
    Me.KeyPreview = True
    Me.Controls.Add(Me.Body)
    Me.Controls.Add(Me.StatusLabel)
    Me.Controls.Add(Me.SaveStatus)
    Me.Controls.Add(Me.PanelControl1)
    Me.Controls.Add(Me.DescriptionLabel)
    Me.Controls.Add(Me.HeaderLabel)
    Me.IconOptions.Image = My.Resources.Resources.OS_png
    Me.Name = "FrmCurrencySarf"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
    Me.RightToLeftLayout = True
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Tag = "تعدد العملات"
    Me.Text = "الإعدادات | العملات"
    CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrSarf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CurrDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.Editors.ResumeLayout(False)
    CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
    Me.HiddenFields.ResumeLayout(False)
    CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.GroupControl1.ResumeLayout(False)
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelControl1.ResumeLayout(False)
    Me.Body.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents Body As System.Windows.Forms.Panel
  Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
  Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents CurrNameLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrName As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrNoLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrNo As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrIDLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrID As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrSarfLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrSarf As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrCostLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrCost As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrMelsavelLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrMelsavel As DevExpress.XtraEditors.TextEdit
  Friend WithEvents CurrDetailsLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents CurrDetails As DevExpress.XtraEditors.MemoExEdit
  Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
  Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
  Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
  Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents colCurrID As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrNo As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrSarf As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrCost As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrMelsavel As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrDetails As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrTreeID As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents colCurrTreeName As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
  Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents SaveStatus As SilaSaveStatusBar

End Class
