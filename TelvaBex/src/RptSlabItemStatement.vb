' Binds one slab item statement to this DevExpress report. Bind clears earlier output, sets the
' row table built from the statement as the data source, then passes company, item, date and total
' values into report parameters through SetReportParameter. SetReportParameter adds any parameter
' the layout lacks, so Bind works whether or not the layout declares them. RequestParameters is
' turned off so the viewer uses these values without prompting.
Imports System.Globalization

''' <summary>
''' Shows item-level dimensional breakdown with totals.
''' </summary>
Partial Public Class RptSlabItemStatement
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Shared ReadOnly Property LayoutKey As String = "RptSlabItemStatement"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Bind(statement As VelratoSlabItemStatement, companyTitle As String, companyAddress As String, userName As String)
        If statement Is Nothing Then Throw New ArgumentNullException(NameOf(statement))

        ' Clearing pages and the old source first keeps a second Bind from showing rows or pages
        ' of the previous statement.
        PrintingSystem.ClearContent()
        DataSource = Nothing

        Dim table As DataTable = VelratoSlabAreaLogic.ToReportTable(statement)
        DataSource = table
        ' An empty DataMember makes the table itself the row source.
        DataMember = String.Empty

        ' Populate parameters with statement-specific data
        SetReportParameter("ReportCompany", If(companyTitle, String.Empty).Trim())
        ' Null inputs become empty strings before Trim, so a missing address or user prints blank
        ' instead of throwing.
        SetReportParameter("ReportAddress", If(companyAddress, String.Empty).Trim())
        SetReportParameter("ReportUser", If(userName, String.Empty).Trim())

        ' Item identity
        SetReportParameter("ItemNumberText", statement.ItemID.ToString(CultureInfo.InvariantCulture))
        SetReportParameter("ItemCodeText", statement.ItemCode)
        SetReportParameter("ItemNameText", statement.ItemName)
        ' The fixed pattern and invariant culture give year-month-day digits whatever the
        ' machine's locale.
        SetReportParameter("PrintDateText", DateTime.Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

        ' Totals parameters
        SetReportParameter("PackCountValue", statement.PackCount)
        SetReportParameter("UnsoldCountValue", statement.UnsoldCount)
        SetReportParameter("UnsoldAreaText", VelratoSlabAreaLogic.FormatArea(statement.UnsoldArea))
        SetReportParameter("SoldCountValue", statement.SoldCount)
        SetReportParameter("SoldAreaText", VelratoSlabAreaLogic.FormatArea(statement.SoldArea))
        SetReportParameter("TotalCountValue", statement.TotalCount)
        SetReportParameter("TotalAreaText", VelratoSlabAreaLogic.FormatArea(statement.TotalArea))
        SetReportParameter("CentimeterRowCount", statement.CentimeterRowCount)

        ' Show/hide centimeter note based on data
        Dim centimeterNote As DevExpress.XtraReports.UI.XRLabel = TryCast(FindControl("CentimeterNoteLabel", True), DevExpress.XtraReports.UI.XRLabel)
        ' The note shows only when at least one centimeter row exists. A layout without the label
        ' is skipped.
        If centimeterNote IsNot Nothing Then centimeterNote.Visible = statement.CentimeterRowCount > 0

        RequestParameters = False
    End Sub

    Private Sub SetReportParameter(name As String, value As Object)
        Dim param = Parameters(name)
        ' A parameter the layout lacks is added hidden and typed from its first value, or as
        ' String when that value is null.
        If param Is Nothing Then
            param = New DevExpress.XtraReports.Parameters.Parameter() With {
                .Name = name,
                .Type = If(value Is Nothing, GetType(String), value.GetType()),
                .Visible = False
            }
            Parameters.Add(param)
        End If
        param.Value = value
    End Sub
End Class
