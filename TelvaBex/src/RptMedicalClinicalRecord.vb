''' <summary>
''' Checks that the sections table has SectionTitle and SectionBody columns, fills the report's
''' header cells, title and footer, then binds the report to a copy of the table.
''' </summary>
Public Class RptMedicalClinicalRecord

    Public Sub ConfigureReport(sections As DataTable, facility As String, patientHeader As String, encounterHeader As String, title As String)
        If sections Is Nothing OrElse Not sections.Columns.Contains("SectionTitle") OrElse Not sections.Columns.Contains("SectionBody") Then
            Throw New ArgumentException("Invalid clinical sections.")
        End If
        CellFacility.Text = facility
        CellPatient.Text = patientHeader
        CellEncounter.Text = encounterHeader
        CellReportTitle.Text = title
        LblFooter.Text = title
        ' Binding a copy keeps later edits to the caller's table out of the report's data.
        DataSource = sections.Copy()
        DataMember = ""
    End Sub

End Class
