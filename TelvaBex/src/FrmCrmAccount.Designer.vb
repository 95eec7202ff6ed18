<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCrmAccount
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
        Me.LabelAccount = New DevExpress.XtraEditors.LabelControl()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GridBalances = New DevExpress.XtraGrid.GridControl()
        Me.ViewBalances = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridDocuments = New DevExpress.XtraGrid.GridControl()
        Me.ViewDocuments = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SuspendLayout()
        '
        'LabelAccount
        '
        Me.LabelAccount.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelAccount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelAccount.Size = New System.Drawing.Size(700, 32)
        Me.LabelAccount.Name = "LabelAccount"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.SplitterDistance = 120
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'GridBalances
        '
        Me.GridBalances.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridBalances.MainView = Me.ViewBalances
        Me.GridBalances.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewBalances})
        Me.GridBalances.Name = "GridBalances"
        Me.SplitContainer1.Panel1.Controls.Add(Me.GridBalances)
        '
        'ViewBalances
        '
        Me.ViewBalances.GridControl = Me.GridBalances
        Me.ViewBalances.OptionsBehavior.Editable = False
        Me.ViewBalances.OptionsView.ShowAutoFilterRow = True
        Me.ViewBalances.OptionsView.ShowGroupPanel = False
        Me.ViewBalances.Name = "ViewBalances"
        '
        'GridDocuments
        '
        Me.GridDocuments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDocuments.MainView = Me.ViewDocuments
        Me.GridDocuments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewDocuments})
        Me.GridDocuments.Name = "GridDocuments"
        Me.SplitContainer1.Panel2.Controls.Add(Me.GridDocuments)
        '
        'ViewDocuments
        '
        Me.ViewDocuments.GridControl = Me.GridDocuments
        Me.ViewDocuments.OptionsBehavior.Editable = False
        Me.ViewDocuments.OptionsView.ShowAutoFilterRow = True
        Me.ViewDocuments.OptionsView.ShowGroupPanel = False
        Me.ViewDocuments.Name = "ViewDocuments"
        '
        'FrmCrmAccount
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 460)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.LabelAccount)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FrmCrmAccount"
        Me.Text = "حـسـاب الـعـمـيـل"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LabelAccount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GridBalances As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewBalances As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridDocuments As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewDocuments As DevExpress.XtraGrid.Views.Grid.GridView
End Class
