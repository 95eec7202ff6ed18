<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFinancialComparativeImport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatements))
        Me.GroupImport = New DevExpress.XtraEditors.GroupControl()
        Me.SourceDatabase = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SourceFromDate = New DevExpress.XtraEditors.DateEdit()
        Me.SourceToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LblDatabase = New DevExpress.XtraEditors.LabelControl()
        Me.LblFrom = New DevExpress.XtraEditors.LabelControl()
        Me.LblTo = New DevExpress.XtraEditors.LabelControl()
        Me.ImportStatus = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnImport = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GroupImport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupImport.SuspendLayout()
        CType(Me.SourceDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceFromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImportStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupImport
        '
        Me.GroupImport.Controls.Add(Me.SourceDatabase)
        Me.GroupImport.Controls.Add(Me.SourceFromDate)
        Me.GroupImport.Controls.Add(Me.SourceToDate)
        Me.GroupImport.Controls.Add(Me.LblDatabase)
        Me.GroupImport.Controls.Add(Me.LblFrom)
        Me.GroupImport.Controls.Add(Me.LblTo)
        Me.GroupImport.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupImport.Size = New System.Drawing.Size(584, 135)
        Me.GroupImport.Text = "مصدر بيانات السنة السابقة"
        '
        'LblDatabase
        '
        Me.LblDatabase.Location = New System.Drawing.Point(474, 40)
        Me.LblDatabase.Text = "قاعدة البيانات :"
        '
        'SourceDatabase
        '
        Me.SourceDatabase.Location = New System.Drawing.Point(42, 35)
        Me.SourceDatabase.Size = New System.Drawing.Size(426, 22)
        Me.SourceDatabase.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SourceDatabase.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'LblFrom
        '
        Me.LblFrom.Location = New System.Drawing.Point(474, 78)
        Me.LblFrom.Text = "من تاريخ :"
        '
        'SourceFromDate
        '
        Me.ConfigureDate(Me.SourceFromDate, 285, 73)
        '
        'LblTo
        '
        Me.LblTo.Location = New System.Drawing.Point(230, 78)
        Me.LblTo.Text = "إلى تاريخ :"
        '
        'SourceToDate
        '
        Me.ConfigureDate(Me.SourceToDate, 42, 73)
        '
        'ImportStatus
        '
        Me.ImportStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImportStatus.Location = New System.Drawing.Point(0, 135)
        Me.ImportStatus.Properties.ReadOnly = True
        Me.ImportStatus.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ImportStatus.Size = New System.Drawing.Size(584, 181)
        Me.ImportStatus.Text = "سيتم فتح قاعدة السنة السابقة للقراءة فقط، ولن يتم تعديل أي بيانات فيها."
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.BtnImport)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Size = New System.Drawing.Size(584, 45)
        '
        'BtnImport
        '
        Me.ConfigureButton(Me.BtnImport, "فحص واستيراد المقارنة", CType(resources.GetObject("IconImport"), DevExpress.Utils.Svg.SvgImage))
        '
        'FrmFinancialComparativeImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.ImportStatus)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.GroupImport)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmFinancialComparativeImport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "استيراد فترة المقارنة"
        CType(Me.GroupImport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupImport.ResumeLayout(False)
        Me.GroupImport.PerformLayout()
        CType(Me.SourceDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceFromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImportStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupImport As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SourceDatabase As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SourceFromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents SourceToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblDatabase As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ImportStatus As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnImport As DevExpress.XtraEditors.SimpleButton
End Class
