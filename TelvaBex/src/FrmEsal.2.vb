' Holds the public properties and private state fields of the partial FrmEsal form, with a
' constructor that builds the designer components and a Dispose override that releases them before
' the base form cleans up.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Telegram.Bot
Imports System.ComponentModel
Imports TwainDotNet
Imports TwainDotNet.WinFroms
Imports System.Collections.Concurrent

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' These properties are typed Object, so a caller can assign any value; they start as 0, an
    ''' empty string or False.
    ''' </summary>
    Public Property FormType_Number As Object = 0
    Public Property DocumentType_Sheet As Object = 0
    Public Property TblEsalNo As Object = ""
    Public Property IsHospitalEsal As Boolean = False
    Public Property TempItemID As Object = 0
    Public Property IsEsalSaved As Object = False

    Private SelectedSheetName As Object = ""
    Private SelectedTblEsalNo As Object = ""
    Private SkipSetCurrSarf As Object = False
    Private SkipSetNisba As Object = False

    ''' <summary>
    ''' Each search form is created once, when FrmEsal is constructed, rather than on each use.
    ''' </summary>
    Private TempFrmSearchTree_da As New FrmSearchTree
    Private TempFrmSearchTree_ma As New FrmSearchTree
    Private FrmSearchFatoraPayShra As New FrmSearchFatora

    Private _sheetBranchId As Long = 0
    Private IsLoadingEsal As Boolean = False
    Private IsProgrammaticUpdate As Boolean = False
    Private IsBindingEsalGrid As Boolean = False
    Private EsalGridLoadVersion As Integer = 0

    'Required by the Windows Form Designer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, not on the finalizer path, and only
        ' if the container exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case so XtraForm can release its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
