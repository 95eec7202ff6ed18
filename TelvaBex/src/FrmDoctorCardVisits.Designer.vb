<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDoctorCardVisits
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.LabelDate = New DevExpress.XtraEditors.LabelControl()
        Me.VisitDate = New DevExpress.XtraEditors.DateEdit()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colVisitType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWorkStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Size = New System.Drawing.Size(700, 44)
        Me.PanelTop.Name = "PanelTop"
        '
        'LabelDate
        '
        Me.LabelDate.Location = New System.Drawing.Point(620, 14)
        Me.LabelDate.Text = "الـتـاريـخ"
        Me.LabelDate.Name = "LabelDate"
        Me.PanelTop.Controls.Add(Me.LabelDate)
        '
        'VisitDate
        '
        Me.VisitDate.Location = New System.Drawing.Point(490, 11)
        Me.VisitDate.Size = New System.Drawing.Size(120, 22)
        Me.VisitDate.Name = "VisitDate"
        Me.PanelTop.Controls.Add(Me.VisitDate)
        '
        'BtnPrint
        '
        Me.BtnPrint.Location = New System.Drawing.Point(12, 8)
        Me.BtnPrint.Size = New System.Drawing.Size(100, 28)
        Me.BtnPrint.Text = "طـبـاعـة"
        Me.BtnPrint.Name = "BtnPrint"
        Me.PanelTop.Controls.Add(Me.BtnPrint)
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.GridControl1.Name = "GridControl1"
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colSickNo, Me.colSickName, Me.colVisitType, Me.colSaveDate, Me.colSaveTime, Me.colWorkStatus})
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Name = "GridView1"
        '
        'colFatoraID
        '
        Me.colFatoraID.Caption = "الـفـاتـورة"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        '
        'colSickNo
        '
        Me.colSickNo.Caption = "رقـم الـمـريـض"
        Me.colSickNo.FieldName = "SickNo"
        Me.colSickNo.Visible = True
        Me.colSickNo.VisibleIndex = 0
        Me.colSickNo.Name = "colSickNo"
        '
        'colSickName
        '
        Me.colSickName.Caption = "اسـم الـمـريـض"
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 1
        Me.colSickName.Name = "colSickName"
        '
        'colVisitType
        '
        Me.colVisitType.Caption = "نـوع الـزيـارة"
        Me.colVisitType.FieldName = "VisitType"
        Me.colVisitType.Visible = True
        Me.colVisitType.VisibleIndex = 2
        Me.colVisitType.Name = "colVisitType"
        '
        'colSaveDate
        '
        Me.colSaveDate.Caption = "الـتـاريـخ"
        Me.colSaveDate.FieldName = "SaveDate"
        Me.colSaveDate.Visible = True
        Me.colSaveDate.VisibleIndex = 3
        Me.colSaveDate.Name = "colSaveDate"
        '
        'colSaveTime
        '
        Me.colSaveTime.Caption = "الـوقـت"
        Me.colSaveTime.FieldName = "SaveTime"
        Me.colSaveTime.Visible = True
        Me.colSaveTime.VisibleIndex = 4
        Me.colSaveTime.Name = "colSaveTime"
        '
        'colWorkStatus
        '
        Me.colWorkStatus.Caption = "الـحـالـة"
        Me.colWorkStatus.FieldName = "WorkStatus"
        Me.colWorkStatus.Visible = True
        Me.colWorkStatus.VisibleIndex = 5
        Me.colWorkStatus.Name = "colWorkStatus"
        '
        'FrmDoctorCardVisits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelTop)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmDoctorCardVisits"
        Me.Text = "زيـارات الـطـبـيـب"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VisitDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVisitType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSaveDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSaveTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWorkStatus As DevExpress.XtraGrid.Columns.GridColumn
End Class
