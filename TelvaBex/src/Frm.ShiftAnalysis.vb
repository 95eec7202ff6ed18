' Builds the rows of a thermal shift-close printout for the shift analysis form, and draws the
' header and footer areas of printed grids. Invoice data is grouped by document type and sheet,
' and each group gets a total row, one detail row per pay kind and account, and then pending and
' deleted counts taken from the shift audit data. Sold items follow as their own block. Every row
' goes into the same DataTable through AddThermalRow or AddThermalSeparator with a style tag
' ("Header" or "InvoiceDetail"), and BuildThermalReport binds such a table to the thermal report.
' The caption helpers shape titles so that a group's total line and its audit lines share the same
' wording.
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraWaitForm
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class FrmShiftAnalysis
    Inherits XtraForm

#Region "Thermal Report Support"

    ''' <summary>
    ''' Writes the invoice section as one block per distinct pair of trimmed DocumentTypeName and
    ''' SheetName. GroupBy keeps the order in which each pair first appears in the data.
    ''' </summary>
    Private Sub AddThermalFatoraBreakdownRows(dt As DataTable)

        Dim fatoraData As DataTable = GetThermalFatoraBreakdownData()

        ' With no invoice data, a single zero total row is still written, so the section never
        ' disappears from the printout.
        If fatoraData Is Nothing OrElse fatoraData.Rows.Count = 0 Then
            AddThermalRow(dt, "الفواتير", VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, 0D, "0.000"), "")
            Exit Sub
        End If

        ' The anonymous type's fields are declared with Key, so two rows group together when their
        ' trimmed type and sheet texts are equal.
        Dim fatoraGroups = fatoraData.AsEnumerable().
            GroupBy(Function(r) New With {
                            Key .DocumentTypeName = Convert.ToString(r("DocumentTypeName")).Trim(),
                            Key .SheetName = Convert.ToString(r("SheetName")).Trim()
                        }).
            ToList()

        For groupIndex = 0 To fatoraGroups.Count - 1 Step 1

            Dim group = fatoraGroups(groupIndex)

            ' Separators go only between groups, never before the first group or after the last.
            If groupIndex > 0 Then
                AddThermalSeparator(dt)
            End If

            Dim groupTitle As String = group.Key.DocumentTypeName

            If groupTitle = "" Then
                groupTitle = "فواتير"
            End If

            ' The sheet name is appended only when it adds something. Type "X" with sheet "Y"
            ' gives "X - Y", while an empty sheet or a sheet equal to the type leaves "X".
            If group.Key.SheetName <> "" AndAlso group.Key.SheetName <> groupTitle Then
                groupTitle = groupTitle & " - " & group.Key.SheetName
            End If

            ' The group header row shows the sum of Amount over the group's rows.
            AddThermalRow(dt,
                          BuildFatoraThermalTotalCaption(groupTitle),
                          VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, group.Sum(Function(r) CDec(OBJ.ToDec(r("Amount")))),
                                                     OBJ.ToDec(group.Sum(Function(r) CDec(OBJ.ToDec(r("Amount")))), "n3")),
                          "Header")


            For Each row As DataRow In group
                Dim payKind As String = Convert.ToString(row("PayKind")).Trim()
                Dim accountName As String = Convert.ToString(row("AccountName")).Trim()
                ' The account name loses its leading numeric code before it is joined to the pay
                ' kind. An empty result leaves the pay kind alone, with no dash.
                accountName = CleanThermalAccountName(accountName)

                AddThermalRow(dt,
                              payKind & If(accountName <> "", " - " & accountName, ""),
                              VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, row("Amount"),
                                                         OBJ.ToDec(row("Amount"), "n3")),
                              "InvoiceDetail")
            Next

            ' The audit lookup uses the raw type and sheet from the key. The composed title only
            ' shapes the caption.
            AddThermalFatoraAuditCountsRows(dt, group.Key.DocumentTypeName, group.Key.SheetName, groupTitle)

        Next


    End Sub

    ''' <summary>
    ''' Writes the sold items block, or nothing at all (not even a separator) when there is no data.
    ''' Each item gives three rows: its name as a header, the quantity sold with the unit when one
    ''' is set, and the total sale value.
    ''' </summary>
    Private Sub AddThermalSoldItemRows(dt As DataTable)

        Dim soldItemsData As DataTable = GetThermalSoldItemsData()

        If soldItemsData Is Nothing OrElse soldItemsData.Rows.Count = 0 Then
            Exit Sub
        End If

        AddThermalSeparator(dt)
        AddThermalRow(dt, "الأصناف المباعة", "", "Header")

        For Each row As DataRow In soldItemsData.Rows
            Dim itemName As String = Convert.ToString(row("ItemName")).Trim()
            Dim unitName As String = Convert.ToString(row("UnitName")).Trim()

            If itemName = "" Then
                itemName = "صنف غير محدد"
            End If

            Dim quantityTitle As String = "الكمية المباعة"
            If unitName <> "" Then
                quantityTitle &= " - " & unitName
            End If

            AddThermalRow(dt, itemName, "", "Header")
            AddThermalRow(dt,
                          quantityTitle,
                          VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Quantity,
                                                     row("SoldQuantity"), OBJ.ToDec(row("SoldQuantity"), "n3")),
                          "InvoiceDetail")
            AddThermalRow(dt,
                          "إجمالي قيمة البيع",
                          VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount,
                                                     row("SoldValue"), OBJ.ToDec(row("SoldValue"), "n3")),
                          "InvoiceDetail")
        Next


    End Sub

    ''' <summary>
    ''' Adds the pending and deleted counts for one invoice group. Each count row appears only when
    ''' its sum is nonzero, so a group with no audit entries gets no extra lines.
    ''' </summary>
    Private Sub AddThermalFatoraAuditCountsRows(dt As DataTable, documentTypeName As String, sheetName As String, groupTitle As String)

        Dim rows = GetThermalAuditRows("فواتير", documentTypeName, sheetName)
        If rows.Count = 0 Then
            Exit Sub
        End If

        ' The decimal sums are converted to Integer for the count text.
        Dim pendingCount As Integer = rows.Sum(Function(r) OBJ.ToDec(r("PendingCount")))
        Dim deletedCount As Integer = rows.Sum(Function(r) OBJ.ToDec(r("DeletedCount")))
        Dim auditCaption = BuildFatoraThermalAuditCaption(groupTitle)

        If pendingCount <> 0 Then
            AddThermalRow(dt, auditCaption & " - المعلقة", "العدد: " & pendingCount.ToString(), "InvoiceDetail")
        End If

        If deletedCount <> 0 Then
            AddThermalRow(dt, auditCaption & " - المحذوفة", "العدد: " & deletedCount.ToString(), "InvoiceDetail")
        End If


    End Sub

    ''' <summary>
    ''' Receipt audit counts are grouped only by trimmed DocumentTypeName, so rows of the same type
    ''' from different sheets add into one pair of count lines.
    ''' </summary>
    Private Sub AddThermalEsalAuditCountsRows(dt As DataTable)

        ' All receipt audit rows are taken, whatever their DocumentTypeName or sheet.
        Dim auditData = BuildShiftAuditCountsData()
        Dim rows = If(auditData Is Nothing, New List(Of DataRow)(),
                      auditData.AsEnumerable().
                          Where(Function(r) String.Equals(Convert.ToString(r("SourceKind")).Trim(), "إيصالات", StringComparison.OrdinalIgnoreCase)).
                          ToList())

        If rows.Count = 0 Then
            Exit Sub
        End If

        Dim receiptGroups = rows.GroupBy(Function(r) Convert.ToString(r("DocumentTypeName")).Trim()).ToList()

        For Each group In receiptGroups
            Dim groupTitle As String = group.Key

            ' When the title is empty, the first row's sheet name is used, and then a fixed
            ' default.
            If groupTitle = "" Then
                groupTitle = Convert.ToString(group.First()("SheetName")).Trim()
            End If

            If groupTitle = "" Then
                groupTitle = "إيصال"
            End If

            Dim pendingCount As Integer = group.Sum(Function(r) OBJ.ToDec(r("PendingCount")))
            Dim deletedCount As Integer = group.Sum(Function(r) OBJ.ToDec(r("DeletedCount")))

            If pendingCount <> 0 Then
                AddThermalRow(dt, groupTitle & " - المعلقة", "العدد: " & pendingCount.ToString(), "InvoiceDetail")
            End If

            If deletedCount <> 0 Then
                AddThermalRow(dt, groupTitle & " - المحذوفة", "العدد: " & deletedCount.ToString(), "InvoiceDetail")
            End If
        Next


    End Sub

    ''' <summary>
    ''' Filters the shift audit table. SourceKind and DocumentTypeName must match after trimming,
    ''' ignoring case, and a null argument counts as empty. The sheet test applies only when
    ''' sheetName is non-empty, so an empty sheet matches every sheet of that type. An empty
    ''' document type matches only rows whose own type is empty.
    ''' </summary>
    Private Function GetThermalAuditRows(sourceKind As String, documentTypeName As String, sheetName As String) As List(Of DataRow)

        Dim auditData = BuildShiftAuditCountsData()
        If auditData Is Nothing OrElse auditData.Rows.Count = 0 Then
            Return New List(Of DataRow)()
        End If

        sourceKind = If(sourceKind, "").Trim()
        documentTypeName = If(documentTypeName, "").Trim()
        sheetName = If(sheetName, "").Trim()

        Return auditData.AsEnumerable().
            Where(Function(r)
                      Return String.Equals(Convert.ToString(r("SourceKind")).Trim(), sourceKind, StringComparison.OrdinalIgnoreCase) AndAlso
                           String.Equals(Convert.ToString(r("DocumentTypeName")).Trim(), documentTypeName, StringComparison.OrdinalIgnoreCase) AndAlso
                           (sheetName = "" OrElse String.Equals(Convert.ToString(r("SheetName")).Trim(), sheetName, StringComparison.OrdinalIgnoreCase))
                  End Function).
            ToList()


    End Function

    ''' <summary>
    ''' Reuses the total caption and then strips its total prefix, so an audit line uses the same
    ''' plural wording as the group's total line.
    ''' </summary>
    Private Function BuildFatoraThermalAuditCaption(title As String) As String

        Dim result As String = BuildFatoraThermalTotalCaption(title)
        If result.StartsWith("إجمالي ", StringComparison.OrdinalIgnoreCase) Then
            result = result.Substring("إجمالي ".Length).Trim()
        End If

        If result = "" Then
            result = "فواتير"
        End If

        Return result


    End Function

    ''' <summary>
    ''' Removes a leading numeric code from an account name. "12 - Cash" becomes "Cash", and "A-12"
    ''' stays as it is because its prefix "A" is not all digits.
    ''' </summary>
    Private Function CleanThermalAccountName(accountName As String) As String

        accountName = If(accountName, "").Trim()

        If accountName = "" Then
            Return ""
        End If

        Dim dashIndex As Integer = accountName.IndexOf("-"c)
        ' An index above zero skips a dash at position 0, which is left for the final check.
        If dashIndex > 0 Then
            Dim prefix As String = accountName.Substring(0, dashIndex).Trim()
            ' The prefix must be digits only, so "12 3-Cash" fails here because of the space, and
            ' the loop below handles it.
            If prefix <> "" AndAlso prefix.All(Function(ch) Char.IsDigit(ch)) Then
                accountName = accountName.Substring(dashIndex + 1).Trim()
            End If
        End If

        ' Strips leading digits one at a time, trimming spaces as it goes. For "12 3-Cash" the
        ' text goes to "3-Cash" and then "-Cash". Char.IsDigit also accepts non-Latin decimal
        ' digits.
        Do While accountName.Length > 0 AndAlso Char.IsDigit(accountName(0))
            accountName = accountName.Substring(1).TrimStart()
        Loop

        ' Removes the dash left behind by the loop, so "-Cash" becomes "Cash".
        If accountName.StartsWith("-") Then
            accountName = accountName.Substring(1).Trim()
        End If

        Return accountName


    End Function

    ''' <summary>
    ''' Builds the total caption. A title that starts with the singular invoice word and a space
    ''' gets the plural word instead, an empty title gets the default, and the total prefix is then
    ''' added in front.
    ''' </summary>
    Private Function BuildFatoraThermalTotalCaption(title As String) As String

        title = If(title, "").Trim()

        If title.StartsWith("فاتورة ", StringComparison.OrdinalIgnoreCase) Then
            title = "فواتير " & title.Substring("فاتورة ".Length).Trim()
        End If

        If title = "" Then
            title = "الفواتير"
        End If

        Return "إجمالي " & title


    End Function

    ''' <summary>
    ''' Returns the trimmed display text of a cell, as formatted by the grid, or an empty string
    ''' when the view has no column with that field name.
    ''' </summary>
    Private Function GetBestCellText(view As GridView, rowHandle As Integer, fieldName As String) As String

        Dim column As GridColumn = view.Columns.ColumnByFieldName(fieldName)
        If column Is Nothing Then
            Return ""
        End If

        Return Convert.ToString(view.GetRowCellDisplayText(rowHandle, column)).Trim()


    End Function

    ''' <summary>
    ''' Binds the table to the thermal report through its TableName. The shift count is passed only
    ''' in multi-shift scope and is 0 otherwise.
    ''' </summary>
    Private Function BuildThermalReport(title As String, data As DataTable) As XtraReport

        Dim rpt As New RptShiftThermalClose

        rpt.DataSource = data
        rpt.DataMember = data.TableName
        rpt.PrepareReport(title,
                          TxtShiftNo.Text,
                          TxtUser.Text,
                          GetPrintableKhazenaText(),
                          GetPrintableBankText(False),
                          If(IsMultiShiftScope(), ActiveShiftIDs.Count, 0))

        ' Number output is prepared on the report only when the form has a number output set.
        If _shiftNumberOutput IsNot Nothing Then
            VelratoNumberOutputOnly.Prepare(rpt, _shiftNumberOutput, Nothing, Nothing)
        End If

        Return rpt

    End Function

    ''' <summary>
    ''' Print-link handler that draws the page header with the current print title.
    ''' </summary>
    Private Sub Link_CreateReportHeaderArea(sender As Object, e As CreateAreaEventArgs)
        DrawReportHeader(e, CurrentPrintTitle)
    End Sub

    Private Sub DrawReportHeader(e As CreateAreaEventArgs, title As String)

        Dim HText As String = BuildPrintableHeaderText(title)
        ' The text box is inset 10 units from each side of the printable width and has a fixed
        ' height of 135. Far alignment places the text against the right edge.
        Dim HeaderBrick As TextBrick = e.Graph.DrawString(HText, Color.Black,
                                                          New RectangleF(10, 8, e.Graph.ClientPageSize.Width - 20, 135),
                                                          BorderSide.None)
        HeaderBrick.Font = New Font("Tahoma", 11, FontStyle.Bold)
        HeaderBrick.StringFormat = New BrickStringFormat(StringAlignment.Far)

    End Sub

    ''' <summary>
    ''' Draws the report footer text in the same right-aligned layout as the header, using a smaller
    ''' box and font.
    ''' </summary>
    Private Sub Link_CreateReportFooterArea(sender As Object, e As CreateAreaEventArgs)

        Dim HText As String = BuildPrintableFooterText()
        Dim Footerbrick As TextBrick = e.Graph.DrawString(HText, Color.Black,
                                                           New RectangleF(10, 5, e.Graph.ClientPageSize.Width - 20, 130),
                                                           BorderSide.None)
        Footerbrick.Font = New Font("Tahoma", 9, FontStyle.Bold)
        Footerbrick.StringFormat = New BrickStringFormat(StringAlignment.Far)

    End Sub

    Private Sub Link_CreateMarginalFooterArea(sender As Object, e As CreateAreaEventArgs)

        ' The user caption and the current day and time are read when the area is created, so
        ' every printout shows the moment it was built.
        Dim HText As String = "اسم المستخدم: " & UserCaption & "        " & Format(Now, "dddd") & " - " & Format(Now, "yyyy/MM/dd  HH:mm")
        Dim Footerbrick As TextBrick = e.Graph.DrawString(HText, Color.Black,
                                                           New RectangleF(10, 0, e.Graph.ClientPageSize.Width - 20, 20),
                                                           BorderSide.None)
        Footerbrick.Font = New Font("Tahoma", 8, FontStyle.Regular)
        Footerbrick.StringFormat = New BrickStringFormat(StringAlignment.Far)

    End Sub

#End Region

    ''' <summary>
    ''' Ties a tab's kind, title and base document type to the grid and view that show its data.
    ''' </summary>
    Private Class ShiftTabInfo

        Public Property Kind As ShiftTabKind
        Public Property Title As String
        Public Property BaseDocumentType As Long
        Public Property Grid As GridControl
        Public Property View As GridView

    End Class

    Private Partial Class ShiftCloseTotals

        Public Property SettlementDelivered As Decimal
        Public Property SettlementReceived As Decimal
        Public Property SettlementRemaining As Decimal
        Public Property ExpectedBeforeSettlement As Decimal

    End Class

End Class
