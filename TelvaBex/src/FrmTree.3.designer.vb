Partial Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Friend WithEvents TreeIdType As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents TreeIdNumber As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents BtnStorePrice As SilaStoreCommand
    Protected Friend WithEvents XtraTabPage_Service As DevExpress.XtraTab.XtraTabPage
    Protected Friend WithEvents LabelControl31 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents CarEngine As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents CarMoreInfo As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl25 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl33 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl26 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents CarCountry As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents CarColor As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl28 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl29 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl24 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents CarIDNo As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents CarYearMade As DevExpress.XtraEditors.DateEdit
    Protected Friend WithEvents CarMeter As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents ItemGearBox As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents CarName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents TreeGroup As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents colTreeGroup As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents ShowAllTree As DevExpress.XtraEditors.CheckEdit
    Protected Friend WithEvents ShowSubLedgerParties As DevExpress.XtraEditors.CheckEdit
    Protected Friend WithEvents colSubLedgerBadge As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents XtraTabPageEmp As DevExpress.XtraTab.XtraTabPage
    Protected Friend WithEvents EmpMoratab As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpHouresPlusMoratab As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpHouresMoratab As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpHoures As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpBank As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents EmpBankNo As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
End Class
