Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient
Imports DevExpress.Data
Imports DevExpress.XtraReports.UI
Imports Renci.SshNet.Sftp
Imports DevExpress.XtraEditors
Imports System.Net.Mail
Imports DevExpress.DataAccess.ConnectionParameters
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

End Class
