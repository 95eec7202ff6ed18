' Declares the form's labels, text and date editors, combo boxes, buttons and a popup menu with
' its bar items, plus the state the form's code keeps. That state is two public Long properties,
' three Boolean flags, a cancellation source with an Integer counter, a fixed column list and one
' pending Long number, all starting at zero, False or Nothing. Construction runs
' InitializeComponent, and Dispose releases the components container before the base form cleans
' up.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets handler methods attach to their events through
    ''' Handles clauses rather than AddHandler calls.
    ''' </summary>
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As TableLayoutPanel
    Friend WithEvents SickNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MobileSearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents mobile_search As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SickBarcodeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickBarcode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NamePartsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Grp_name As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NameParts As TableLayoutPanel
    Friend WithEvents name_1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents name_2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents name_3 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents name_4 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SickNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BirthDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BirthDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents AgeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents age_yer As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SexLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Sex As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BloodGroupLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BloodGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MobileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Mobile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnPrint_sick_card As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintQRCode As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' MoreMenu and the More bar items are declared next to this BarManager, which a DevExpress
    ''' popup menu relies on to be shown.
    ''' </summary>
    Friend WithEvents MoreManager As DevExpress.XtraBars.BarManager
    Friend WithEvents MoreMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MoreAllowEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MoreServices As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MoreShowTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MorePrintCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MorePreviewCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MorePrintQr As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MorePreviewQr As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' Both properties start at 0 and are public, so a caller can set them after construction and
    ''' before the form is shown.
    ''' </summary>
    Public Property Frm_load As Long = 0
    Public Property SelectedSickNo As Long = 0
    ''' <summary>
    ''' Class-level Dim fields are Private, and all three flags start as False.
    ''' </summary>
    Dim Skip_Event As Boolean = False
    Dim Skip_Fill_Grid As Boolean = False
    Dim Skip_Checked As Boolean = False
    ''' <summary>
    ''' Starts as Nothing, so calling Cancel on it before it is assigned would throw a
    ''' NullReferenceException.
    ''' </summary>
    Private SickSearchCTS As CancellationTokenSource
    Private SickSearchVersion As Integer = 0
    ''' <summary>
    ''' Each of the six column names carries the prefix "a.", so any query built with this list must
    ''' alias its source table as a.
    ''' </summary>
    Private Const SickGridColumns As String = "a.SickNo,a.SickName,a.Mobile,a.BirthDate,a.SickPlace,a.SaveDate"
    ''' <summary>
    ''' Defaults to 0 until something assigns it.
    ''' </summary>
    Private _workspaceSickNoToLoad As Long

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the components container
        ' throws.
        Try
            ' When disposing is False, the call comes from finalization and managed objects are
            ' left alone. Components is Nothing when no container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
