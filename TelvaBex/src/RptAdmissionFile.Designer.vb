Imports DevExpress.XtraReports.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptAdmissionFile
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer

    Friend WithEvents TopMargin As TopMarginBand
    Friend WithEvents BottomMargin As BottomMarginBand
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents HeaderTable As XRTable
    Friend WithEvents Detail As DetailBand
    Friend WithEvents SecAdmission As XRLabel
    Friend WithEvents AdmissionTable As XRTable
    Friend WithEvents SecDiagnosis As XRLabel
    Friend WithEvents LblDiagnosis As XRLabel
    Friend WithEvents DischargeReport As DetailReportBand
    Friend WithEvents DischargeDetail As DetailBand
    Friend WithEvents SecDischarge As XRLabel
    Friend WithEvents DischargeTable As XRTable
    Friend WithEvents NotesReport As DetailReportBand
    Friend WithEvents NotesHeader As GroupHeaderBand
    Friend WithEvents SecNotes As XRLabel
    Friend WithEvents NotesHead As XRTable
    Friend WithEvents NotesDetail As DetailBand
    Friend WithEvents NotesRow As XRTable
    Friend WithEvents PageFooter As PageFooterBand
    Friend WithEvents LblPrintedBy As XRLabel
    Friend WithEvents PageNumber As XRPageInfo
    Friend WithEvents AdmissionTable_Row0 As XRTableRow
    Friend WithEvents AdmissionTable_R0C0 As XRTableCell
    Friend WithEvents AdmissionTable_R0C1 As XRTableCell
    Friend WithEvents AdmissionTable_R0C2 As XRTableCell
    Friend WithEvents AdmissionTable_R0C3 As XRTableCell
    Friend WithEvents AdmissionTable_Row1 As XRTableRow
    Friend WithEvents AdmissionTable_R1C0 As XRTableCell
    Friend WithEvents AdmissionTable_R1C1 As XRTableCell
    Friend WithEvents AdmissionTable_R1C2 As XRTableCell
    Friend WithEvents AdmissionTable_R1C3 As XRTableCell
    Friend WithEvents AdmissionTable_Row2 As XRTableRow
    Friend WithEvents AdmissionTable_R2C0 As XRTableCell
    Friend WithEvents AdmissionTable_R2C1 As XRTableCell
    Friend WithEvents AdmissionTable_R2C2 As XRTableCell
    Friend WithEvents AdmissionTable_R2C3 As XRTableCell
    Friend WithEvents AdmissionTable_Row3 As XRTableRow
    Friend WithEvents AdmissionTable_R3C0 As XRTableCell
    Friend WithEvents AdmissionTable_R3C1 As XRTableCell
    Friend WithEvents AdmissionTable_R3C2 As XRTableCell
    Friend WithEvents AdmissionTable_R3C3 As XRTableCell
    Friend WithEvents AdmissionTable_Row4 As XRTableRow
    Friend WithEvents AdmissionTable_R4C0 As XRTableCell
    Friend WithEvents AdmissionTable_R4C1 As XRTableCell
    Friend WithEvents AdmissionTable_R4C2 As XRTableCell
    Friend WithEvents AdmissionTable_R4C3 As XRTableCell
    Friend WithEvents NotesHead_Row0 As XRTableRow
    Friend WithEvents NotesHead_R0C0 As XRTableCell
    Friend WithEvents NotesHead_R0C1 As XRTableCell
    Friend WithEvents NotesHead_R0C2 As XRTableCell
    Friend WithEvents NotesHead_R0C3 As XRTableCell
    Friend WithEvents NotesHead_R0C4 As XRTableCell
    Friend WithEvents NotesHead_R0C5 As XRTableCell
    Friend WithEvents NotesHead_R0C6 As XRTableCell
    Friend WithEvents NotesHead_R0C7 As XRTableCell
    Friend WithEvents DischargeTable_Row0 As XRTableRow
    Friend WithEvents DischargeTable_R0C0 As XRTableCell
    Friend WithEvents DischargeTable_R0C1 As XRTableCell
    Friend WithEvents DischargeTable_R0C2 As XRTableCell
    Friend WithEvents DischargeTable_R0C3 As XRTableCell
    Friend WithEvents DischargeTable_Row1 As XRTableRow
    Friend WithEvents DischargeTable_R1C0 As XRTableCell
    Friend WithEvents DischargeTable_R1C1 As XRTableCell
    Friend WithEvents DischargeTable_R1C2 As XRTableCell
    Friend WithEvents DischargeTable_R1C3 As XRTableCell
    Friend WithEvents NotesRow_Row0 As XRTableRow
    Friend WithEvents NoteCellAt As XRTableCell
    Friend WithEvents NoteCellNurse As XRTableCell
    Friend WithEvents NoteCellBP As XRTableCell
    Friend WithEvents NoteCellPulse As XRTableCell
    Friend WithEvents NoteCellTemp As XRTableCell
    Friend WithEvents NoteCellResp As XRTableCell
    Friend WithEvents NoteCellO2 As XRTableCell
    Friend WithEvents NoteCellText As XRTableCell
    Friend WithEvents HeaderTable_Row0 As XRTableRow
    Friend WithEvents CellFacility As XRTableCell
    Friend WithEvents HeaderTable_Row1 As XRTableRow
    Friend WithEvents CellFacilitySub As XRTableCell
    Friend WithEvents HeaderTable_Row2 As XRTableRow
    Friend WithEvents CellTitle As XRTableCell
    Friend WithEvents HeaderTable_Row3 As XRTableRow
    Friend WithEvents CellPatientLine As XRTableCell

    Public Const NoNotesText As String = "لا توجد ملاحظات تمريض مسجّلة لهذا الدخول."
    Public Const EmptyValueText As String = "—"

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
