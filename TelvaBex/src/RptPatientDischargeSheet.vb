' Checks that the caller's section table has String title and body columns, copies those two
' values into a fresh table with blank bodies replaced by a placeholder, fills the header cells,
' then binds the copy as the report's data source.
Imports DevExpress.XtraReports.UI

Public Class RptPatientDischargeSheet

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub ConfigureReport(sections As DataTable, patientHeader As String, formHeader As String)
        If sections Is Nothing Then Throw New ArgumentNullException(NameOf(sections))

        For Each requiredColumn As String In {"SectionTitle", "SectionBody"}
            ' Requiring String-typed columns means each non-null value read below is already a
            ' String for CStr.
            If Not sections.Columns.Contains(requiredColumn) OrElse sections.Columns(requiredColumn).DataType IsNot GetType(String) Then
                Throw New ArgumentException("Sections must contain String columns SectionTitle and SectionBody.", NameOf(sections))
            End If
        Next

        Dim sourceTable As New DataTable("Sections")
        sourceTable.Columns.Add("SectionTitle", GetType(String))
        sourceTable.Columns.Add("SectionBody", GetType(String))

        For Each row As DataRow In sections.Rows
            ' Reading fields of a deleted row throws, so such rows are rejected before any
            ' copying.
            If row.RowState = DataRowState.Deleted Then
                Throw New ArgumentException("Sections cannot contain deleted rows.", NameOf(sections))
            End If

            Dim title As String = If(row.IsNull("SectionTitle"), String.Empty, CStr(row("SectionTitle")))
            Dim body As String = If(row.IsNull("SectionBody"), String.Empty, CStr(row("SectionBody")))

            ' A whitespace-only body such as "  " prints as "Not documented", while a null title
            ' stays empty.
            sourceTable.Rows.Add(title, If(String.IsNullOrWhiteSpace(body), "Not documented", body))
        Next

        CellFacility.Text = String.Empty
        CellPatient.Text = If(patientHeader, String.Empty)
        CellEncounter.Text = If(formHeader, String.Empty)

        ' An empty DataMember binds the report to the copied table itself.
        DataMember = String.Empty
        DataSource = sourceTable
    End Sub

End Class
