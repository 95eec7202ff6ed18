' Designer-side part of a DevExpress form that declares report popup-menu items, two numeric
' properties starting at zero, a DataTable created with the form, and report column-plan and
' shell-binder fields left unset, plus construction and disposal.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmHarakatKhedma
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionBtnPrint_2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionbtn_costomiz_print As DevExpress.XtraBars.BarButtonItem

    Property Frm_load As Long = 0
    Property Itmid As Long = 0

    Private MyDt As New DataTable

    Private Const ColumnLayoutVersion As String = "S-C1488"
    Private _columnPlan As VelratoReportColumnPlan
    Private _shell As SilaReportShellBinder

    ''' <summary>
    ''' Only builds the designer controls, so the other fields keep their declared values after
    ''' construction.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only on explicit disposal, not on the finalizer
        ' path, and only if the designer created it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in every case, whichever branch was taken.
        MyBase.Dispose(disposing)
    End Sub

End Class
