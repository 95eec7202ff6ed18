' Defines the fields, shared colours and lifetime code of a DevExpress XtraReport that lays out
' signature cells and three cash-table rows. The constructor runs InitializeComponent first,
' before anything else, and Dispose later releases the components container. The cell fields are
' Friend, so other code in the assembly can reach each cell directly and set its content before
' the report is printed.
Imports DevExpress.XtraReports.UI

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class RptShiftHospitalCloseA4
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The signature captions are numbered 0 to 4, while the signature spaces are numbered 1 to 4.
    ''' Code that pairs them by index must account for this offset.
    ''' </summary>
    Friend WithEvents XrSignSpace1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption4 As DevExpress.XtraReports.UI.XRTableCell
    ''' <summary>
    ''' The head, cash and bank rows each hold eight cells numbered 0 to 7. Code that fills a row by
    ''' index must stay within that range.
    ''' </summary>
    Friend WithEvents XrCashHead0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashHead7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashCash7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCashBank7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCloseCap6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCloseCap7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCloseCap3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCloseCap4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCloseCap5 As DevExpress.XtraReports.UI.XRTableCell

    ''' <summary>
    ''' Public Const values are inlined into calling code when it is compiled, so changing either
    ''' string requires rebuilding every caller.
    ''' </summary>
    Public Const PaperA4 As String = "A4"
    Public Const PaperA5 As String = "A5"

    ''' <summary>
    ''' These colours are Shared, so every report instance reuses the same values. The
    ''' three-argument FromArgb call produces a fully opaque colour.
    ''' </summary>
    Private Shared ReadOnly DarkColor As Color = Color.FromArgb(36, 86, 96)
    Private Shared ReadOnly TintColor As Color = Color.FromArgb(238, 245, 247)
    Private Shared ReadOnly TextColor As Color = Color.FromArgb(25, 48, 57)

    Public Sub New()
        InitializeComponent()
    End Sub

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is disposed only on an explicit Dispose call. The finalizer
        ' path passes False and skips managed cleanup.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs in both cases, so XtraReport always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
