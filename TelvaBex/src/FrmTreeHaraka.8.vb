' Prints the account statement grid, either through DevExpress's built-in detail printing or by
' drawing each statement row followed by its Fatora detail rows, and also drives the account
' picker on the form. BuildPrintLink chooses the path. When details are on and all are loaded, it
' hands DrawStatementWithFatoraDetails to SilaGridPrint as a draw callback, which reads rows from
' GridView1 and details from _statementDetailsDataSet, so both must be filled before printing.
' ApplyTreeHarakaReportLogo sets a report's logo from a settings table. The TreeName handlers
' share one search dialog, TempFrmSearchTree, whose query, filter and grouping are set before each
' ShowDialog.
#Region "Imports"

Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Columns

#End Region

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Draws the statement on a print page row by row, placing each statement row's matching Fatora
    ''' detail rows, with a caption row and a totals footer, directly beneath it; y is the running
    ''' top of the next thing drawn.
    ''' </summary>
    Private Sub DrawStatementWithFatoraDetails(ByVal graph As BrickGraphics)
        ' Without the details data set there is nothing to match, so the page is left empty rather
        ' than printing rows without details.
        If _statementDetailsDataSet Is Nothing Then Return

        Dim pageWidth As Single = graph.ClientPageSize.Width
        Dim visibleColumns As New List(Of GridColumn)()

        For Each column As GridColumn In GridView1.VisibleColumns
            visibleColumns.Add(column)
        Next

        If visibleColumns.Count = 0 Then Return

        Dim totalColumnWidth As Single = 0
        For Each column As GridColumn In visibleColumns
            ' Each column counts as at least 45 units, so very narrow or zero-width columns still
            ' get readable space; this also keeps the total above zero for the divisions below.
            totalColumnWidth += Math.Max(45, column.Width)
        Next

        Dim columnWidths As New List(Of Single)()

        For Each column As GridColumn In visibleColumns
            ' The grid widths are scaled to fill the page. For example, widths 30, 90 and 135
            ' weigh 45, 90 and 135 (total 270), so on a 540-wide page they become 90, 180 and 270.
            columnWidths.Add(pageWidth * Math.Max(45, column.Width) / totalColumnWidth)
        Next

        Dim detailColumns As New List(Of GridColumn)()

        For Each column As GridColumn In FatoraDetailsView.VisibleColumns
            detailColumns.Add(column)
        Next

        ' With no visible detail columns the detail table cannot be laid out, and the whole
        ' statement print is skipped as well.
        If detailColumns.Count = 0 Then Return

        Dim detailMarginLeft As Single = 18
        ' The detail table is indented by 18 on both sides, so on a 540-wide page it spans 504,
        ' starting at x = 18.
        Dim detailTotalWidth As Single = pageWidth - detailMarginLeft * 2
        Dim detailTotalPrintWeight As Single = 0

        For Each column As GridColumn In detailColumns
            detailTotalPrintWeight += FatoraDetailPrintWeight(column)
        Next

        Dim detailColumnWidths As New List(Of Single)()
        For Each column As GridColumn In detailColumns
            ' Detail columns share the indented width in proportion to FatoraDetailPrintWeight.
            ' These widths are reused for the caption, data and footer rows so their cells line
            ' up.
            detailColumnWidths.Add(detailTotalWidth * FatoraDetailPrintWeight(column) / detailTotalPrintWeight)
        Next

        ' The fonts are disposed when drawing ends, so they must not outlive this block.
        Using headerFont As New Font("Segoe UI", 7.5F, FontStyle.Bold, GraphicsUnit.Point), rowFont As New Font("Segoe UI", 7.5F, FontStyle.Regular, GraphicsUnit.Point), groupFont As New Font("Segoe UI", 7.5F, FontStyle.Bold, GraphicsUnit.Point), detailFont As New Font("Segoe UI", 7.25F, FontStyle.Regular, GraphicsUnit.Point)
            Dim y As Single = 0
            Dim x As Single = 0

            For columnIndex As Integer = 0 To visibleColumns.Count - 1
                ' The header row is a fixed 30 high and is drawn once, at the top, before any
                ' statement row.
                DrawFatoraPrintCell(graph, visibleColumns(columnIndex).GetCaption(), New RectangleF(x, y, columnWidths(columnIndex), 30), headerFont, VelratoPrintPalette.Header, StringAlignment.Center)
                x += columnWidths(columnIndex)
            Next

            y += 30

            ' The number format is captured once per print run, so every detail cell and footer
            ' total uses the same formatting.
            Dim numberFormatSnapshot = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
            ' Statement rows come from GridView1; Fatora detail rows come from
            ' the statement's details data set.
            Dim statementDetailTable As DataTable = _statementDetailsDataSet.Tables("FatoraDetails")

            For rowIndex As Integer = 0 To GridView1.DataRowCount - 1
                Dim rowValues As New List(Of String)()
                Dim rowHeight As Single = 24

                For columnIndex As Integer = 0 To visibleColumns.Count - 1
                    Dim value As String = VelratoNumberDisplayHooks.LegacyCellText(GridView1, rowIndex, visibleColumns(columnIndex))

                    rowValues.Add(value)
                    ' The row height is the tallest cell's measured text plus 6, with a minimum of
                    ' 24 and a cap of 48. A cell measuring 30 gives 36; one measuring 50 is capped
                    ' at 48, so longer text is clipped instead of growing the row.
                    rowHeight = Math.Max(rowHeight, Math.Min(48, graph.MeasureString(value, rowFont, CInt(columnWidths(columnIndex)), FatoraPrintFormat(StringAlignment.Center)).Height + 6))
                Next

                ' When a row cannot show details, matchingDetails stays empty and the row is
                ' printed as a plain statement row.
                Dim canShowFatoraDetails As Boolean = RowCanShowFatoraDetails(rowIndex)
                Dim matchingDetails As New List(Of DataRow)()

                If canShowFatoraDetails Then
                    Dim documentId As Long = CLng(OBJ.ToDec(GridView1.GetRowCellValue(rowIndex, "DocumentID")))
                    Dim documentType As Long = CLng(OBJ.ToDec(GridView1.GetRowCellValue(rowIndex, "DocumentType")))

                    For Each detailRow As DataRow In statementDetailTable.Rows
                        ' Placeholder rows are not printed as details.
                        If CBool(detailRow("__VelratoPlaceholder")) Then Continue For
                        ' A detail belongs to this row only when both the parent document ID and
                        ' the parent document type match, so the same ID under another document
                        ' type is not mixed in.
                        If OBJ.ToDec(detailRow("__ParentDocumentID")) = documentId AndAlso OBJ.ToDec(detailRow("__ParentDocumentType")) = documentType Then
                            matchingDetails.Add(detailRow)
                        End If
                    Next
                End If

                ' A plain row is drawn straight onto the page at full grid width.
                If matchingDetails.Count = 0 Then
                    x = 0

                    For columnIndex As Integer = 0 To visibleColumns.Count - 1
                        DrawFatoraPrintCell(graph, rowValues(columnIndex), New RectangleF(x, y, columnWidths(columnIndex), rowHeight), rowFont, System.Drawing.Color.White, StringAlignment.Center)
                        x += columnWidths(columnIndex)
                    Next

                    y += rowHeight
                Else
                    ' The first detail row is taken out so it can be packed with the statement row
                    ' and the detail captions.
                    Dim detailSource As DataRow = matchingDetails(0)
                    Dim detailValues As New List(Of String)()

                    For Each column As GridColumn In detailColumns
                        detailValues.Add(FatoraDetailCellText(numberFormatSnapshot, column, detailSource))
                    Next

                    Dim detailTextHeight As Single = FatoraDetailRowHeight(graph, detailValues, detailColumns, detailColumnWidths, detailFont)
                    ' The block holds the statement row, a 22-high caption row and the first
                    ' detail row, stacked in that order.
                    Dim detailBlockHeight As Single = rowHeight + 22 + detailTextHeight

                    ' The statement row, the detail captions and the first detail row are drawn as
                    ' one panel brick, so they are placed as a single unit. Cell positions inside
                    ' the panel are relative to its top, which is why their y starts at 0.
                    Dim detailBlock As New PanelBrick With {
                        .Rect = New RectangleF(0, y, pageWidth, detailBlockHeight),
                        .RightToLeftLayout = True,
                        .Sides = BorderSide.None,
                        .BorderWidth = 0
                    }

                    x = 0

                    For columnIndex As Integer = 0 To visibleColumns.Count - 1
                        detailBlock.Bricks.Add(CreateFatoraPrintCell(rowValues(columnIndex), New RectangleF(x, 0, columnWidths(columnIndex), rowHeight), rowFont, System.Drawing.Color.White, StringAlignment.Center))
                        x += columnWidths(columnIndex)
                    Next

                    x = detailMarginLeft

                    For columnIndex As Integer = 0 To detailColumns.Count - 1
                        ' Detail captions start at the 18 indent and sit directly under the
                        ' statement row, at a y equal to rowHeight.
                        detailBlock.Bricks.Add(CreateFatoraPrintCell(detailColumns(columnIndex).GetCaption(), New RectangleF(x, rowHeight, detailColumnWidths(columnIndex), 22), groupFont, VelratoPrintPalette.GroupRow, StringAlignment.Center))
                        x += detailColumnWidths(columnIndex)
                    Next

                    x = detailMarginLeft

                    For columnIndex As Integer = 0 To detailColumns.Count - 1
                        detailBlock.Bricks.Add(CreateFatoraPrintCell(detailValues(columnIndex), New RectangleF(x, rowHeight + 22, detailColumnWidths(columnIndex), detailTextHeight), detailFont, System.Drawing.Color.White, FatoraDetailCellAlignment(detailColumns(columnIndex))))
                        x += detailColumnWidths(columnIndex)
                    Next

                    ' After the panel is drawn, y moves past the whole block so the remaining
                    ' detail rows continue below it.
                    graph.DrawBrick(detailBlock, detailBlock.Rect)
                    y += detailBlockHeight

                    ' The remaining details are drawn one by one, each sized to its own text
                    ' height.
                    For detailIndex As Integer = 1 To matchingDetails.Count - 1
                        Dim detailRow As DataRow = matchingDetails(detailIndex)
                        Dim repeatedDetailValues As New List(Of String)()

                        For Each column As GridColumn In detailColumns
                            repeatedDetailValues.Add(FatoraDetailCellText(numberFormatSnapshot, column, detailRow))
                        Next

                        Dim repeatedTextHeight As Single = FatoraDetailRowHeight(graph, repeatedDetailValues, detailColumns, detailColumnWidths, detailFont)
                        ' Stripes start after the first detail, which sits in the panel on white.
                        ' Detail 1 is striped, detail 2 is white, detail 3 is striped, and so on.
                        Dim backColor As Color = If(detailIndex Mod 2 = 1, VelratoPrintPalette.Zebra, Color.White)
                        x = detailMarginLeft

                        For columnIndex As Integer = 0 To detailColumns.Count - 1
                            DrawFatoraPrintCell(graph, repeatedDetailValues(columnIndex), New RectangleF(x, y, detailColumnWidths(columnIndex), repeatedTextHeight), detailFont, backColor, FatoraDetailCellAlignment(detailColumns(columnIndex)))
                            x += detailColumnWidths(columnIndex)
                        Next

                        y += repeatedTextHeight
                    Next

                    ' Footer totals of the Fatora's detail rows.
                    Dim detailFooterKmia As Decimal = 0D
                    Dim detailFooterSum As Decimal = 0D

                    For Each detailRow As DataRow In matchingDetails
                        ' The totals cover every matching detail, including the first one inside
                        ' the panel. The values are converted with the invariant culture, so they
                        ' do not depend on the machine's regional settings.
                        detailFooterKmia += Convert.ToDecimal(detailRow("FatoraKmia"), Globalization.CultureInfo.InvariantCulture)
                        detailFooterSum += Convert.ToDecimal(detailRow("Sum"), Globalization.CultureInfo.InvariantCulture)
                    Next

                    x = detailMarginLeft

                    For columnIndex As Integer = 0 To detailColumns.Count - 1
                        Dim footerText As String = ""

                        ' The first detail column always carries the total label, even when its
                        ' field is FatoraKmia or Sum. Columns other than quantity and amount stay
                        ' blank.
                        If columnIndex = 0 Then
                            footerText = "الإجمالي"
                        ElseIf detailColumns(columnIndex).FieldName = "FatoraKmia" Then
                            footerText = FatoraPrintNumber(numberFormatSnapshot, VelratoNumberKind.Quantity, detailFooterKmia)
                        ElseIf detailColumns(columnIndex).FieldName = "Sum" Then
                            footerText = FatoraPrintNumber(numberFormatSnapshot, VelratoNumberKind.Amount, detailFooterSum)
                        End If

                        DrawFatoraPrintCell(graph, footerText, New RectangleF(x, y, detailColumnWidths(columnIndex), 22), groupFont, VelratoPrintPalette.Footer, FatoraDetailCellAlignment(detailColumns(columnIndex)))
                        x += detailColumnWidths(columnIndex)
                    Next

                    y += 22
                    ' After the 22-high footer, a gap of 6 separates this Fatora from the next
                    ' statement row.
                    y += 6
                End If

            Next
        End Using
    End Sub


    ''' <summary>
    ''' Builds the print link of the statement grid.
    ''' </summary>
    Friend Function BuildPrintLink(ByVal info As VelratoReportFrameInfo) As PrintableComponentLink

        ' Custom drawing is used only when every Fatora's details are already loaded. Otherwise,
        ' with details on, the grid's own master-detail printing below is used.
        If ChShowFatoraDetails.IsOn AndAlso _allFatoraDetailsLoaded Then
            ' Detail mode draws the statement rows and their Fatora details itself.
            Return SilaGridPrint.CreateOptInDetailLink(AddressOf DrawStatementWithFatoraDetails, info)
        End If

        ' The standard path prints GridControl1 directly through a new printing system that owns
        ' this link.
        Dim p As New PrintingSystem, link As New PrintableComponentLink(p)
        p.Links.Add(link)
        link.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link) 'MUST BE BEFORE ColumnRuls
        ColumnPlan.PreparePrint(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, info)

        ' Exports from the print preview default to the report title as the file name.
        p.ExportOptions.PrintPreview.DefaultFileName = info.Title

        If Not ChShowFatoraDetails.IsOn Then
            ' Detail printing is switched off explicitly, because an earlier print with details on
            ' leaves the view's print options changed.
            GridView1.OptionsPrint.PrintDetails = False
            Return link
        End If

        GridView1.OptionsPrint.PrintDetails = True
        ' Every detail is expanded for printing, so collapsed rows still print their details.
        GridView1.OptionsPrint.ExpandAllDetails = True
        For Each level As DevExpress.XtraGrid.Views.Base.BaseView In GridControl1.ViewCollection
            ' Only detail levels are restyled; the main view keeps the layout prepared by
            ' ColumnPlan.
            If level Is GridControl1.MainView Then Continue For
            Dim currentView As GridView = TryCast(level, GridView)
            If currentView Is Nothing Then Continue For
            currentView.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            currentView.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            currentView.AppearancePrint.Row.TextOptions.RightToLeft = False

            currentView.OptionsPrint.PrintHeader = True
            ' Detail views print their column headers but no footers.
            currentView.OptionsPrint.PrintFooter = False
        Next

        Return link
    End Function


    ''' <summary>
    ''' Finds the control named Logo anywhere in the report and sets its image and alignment; a
    ''' report without that picture box is left unchanged.
    ''' </summary>
    Private Sub ApplyTreeHarakaReportLogo(ByVal report As DevExpress.XtraReports.UI.XtraReport, ByVal logoSetting As Integer, ByVal infoDt As DataTable)
        Dim logo As DevExpress.XtraReports.UI.XRPictureBox = TryCast(report.FindControl("Logo", True), DevExpress.XtraReports.UI.XRPictureBox)
        If logo Is Nothing Then Return

        Dim logoFileName As String = ""

        ' The logo file name is read only from the first row, and only when the table has an
        ' ImagePath column.
        If Not IsNothing(infoDt) AndAlso infoDt.Rows.Count > 0 AndAlso infoDt.Columns.Contains("ImagePath") Then
            logoFileName = Convert.ToString(infoDt.Rows(0)("ImagePath")).Trim()
        End If

        If logoFileName <> "" Then
            ' Logo files are looked up in the rsc folder under the application's startup folder.
            Dim logoFilePath As String = IO.Path.Combine(Application.StartupPath, "rsc", logoFileName)

            If IO.File.Exists(logoFilePath) Then
                logo.ImageUrl = logoFilePath
            Else
                ' A missing file clears the image URL, so no logo is shown instead of a broken
                ' image.
                logo.ImageUrl = ""
            End If
        Else
            logo.ImageUrl = ""
        End If

        ' Settings 0, 1 and 2 map to centre, right and left alignment. Any other value keeps the
        ' alignment the report already has.
        If logoSetting = 0 Then
            logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        ElseIf logoSetting = 1 Then
            logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
        ElseIf logoSetting = 2 Then
            logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
        End If
    End Sub

    ''' <summary>
    ''' Looks up the typed account number in TblItem. A query error shows a failure message and
    ''' resets the form through BtnNew_Click; otherwise focus moves on to FromDate.
    ''' </summary>
    Private Sub TreeID_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ERR = OBJ.GetDataRowByQuery("SELECT TreeID, ItemName FROM TblItem WHERE TreeID=" & OBJ.ToDec(TreeID.Text), Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTreeHaraka.TreeID_KeyDown", Me, MessageBoxIcon.Hand)
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        End If

        FromDate.Select()
    End Sub

    Private Sub TreeName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' A statement whose account cannot be changed ignores the picker button entirely.
        If Not CanChangeStatementAccount() Then Exit Sub

        ' The delete button is marked and then handled like the Delete key, so clearing happens in
        ' one place. The mark lets TreeName_Click skip opening the search for the same click.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' With a parent account selected, the search is narrowed to its children. The TblTree
        ' column used depends on the program's TreeType: TreeID_3 for type 2, TreeID_1 for type 1.
        ' Without a parent, the full tree is searched, with each account's parent shown as
        ' number-name.
        If SelectedTreeParentID <> 0 Then
            If ProgDr("TreeType") = 2 Then
                TempFrmSearchTree.SQLConditional = "WHERE TreeID_3=" & CStr(SelectedTreeParentID)
            ElseIf ProgDr("TreeType") = 1 Then
                TempFrmSearchTree.SQLConditional = "WHERE TreeID_1=" & CStr(SelectedTreeParentID)
                TempFrmSearchTree.GridView1.ClearGrouping()
                TempFrmSearchTree.GridView1.RefreshData()
            End If
        Else
            TempFrmSearchTree.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE 1=1 "
        End If

        Dim CanChangeAccountProgramSetting As String = ""

        ' When the parent is the cash (Khazena) or bank account, the matching permission setting
        ' is chosen so the search can be limited to the user's own accounts.
        If SelectedTreeParentID = OBJ.ToDec(TreeDr("TreeID_Khazena")) Then
            CanChangeAccountProgramSetting = "AllowChangeEsalKhazena"
        ElseIf SelectedTreeParentID = OBJ.ToDec(TreeDr("TreeID_Bank")) Then
            CanChangeAccountProgramSetting = "AllowChangeCardKhazena"
        End If

        If CanChangeAccountProgramSetting <> "" Then
            Dim UserSearchCondition As String = UserKhazenaSearchCondition(CanChangeAccountProgramSetting, "a")
            ' A non-empty user condition replaces both the query and the filter set above, so the
            ' user restriction takes priority.
            If UserSearchCondition <> "" Then
                TempFrmSearchTree.SQLQuery = ""
                TempFrmSearchTree.SQLConditional = UserSearchCondition
            End If
        End If

        TempFrmSearchTree.ChildOnly = False

        TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)

        If ProgDr("TreeType") = 1 Then
            ' Under TreeType 1, search results are grouped by account type.
            TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If

        TempFrmSearchTree.RememberStateKey = "FrmTreeHaraka|Tree"
        ' The dialog is modal, so its TreeID is read only after the user closes it; 0 means
        ' nothing was picked.
        TempFrmSearchTree.ShowDialog()

        If TempFrmSearchTree.TreeID <> 0 Then

            ' Picking a new account clears the previously chosen party.
            PartyID.Text = ""
            PartyName.Text = ""

            TreeID.Text = CStr(TempFrmSearchTree.TreeID)
            TreeName.Text = TempFrmSearchTree.TreeName
            ' The selected account is stored as the parent and its level is stepped up twice. A
            ' pick at level 3 gives TreeParentLevel 4 and TreeLevel 5.
            TreeParentID.Text = CStr(TempFrmSearchTree.TreeID)
            TreeParentNum.Text = TempFrmSearchTree.TreeNum
            TreeParentLevel.Text = CStr(TempFrmSearchTree.TreeLevel + 1)
            TreeLevel.Text = (OBJ.ToDec(TreeParentLevel.Text)) + 1
            TreeMelsavel.Text = ""

            ' The mobile number is built as ContCode followed by MobileNo without its leading
            ' zero, so 0123 becomes 123 after the country code.
            Dim SQL = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
            MobileNo.Text = OBJ.GetValue(SQL, "MobileNo")

        End If

    End Sub

    ''' <summary>
    ''' When the account cannot be changed, every key is swallowed so the text cannot be edited.
    ''' </summary>
    Private Sub TreeName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TreeName.KeyDown
        If Not CanChangeStatementAccount() Then
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Enter on an empty box, or Up or Down, opens the search dialog.
        If e.KeyCode = Keys.Enter AndAlso TreeName.Text.Trim = "" OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete AndAlso Not TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName.Text = ""
            TreeID.Text = ""
            TreeMelsavel.Text = ""
            MobileNo.Text = ""
        End If
    End Sub

    Private Sub TreeName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TreeName.Click
        If Not CanChangeStatementAccount() Then Exit Sub
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' In a non-Standard (button-style) editor, a click opens the search. A click already
        ' consumed as a delete-button press is ignored first.
        If Not TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Call TreeName_ButtonClick(Nothing, Nothing)
    End Sub


End Class
