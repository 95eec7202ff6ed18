Imports System.Drawing.Printing
Imports System.ComponentModel
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Rpt_Alamalya
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New

        Me.InitializeComponent
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If (disposing AndAlso Me.components IsNot Nothing) Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TopMargin As TopMarginBand
    Friend WithEvents BottomMargin As BottomMarginBand
    Friend WithEvents Detail As DetailBand
    Friend WithEvents XrControlStyle1 As XRControlStyle
    Friend WithEvents XrControlStyle2 As XRControlStyle
    Friend WithEvents XrControlStyle3 As XRControlStyle
    Friend WithEvents name1 As Parameters.Parameter
    Friend WithEvents name2 As Parameters.Parameter
    Friend WithEvents address As Parameters.Parameter
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents PageFooter As PageFooterBand
    Friend WithEvents XrPageInfo2 As XRPageInfo
    Friend WithEvents XrLabel22 As XRLabel
    Friend WithEvents XrLabel37 As XRLabel
    Friend WithEvents XrPageInfo1 As XRPageInfo
    Friend WithEvents UserName As Parameters.Parameter
    Friend WithEvents XrLabel33 As XRLabel
    Friend WithEvents age As Parameters.Parameter
    Friend WithEvents PicLogo As XRPictureBox
    Friend WithEvents duration As Parameters.Parameter
    Friend WithEvents doctorsTotal As Parameters.Parameter
    Friend WithEvents XrLabel34 As XRLabel
    Friend WithEvents XrLabel13 As XRLabel
    Friend WithEvents XrLabelOperationRef As XRLabel
    Friend WithEvents DetailReport As DetailReportBand
    Friend WithEvents Detail1 As DetailBand
    Friend WithEvents TeamHeader As ReportHeaderBand
    Friend WithEvents ReportFooter As ReportFooterBand
    Friend WithEvents SectionPatient As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TablePatient As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SectionOperation As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TableOperation As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SectionTeam As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TableTeam As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SectionNotes As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TableSignatures As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SectionPatientRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TablePatient_Row0 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TablePatient_Row1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TablePatient_Row2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TablePatient_Row3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TablePatient_Row4 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SectionOperationRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TableOperation_Row0 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TableOperation_Row1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TableOperation_Row2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TableOperation_Row3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SectionTeamRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TableTeamRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SectionNotesRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SignatureLineRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SignatureCaptionRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents DoctorsTotalLine As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents NotesText As XRLabel
    Friend WithEvents SectionPatient_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionPatient_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R0C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R0C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R1C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R1C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R1C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R1C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R2C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R2C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R2C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R2C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R3C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R3C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R3C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R3C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R4C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R4C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R4C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TablePatient_R4C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionOperation_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionOperation_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R0C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R0C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R1C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R1C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R1C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R1C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R2C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R2C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R2C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R2C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R3C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R3C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R3C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableOperation_R3C3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionTeam_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionTeam_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableTeam_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableTeam_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableTeam_R0C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionNotes_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SectionNotes_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R0C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R0C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R0C2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R1C0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R1C1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TableSignatures_R1C2 As DevExpress.XtraReports.UI.XRTableCell
End Class
