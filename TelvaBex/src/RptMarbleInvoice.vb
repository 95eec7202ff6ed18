' Prepares a DevExpress report for one print mode from a DataTable and a header object. Bind
' clears earlier output, checks the profit argument, and binds a projected copy of the data. It
' then shows only the bands and controls for that mode and loads header text and column totals
' into hidden report parameters. VelratoMarbleReportBrand copies company branding from an info row
' into the header, so it must run before Bind reads those fields. ModeCaption and LayoutKey turn a
' mode into a title and a layout key.
Imports System.Data
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

Partial Public Class RptMarbleInvoice
    Inherits XtraReport

    ''' <summary>
    ''' A profit object is accepted only in InternalWorkerPay mode with canViewWorkerWages True. Any
    ''' other combination throws before the report is touched.
    ''' </summary>
    Public Sub Bind(source As DataTable, header As VelratoMarbleReportHeader, mode As SilaMarblePrintMode, canViewWorkerWages As Boolean, Optional profit As VelratoMarbleProfit = Nothing)
        If profit IsNot Nothing Then
            If mode <> SilaMarblePrintMode.InternalWorkerPay OrElse Not canViewWorkerWages Then
                Throw New InvalidOperationException("أرباح النشاط تُطبع في كشف التشغيل الداخلي فقط.")
            End If
        End If

        ' This reset runs before the header null check. Even a call that then throws leaves the
        ' content cleared, worker bands hidden and worker and sale totals at zero, so values from
        ' an earlier Bind on this instance do not carry over.
        Me.PrintingSystem.ClearContent()
        Me.DataSource = Nothing
        SetNamedBandVisibility("WorkerPayDetail", False)
        SetNamedBandVisibility("WorkerSummary", False)
        SetReportParameter("WorkerTotal", 0D)
        SetReportParameter("SaleTotal", 0D)
        VelratoMarbleSummaryLayout.Clear(Me)
        If header Is Nothing Then Throw New ArgumentNullException(NameOf(header))
        ' The report binds to the projected table, but the summary builder further down is given
        ' the original source with the same mode and flag.
        Dim printed As DataTable = SilaMarbleReportProjection.CreateSafeTable(source, mode, canViewWorkerWages)
        ' Commerce bands serve both invoice modes. SketchWorkOrder matches none of the mode bands
        ' below, so every detail and summary band named here is hidden in that mode.
        Dim showCommerce As Boolean = mode = SilaMarblePrintMode.CustomerInvoice OrElse mode = SilaMarblePrintMode.ServicesInvoice
        Me.DataSource = printed
        Me.DataMember = String.Empty
        SetNamedBandVisibility("CommerceDetail", showCommerce)
        SetNamedBandVisibility("OperationDetail", mode = SilaMarblePrintMode.OperationTicket)
        SetNamedBandVisibility("WorkerPayDetail", mode = SilaMarblePrintMode.InternalWorkerPay)
        SetNamedBandVisibility("CommerceSummary", showCommerce)
        SetNamedBandVisibility("WorkerSummary", mode = SilaMarblePrintMode.InternalWorkerPay)
        SetNamedControlVisibility("CommerceHeader", showCommerce)
        SetNamedControlVisibility("OperationHeader", mode = SilaMarblePrintMode.OperationTicket)
        SetNamedControlVisibility("WorkerHeader", mode = SilaMarblePrintMode.InternalWorkerPay)
        ' The printed table must have an Edges column, or indexing it throws. A DBNull value
        ' converts to an empty string, so null and blank edges both count as absent.
        SetNamedControlVisibility("EdgeLegend", printed.Rows.Cast(Of DataRow)().Any(Function(printedRow) Convert.ToString(printedRow("Edges")).Length > 0))
        SetReportParameter("ReportTitle", ModeCaption(mode))

        ' These names must match the layout's parameters exactly, because an unknown name quietly
        ' creates a new hidden parameter instead of filling the designed one.
        SetReportParameter("FatoraTitel", header.CompanyName)
        SetReportParameter("FatoraSubTitel", header.CompanySubTitle)
        SetReportParameter("Adress", header.CompanyAddress)
        SetReportParameter("FatoraTitel_2", header.CompanyName2)
        SetReportParameter("FatoraSubTitel_2", header.CompanySubTitle2)
        SetReportParameter("Adress_2", header.CompanyAddress2)

        SetReportParameter("InvoiceNumber", header.InvoiceNumber)
        SetReportParameter("InvoiceDate", header.InvoiceDate)
        SetReportParameter("CustomerName", header.CustomerName)
        SetReportParameter("CurrencyName", header.CurrencyName)
        SetReportParameter("InvoiceNote", header.InvoiceNote)
        SetReportParameter("Note", header.BottomNote)
        SetReportParameter("CharTotal", header.AmountInWords)
        SetReportParameter("QrText", header.QrText)
        SetReportParameter("UserName", header.UserName)
        ' Each total is computed from the projected table, so columns the projection leaves out
        ' feed no values into these sums.
        SetReportParameter("GrossTotal", SilaMarbleReportProjection.Total(printed, "GrossAmount"))
        SetReportParameter("DiscountTotal", SilaMarbleReportProjection.Total(printed, "DiscountAmount"))
        SetReportParameter("NetTotal", SilaMarbleReportProjection.Total(printed, "NetAmount"))
        SetReportParameter("WorkerTotal", SilaMarbleReportProjection.Total(printed, "WorkerAmount"))
        SetReportParameter("SaleTotal", SilaMarbleReportProjection.Total(printed, "SaleAmount"))
        ' SaleTotal is always set, but its caption and label show only when the column exists and
        ' at least one row holds a non-null sale amount.
        Dim showSale As Boolean = printed.Columns.Contains("SaleAmount") AndAlso printed.Rows.Cast(Of DataRow)().Any(Function(printedRow) Not printedRow.IsNull("SaleAmount"))
        SetNamedControlVisibility("SaleSummaryCaption", showSale)
        SetNamedControlVisibility("SaleTotalLabel", showSale)
        VelratoMarbleSummaryLayout.Apply(Me, VelratoMarbleSummaryBuilder.Build(source, mode, canViewWorkerWages), profit)

        Dim logoBox As XRPictureBox = TryCast(Me.FindControl("Logo", True), XRPictureBox)
        If logoBox IsNot Nothing Then
            ' A Nothing path becomes an empty string, which leaves the picture box with no image
            ' URL.
            logoBox.ImageUrl = If(header.LogoPath, String.Empty)
            ' LogoSetting 1 aligns the logo right and 2 aligns it left. Every other value,
            ' including the 0 set when parsing fails, centres it.
            logoBox.ImageAlignment = If(header.LogoSetting = 1, ImageAlignment.MiddleRight, If(header.LogoSetting = 2, ImageAlignment.MiddleLeft, ImageAlignment.MiddleCenter))
        End If
        ' Turning this off stops the preview from prompting the user for the hidden parameters set
        ' above.
        Me.RequestParameters = False
    End Sub

    Private Sub SetNamedBandVisibility(name As String, visible As Boolean)
        For Each band As Band In Me.Bands
            SetBandVisibility(band, name, visible)
        Next
    End Sub

    ''' <summary>
    ''' Matching is ordinal and case-sensitive. The walk goes into sub-bands and into the bands of
    ''' each DetailReportBand, so every band with the same name at any depth gets the same
    ''' visibility.
    ''' </summary>
    Private Shared Sub SetBandVisibility(band As Band, name As String, visible As Boolean)
        If String.Equals(band.Name, name, StringComparison.Ordinal) Then band.Visible = visible
        For Each subBand As SubBand In band.SubBands
            SetBandVisibility(subBand, name, visible)
        Next
        Dim detail = TryCast(band, DetailReportBand)
        If detail IsNot Nothing Then
            For Each nested As Band In detail.Bands
                SetBandVisibility(nested, name, visible)
            Next
        End If
    End Sub

    Private Sub SetNamedControlVisibility(name As String, visible As Boolean)
        ' FindControl with True also searches nested containers. A name the layout lacks is
        ' ignored instead of raising an error.
        Dim control = Me.FindControl(name, True)
        If control IsNot Nothing Then control.Visible = visible
    End Sub

    ''' <summary>
    ''' An existing parameter keeps its declared type and only its value changes. A new one takes
    ''' its type from the first value given, or String when that value is Nothing.
    ''' </summary>
    Private Sub SetReportParameter(name As String, value As Object)
        Dim parameter = Me.Parameters(name)
        If parameter Is Nothing Then
            parameter = New Parameter() With {
                .Name = name,
                .Type = If(value Is Nothing, GetType(String), value.GetType()),
                .Visible = False}
            Me.Parameters.Add(parameter)
        End If
        parameter.Value = value
    End Sub

    ''' <summary>
    ''' Any enum value outside these five cases throws ArgumentOutOfRangeException, so a new mode
    ''' needs its own caption here.
    ''' </summary>
    Public Shared Function ModeCaption(mode As SilaMarblePrintMode) As String
        Select Case mode
            Case SilaMarblePrintMode.CustomerInvoice : Return "فاتورة الرخام والمصنعيات"
            Case SilaMarblePrintMode.ServicesInvoice : Return "فاتورة المصنعيات"
            Case SilaMarblePrintMode.OperationTicket : Return "ورقة تشغيل الرخام"
            Case SilaMarblePrintMode.InternalWorkerPay : Return "تقرير ربح الفاتورة"
            Case SilaMarblePrintMode.SketchWorkOrder : Return "أمر التشغيل"
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(mode))
        End Select
    End Function

    ''' <summary>
    ''' The key embeds the enum member's name. For example, CustomerInvoice gives
    ''' "RptMarbleInvoiceV4_CustomerInvoice", while ServicesInvoice falls to the last branch and
    ''' gives "RptMarbleInvoiceV2_ServicesInvoice". Renaming an enum member therefore changes the
    ''' key.
    ''' </summary>
    Public Shared Function LayoutKey(mode As SilaMarblePrintMode) As String
        If mode = SilaMarblePrintMode.SketchWorkOrder Then
            Return "RptMarbleWorkOrderSketchV2"
        ElseIf mode = SilaMarblePrintMode.CustomerInvoice OrElse mode = SilaMarblePrintMode.InternalWorkerPay Then
            Return "RptMarbleInvoiceV4_" & mode.ToString()
        ElseIf mode = SilaMarblePrintMode.OperationTicket Then
            Return "RptMarbleInvoiceV3_" & mode.ToString()
        Else
            Return "RptMarbleInvoiceV2_" & mode.ToString()
        End If
    End Function

End Class

''' <summary>
''' The string properties default to empty, so Bind passes empty text rather than Nothing unless a
''' caller assigns Nothing.
''' </summary>
Public MustInherit Class VelratoMarbleBrandHeader
    Public Property CompanyName As String = String.Empty
    Public Property CompanySubTitle As String = String.Empty
    Public Property CompanyAddress As String = String.Empty
    Public Property CompanyName2 As String = String.Empty
    Public Property CompanySubTitle2 As String = String.Empty
    Public Property CompanyAddress2 As String = String.Empty
    Public Property BottomNote As String = String.Empty
    Public Property LogoSetting As Integer
    Public Property LogoPath As String = String.Empty
End Class

Public NotInheritable Class VelratoMarbleReportHeader
    Inherits VelratoMarbleBrandHeader

    Public Property InvoiceNumber As String = String.Empty
    Public Property InvoiceDate As String = String.Empty
    Public Property CustomerName As String = String.Empty
    Public Property CurrencyName As String = String.Empty
    Public Property InvoiceNote As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property QrText As String = String.Empty
    Public Property AmountInWords As String = String.Empty
End Class

Public NotInheritable Class VelratoMarbleReportBrand
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing for either argument makes this a no-op. A missing or null column gives an empty
    ''' string through ReadText.
    ''' </summary>
    Public Shared Sub ApplyCompanyInfo(header As VelratoMarbleBrandHeader, infoRow As DataRow)
        If header Is Nothing OrElse infoRow Is Nothing Then Return
        header.CompanyName = ReadText(infoRow, "Titel")
        header.CompanySubTitle = ReadText(infoRow, "SubTitel")
        header.CompanyAddress = ReadText(infoRow, "Adress")
        header.CompanyName2 = ReadText(infoRow, "Titel_2")
        header.CompanySubTitle2 = ReadText(infoRow, "SubTitel_2")
        header.CompanyAddress2 = ReadText(infoRow, "Adress_2")
        header.BottomNote = ReadText(infoRow, "Note")
        Dim parsedSetting As Decimal
        ' A missing value reaches TryParse as an empty string and fails, which yields 0. A parsed
        ' decimal goes through Convert.ToInt32, which rounds half to even ("2.5" gives 2, "1.5"
        ' gives 2) and throws OverflowException outside the Int32 range.
        If Decimal.TryParse(Convert.ToString(ReadRaw(infoRow, "LogoSetting"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsedSetting) Then
            header.LogoSetting = Convert.ToInt32(parsedSetting)
        Else
            header.LogoSetting = 0
        End If
        Dim imagePath As String = ReadText(infoRow, "ImagePath")
        ' The image name is joined under the rsc folder beside the executable. An empty ImagePath
        ' leaves LogoPath empty and does not point at the folder itself.
        header.LogoPath = If(imagePath.Length = 0, String.Empty, Application.StartupPath & "\rsc\" & imagePath)
    End Sub

    ''' <summary>
    ''' ReadRaw returns Nothing for a missing row, column or DBNull, so callers see a single case
    ''' for absent data.
    ''' </summary>
    Private Shared Function ReadRaw(row As DataRow, field As String) As Object
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return Nothing
        Return row(field)
    End Function

    Private Shared Function ReadText(row As DataRow, field As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        ' The value is converted with the current culture and then trimmed, so a value of only
        ' spaces becomes empty.
        Return Convert.ToString(row(field), Globalization.CultureInfo.CurrentCulture).Trim()
    End Function
End Class
