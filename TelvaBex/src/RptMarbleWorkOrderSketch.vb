''' <summary>
''' Prints a sketch work order from a DataTable. Bind resets the report, binds a table projected for
''' the sketch work order mode and fills hidden parameters from the header. It then applies a
''' summary layout and sets the logo. Bind must run before printing because it sets DataSource.
''' While printing, the Detail band handler sizes each row's sketch area by whether that row has a
''' Sketch value.
''' </summary>
Public Class RptMarbleWorkOrderSketch

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Bind(source As DataTable, header As VelratoMarbleReportHeader)
        ' The reset runs before the header check, so a rebind with a null header still clears
        ' earlier data before throwing.
        PrintingSystem.ClearContent()
        DataSource = Nothing
        VelratoMarbleSummaryLayout.Clear(Me)

        If header Is Nothing Then
            Throw New ArgumentNullException(NameOf(header))
        End If

        Dim printable As DataTable =
            SilaMarbleReportProjection.CreateSafeTable(
                source,
                SilaMarblePrintMode.SketchWorkOrder,
                False)

        DataSource = printable
        DataMember = String.Empty

        ' Convert.ToString turns DBNull into an empty string, so the legend shows only if at least
        ' one projected row has non-empty Edges text.
        SetNamedControlVisibility(
            "EdgeLegend",
            printable.Rows.Cast(Of DataRow)().Any(
                Function(printed As DataRow) Convert.ToString(printed("Edges")).Length > 0))

        SetReportParameter("ReportTitle", RptMarbleInvoice.ModeCaption(SilaMarblePrintMode.SketchWorkOrder))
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
        SetReportParameter("UserName", header.UserName)

        ' The summary is built from the original source table, not from the projected table that
        ' the detail rows print.
        VelratoMarbleSummaryLayout.Apply(
            Me,
            VelratoMarbleSummaryBuilder.Build(source, SilaMarblePrintMode.SketchWorkOrder, False),
            Nothing)

        Dim logoPicture As DevExpress.XtraReports.UI.XRPictureBox =
            TryCast(FindControl("Logo", True), DevExpress.XtraReports.UI.XRPictureBox)
        If logoPicture IsNot Nothing Then
            logoPicture.ImageUrl = If(header.LogoPath, String.Empty)
            ' A LogoSetting of 1 aligns right and 2 aligns left; any other value, such as 0,
            ' centers the logo.
            logoPicture.ImageAlignment =
                If(header.LogoSetting = 1,
                    DevExpress.XtraPrinting.ImageAlignment.MiddleRight,
                    If(header.LogoSetting = 2,
                       DevExpress.XtraPrinting.ImageAlignment.MiddleLeft,
                       DevExpress.XtraPrinting.ImageAlignment.MiddleCenter))
        End If

        ' Turning this off stops the preview from prompting for the parameters that were just
        ' filled.
        RequestParameters = False

    End Sub

    Private Sub SetNamedControlVisibility(name As String, visible As Boolean)

        Dim control As DevExpress.XtraReports.UI.XRControl = FindControl(name, True)
        If control IsNot Nothing Then
            control.Visible = visible
        End If

    End Sub

    Private Sub SetReportParameter(name As String, value As Object)

        ' A missing parameter is created hidden, with its type taken from the first value, or
        ' String when that value is Nothing.
        Dim parameter As DevExpress.XtraReports.Parameters.Parameter = Parameters(name)
        If parameter Is Nothing Then
            parameter = New DevExpress.XtraReports.Parameters.Parameter() With {
                .Name = name,
                .Type = If(value Is Nothing, GetType(String), value.GetType()),
                .Visible = False
            }
            Parameters.Add(parameter)
        End If
        parameter.Value = value

    End Sub

    Private Sub DetailBeforePrintCompact(sender As Object,
                                         e As System.ComponentModel.CancelEventArgs) Handles Detail.BeforePrint

        Dim hasSketch As Boolean = False
        Dim sketchHeight As Single
        Try
            ' Any exception while reading the column, such as when the Sketch column is absent,
            ' counts as no sketch.
            Dim sketchBytes As Object = GetCurrentColumnValue("Sketch")
            hasSketch = (sketchBytes IsNot Nothing) AndAlso (Not Convert.IsDBNull(sketchBytes))
        Catch ex As Exception
            hasSketch = False
        End Try

        ' A row with a sketch gets a 60-unit table and a 56-unit picture. A row without one gets a
        ' 20-unit table and a hidden 1-unit picture.
        sketchHeight = If(hasSketch, 60.0F, 20.0F)
        Detail.HeightF = 20.0F

        SketchTable.HeightF = sketchHeight
        SketchPicture.Visible = hasSketch
        SketchPicture.HeightF = If(hasSketch, 56.0F, 1.0F)

    End Sub

    ''' <summary>
    ''' The key comes from the invoice report's lookup for the sketch work order mode.
    ''' </summary>
    Public Shared Function LayoutKey() As String

        Return RptMarbleInvoice.LayoutKey(SilaMarblePrintMode.SketchWorkOrder)

    End Function

End Class
