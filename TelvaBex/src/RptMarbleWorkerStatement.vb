' Builds a printable statement of a technician's wages from a data table plus a header object.
' Bind checks the wage-viewing permission and the header, copies the source into a fixed-schema
' projection, and then fills hidden report parameters and the logo from the header.
' CreateStatementProjection rejects sources that lack any of nine columns. It converts each row
' through ReadText, ReadDecimal and ReadDate, which turn null cells into an empty string, zero or
' Date.MinValue. SetReportParameter creates a parameter the first time a name is used and takes
' its type from that first value.
Imports System.Globalization

Public Class RptMarbleWorkerStatement

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Bind(source As DataTable, header As VelratoMarbleWorkerStatementHeader, canViewWorkerWages As Boolean)
        ' The content, the data source and both totals are cleared before any check, so a failed
        ' permission or header check leaves no rows or totals from an earlier Bind on the report.
        PrintingSystem.ClearContent()
        DataSource = Nothing
        ' Zero values of 0D and 0 create WorkerTotal as Decimal and OperationCount as Integer on
        ' first use, which matches the types of the values assigned later in this method.
        SetReportParameter("WorkerTotal", 0D)
        SetReportParameter("OperationCount", 0)

        If Not canViewWorkerWages Then
            Throw New UnauthorizedAccessException("لا تتوفر لديك صلاحية عرض وطباعة أجور الفنيين.")
        End If

        If header Is Nothing Then
            Throw New ArgumentNullException(NameOf(header))
        End If

        ' Throws for a null source or a missing column, and in that case the report keeps the
        ' cleared state set above.
        Dim projection As DataTable = CreateStatementProjection(source)
        DataSource = projection
        DataMember = String.Empty

        SetReportParameter("ReportTitle", "كشف مصنعيات الفني")
        SetReportParameter("FatoraTitel", header.CompanyName)
        SetReportParameter("FatoraSubTitel", header.CompanySubTitle)
        SetReportParameter("Adress", header.CompanyAddress)
        SetReportParameter("FatoraTitel_2", header.CompanyName2)
        SetReportParameter("FatoraSubTitel_2", header.CompanySubTitle2)
        SetReportParameter("Adress_2", header.CompanyAddress2)
        SetReportParameter("TechnicianName", header.TechnicianName)
        ' Both dates are formatted with the invariant culture as year-month-day, so the digits and
        ' the order stay the same under any current culture.
        SetReportParameter("FromDateText", header.FromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        SetReportParameter("ToDateText", header.ToDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        SetReportParameter("UserName", header.UserName)
        ' The projection's WageAmount cells are never null, because ReadDecimal has already mapped
        ' nulls to zero.
        SetReportParameter("WorkerTotal", SilaMarbleReportProjection.Total(projection, "WageAmount"))
        SetReportParameter("OperationCount", projection.Rows.Count)

        Dim logoPicture As DevExpress.XtraReports.UI.XRPictureBox = TryCast(FindControl("Logo", True), DevExpress.XtraReports.UI.XRPictureBox)
        If logoPicture IsNot Nothing Then
            ' A null LogoPath becomes an empty URL.
            logoPicture.ImageUrl = If(header.LogoPath, String.Empty)
            ' A LogoSetting of 1 aligns the logo right, 2 aligns it left, and any other value
            ' centres it.
            logoPicture.ImageAlignment = If(header.LogoSetting = 1,
                                            DevExpress.XtraPrinting.ImageAlignment.MiddleRight,
                                            If(header.LogoSetting = 2,
                                               DevExpress.XtraPrinting.ImageAlignment.MiddleLeft,
                                               DevExpress.XtraPrinting.ImageAlignment.MiddleCenter))
        End If

        ' Every parameter has been set in code, so the viewer is told not to prompt the user for
        ' them.
        RequestParameters = False
    End Sub

    Private Shared Function CreateStatementProjection(source As DataTable) As DataTable
        If source Is Nothing Then
            Throw New ArgumentNullException(NameOf(source))
        End If

        ' The loop throws on the first missing name, and the message names that column.
        For Each requiredColumn In New String() {
            "InvoiceNumber",
            "InvoiceDate",
            "ServiceName",
            "EdgesText",
            "Quantity",
            "UnitName",
            "NetServiceAmount",
            "WageRateText",
            "WageAmount"
        }
            If Not source.Columns.Contains(requiredColumn) Then
                Throw New ArgumentException("مصدر كشف الفني ينقصه الحقل " & requiredColumn)
            End If
        Next

        Dim projection As New DataTable("MarbleWorkerStatement")
        projection.Columns.Add("InvoiceDate", GetType(Date))
        For Each field In New String() {"InvoiceNumber", "ServiceName", "EdgesText", "UnitName", "WageRateText"}
            projection.Columns.Add(field, GetType(String))
        Next
        For Each field In New String() {"Quantity", "NetServiceAmount", "WageAmount"}
            projection.Columns.Add(field, GetType(Decimal))
        Next

        For Each sourceRow As DataRow In source.Rows
            Dim row = projection.NewRow()
            row("InvoiceDate") = ReadDate(sourceRow, "InvoiceDate")
            row("InvoiceNumber") = ReadText(sourceRow, "InvoiceNumber")
            row("ServiceName") = ReadText(sourceRow, "ServiceName")
            row("EdgesText") = ReadText(sourceRow, "EdgesText")
            row("Quantity") = ReadDecimal(sourceRow, "Quantity")
            row("UnitName") = ReadText(sourceRow, "UnitName")
            row("NetServiceAmount") = ReadDecimal(sourceRow, "NetServiceAmount")
            row("WageRateText") = ReadText(sourceRow, "WageRateText")
            row("WageAmount") = ReadDecimal(sourceRow, "WageAmount")
            projection.Rows.Add(row)
        Next

        Return projection
    End Function

    Private Shared Function ReadText(row As DataRow, field As String) As String
        ' Non-null cells are converted with the current culture, so a numeric or date cell formats
        ' by the user's locale.
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            Return String.Empty
        End If

        Return Convert.ToString(row(field), CultureInfo.CurrentCulture)
    End Function

    Private Shared Function ReadDecimal(row As DataRow, field As String) As Decimal
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            Return 0D
        End If

        ' The invariant culture means a text cell such as "1.5" reads as one and a half under any
        ' locale.
        Return Convert.ToDecimal(row(field), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadDate(row As DataRow, field As String) As Date
        If Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            ' A null date becomes Date.MinValue, so the projection's Date column never holds
            ' DBNull.
            Return Date.MinValue
        End If

        Return Convert.ToDateTime(row(field), CultureInfo.InvariantCulture)
    End Function

    Private Sub SetReportParameter(name As String, value As Object)
        Dim parameter = Parameters(name)
        ' When the name is absent, a hidden parameter is added and its Value is then set below.
        If parameter Is Nothing Then
            parameter = New DevExpress.XtraReports.Parameters.Parameter With {
                .Name = name,
                .Type = If(value Is Nothing, GetType(String), value.GetType()),
                .Visible = False
            }
            Parameters.Add(parameter)
        End If

        parameter.Value = value
    End Sub

    Public Shared Function LayoutKey() As String
        Return "RptMarbleWorkerStatement"
    End Function
End Class
