''' <summary>
''' Builds the report from caller-supplied sections. ConfigureReport checks the input table, copies
''' each row into a fresh two-column table, fills the header cells and binds that copy as the
''' report's data source.
''' </summary>
Public Class RptCancerRegistry
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub ConfigureReport(sections As DataTable, patientHeader As String, formHeader As String)
        If sections Is Nothing Then
            Throw New ArgumentNullException(NameOf(sections))
        End If

        For Each columnName In {"SectionTitle", "SectionBody"}
            ' Both columns must exist and be typed String, so the CStr reads below never meet
            ' another type.
            If Not sections.Columns.Contains(columnName) OrElse sections.Columns(columnName).DataType IsNot GetType(String) Then
                Throw New ArgumentException("Sections must contain String columns SectionTitle and SectionBody.", NameOf(sections))
            End If
        Next

        Dim reportSections As New DataTable("Sections")
        reportSections.Columns.Add("SectionTitle", GetType(System.String))
        reportSections.Columns.Add("SectionBody", GetType(System.String))

        For Each row As DataRow In sections.Rows
            ' A deleted row's field values can't be read, so such rows are refused.
            If row.RowState = DataRowState.Deleted Then
                Throw New ArgumentException("Sections cannot contain deleted rows.", NameOf(sections))
            End If

            ' Null titles and bodies become empty strings.
            Dim sectionTitle As String = If(row.IsNull("SectionTitle"), String.Empty, CStr(row("SectionTitle")))
            Dim sectionBody As String = If(row.IsNull("SectionBody"), String.Empty, CStr(row("SectionBody")))
            ' A body of only spaces, such as "  ", is also shown as "Not documented"; titles are
            ' kept as given.
            reportSections.Rows.Add(sectionTitle, If(String.IsNullOrWhiteSpace(sectionBody), "Not documented", sectionBody))
        Next

        CellFacility.Text = String.Empty
        CellPatient.Text = If(patientHeader, String.Empty)
        CellEncounter.Text = If(formHeader, String.Empty)
        MyBase.DataMember = String.Empty
        MyBase.DataSource = reportSections
    End Sub
End Class
