' Runs the form's load logic between OBJ.BeginAmbientConnection and OBJ.EndAmbientConnection, so
' the pair brackets everything FrmEsal_Load does.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports DevExpress.Data.ExpressionEditor

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmEsal_LoadEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OBJ.BeginAmbientConnection()
        Try
            FrmEsal_Load(sender, e)
        Finally
            ' Sits in Finally so the end call still pairs with the begin call when FrmEsal_Load
            ' throws.
            OBJ.EndAmbientConnection()
        End Try
    End Sub


End Class
