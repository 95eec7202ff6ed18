// Stands in for DevExpress.XtraEditors.Controls.CheckBoxStyle and DevExpress.XtraEditors.DXErrorProvider.ErrorType.
namespace DevExpress.XtraEditors.Controls
{
    public enum CheckBoxStyle { Default, Standard, Radio, Custom, SvgCheckBox1, SvgToggle1 }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1, User2, User3, User4, User5, User6, User7, User8, User9 }
}

