' Declares this form's state: a company set shared by all instances with its own lock object,
' per-instance SQL and text fields that start empty, two key sets using exact ordinal matching,
' and totals starting at zero; the constructor builds the designer controls and Dispose frees them
' before the base form.
Imports DevExpress.Office.Utils
Imports DevExpress.PivotGrid.Export
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model.NumberFormatting
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Being Shared, this one set serves every open form instance.
    ''' </summary>
    Private Shared ReadOnly AllDimensionColumnsCompanies As HashSet(Of String) = New HashSet(Of String)()
    Private Shared ReadOnly AllDimensionColumnsLock As Object = New Object()
    Dim TempFrmSearchTree As FrmSearchTree = New FrmSearchTree
    Private _scopedFinalBalanceSql As String = ""
    Private _scopedFinalCurrenciesSql As String = ""
    Private _statementAuthorityIdentity As String = ""
    Private _statementBranchCondition As String = ""
    Private _statementCompleteBranchText As String = ""
    ''' <summary>
    ''' Ordinal comparison keeps keys differing only in letter case as separate entries.
    ''' </summary>
    Private _fatoraDetailKeys As HashSet(Of String) = New HashSet(Of String)(StringComparer.Ordinal)
    Private _loadedFatoraDetailKeys As HashSet(Of String) = New HashSet(Of String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Lacking an As clause, these fields are typed Object, each holding a boxed Double 0.0.
    ''' </summary>
    Private SumMa = 0.0, SumDa = 0.0, SumMelsavel = 0.0, TreeMelsavelBtween = 0.0, TreeMelsavelBefore = 0.0

    'Required by the Windows Form Designer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container can be Nothing, so it is checked before disposing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
