<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmBooking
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
        cboRoomsw = New DevExpress.XtraEditors.ComboBoxEdit()
        dtCheckIn = New DevExpress.XtraEditors.DateEdit()
        dtCheckOut = New DevExpress.XtraEditors.DateEdit()
        btnSave = New DevExpress.XtraEditors.SimpleButton()
        grdBookings = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        txtNotes = New DevExpress.XtraEditors.TextEdit()
        CType(cboRoomsw.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(dtCheckIn.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(dtCheckIn.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(dtCheckOut.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(dtCheckOut.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(grdBookings, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        CType(txtNotes.Properties, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' cboRoomsw
        ' 
        cboRoomsw.Location = New Point(684, 58)
        cboRoomsw.Name = "cboRoomsw"
        cboRoomsw.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        cboRoomsw.Size = New Size(100, 22)
        cboRoomsw.TabIndex = 0
        ' 
        ' dtCheckIn
        ' 
        dtCheckIn.EditValue = Nothing
        dtCheckIn.Location = New Point(684, 111)
        dtCheckIn.Name = "dtCheckIn"
        dtCheckIn.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        dtCheckIn.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        dtCheckIn.Size = New Size(100, 22)
        dtCheckIn.TabIndex = 1
        ' 
        ' dtCheckOut
        ' 
        dtCheckOut.EditValue = Nothing
        dtCheckOut.Location = New Point(578, 111)
        dtCheckOut.Name = "dtCheckOut"
        dtCheckOut.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        dtCheckOut.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        dtCheckOut.Size = New Size(100, 22)
        dtCheckOut.TabIndex = 2
        ' 
        ' btnSave
        ' 
        btnSave.Location = New Point(709, 210)
        btnSave.Name = "btnSave"
        btnSave.Size = New Size(75, 23)
        btnSave.TabIndex = 3
        btnSave.Text = "btnSave"
        ' 
        ' grdBookings
        ' 
        grdBookings.Location = New Point(187, 257)
        grdBookings.MainView = GridView1
        grdBookings.Name = "grdBookings"
        grdBookings.Size = New Size(400, 200)
        grdBookings.TabIndex = 4
        grdBookings.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.GridControl = grdBookings
        GridView1.Name = "GridView1"
        ' 
        ' txtNotes
        ' 
        txtNotes.Location = New Point(464, 112)
        txtNotes.Name = "txtNotes"
        txtNotes.Size = New Size(100, 22)
        txtNotes.TabIndex = 5
        ' 
        ' frmBooking
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(834, 507)
        Controls.Add(txtNotes)
        Controls.Add(grdBookings)
        Controls.Add(btnSave)
        Controls.Add(dtCheckOut)
        Controls.Add(dtCheckIn)
        Controls.Add(cboRoomsw)
        Name = "frmBooking"
        Text = "frmBooking"
        CType(cboRoomsw.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(dtCheckIn.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(dtCheckIn.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(dtCheckOut.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(dtCheckOut.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(grdBookings, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        CType(txtNotes.Properties, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents cboRoomsw As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents dtCheckIn As DevExpress.XtraEditors.DateEdit
    Friend WithEvents dtCheckOut As DevExpress.XtraEditors.DateEdit
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents grdBookings As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtNotes As DevExpress.XtraEditors.TextEdit
End Class
