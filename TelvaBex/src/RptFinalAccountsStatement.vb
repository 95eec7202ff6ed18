' Loads a debit/credit statement table into the report and fills its header captions, adding a
' subtitle label if none exists. It also applies one amount format to the debit and credit amount
' cells and hooks a BeforePrint handler on the value cells. For each printed row, that handler
' picks a font from the row's IsTotal, Depth and Style columns. Fonts come from a shared cache
' keyed by size and weight. BuildCells creates cells whose names match the names BindRows looks
' up.
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class RptFinalAccountsStatement

    ''' <summary>
    ''' Font cache shared by every instance of the report, keyed as DepthPrintFont computes it, so
    ''' each size and weight pair is created once.
    ''' </summary>
    Private Shared ReadOnly DepthFonts As New Dictionary(Of Integer, DXFont)

    ''' <summary>
    ''' Controls are found by name, searching nested controls, and any control that is not found is
    ''' skipped without error.
    ''' </summary>
    Friend Sub BindRows(rows As DataTable, title As String, company As String, subtitle As String, debitCaption As String, creditCaption As String, amountFormat As String)
        Me.DataSource = rows
        Me.DataMember = rows.TableName
        Me.RequestParameters = False
        SetCaption("CompanyLabel", company)
        SetCaption("TitleLabel", title)
        SetCaption("DebitHeader", debitCaption)
        SetCaption("CreditHeader", creditCaption)

        ' When no subtitle label exists, one is added to the first report header band, or to a new
        ' header band if there is none.
        Dim subtitleLabel = TryCast(Me.FindControl("SubtitleLabel", True), XRLabel)
        If subtitleLabel Is Nothing Then
            Dim band = Me.Bands.OfType(Of ReportHeaderBand)().FirstOrDefault()
            If band Is Nothing Then
                band = New ReportHeaderBand()
                Me.Bands.Add(band)
            End If

            subtitleLabel = New XRLabel()
            ' The label starts at the band's current height, below its existing content, and spans
            ' the page width minus the left and right margins.
            ConfigureSubtitle(subtitleLabel, band.HeightF, Me.PageWidth - Me.Margins.Left - Me.Margins.Right)
            band.Controls.Add(subtitleLabel)
            ' The band grows to the label's bottom edge; for example, a 50-unit band with a
            ' 27-unit label at top 50 becomes 77 units high.
            band.HeightF = subtitleLabel.TopF + subtitleLabel.HeightF
        End If
        subtitleLabel.Text = subtitle

        For Each headerName In {"DebitHeader", "CreditHeader", "ColumnHeadings"}
            Dim header = Me.FindControl(headerName, True)
            If header IsNot Nothing Then
                header.BackColor = Color.Transparent
            End If
        Next

        ' The returned format is wrapped as a composite format string, so each amount cell
        ' displays its bound value as {0:format}.
        Dim format = SilaFinalAccountsOutputService.AccountingAmountFormat(amountFormat)
        For Each cellName In {"ValueDebitPartial", "ValueDebitTotal", "ValueCreditPartial", "ValueCreditTotal"}
            Dim cell = TryCast(Me.FindControl(cellName, True), XRTableCell)
            If cell IsNot Nothing Then
                cell.TextFormatString = "{0:" & format & "}"
            End If
        Next

        ' Caption cells also get the handler, so each caption is printed in the same font as its
        ' amounts.
        For Each cellName In {"ValueDebitCaption", "ValueDebitPartial", "ValueDebitTotal", "ValueCreditCaption", "ValueCreditPartial", "ValueCreditTotal"}
            Dim cell = TryCast(Me.FindControl(cellName, True), XRTableCell)
            If cell IsNot Nothing Then
                AddHandler cell.BeforePrint, AddressOf ValueCell_BeforePrint
            End If
        Next
    End Sub

    Private Sub ValueCell_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim cell = TryCast(sender, XRTableCell)
        If cell Is Nothing Then Return

        ' Any cell whose name does not start with ValueDebit reads the Credit columns.
        Dim prefix As String = If(cell.Name.StartsWith("ValueDebit", StringComparison.Ordinal), "Debit", "Credit")
        cell.ForeColor = Color.Black
        cell.BackColor = Color.Transparent

        ' Total rows are printed in 10.5-point bold and skip the depth and style checks.
        If Convert.ToBoolean(Me.GetCurrentColumnValue("IsTotal")) Then
            cell.Font = DepthPrintFont(10.5F, True)
            Return
        End If

        Dim depth As Integer = 0
        Dim depthObject = Me.GetCurrentColumnValue(prefix & "Depth")
        If depthObject IsNot Nothing AndAlso Not Convert.IsDBNull(depthObject) Then
            depth = Convert.ToInt32(depthObject)
        End If
        Dim styleValue = ReadRowStyle(prefix)
        ' Style 4 gives 10-point bold whatever the depth. Depth 1 gives 9.5, depth 2 gives 10, and
        ' depth 3 or more is capped at 10.5, all bold. Depth 0, a missing depth or a negative
        ' depth gives 9-point regular.
        If styleValue = 4 Then
            cell.Font = DepthPrintFont(10.0F, True)
        ElseIf depth >= 1 Then
            cell.Font = DepthPrintFont(9.0F + (0.5F * Math.Min(depth, 3)), True)
        Else
            cell.Font = DepthPrintFont(9.0F, False)
        End If
    End Sub

    ''' <summary>
    ''' A missing or DBNull style reads as 0, which never matches the style-4 branch.
    ''' </summary>
    Private Function ReadRowStyle(prefix As String) As Integer
        Dim styleObject = Me.GetCurrentColumnValue(prefix & "Style")
        If styleObject Is Nothing OrElse Convert.IsDBNull(styleObject) Then Return 0
        Return Convert.ToInt32(styleObject)
    End Function

    ''' <summary>
    ''' Returns the partial amount when it is present, otherwise the total amount, and 0 when
    ''' neither is set.
    ''' </summary>
    Private Function ShownValue(prefix As String) As Decimal
        Dim partialObject = Me.GetCurrentColumnValue(prefix & "Partial")
        If partialObject IsNot Nothing AndAlso Not Convert.IsDBNull(partialObject) Then
            Return Convert.ToDecimal(partialObject)
        End If
        Dim totalObject = Me.GetCurrentColumnValue(prefix & "Total")
        If totalObject IsNot Nothing AndAlso Not Convert.IsDBNull(totalObject) Then
            Return Convert.ToDecimal(totalObject)
        End If
        Return 0D
    End Function

    Private Shared Function DepthPrintFont(size As Single, bold As Boolean) As DXFont
        ' The size is turned into whole tenths of a point, doubled, and the bold flag is added as
        ' the low bit. For example, 9.5 bold gives 95*2+1 = 191 and 9.5 regular gives 190, so
        ' sizes at tenth-point steps never collide.
        Dim key = CInt(size * 10) * 2 + If(bold, 1, 0)
        Dim value As DXFont = Nothing
        If DepthFonts.TryGetValue(key, value) Then Return value
        value = New DXFont("Segoe UI", size, If(bold, DXFontStyle.Bold, DXFontStyle.Regular))
        DepthFonts.Add(key, value)
        Return value
    End Function

    Private Sub SetCaption(name As String, value As String)
        Dim label = TryCast(Me.FindControl(name, True), XRLabel)
        If label IsNot Nothing Then label.Text = value
    End Sub

    Private Shared Sub ConfigureLabel(label As XRLabel, name As String, x As Single, y As Single, width As Single, height As Single, fontSize As Single)
        label.Name = name
        label.LocationFloat = New DevExpress.Utils.PointFloat(x, y)
        label.SizeF = New SizeF(width, height)
        label.Font = New DXFont("Segoe UI", fontSize, DXFontStyle.Bold)
        label.TextAlignment = TextAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' ConfigureLabel sets a bold font, which is then replaced with regular weight. The label is
    ''' allowed to grow and wrap, so long subtitles extend past the initial 27-unit height.
    ''' </summary>
    Private Shared Sub ConfigureSubtitle(label As XRLabel, top As Single, width As Single)
        ConfigureLabel(label, "SubtitleLabel", 0.0F, top, width, 27.0F, 10.5F)
        label.Font = New DXFont("Segoe UI", 10.5F)
        label.Multiline = True
        label.CanGrow = True
        label.WordWrap = True
    End Sub

    ''' <summary>
    ''' Builds one row of six cells in the order debit caption, partial, total, then credit caption,
    ''' partial, total. Cells whose index mod 3 is 0 are caption cells with weight 2, twice as wide
    ''' as the amount cells. Heading cells get fixed caption text. Value cells bind their Text to
    ''' the same-named column when printing.
    ''' </summary>
    Private Shared Sub BuildCells(table As XRTable, headings As Boolean)
        Dim row As New XRTableRow()
        Dim fieldNames As String() = {"DebitCaption", "DebitPartial", "DebitTotal", "CreditCaption", "CreditPartial", "CreditTotal"}
        Dim captions As String() = {"البيان", "جزئي", "كلي"}
        For index = 0 To fieldNames.Length - 1
            Dim isCaption As Boolean = index Mod 3 = 0
            Dim cell As New XRTableCell() With {
                .Name = If(headings, "Heading", "Value") & fieldNames(index),
                .Weight = If(isCaption, 2.0, 1.0),
                .Borders = BorderSide.All,
                .BorderColor = Color.Gainsboro,
                .TextAlignment = TextAlignment.MiddleCenter,
                .Padding = New PaddingInfo(6, 6, 3, 3, 100.0F),
                .CanGrow = Not headings,
                .Multiline = True
            }
            If headings Then
                cell.Text = captions(index Mod 3)
            Else
                cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & fieldNames(index) & "]"))
            End If
            row.Cells.Add(cell)
        Next
        table.Rows.Add(row)
    End Sub

End Class
