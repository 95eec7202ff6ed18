' Designer-generated DevExpress form that declares report layout items, a more button and a popup
' command menu with previous and next buttons, and calls InitializeComponent from its constructor
' before anything else.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmRoomHajeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind handlers to these fields and moves those bindings
    ''' whenever a field is reassigned.
    ''' </summary>
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutRoomStatus As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutRoomType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutRoomFloor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemCategory As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportCommandsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionBtnPrev As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnNext As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' Nullable, so Nothing can mean no category at all, apart from every real ID, zero included.
    ''' </summary>
    Private _selectedItemCategoryID As Long?
    Private _shell As SilaReportShellBinder

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose with an existing container,
        ' while the base call runs either way.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
