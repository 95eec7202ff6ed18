Imports DevExpress.XtraEditors
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.CodeParser
Imports System.Data.Odbc
Imports DevExpress.DataAccess.Native.Data
Imports System.Security.Cryptography
Imports DevExpress.XtraCharts.Designer.Native
Imports ZaldaTor
Partial Public Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

End Class
