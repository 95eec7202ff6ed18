' Produces the rows and the DevExpress report for a request-for-quotation document. LoadHeader
' reads the document number, date, book name and branch. CompanyRow uses that branch to fetch
' company details. BuildReport sets the report parameters and binds rows that BuildData filters
' from the caller's line table. The shared Text helper turns a missing row, a missing column or a
' DBNull into an empty string, so absent fields print blank.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraReports.UI

''' <summary>بيانات ومعاينة تقرير «طلب عرض أسعار» — جدول RfqRequest.</summary>
Public NotInheritable Class VelratoRfqPrintService

    Public Const Title As String = "طلب عرض أسعار"

    Public NotInheritable Class RequestHeader
        Public Property DocumentNo As String = String.Empty
        Public Property DocumentDate As Date?
        Public Property BookName As String = String.Empty
        Public Property BranchID As Long
        Public Property Note As String = String.Empty
    End Class

    ''' <summary>
    ''' The constructor is private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Column order matters because BuildData adds each row by position: line number, item, unit,
    ''' quantity.
    ''' </summary>
    Public Shared Function DataSchema() As DataTable
        Dim table As New DataTable("RfqRequest") With {
            .Locale = CultureInfo.InvariantCulture
        }
        table.Columns.Add("LineNo", GetType(Integer))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("UnitName", GetType(String))
        table.Columns.Add("Qty", GetType(Decimal))
        Return table
    End Function

    Public Shared Function BuildData(lines As DataTable) As DataTable
        Dim data = DataSchema()
        ' A null input still returns the empty schema, so the report always has a table to bind.
        If lines Is Nothing Then Return data
        Dim lineNo As Integer = 0
        For Each row As DataRow In lines.Rows
            ' Reading values from a deleted row throws, so deleted rows are skipped first.
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim qty As Decimal = If(lines.Columns.Contains("Qty") AndAlso Not IsDBNull(row("Qty")),
                                    Convert.ToDecimal(row("Qty"), CultureInfo.InvariantCulture), 0D)
            ' Rows whose quantity is missing, zero or negative are dropped, and lineNo counts only
            ' the rows kept. For example, quantities 2, 0 and 5 give line numbers 1 and 2.
            If qty <= 0D Then Continue For
            lineNo += 1
            data.Rows.Add(lineNo, Text(row, "ItemName"), Text(row, "UnitName"), qty)
        Next
        Return data
    End Function

    Public Shared Function LoadHeader(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      sheetId As Long,
                                      fatoraId As Long) As RequestHeader
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        ' Rows flagged Del=1 are excluded, and a null Del counts as not deleted. TOP(1) with ORDER
        ' BY IDNumber takes the lowest IDNumber, and the inner join means a row is found only if
        ' its sheet exists.
        Dim t = SilaOrderWorkflowSql.Query(connection, transaction,
           "SELECT TOP(1) ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," &
           "f.DocumentDate,ISNULL(s.SheetName,N'') AS SheetName," &
           "CONVERT(bigint,ISNULL(f.BranchID,0)) AS BranchID " &
           "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
           "WHERE f.DocumentType=@d AND f.FatoraID=@f AND ISNULL(f.Del,0)<>1 " &
           "ORDER BY f.IDNumber", "@d", sheetId, "@f", fatoraId)
        Dim header As New RequestHeader()
        ' When nothing matches, an empty header is returned instead of Nothing: BranchID is 0 and
        ' there is no date.
        If t.Rows.Count = 0 Then Return header
        Dim r = t.Rows(0)
        header.DocumentNo = Text(r, "DocumentNo")
        ' A blank document number falls back to the FatoraID, so ID 1520 prints as "1520".
        If header.DocumentNo = String.Empty Then
            header.DocumentNo = fatoraId.ToString(CultureInfo.InvariantCulture)
        End If
        ' Only the date part is kept, and the time of day is dropped.
        If Not IsDBNull(r("DocumentDate")) Then header.DocumentDate = Convert.ToDateTime(r("DocumentDate"), CultureInfo.InvariantCulture).Date
        header.BookName = Text(r, "SheetName")
        header.BranchID = SilaOrderWorkflowSql.ToLong(r("BranchID"))
        Return header
    End Function

    Public Shared Function BuildReport(lines As DataTable,
                                        header As RequestHeader,
                                        supplierName As String,
                                        company As DataRow) As RptRfqRequest
        Dim report As New RptRfqRequest()
        Try
            report.DataSource = BuildData(lines)
            ' An empty DataMember binds the DataTable itself as the row source.
            report.DataMember = ""
            ' Setting this to False stops the preview from asking the user for parameter values.
            report.RequestParameters = False
            SetParameter(report, "FatoraTitel", Text(company, "Titel"))
            SetParameter(report, "FatoraSubTitel", Text(company, "SubTitel"))
            SetParameter(report, "Adress", Text(company, "Adress"))
            SetParameter(report, "SupplierName", (If(supplierName, String.Empty)).Trim())
            SetParameter(report, "RequestNo", If(header Is Nothing, String.Empty, header.DocumentNo))
            ' The date is formatted with the invariant culture, so 5 March 2024 prints as
            ' 2024-03-05.
            SetParameter(report, "RequestDate",
                         If(header Is Nothing OrElse Not header.DocumentDate.HasValue, String.Empty,
                            header.DocumentDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)))
            SetParameter(report, "BookName", If(header Is Nothing, String.Empty, header.BookName))
            ' LoadHeader never sets Note, so this prints blank unless the caller fills it in.
            SetParameter(report, "NoteText", If(header Is Nothing, String.Empty, header.Note))
            Return report
        Catch
            ' If any setup step fails, the report is disposed before the exception is rethrown, so
            ' the caller never receives a half-built report.
            report.Dispose()
            Throw
        End Try
    End Function

    Public Shared Function CompanyRow(branchId As Long, connectionString As String) As DataRow
        Try
            ' Any failure is swallowed and yields Nothing. Text then reads every company parameter
            ' as an empty string.
            Dim t = VelratoBranchInfoProvider.ReadInfoCaptured(CObj(branchId), connectionString)
            Return If(t IsNot Nothing AndAlso t.Rows.Count > 0, t.Rows(0), Nothing)
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Sub SetParameter(report As XtraReport, name As String, value As Object)
        Dim p = report.Parameters(name)
        ' A parameter name that the report layout does not define is silently ignored.
        If p IsNot Nothing Then p.Value = value
    End Sub

    Private Shared Function Text(row As DataRow, field As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        Return Convert.ToString(row(field), CultureInfo.InvariantCulture).Trim()
    End Function
End Class
