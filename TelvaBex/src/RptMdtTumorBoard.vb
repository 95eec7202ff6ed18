' Validates a caller's section table, copies it into a new two-column table with blank values
' normalized, fills the header cells and binds that copy as the data source. The report therefore
' reads only the copy, so later edits to the caller's table do not reach it.
Imports DevExpress.XtraReports.UI

Public Class RptMdtTumorBoard

    Public Sub ConfigureReport(ByVal sections As DataTable, ByVal patientHeader As String, ByVal formHeader As String)
        If sections Is Nothing Then
            Throw New ArgumentNullException(NameOf(sections))
        End If

        ' Both columns must exist and be typed String, so an Int32 SectionTitle column is rejected
        ' even though its values could be converted.
        Dim requiredColumns() As String = {"SectionTitle", "SectionBody"}
        For i As Integer = 0 To requiredColumns.Length - 1
            Dim columnName As String = requiredColumns(i)
            If Not sections.Columns.Contains(columnName) OrElse
                sections.Columns(columnName).DataType IsNot GetType(String) Then
                Throw New ArgumentException("Sections must contain String columns SectionTitle and SectionBody.", NameOf(sections))
            End If
        Next i

        Dim sanitizedSections As New DataTable("Sections")
        sanitizedSections.Columns.Add("SectionTitle", GetType(String))
        sanitizedSections.Columns.Add("SectionBody", GetType(String))

        ' Rows are copied in source order, and an empty input table binds an empty table rather
        ' than failing. Deleted rows are rejected because reading their current values would
        ' throw.
        For Each sourceRow As DataRow In sections.Rows
            If sourceRow.RowState = DataRowState.Deleted Then
                Throw New ArgumentException("Sections cannot contain deleted rows.", NameOf(sections))
            End If

            Dim titleValue As String = If(sourceRow.IsNull("SectionTitle"), String.Empty, CStr(sourceRow("SectionTitle")))
            Dim bodyValue As String = If(sourceRow.IsNull("SectionBody"), String.Empty, CStr(sourceRow("SectionBody")))
            ' A null or whitespace-only body such as "  " becomes "Not documented", while a null
            ' title becomes an empty string and blank titles are kept as they are.
            sanitizedSections.Rows.Add(titleValue, If(String.IsNullOrWhiteSpace(bodyValue), "Not documented", bodyValue))
        Next sourceRow

        ' The facility cell is always cleared here, and null headers become empty text.
        CellFacility.Text = String.Empty
        CellPatient.Text = If(patientHeader, String.Empty)
        CellEncounter.Text = If(formHeader, String.Empty)

        ' An empty DataMember makes the binding use the table itself rather than a named member
        ' within it.
        Me.DataMember = String.Empty
        Me.DataSource = sanitizedSections
    End Sub

End Class
