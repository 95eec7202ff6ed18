<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchGarmetraAmal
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
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGarmetraAmalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGarmetraAmalID, Me.colDocumentType, Me.colDocumentNo, Me.colDocumentDate, Me.colGarmetraAmalName, Me.colTreeName, Me.colGarmetraAmalState, Me.colGarmetraAmalStateName, Me.colDocumentStateName})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'columns
        '
        Me.colGarmetraAmalID.Caption = "الرقم الآلي"
        Me.colGarmetraAmalID.FieldName = "GarmetraAmalID"
        Me.colGarmetraAmalID.Name = "colGarmetraAmalID"
        Me.colGarmetraAmalID.Visible = True
        Me.colGarmetraAmalID.VisibleIndex = 0
        Me.colDocumentType.Caption = "الـدفـتـر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentNo.Caption = "رقـم الـمـسـتـنـد"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentDate.Caption = "الـتـاريـخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 2
        Me.colGarmetraAmalName.Caption = "أمـر الـعـمـل"
        Me.colGarmetraAmalName.FieldName = "GarmetraAmalName"
        Me.colGarmetraAmalName.Name = "colGarmetraAmalName"
        Me.colGarmetraAmalName.Visible = True
        Me.colGarmetraAmalName.VisibleIndex = 3
        Me.colTreeName.Caption = "الـحـسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 4
        Me.colGarmetraAmalState.Caption = "الـحـالـة"
        Me.colGarmetraAmalState.FieldName = "GarmetraAmalState"
        Me.colGarmetraAmalState.Name = "colGarmetraAmalState"
        Me.colGarmetraAmalStateName.Caption = "الـحـالـة"
        Me.colGarmetraAmalStateName.FieldName = "GarmetraAmalStateName"
        Me.colGarmetraAmalStateName.Name = "colGarmetraAmalStateName"
        Me.colGarmetraAmalStateName.Visible = True
        Me.colGarmetraAmalStateName.VisibleIndex = 5
        Me.colDocumentStateName.Caption = "الـمـسـتـنـد"
        Me.colDocumentStateName.FieldName = "DocumentStateName"
        Me.colDocumentStateName.Name = "colDocumentStateName"
        '
        'FrmSearchGarmetraAmal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 460)
        Me.Controls.Add(Me.GridControl1)
        Me.KeyPreview = True
        Me.Name = "FrmSearchGarmetraAmal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الـبـحـث عـن أمـر عـمـل"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colGarmetraAmalID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalStateName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentStateName As DevExpress.XtraGrid.Columns.GridColumn
End Class
