<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMarbleDailyWage
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMarbleDailyWage))
        Me.components = New System.ComponentModel.Container()
        Me.GroupData = New DevExpress.XtraEditors.GroupControl()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.WorkerID = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkDate = New DevExpress.XtraEditors.DateEdit()
        Me.DayCount = New DevExpress.XtraEditors.TextEdit()
        Me.DayRate = New DevExpress.XtraEditors.TextEdit()
        Me.TotalAmount = New DevExpress.XtraEditors.TextEdit()
        Me.WageNote = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.LblWorkerName = New DevExpress.XtraEditors.LabelControl()
        Me.LblWorkDate = New DevExpress.XtraEditors.LabelControl()
        Me.LblDayCount = New DevExpress.XtraEditors.LabelControl()
        Me.LblDayRate = New DevExpress.XtraEditors.LabelControl()
        Me.LblTotalAmount = New DevExpress.XtraEditors.LabelControl()
        Me.LblWageNote = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GroupData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DayCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DayRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WageNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupData
        '
        Me.GroupData.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupData.Appearance.Options.UseFont = True
        Me.GroupData.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupData.AppearanceCaption.Options.UseFont = True
        Me.GroupData.Name = "GroupData"
        '
        'WorkerID
        '
        Me.WorkerID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WorkerID.Properties.Appearance.Options.UseFont = True
        Me.WorkerID.Name = "WorkerID"
        '
        'WorkerName
        '
        Me.WorkerName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WorkerName.Properties.Appearance.Options.UseFont = True
        Me.WorkerName.Name = "WorkerName"
        '
        'WorkDate
        '
        Me.WorkDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WorkDate.Properties.Appearance.Options.UseFont = True
        Me.WorkDate.Name = "WorkDate"
        '
        'DayCount
        '
        Me.DayCount.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.DayCount.Properties.Appearance.Options.UseFont = True
        Me.DayCount.Name = "DayCount"
        '
        'DayRate
        '
        Me.DayRate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.DayRate.Properties.Appearance.Options.UseFont = True
        Me.DayRate.Name = "DayRate"
        '
        'TotalAmount
        '
        Me.TotalAmount.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TotalAmount.Properties.Appearance.Options.UseFont = True
        Me.TotalAmount.Name = "TotalAmount"
        '
        'WageNote
        '
        Me.WageNote.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WageNote.Properties.Appearance.Options.UseFont = True
        Me.WageNote.Name = "WageNote"
        '
        'PanelBottom
        '
        Me.PanelBottom.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.PanelBottom.Appearance.Options.UseFont = True
        Me.PanelBottom.Name = "PanelBottom"
        '
        'BtnSave
        '
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.Name = "BtnSave"
        '
        'LblWorkerName
        '
        Me.LblWorkerName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblWorkerName.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblWorkerName.Appearance.Options.UseFont = True
        Me.LblWorkerName.Name = "LblWorkerName"
        '
        'LblWorkDate
        '
        Me.LblWorkDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblWorkDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblWorkDate.Appearance.Options.UseFont = True
        Me.LblWorkDate.Name = "LblWorkDate"
        '
        'LblDayCount
        '
        Me.LblDayCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblDayCount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblDayCount.Appearance.Options.UseFont = True
        Me.LblDayCount.Name = "LblDayCount"
        '
        'LblDayRate
        '
        Me.LblDayRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblDayRate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblDayRate.Appearance.Options.UseFont = True
        Me.LblDayRate.Name = "LblDayRate"
        '
        'LblTotalAmount
        '
        Me.LblTotalAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblTotalAmount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblTotalAmount.Appearance.Options.UseFont = True
        Me.LblTotalAmount.Name = "LblTotalAmount"
        '
        'LblWageNote
        '
        Me.LblWageNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblWageNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblWageNote.Appearance.Options.UseFont = True
        Me.LblWageNote.Name = "LblWageNote"
        '
        'Layout
        '
        Me.GroupData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupData.Text = "تسجيل استحقاق يومية مستقل للفني"
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Size = New System.Drawing.Size(620, 45)
        Me.WorkerName.Location = New System.Drawing.Point(20, 59)
        Me.WorkerName.Size = New System.Drawing.Size(580, 30)
        Me.LblWorkerName.Location = New System.Drawing.Point(20, 32)
        Me.LblWorkerName.Size = New System.Drawing.Size(580, 22)
        Me.LblWorkerName.Text = "الفني :"
        Me.LblWorkerName.Appearance.Options.UseTextOptions = True
        Me.LblWorkerName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblWorkerName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblWorkerName)
        Me.WorkerName.ToolTip = "اختر حساب الفني"
        Me.WorkerName.Properties.Appearance.Options.UseTextOptions = True
        Me.WorkerName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WorkerName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkerName.Properties.AutoHeight = False
        Me.GroupData.Controls.Add(Me.WorkerName)
        Me.WorkDate.Location = New System.Drawing.Point(420, 136)
        Me.WorkDate.Size = New System.Drawing.Size(180, 30)
        Me.LblWorkDate.Location = New System.Drawing.Point(420, 109)
        Me.LblWorkDate.Size = New System.Drawing.Size(180, 22)
        Me.LblWorkDate.Text = "تاريخ العمل :"
        Me.LblWorkDate.Appearance.Options.UseTextOptions = True
        Me.LblWorkDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblWorkDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblWorkDate)
        Me.WorkDate.ToolTip = "تاريخ استحقاق اليومية"
        Me.WorkDate.Properties.Appearance.Options.UseTextOptions = True
        Me.WorkDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WorkDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkDate.Properties.AutoHeight = False
        Me.GroupData.Controls.Add(Me.WorkDate)
        Me.DayCount.Location = New System.Drawing.Point(220, 136)
        Me.DayCount.Size = New System.Drawing.Size(180, 30)
        Me.LblDayCount.Location = New System.Drawing.Point(220, 109)
        Me.LblDayCount.Size = New System.Drawing.Size(180, 22)
        Me.LblDayCount.Text = "عدد الأيام :"
        Me.LblDayCount.Appearance.Options.UseTextOptions = True
        Me.LblDayCount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblDayCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblDayCount)
        Me.DayCount.ToolTip = "عدد الأيام أو جزء اليوم، مثل 0.5"
        Me.DayCount.Properties.Appearance.Options.UseTextOptions = True
        Me.DayCount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DayCount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DayCount.Properties.AutoHeight = False
        Me.GroupData.Controls.Add(Me.DayCount)
        Me.DayRate.Location = New System.Drawing.Point(20, 136)
        Me.DayRate.Size = New System.Drawing.Size(180, 30)
        Me.LblDayRate.Location = New System.Drawing.Point(20, 109)
        Me.LblDayRate.Size = New System.Drawing.Size(180, 22)
        Me.LblDayRate.Text = "أجر اليوم :"
        Me.LblDayRate.Appearance.Options.UseTextOptions = True
        Me.LblDayRate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblDayRate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblDayRate)
        Me.DayRate.ToolTip = "أجر يوم العمل"
        Me.DayRate.Properties.Appearance.Options.UseTextOptions = True
        Me.DayRate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DayRate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DayRate.Properties.AutoHeight = False
        Me.GroupData.Controls.Add(Me.DayRate)
        Me.TotalAmount.Location = New System.Drawing.Point(20, 209)
        Me.TotalAmount.Size = New System.Drawing.Size(180, 30)
        Me.LblTotalAmount.Location = New System.Drawing.Point(20, 182)
        Me.LblTotalAmount.Size = New System.Drawing.Size(180, 22)
        Me.LblTotalAmount.Text = "الإجمالي :"
        Me.LblTotalAmount.Appearance.Options.UseTextOptions = True
        Me.LblTotalAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTotalAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblTotalAmount)
        Me.TotalAmount.ToolTip = "إجمالي استحقاق اليومية"
        Me.TotalAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAmount.Properties.AutoHeight = False
        Me.GroupData.Controls.Add(Me.TotalAmount)
        Me.WageNote.Location = New System.Drawing.Point(220, 209)
        Me.WageNote.Size = New System.Drawing.Size(380, 92)
        Me.LblWageNote.Location = New System.Drawing.Point(220, 182)
        Me.LblWageNote.Size = New System.Drawing.Size(380, 22)
        Me.LblWageNote.Text = "البيان :"
        Me.LblWageNote.Appearance.Options.UseTextOptions = True
        Me.LblWageNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblWageNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.LblWageNote)
        Me.WageNote.ToolTip = "بيان اختياري للعمل اليومي"
        Me.WageNote.Properties.Appearance.Options.UseTextOptions = True
        Me.WageNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WageNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupData.Controls.Add(Me.WageNote)
        Me.TotalAmount.Properties.ReadOnly = True
        Me.WorkerName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WorkerName.Properties.Buttons.Clear()
        Me.WorkerName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.WorkDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WorkDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.WorkDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WorkDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.WorkDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.WorkDate.Properties.Buttons.Clear()
        Me.WorkDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.WorkDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.WorkDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.WorkerID.Location = New System.Drawing.Point(0, 0)
        Me.WorkerID.Size = New System.Drawing.Size(10, 10)
        Me.WorkerID.Visible = False
        Me.WorkerID.Enabled = False
        Me.GroupData.Controls.Add(Me.WorkerID)
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.Text = ""
        Me.BtnSave.ToolTip = "تسجيل اليومية في حساب الفني — Ctrl+Enter"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PanelBottom.Controls.Add(Me.BtnSave)
        Me.BtnSave.TabIndex = 0
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordTitleControlName = "WorkerName"
        Me.SaveStatus.TrackedInputControlNames = "WorkerName;WorkDate;DayCount;DayRate;WageNote"
        '
        'LblTitel
        '
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblTitel.Height = 34
        Me.LblTitel.Padding = New System.Windows.Forms.Padding(10, 6, 44, 0)
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Text = "تسجيل يومية الفني"
        Me.LblTitel.TabIndex = 0
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.TabIndex = 90
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        '
        'FrmMarbleDailyWage
        '
        Me.Controls.Add(Me.GroupData)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.LblTitel)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 419)
        Me.MinimumSize = New System.Drawing.Size(636, 458)
        Me.MaximumSize = New System.Drawing.Size(636, 458)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.KeyPreview = True
        Me.Name = "FrmMarbleDailyWage"
        Me.Text = "تسجيل يومية الفني"
        CType(Me.WorkDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WageNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DayRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DayCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

    Friend WithEvents GroupData As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WorkerID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WorkDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents DayCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DayRate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TotalAmount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WageNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PanelBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblWorkerName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblWorkDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDayCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDayRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTotalAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblWageNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
