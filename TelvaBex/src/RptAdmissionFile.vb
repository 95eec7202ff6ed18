' Fills a DevExpress report with one patient's admission file. ConfigureReport writes the supplied
' values into header cells, the admission and discharge tables and several labels. It then binds a
' one-row table so the report and its discharge subreport print once, and gives the notes
' subreport a reformatted table. Blank or whitespace values pass through Plain, so table cells
' show a dash instead of empty text. FormatNotes is shared, so it can also be called on its own.
Imports DevExpress.XtraReports.UI

Partial Public Class RptAdmissionFile
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>Static values for one patient's admission file.</summary>
    Public Class AdmissionFileValues
        Public Property Facility As String = ""
        Public Property FacilitySub As String = ""
        Public Property EnterNo As String = ""
        Public Property SickName As String = ""
        Public Property SickBarcode As String = ""
        Public Property EiadaName As String = ""
        Public Property EiadaTypeName As String = ""
        Public Property DocName As String = ""
        Public Property RoomName As String = ""
        Public Property BedNo As String = ""
        Public Property EnterText As String = ""
        Public Property StateText As String = ""
        Public Property Diagnosis As String = ""
        Public Property IsDischarged As Boolean
        Public Property ExitText As String = ""
        Public Property StayText As String = ""
        Public Property InvoiceText As String = ""
        Public Property InvoiceDaysText As String = ""
        Public Property PrintedBy As String = ""
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Fills the header fields, the admission and discharge tables, the diagnosis,
    ''' the print line and the nursing-notes band.</summary>
    Public Sub ConfigureReport(ByVal values As AdmissionFileValues, ByVal notes As DataTable)
        ' Only values is required; notes may be Nothing, because FormatNotes handles that case.
        If values Is Nothing Then Throw New ArgumentNullException("values")

        ' Facility / hospital headers.
        Me.HeaderTable.Rows(0).Cells(0).Text = Plain(values.Facility, "")
        Me.HeaderTable.Rows(1).Cells(0).Text = Plain(values.FacilitySub, "")
        ' Each part falls back to a dash when blank, so a missing admission number still leaves
        ' readable text after its label.
        Me.HeaderTable.Rows(3).Cells(0).Text = "المريض: " & Plain(values.SickName, "—") &
                                               "      رقم الدخول: " & Plain(values.EnterNo, "—")

        ' Admission table fields.
        SetValue(Me.AdmissionTable, 0, 1, values.EnterNo)
        ' Arguments are table, row index and cell index. Only cells 1 and 3 of each row receive
        ' values here.
        SetValue(Me.AdmissionTable, 0, 3, values.SickName)
        SetValue(Me.AdmissionTable, 1, 1, values.SickBarcode)
        SetValue(Me.AdmissionTable, 1, 3, values.EiadaName)
        SetValue(Me.AdmissionTable, 2, 1, values.DocName)
        SetValue(Me.AdmissionTable, 2, 3, values.RoomName)
        SetValue(Me.AdmissionTable, 3, 1, values.BedNo)
        SetValue(Me.AdmissionTable, 3, 3, values.EiadaTypeName)
        SetValue(Me.AdmissionTable, 4, 1, values.EnterText)
        SetValue(Me.AdmissionTable, 4, 3, values.StateText)
        Me.LblDiagnosis.Text = Plain(values.Diagnosis, "—")

        ' Discharge table fields; the whole section collapses when not yet discharged.
        SetValue(Me.DischargeTable, 0, 1, values.ExitText)
        ' These cells are filled even before discharge; the DischargeReport visibility set below
        ' is what hides them.
        SetValue(Me.DischargeTable, 0, 3, values.StayText)
        SetValue(Me.DischargeTable, 1, 1, values.InvoiceText)
        SetValue(Me.DischargeTable, 1, 3, values.InvoiceDaysText)

        ' "Printed by" line.
        Me.LblPrintedBy.Text = If(Plain(values.PrintedBy, "") = "", "", "طُبع بواسطة: " & Plain(values.PrintedBy, ""))

        ' Bind a single-row carrier the two child report bands use.
        Dim carrier As New DataTable("AdmissionFile")
        ' One column and one row is enough to carry the admission number, and a single record
        ' makes the report's detail content print once.
        carrier.Columns.Add("EnterNo", GetType(String))
        carrier.Rows.Add(Plain(values.EnterNo, ""))
        ' DataMember is cleared so the report does not look for a named member inside the new
        ' table.
        Me.DataMember = String.Empty
        Me.DataSource = carrier

        Me.DischargeReport.DataSource = carrier
        ' When IsDischarged is False, the discharge subreport is hidden, although it is still
        ' bound.
        Me.DischargeReport.Visible = values.IsDischarged

        ' The notes subreport receives the reformatted copy, never the caller's table.
        Me.NotesReport.DataSource = FormatNotes(notes)
    End Sub

    ''' <summary>Formats notes rows newest-first. Never returns an empty table.</summary>
    Public Shared Function FormatNotes(ByVal notes As DataTable) As DataTable
        ' Every output column is a string, in the same order as the values passed to Rows.Add
        ' below.
        Dim outTable As New DataTable("Notes")
        For Each name As String In {"At", "Nurse", "BP", "Pulse", "Temp", "Resp", "O2", "Text"}
            outTable.Columns.Add(name, GetType(String))
        Next

        If notes IsNot Nothing Then
            ' The loop walks the rows backwards, reversing the input order. Output is newest-first
            ' only when the input rows are stored oldest-first.
            For i As Integer = notes.Rows.Count - 1 To 0 Step -1
                Dim row As DataRow = notes.Rows(i)
                ' Reading a field of a deleted row throws, so rows pending deletion are skipped.
                If row.RowState = DataRowState.Deleted Then Continue For

                ' Seconds are dropped. For example, a time of 14:07:33 prints as 14:07, after the
                ' date in yyyy-MM-dd form.
                Dim at As String = If(row.IsNull("NoteAt"), "",
                    Convert.ToDateTime(row("NoteAt"), Globalization.CultureInfo.InvariantCulture).
                        ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))

                outTable.Rows.Add(at,
                                  Cell(row, "NurseName"),
                                  Cell(row, "BloodPressure"),
                                  Cell(row, "Pulse"),
                                  Cell(row, "Temperature"),
                                  Cell(row, "Respiration"),
                                  Cell(row, "Oxygen"),
                                  Cell(row, "NoteText"))
            Next
        End If

        ' This covers a notes table that is Nothing, empty, or holds only deleted rows. The
        ' subreport then shows a single row with NoNotesText in the Text column.
        If outTable.Rows.Count = 0 Then
            outTable.Rows.Add("", "", "", "", "", "", "", NoNotesText)
        End If

        Return outTable
    End Function

    Private Shared Function Cell(ByVal row As DataRow, ByVal columnName As String) As String
        ' A missing column yields an empty string instead of throwing, so callers may pass tables
        ' without some vital-sign columns.
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function Plain(ByVal value As String, ByVal fallback As String) As String
        ' Nothing and whitespace-only input both reduce to an empty string. For example, "  " with
        ' fallback "—" returns "—", and " 12 " returns "12".
        Dim result As String = (If(value, "")).Trim()
        Return If(result = "", fallback, result)
    End Function

    Private Shared Sub SetValue(ByVal table As DevExpress.XtraReports.UI.XRTable,
                                ByVal rowIndex As Integer, ByVal cellIndex As Integer,
                                ByVal value As String)
        ' A row or cell index outside the table's layout throws here.
        DirectCast(table.Rows(rowIndex).Cells(cellIndex), XRTableCell).Text = Plain(value, "—")
    End Sub

End Class
