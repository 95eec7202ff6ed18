Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TreeID_CurrencyKhasara As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_CurrencyKhasara As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl33 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_Moratabat As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Moratabat As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl34 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_EradCard As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_EradCard As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl35 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_CardMasrof As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_CardMasrof As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl36 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_MakhzonLast As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_MakhzonLast As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl38 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_OtherDaen As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_OtherDaen As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl37 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_OtherMaden As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_OtherMaden As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl39 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_HospitalCompany As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_HospitalCompany As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl40 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_HospitalDoctor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_HospitalDoctor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl41 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_HospitalEiada As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_HospitalEiada As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl43 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_HospitalDoctorNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_HospitalDoctorNisba As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl42 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeID_HospitalOutsideEiada As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_HospitalOutsideEiada As DevExpress.XtraEditors.ComboBoxEdit
End Class
