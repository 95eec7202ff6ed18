Imports DevExpress.XtraBars.Ribbon
Imports Microsoft.Win32
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient

Partial Public Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

End Class
