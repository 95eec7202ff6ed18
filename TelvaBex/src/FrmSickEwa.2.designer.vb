Partial Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents note As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents AdmissionStrip As DevExpress.XtraEditors.LabelControl

    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents exit_date As DevExpress.XtraEditors.DateEdit
    Friend WithEvents txt_exit_time As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents room_no As DevExpress.XtraEditors.TextEdit
    Friend WithEvents file_exit As Label
    Friend WithEvents exit_time As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents del As Label
    Friend WithEvents sick_barcode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As Label
    Friend WithEvents EditTime As Label
    Friend WithEvents EditDate As Label
    Friend WithEvents SaveTime As Label
    Friend WithEvents EditUser As Label
    Friend WithEvents SaveUser As Label
    Friend WithEvents TreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents enter_time As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RegisterTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colEnterNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRoom As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_enter_date As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStayDays As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_exit_date As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvoice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_note As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_file_exit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_bad_fatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_sick_fatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_esal_qabd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_alamalyat As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_file_enter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents FileTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents TabRegister As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TabNursing As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NursingBar As FlowLayoutPanel
End Class
