' Declares the designer half of a DevExpress form for a fixed-asset card: its edit controls,
' labels, action buttons, a group panel and a save-status bar, plus a few private fields. The
' constructor builds the controls through InitializeComponent, and Dispose releases the designer's
' component container along with the form.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json.Linq

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFixedAssetCard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose call passes disposing as True, and only on that path is the
        ' container freed; when no container was created the Nothing check skips it. The base form
        ' is disposed in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Identifiers come in pairs of a TextEdit for the ID beside a ComboBoxEdit for the name, here
    ''' and again for item and unit below.
    ''' </summary>
    Friend WithEvents InventoryTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InventoryTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblCustodyName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustodyName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblItemID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblUnitID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblAssetNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssetNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDepHistory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHeld As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActivate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' A SpinEdit holds a numeric value that can be stepped up and down, unlike the plain text
    ''' edits above.
    ''' </summary>
    Friend WithEvents UsefulLifeMonths As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Private Const PermissionName As String = "BarFixedAssetCard"

    ''' <summary>
    ''' Until assigned, these Long fields read 0, the String fields read Nothing and the Boolean
    ''' below reads False.
    ''' </summary>
    Private _pendingOpenAssetID As Long
    Private _pendingTreeAssetID As Long
    Private _pendingTreeAssetName As String
    Private _pendingTreeAssetDisplay As String

    Private _assetTreePrefilledFromTree As Boolean

    ''' <summary>
    ''' InitializeComponent must run first, because every WithEvents control field is Nothing until
    ''' it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
