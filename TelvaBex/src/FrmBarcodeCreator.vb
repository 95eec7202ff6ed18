' Declares the designer half of a DevExpress form: grid column fields, plus public properties that
' other code can set to pass in barcode text, a title, two text lines, flags, a source DataTable
' and a list of IDs. Private fields hold the form's own state, and Dispose frees the designer's
' component container before handing off to the base form.
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports ZaldaTor.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmBarcodeCreator
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with Handles attach to these columns' events, and Friend
    ''' makes the columns reachable from anywhere in the same assembly.
    ''' </summary>
    Friend WithEvents colItemSarPayJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKmiaNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKmiaNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemPartNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSecondName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMadeYear As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemStoreName2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlraqmAltejary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlmaqas As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajItemNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemBayan As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemOnPay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSmartDeviceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlhozma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCysarexBarcodeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCysarexBarcode As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' As a Const, the value 300 is compiled directly into every expression that reads it.
    ''' </summary>
    Private Const BarcodeGridAutoLayoutRowLimit As Integer = 300

    Public Property TempBarcode = ""
    Public Property TempTitel = ""
    Public Property TempText1 = ""
    Public Property TempText2 = ""
    Public Property ISMultiCode = False
    Public Property ISMakhzonMelsavel = False
    ''' <summary>
    ''' Starts as an empty DataTable rather than Nothing, so reading it before any assignment does
    ''' not throw.
    ''' </summary>
    Public Property TempDT As DataTable = New DataTable
    Public Property TempFatoraID = 0
    Public Property TempDocumentType_Sheet = 0
    Public Property Sheet_ShowCysarex = 0
    Public Property IsHozmaCode = False
    ''' <summary>
    ''' Starts as an empty list, so callers can add IDs without creating it first.
    ''' </summary>
    Public Property IDNumberList As List(Of Long) = New List(Of Long)
    Private TempFatoraDT As DataTable = New DataTable
    Private IsSlahiaForm = False
    Private KmiaFeild As String = ""
    Private SarFeild As String = ""
    ''' <summary>
    ''' Holds Nothing until code assigns a package.
    ''' </summary>
    Private _hozmaPackage As SilaHozmaPrintPackage

    ''' <summary>
    ''' InitializeComponent runs first so that the designer fields exist before any later
    ''' constructor code uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer added nothing to it, and disposing is False
        ' on the finalizer path, where managed objects must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths, so the base form always releases its own handle.
        MyBase.Dispose(disposing)
    End Sub

End Class
