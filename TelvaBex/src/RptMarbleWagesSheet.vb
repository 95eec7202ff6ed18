' Builds a printable wages sheet for marble work from a caller's table. Bind clears earlier
' output, checks mode, permission and header, and reshapes the rows through CreateSafeTable into a
' fixed-schema table for the nested WagesReport. It then writes the header values into hidden
' report parameters. In Internal mode it also binds statistics and shows the signature controls.
' While printing, the report-level BeforePrint handler resets a row counter that the row
' BeforePrint handler uses to stripe ordinary rows and highlight piece header rows.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.XtraReports.UI

Public Class RptMarbleWagesSheet
    Inherits XtraReport

    ''' <summary>
    ''' Counts the wages rows printed in the current pass, piece rows included. Its parity picks the
    ''' stripe colour.
    ''' </summary>
    Private _printedRows As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Bind(source As DataTable, header As VelratoMarbleWagesSheetHeader, mode As VelratoMarbleWagesSheetMode, canViewWorkerWages As Boolean)
        ' Output, data sources, optional bands, signatures and the total are reset before any
        ' validation, so a call that throws leaves nothing from an earlier bind visible.
        PrintingSystem.ClearContent()
        DataSource = Nothing
        If WagesReport IsNot Nothing Then WagesReport.DataSource = Nothing
        If StatisticsReport IsNot Nothing Then StatisticsReport.DataSource = Nothing
        SetNamedBandVisibility("StatisticsReport", False)
        SetNamedControlVisibility("SignatureTechnician", False)
        SetNamedControlVisibility("SignatureOfficial", False)
        SetReportParameter("WagesTotal", 0D)
        VelratoMarbleSummaryLayout.Clear(Me)

        If Not [Enum].IsDefined(GetType(VelratoMarbleWagesSheetMode), mode) Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        If Not canViewWorkerWages Then Throw New UnauthorizedAccessException("لا تتوفر لديك صلاحية عرض وطباعة أجور الفنيين.")
        If header Is Nothing Then Throw New ArgumentNullException(NameOf(header))

        Dim safeSource = CreateSafeTable(source)
        ' The outer report is bound to a single-row master table so that its detail prints once,
        ' and the nested WagesReport lists its rows only once.
        Dim masterSource = New DataTable("MarbleWagesMaster")
        masterSource.Columns.Add("Id", GetType(Integer))
        masterSource.Rows.Add(1)
        DataSource = masterSource
        DataMember = String.Empty
        WagesReport.DataSource = safeSource

        Dim isInternal = (mode = VelratoMarbleWagesSheetMode.Internal)
        If isInternal Then
            Dim stats = VelratoMarbleWagesSheet.BuildStatistics(safeSource)
            StatisticsReport.DataSource = stats
            ' The statistics band shows only when BuildStatistics returns rows. In Simple mode it
            ' stays hidden from the reset above.
            SetNamedBandVisibility("StatisticsReport", stats.Rows.Count > 0)
        End If

        SetNamedControlVisibility("SignatureTechnician", isInternal)
        SetNamedControlVisibility("SignatureOfficial", isInternal)
        ' The edge legend appears when at least one row has non-empty Edges text. CreateSafeTable
        ' always writes a string there, so Length is safe to read.
        SetNamedControlVisibility("EdgeLegend", safeSource.Rows.Cast(Of DataRow)().Any(
            Function(printed) Convert.ToString(printed("Edges")).Length > 0))

        SetReportParameter("ReportTitle", ModeCaption(mode))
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
        ' A blank or whitespace-only technician caption falls back to a fixed "all technicians"
        ' text.
        SetReportParameter("TechnicianCaption", If(String.IsNullOrWhiteSpace(header.TechnicianCaption), "كل الفنيين", header.TechnicianCaption))
        SetReportParameter("CharTotal", header.AmountInWords)
        SetReportParameter("UserName", header.UserName)
        SetReportParameter("WagesTotal", SilaMarbleReportProjection.Total(safeSource, "Amount"))
        VelratoMarbleSummaryLayout.Apply(Me, VelratoMarbleSummaryBuilder.BuildForWagesSheet(source), Nothing)

        Dim logo = TryCast(FindControl("Logo", True), XRPictureBox)
        If logo IsNot Nothing Then
            logo.ImageUrl = If(header.LogoPath, String.Empty)
            ' LogoSetting 1 aligns the logo right, 2 aligns it left, and any other value centres
            ' it.
            logo.ImageAlignment = If(header.LogoSetting = 1, DevExpress.XtraPrinting.ImageAlignment.MiddleRight,
                If(header.LogoSetting = 2, DevExpress.XtraPrinting.ImageAlignment.MiddleLeft,
                    DevExpress.XtraPrinting.ImageAlignment.MiddleCenter))
        End If
        ' Turns off the parameter prompt so the viewer prints with the values just set.
        RequestParameters = False
    End Sub

    Public Shared Function CreateSafeTable(source As DataTable) As DataTable
        ' Only the nine listed columns are required. IsHeader, Quantity and UnitName are optional
        ' and are defaulted when absent.
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))

        For Each columnName In {"Description", "Piece", "Edges", "QuantityUnit", "Category", "RateText", "Amount", "WorkerName", "WorkerTreeID"}
            If Not source.Columns.Contains(columnName) Then
                Throw New ArgumentException("مصدر كشف المصنعيات ينقصه الحقل " & columnName)
            End If
        Next

        ' The output schema is fixed. Text fields are strings, Amount and Quantity are Decimal,
        ' and IsPieceRow is Boolean.
        Dim safeTable = New DataTable("MarbleWagesSheetRows")
        For Each columnName In {"DisplayDescription", "Piece", "Edges", "QuantityUnit", "Category", "RateText"}
            safeTable.Columns.Add(columnName, GetType(String))
        Next

        safeTable.Columns.Add("Amount", GetType(Decimal))
        safeTable.Columns.Add("Quantity", GetType(Decimal))
        safeTable.Columns.Add("UnitName", GetType(String))
        safeTable.Columns.Add("WorkerName", GetType(String))
        safeTable.Columns.Add("IsPieceRow", GetType(Boolean))

        Dim detailCount = source.Rows.Cast(Of DataRow).Where(Function(row) Not source.Columns.Contains("IsHeader") OrElse row.IsNull("IsHeader") OrElse Not Convert.ToBoolean(row("IsHeader"), CultureInfo.InvariantCulture)).Select(Function(row) Convert.ToString(row("WorkerTreeID"), CultureInfo.InvariantCulture)).Distinct().Count()

        For Each sourceRow As DataRow In source.Rows
            Dim newRow = safeTable.NewRow()
            Dim descriptionText = Convert.ToString(sourceRow("Description"), CultureInfo.CurrentCulture)
            Dim workerText = Convert.ToString(sourceRow("WorkerName"), CultureInfo.CurrentCulture)
            ' Line breaks in the piece text become an em-dash separator, so the piece prints on
            ' one line.
            Dim pieceText = Convert.ToString(sourceRow("Piece"), CultureInfo.CurrentCulture).Replace(Environment.NewLine, " — ")
            ' A row is a piece header only when the IsHeader column exists, the value is non-null
            ' and it converts to True.
            Dim isPieceLine = source.Columns.Contains("IsHeader") AndAlso Not sourceRow.IsNull("IsHeader") AndAlso Convert.ToBoolean(sourceRow("IsHeader"), CultureInfo.InvariantCulture)
            ' Example: Description "Sink" with Piece "A" + NewLine + "B" gives "Sink — A — B" on a
            ' detail row and "Sink  ·  A — B" on a piece header row. An empty piece leaves just
            ' the description.
            newRow("DisplayDescription") = If(pieceText.Length > 0, descriptionText & If(isPieceLine, "  ·  ", " — ") & pieceText, descriptionText)
            newRow("WorkerName") = workerText

            For Each columnName In {"Edges", "QuantityUnit", "Category"}
                newRow(columnName) = Convert.ToString(sourceRow(columnName), CultureInfo.CurrentCulture)
            Next
            newRow("Piece") = pieceText
            ' Two long Arabic unit phrases in the rate text are shortened to their abbreviations.
            newRow("RateText") = Convert.ToString(sourceRow("RateText"), CultureInfo.CurrentCulture) _
                            .Replace("متر مربع", "م²").Replace("متر طولي", "م.ط")


            ' A null Amount becomes 0 on detail rows. On piece header rows it is left null.
            If Not sourceRow.IsNull("Amount") Then
                newRow("Amount") = Convert.ToDecimal(sourceRow("Amount"), CultureInfo.InvariantCulture)
            ElseIf Not source.Columns.Contains("IsHeader") OrElse sourceRow.IsNull("IsHeader") OrElse Not Convert.ToBoolean(sourceRow("IsHeader"), CultureInfo.InvariantCulture) Then
                newRow("Amount") = 0D
            End If
            newRow("IsPieceRow") = source.Columns.Contains("IsHeader") AndAlso Not sourceRow.IsNull("IsHeader") AndAlso Convert.ToBoolean(sourceRow("IsHeader"), CultureInfo.InvariantCulture)

            ' A missing or null Quantity becomes 0, and a missing or null UnitName becomes an
            ' empty string.
            newRow("Quantity") = If(source.Columns.Contains("Quantity") AndAlso Not sourceRow.IsNull("Quantity"), Convert.ToDecimal(sourceRow("Quantity"), CultureInfo.InvariantCulture), 0D)
            newRow("UnitName") = If(source.Columns.Contains("UnitName") AndAlso Not sourceRow.IsNull("UnitName"), Convert.ToString(sourceRow("UnitName"), CultureInfo.CurrentCulture), "")


            safeTable.Rows.Add(newRow)
        Next
        Return safeTable
    End Function

    Private Sub WagesReportBeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        ' Resetting the counter on each print pass makes every render start its stripes on White.
        _printedRows = 0
    End Sub
    Private Sub WagesRowBeforePrint(sender As Object, e As CancelEventArgs) Handles WagesTableRow.BeforePrint
        Dim row = DirectCast(sender, XRTableRow)
        Dim isPiece As Boolean = False
        ' If the current value can't be read or converted, for example when it is DBNull, the row
        ' is treated as an ordinary row.
        Try
            isPiece = Convert.ToBoolean(WagesReport.GetCurrentColumnValue("IsPieceRow"))
        Catch
            isPiece = False
        End Try

        If isPiece Then
            row.BackColor = Color.Gainsboro
            row.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10, DevExpress.Drawing.DXFontStyle.Bold)
            ' The description cell font is set in both branches because the same cell object
            ' serves every row. Otherwise a bold font from a piece row would carry over to the
            ' next row.
            CellDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10, DevExpress.Drawing.DXFontStyle.Bold)
        Else
            ' Piece rows also advance the counter, so the stripes follow print order: the first
            ' printed row (count 0) is White and the next (count 1) is WhiteSmoke.
            row.BackColor = If(_printedRows Mod 2 = 1, Color.WhiteSmoke, Color.White)
            row.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F)
            CellDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10)
        End If
        _printedRows += 1
    End Sub
    ''' <summary>
    ''' The search covers every root band, its sub-bands and the bands nested in detail reports.
    ''' Every band whose name matches exactly, comparing ordinally, gets the value.
    ''' </summary>
    Private Sub SetNamedBandVisibility(name As String, visible As Boolean)
        For Each rootBand As Band In Bands
            SetBandVisibility(rootBand, name, visible)
        Next
    End Sub

    Private Shared Sub SetBandVisibility(band As Band, name As String, visible As Boolean)
        If String.Equals(band.Name, name, StringComparison.Ordinal) Then
            band.Visible = visible
        End If

        For Each subBand As SubBand In band.SubBands
            SetBandVisibility(subBand, name, visible)
        Next
        Dim detailReport = TryCast(band, DetailReportBand)
        If detailReport IsNot Nothing Then
            For Each nestedBand As Band In detailReport.Bands
                SetBandVisibility(nestedBand, name, visible)
            Next
        End If
    End Sub

    Private Sub SetNamedControlVisibility(name As String, visible As Boolean)
        Dim control = FindControl(name, True)
        ' A name with no matching control is ignored without error.
        If control IsNot Nothing Then control.Visible = visible
    End Sub

    Private Sub SetReportParameter(name As String, value As Object)
        Dim parameter = Parameters(name)
        ' A missing parameter is created hidden and typed from the first value, or as String when
        ' that value is Nothing. For example, WagesTotal is first set to 0D, so it becomes a
        ' Decimal parameter.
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

    Public Shared Function ModeCaption(mode As VelratoMarbleWagesSheetMode) As String
        Select Case mode
            Case VelratoMarbleWagesSheetMode.Simple : Return "كشف مصنعيات الفاتورة"
            Case VelratoMarbleWagesSheetMode.Internal : Return "كشف أجور الفنيين"
            ' A mode outside the two handled values throws, matching the enum check in Bind.
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(mode))
        End Select
    End Function

    Public Shared Function LayoutKey(mode As VelratoMarbleWagesSheetMode) As String
        ' The key is built from the enum member name, so Internal gives
        ' "RptMarbleWagesSheetV2_Internal".
        Return "RptMarbleWagesSheetV2_" & mode.ToString()
    End Function
End Class
