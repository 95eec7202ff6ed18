' Bundles a set of security settings as plain settable properties inside a private nested class,
' with no logic of its own to validate or convert them.
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPivotGrid
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.VisualBasic.ApplicationServices
Imports Newtonsoft.Json
Imports ZaldaTor
Imports DevExpress.XtraPdfViewer

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Partial Private NotInheritable Class SecurityGroupClipboard
        Public Property SourceName As String
        ''' <summary>
        ''' Keys compare ordinally and ignore case, so "Edit" and "edit" address one row. Every new
        ''' instance starts with an empty dictionary rather than Nothing.
        ''' </summary>
        Public Property Rows As New Dictionary(Of String, Tuple(Of Boolean, Object))(StringComparer.OrdinalIgnoreCase)
        Public Property GrantUnavailable As Boolean
        Public Property Pins As New List(Of SilaWorkspaceRouteDescriptor)
        ''' <summary>
        ''' Uses the same case-insensitive comparer as Rows.
        ''' </summary>
        Public Property HomeSections As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Public Property UserSarType As Integer
        ''' <summary>
        ''' Percent values stay as strings and are not parsed here.
        ''' </summary>
        Public Property AlkhasmPercent As String
        Public Property HospitalAlkhasmType As Integer
        Public Property HospitalAlkhasmPercent As String
        ''' <summary>
        ''' Adding the same sheet id twice leaves one entry.
        ''' </summary>
        Public Property Sheets As New HashSet(Of Long)
    End Class

End Class
