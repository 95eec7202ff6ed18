' Declares the login form's controls and its private state, and ties their lifetime to the form.
' The constructor builds the controls through InitializeComponent, and Dispose releases the
' components container before handing off to the base XtraForm.
Imports PrivaFen.SecurityLibalary
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmLogin
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers with Handles clauses attach to these controls.
    ''' </summary>
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnChangePass As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnEnter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UserNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UserPass As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UserName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnShowPass As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnPriceCheacker As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn0 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn5 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn6 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn7 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn8 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn9 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnBackUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHelp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PictureEditUser As DevExpress.XtraEditors.PictureEdit

    ''' <summary>
    ''' A 64-character hex string, which is the length of a SHA-256 digest.
    ''' </summary>
    Const ItemMasterRuntimeSchemaSqlSha256 As String = "E63F5FAE0AD9D8751C0C3DB9206CE1F24918F0DC3138F265BC60A766C448B147"

    Dim FLAG As Long = 0
    ''' <summary>
    ''' There is no As clause, so this field is typed Object rather than Boolean.
    ''' </summary>
    Dim ALT_F4 = False
    Private _maintenanceStop As Boolean
    ''' <summary>
    ''' Each form instance creates its own FingerPrint object when the form is constructed.
    ''' </summary>
    Dim ActiveOBJ As New FingerPrint
    ''' <summary>
    ''' Stays Nothing until something assigns it, so check it before releasing or disposing it.
    ''' </summary>
    Dim objMutex As Mutex

    Dim tmc As New PrivaFen.TrailLibalary.TimeChange
    Dim FormActiveControl = Nothing
    ''' <summary>
    ''' The property has no As clause, so it is typed Object and starts as an empty string.
    ''' </summary>
    Public Property FormType = ""
    Private _UseAtomicStartup As Boolean
    Private _AllowResidentSelectionReturn As Boolean
    Private _ReturnToCompanySelectionOnCancel As Boolean
    Private _presetUser As Boolean
    Private _SilentPassword As String

    ''' <summary>
    ''' Every WithEvents control above is Nothing until InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from finalization, so managed components are not
        ' touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class is always disposed, whether or not components exist.
        MyBase.Dispose(disposing)
    End Sub

End Class
