' Designer-generated half of a DevExpress XtraForm that declares its layout items and editors as
' WithEvents fields, holds three private state fields and releases its component container when
' the form is disposed.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmPurchaseAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls with Handles clauses.
    ''' </summary>
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReportLayoutDimensionEditor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDateFrom As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDateTo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSupplierName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCategoryEditor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutIncludeReturns As DevExpress.XtraLayout.LayoutControlItem

    Private _shell As SilaReportShellBinder
    Private _loading As Boolean
    Private _version As Integer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose call; when disposing is False
            ' the finalizer is running, so they are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes the base form dispose even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
