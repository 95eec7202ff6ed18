Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

End Class
