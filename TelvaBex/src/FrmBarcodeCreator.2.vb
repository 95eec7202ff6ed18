' Runs the barcode form's package printing mode. It rebinds both grids, reshapes the UI and the
' GridView2 columns for the package view, and prints three label reports built from the shared
' _hozmaPackage field. Each print button's MouseDown handler first passes
' ValidateHozmaPrintRequest and builds its report. A right click then shows a modal preview. A
' left click, when CodePrinter has a name, asks for a copy count and sends that many print jobs.
' _hozmaPackage must be set before any button is used; otherwise validation returns False and the
' click does nothing.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmBarcodeCreator
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BindBarcodeGrid(ByVal table As DataTable)
        ' The view is locked while the data source is swapped, and Finally unlocks it even if
        ' binding throws, so a failed bind never leaves the grid frozen.
        GridView1.BeginDataUpdate()
        Try
            GridControl1.DataSource = table
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    Private Sub BindInvoiceBarcodeGrid(ByVal table As DataTable)
        GridView2.BeginDataUpdate()
        Try
            GridControl2.DataSource = table
            ' Column best-fit runs only for a non-null table with at most
            ' BarcodeGridAutoLayoutRowLimit rows, so large tables keep their current widths
            ' instead of being measured.
            If table IsNot Nothing AndAlso table.Rows.Count <= BarcodeGridAutoLayoutRowLimit Then GridView2.BestFitColumns()
        Finally
            GridView2.EndDataUpdate()
        End Try
    End Sub

    Public Property HozmaItemID As Long

    ''' <summary>
    ''' Hides the standard barcode grid, its editing and printing controls and the group panel,
    ''' shows GridControl2 with the package panels, and makes GridView2 read-only with single
    ''' selection and no filter row or footer.
    ''' </summary>
    Private Sub ConfigureHozmaModeUi()
        Me.Text = "طباعة باركود الحزمة والألواح"
        GroupControl1.Visible = False
        GridControl1.Visible = False
        GridControl2.Visible = True
        HozmaSummaryPanel.Visible = True
        HozmaActionPanel.Visible = True
        ChHideSar.Visible = False
        LabelControl5.Visible = False
        CodeLabelSize.Visible = False
        BtnNew.Visible = False
        BtnPrint.Visible = False
        LabelControl6.Visible = True
        CodePrinter.Visible = True
        GridView2.OptionsBehavior.Editable = False
        GridView2.OptionsSelection.MultiSelect = False
        GridView2.OptionsView.ShowAutoFilterRow = False
        GridView2.OptionsView.ShowFooter = False
    End Sub

    Private Sub ConfigureHozmaGridColumns()
        ' Every column is hidden first, so only the five columns set below appear, at visible
        ' positions 0 to 4, whatever else the view holds.
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView2.Columns
            column.Visible = False
        Next

        colGridIndex.Caption = "م"
        colGridIndex.Visible = True
        colGridIndex.VisibleIndex = 0
        colGridIndex.Width = 45

        colDefultItemBarcode.Caption = "باركود اللوح"
        colDefultItemBarcode.Visible = True
        colDefultItemBarcode.VisibleIndex = 1

        colAltol.Caption = "الطول (م)"
        colAltol.Visible = True
        colAltol.VisibleIndex = 2

        colAlard.Caption = "العرض (م)"
        colAlard.Visible = True
        colAlard.VisibleIndex = 3

        colHozmaArea.Caption = "المساحة"
        colHozmaArea.Visible = True
        colHozmaArea.VisibleIndex = 4
        GridView2.BestFitColumns()
    End Sub

    ''' <summary>
    ''' The three package print buttons are always enabled or disabled together.
    ''' </summary>
    Private Sub SetHozmaPrintButtonsEnabled(ByVal enabled As Boolean)
        BtnPrintHozmaSummary.Enabled = enabled
        BtnPrintHozmaDetails.Enabled = enabled
        BtnPrintHozmaSlabs.Enabled = enabled
    End Sub

    Private Function ValidateHozmaPrintRequest() As Boolean
        ' A missing package or one with CanPrint False returns False without any message, so the
        ' clicked button silently does nothing.
        If _hozmaPackage Is Nothing OrElse Not _hozmaPackage.CanPrint Then Return False

        ' Any slab with invalid dimensions blocks all three print kinds; the warning lists each
        ' invalid barcode on its own line.
        If _hozmaPackage.InvalidBarcodes.Count > 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن الطباعة قبل تصحيح أبعاد الألواح التالية:" & Environment.NewLine &
                                                      String.Join(Environment.NewLine, _hozmaPackage.InvalidBarcodes),
                                                      "طباعة الحزمة",
                                                      MessageBoxButtons.OK,
                                                      MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    Private Function AskHozmaCopies() As Integer
        ' The input box defaults to 1 and its result goes through OBJ.ToDec and CInt; callers
        ' treat zero or a negative count as "do not print".
        Return CInt(OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show(Of Integer)("الرجاء إدخال عدد النسخ للطباعة",
                                                                           "عدد النسخ",
                                                                           1),
                         Nothing))
    End Function

    Private Function CanPrintDirectly() As Boolean
        ' Any non-blank printer name is accepted here; whether that printer exists is not checked.
        If CodePrinter.Text.Trim() <> String.Empty Then Return True

        DevExpress.XtraEditors.XtraMessageBox.Show("الرجاء اختيار طابعة الباركود.",
                                                   "طباعة الحزمة",
                                                   MessageBoxButtons.OK,
                                                   MessageBoxIcon.Information)
        Return False
    End Function

    Private Sub ConfigureHozmaReportForPrinting(ByVal report As DevExpress.XtraReports.UI.XtraReport)
        ' The status dialog and the margins warning are switched off, so a loop of copies prints
        ' without a prompt for each job.
        report.PrinterName = CodePrinter.Text.Trim()
        report.PrintingSystem.ShowPrintStatusDialog = False
        report.PrintingSystem.ShowMarginsWarning = False
    End Sub

    Private Sub ShowHozmaPreview(ByVal report As DevExpress.XtraReports.UI.XtraReport)
        ' The document is generated before it is handed to the viewer, so the viewer has pages to
        ' show; ShowDialog blocks until the preview closes.
        report.CreateDocument()
        My.Forms.FrmReport.docViewer.DocumentSource = report
        My.Forms.FrmReport.docViewer.Refresh()
        My.Forms.FrmReport.ShowDialog()
    End Sub

    Private Function CreateHozmaSummaryReport() As RptBarcodeLabelHozma
        Dim report As New RptBarcodeLabelHozma()
        report.Parameters("ItemName").Value = _hozmaPackage.DisplayItemName
        report.Parameters("PackageBarcode").Value = _hozmaPackage.PackageBarcode
        report.Parameters("SlabCount").Value = _hozmaPackage.SlabCount
        report.Parameters("TotalArea").Value = SilaHozmaPrintLogic.FormatArea(_hozmaPackage.TotalAreaSquareMeters)
        Return report
    End Function

    Private Function CreateHozmaDetailsReport() As RptBarcodeLabelHozmaDetails
        Dim report As New RptBarcodeLabelHozmaDetails()
        report.DataSource = _hozmaPackage.ToDetailsReportDataTable()
        ' The formatted name is split on NewLine into at most two parameters. For example, "A" &
        ' NewLine & "B" gives ItemName "A" and ItemNameLine2 "B". A one-line name leaves
        ' ItemNameLine2 empty, and any third line is dropped.
        Dim nameLines As String() = SilaHozmaPrintLogic.FormatPortraitItemName(_hozmaPackage.DisplayItemName).Split(New String() {Environment.NewLine}, StringSplitOptions.None)
        report.Parameters("ItemName").Value = nameLines(0)
        report.Parameters("ItemNameLine2").Value = If(nameLines.Length > 1, nameLines(1), String.Empty)
        report.Parameters("PackageBarcode").Value = _hozmaPackage.PackageBarcode
        report.Parameters("TotalArea").Value = SilaHozmaPrintLogic.FormatArea(_hozmaPackage.TotalAreaSquareMeters)
        Return report
    End Function

    Private Function CreateHozmaSlabReport(ByVal dataSource As DataTable) As RptBarcodeLabelHozmaSlab
        Return New RptBarcodeLabelHozmaSlab() With {.DataSource = dataSource}
    End Function

    Private Sub BtnPrintHozmaSummary_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintHozmaSummary.MouseDown
        If Not ValidateHozmaPrintRequest() Then Return

        Dim report As RptBarcodeLabelHozma = CreateHozmaSummaryReport()
        ' A right click previews without needing a printer or a copy count; clicks with other
        ' buttons besides left are ignored at the next check.
        If e.Button = MouseButtons.Right Then
            ShowHozmaPreview(report)
            Return
        End If

        If e.Button <> MouseButtons.Left OrElse Not CanPrintDirectly() Then Return

        Dim copies As Integer = AskHozmaCopies()
        If copies <= 0 Then Return

        ConfigureHozmaReportForPrinting(report)
        ' Each copy is a separate Print call on the same report, so 3 copies send three jobs to
        ' the trimmed CodePrinter name.
        For i As Integer = 1 To copies
            report.Print(CodePrinter.Text.Trim())
        Next
    End Sub

    Private Sub BtnPrintHozmaDetails_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintHozmaDetails.MouseDown
        If Not ValidateHozmaPrintRequest() Then Return

        Dim report As RptBarcodeLabelHozmaDetails = CreateHozmaDetailsReport()
        If e.Button = MouseButtons.Right Then
            ShowHozmaPreview(report)
            Return
        End If

        If e.Button <> MouseButtons.Left OrElse Not CanPrintDirectly() Then Return

        Dim copies As Integer = AskHozmaCopies()
        If copies <= 0 Then Return

        ConfigureHozmaReportForPrinting(report)
        For i As Integer = 1 To copies
            report.Print(CodePrinter.Text.Trim())
        Next
    End Sub

    Private Sub BtnPrintHozmaSlabs_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintHozmaSlabs.MouseDown
        If Not ValidateHozmaPrintRequest() Then Return

        ' The preview shows all slabs in one report built from the whole table; only direct
        ' printing splits them up.
        Dim dataTable As DataTable = _hozmaPackage.ToReportDataTable()
        If e.Button = MouseButtons.Right Then
            ShowHozmaPreview(CreateHozmaSlabReport(dataTable))
            Return
        End If

        If e.Button <> MouseButtons.Left OrElse Not CanPrintDirectly() Then Return

        Dim copies As Integer = AskHozmaCopies()
        If copies <= 0 Then Return

        ' Each row is copied into an empty clone of the table's schema and printed as its own
        ' report, all copies of a slab before the next slab. For example, 4 slabs with 2 copies
        ' send 8 jobs.
        For Each dataRow As DataRow In dataTable.Rows
            Dim singleRowTable As DataTable = dataTable.Clone()
            singleRowTable.ImportRow(dataRow)
            Dim report As RptBarcodeLabelHozmaSlab = CreateHozmaSlabReport(singleRowTable)
            ConfigureHozmaReportForPrinting(report)
            For i As Integer = 1 To copies
                report.Print(CodePrinter.Text.Trim())
            Next
        Next
    End Sub
End Class
