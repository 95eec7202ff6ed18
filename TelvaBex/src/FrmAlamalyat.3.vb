' Declares four public auto-properties on this partial form class, so other code can set or read
' them on a form instance.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Data.SqlClient
Imports TelvaBex.DateConverter
Imports TelvaBex.FrmSearch
Imports DevExpress.XtraPrinting

Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property Frm_load As Long
    Public Property SelectedAmalyaNo As Long
    Public Property SelectedEnterNo As Long
    ''' <summary>
    ''' Typed as Object, so it accepts any value and readers must cast it back themselves.
    ''' </summary>
    Public Property DocumentType_Sheet As Object
End Class
