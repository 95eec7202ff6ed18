' Builds the account-movement statement form's search key, default reset and print header, plus
' helpers that print invoice detail rows as bordered right-to-left text cells. The reset puts back
' every filter, date and total, then applies the selection policy and opening scope last. The
' print header combines the statement title, the captured filter lines and the balance totals. For
' detail rows, each cell's text, width weight and alignment come from its column's field name, and
' the row height is measured from all of a row's texts before the cells are drawn.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports Font = System.Drawing.Font

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ' مفتاح نصي يجمع كل شروط البحث الحالية في سطر واحد.
    Private Function CurrentSearchFilterKey() As String
        ' Every value is trimmed and joined with "|", so stray spaces do not change the key. Any
        ' change to a criterion, a check box, the pay-method index or the appended scope
        ' constraint produces a different key.
        Return PartyID.Text.Trim & "|" & TreeID.Text.Trim & "|" & TreeCostID.Text.Trim & "|" &
               ProjectID.Text.Trim & "|" & BranchID.Text.Trim & "|" & GarmetraAmalID.Text.Trim & "|" &
               FromQaidID.Text.Trim & "|" & ToQaidID.Text.Trim & "|" & CurrID.Text.Trim & "|" &
               Convert.ToString(FromDate.EditValue) & "|" & Convert.ToString(ToDate.EditValue) & "|" &
               CStr(ChWaitHarakaOnly.IsOn) & "|" & CStr(OrderByDate.Checked) & "|" & CStr(HospitalColumns) & "|" &
               FromEnterNo.Text.Trim & "|" & ToEnterNo.Text.Trim & "|" & CmbVisitFatra.Text.Trim & "|" & CmbPayMethod.SelectedIndex & "|" &
               CStr(ChPrivate.Checked) & "|" & CStr(ChCompany.Checked) & "|" &
               CStr(ChNaqdy.Checked) & "|" & CStr(ChAjel.Checked) & "|" &
               CStr(ChCard.Checked) & "|" & CStr(ChAllCompany.Checked) & "|" &
               StatementScopeQaidConstraint("b.TreeID", "b.GarmetraAmalID")
    End Function

    ' Subject of the statement title: the linked party's name when a party is selected,
    ' otherwise the account name.
    Private Function StatementSubject() As String
        ' Falls back to the account name when the link service is inactive or the party text does
        ' not give a positive id.
        If VelratoPartyLinkService.Active AndAlso SilaDimensionTags.ToId(PartyID.Text) > 0 Then
            Return PartyName.Text.Trim
        End If
        Return TreeName.Text.Trim
    End Function

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' The clear runs first; the explicit defaults below then overwrite whatever it left.
        OBJ.ClearControls(Me, "CLEAR")
        PartyID.Text = ""
        PartyName.Text = ""
        SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, 0)
        ' Drops the cached balance queries so a new statement does not reuse the previous scope's
        ' SQL.
        _scopedFinalBalanceSql = ""
        _scopedFinalCurrenciesSql = ""
        ' بضغط زر جديد بتنلغي معطيات البحث
        _appliedSearchFilterKey = Nothing

        ' Restores the unfiltered choices: "all" for visit period and pay method, with every
        ' patient-type and payment box ticked.
        CmbVisitFatra.Text = "الـكــــل"
        CmbPayMethod.Text = "الـكــــل"
        ChPrivate.Checked = True
        ChCompany.Checked = True
        ChNaqdy.Checked = True
        ChAjel.Checked = True
        ChCard.Checked = True
        ChAllCompany.Checked = True

        SetHospitalColumnsVisible()

        ' A user bound to a cost centre gets it filled in, with its name read from TblTreeCost.
        If Not IsNothing(UserDr) Then
            If SilaBranchSession.UserCostCentreFilter <> 0 Then

                TreeCostID.Text = SilaBranchSession.UserCostCentreFilter
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & SilaBranchSession.UserCostCentreFilter, "TreeCostName")
            End If
        End If
        ' Editing is blocked when the cost-centre form is not accessible or the user row's
        ' ChangeTreeCost is 0.
        If GlobalVariables.FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If

        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        ' Clears the grid and the running debit, credit and balance totals so nothing from the
        ' last statement remains.
        GridControl1.DataSource = Nothing
        SumMa = 0.0
        SumDa = 0.0
        SumMelsavel = 0.0
        OrderByDate.Checked = True

        ' Start date is today when a parent account was preselected, otherwise the program's year
        ' start if it is a valid date, otherwise 1 January of this year.
        If SelectedTreeParentID <> 0 Then
            FromDate.EditValue = Now.Date
        ElseIf Not ProgDr.IsNull("YearStartDate") AndAlso IsDate(ProgDr("YearStartDate")) Then
            FromDate.EditValue = CDate(ProgDr("YearStartDate"))
        Else
            ' The date is built from its parts in the Gregorian calendar, so the culture does not
            ' affect it.
            FromDate.EditValue = New Date(Now.Year, 1, 1)
        End If
        ToDate.EditValue = Now.Date
        ' These two calls run last so they see the fully reset form.
        ApplyStatementSelectionPolicy()
        RestoreOpeningStatementScope()
        TreeName.Select()
    End Sub

    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        ' EnsureReportShell must run before _shell is read below.
        Dim frame = New VelratoReportFrameInfo() With {
                .Title = "تقرير حركة حساب - " & StatementSubject(),
                .BranchId = BranchID.Text,
                .PrintedBy = Convert.ToString(UserCaption),
                .PrintedAt = Now,
                .Company = company
        }
        ' The applied filter title is used when set; otherwise the form's current filters are
        ' captured.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        ' Adds a branch line only when a branch description exists and no captured line already
        ' contains the branch name, so the branch is not printed twice.
        If StatementBranchDescription() <> "" AndAlso Not frame.FilterLines.Any(Function(line) line.Contains(BranchName.Text.Trim)) Then
            frame.FilterLines.Add("الفرع: " & BranchName.Text.Trim)
        End If
        Dim formats = VelratoNumberFormat.Capture(_numberSearchSource)
        ' With a non-zero CurrID, the suffix is the text before the first "-" of CurrName. For
        ' example, "USD - Dollar" gives "USD"; otherwise the system currency name is used.
        Dim currencySuffix As Object = SysCurrName
        If OBJ.ToDec(CurrID.Text, Nothing) <> 0 Then
            currencySuffix = CurrName.Text.Split("-"c)(0).Trim
        End If
        Dim melsavelText As String = StatementPrintAmountText(formats, _numberFinal, CStr(OBJ.ToDec(TreeMelsavel.Text, "n3"))) & " "
        Dim melsavelTextBrtween As String = StatementPrintAmountText(formats, _numberPeriod, CStr(TreeMelsavelBtween)) & " "

        frame.AddTotal("الرصيد خلال الفترة", "الرصيد", melsavelTextBrtween & currencySuffix, Nothing)
        frame.AddTotal("الرصيد النهائي", "الرصيد", melsavelText & currencySuffix, Nothing)
        ' Per-currency balances are listed only when there are two or more currency rows.
        If _statementCurrencyTotals IsNot Nothing AndAlso _statementCurrencyTotals.Rows.Count > 1 Then
            For Each currencyRow As DataRow In _statementCurrencyTotals.Rows
                frame.AddTotal("الرصيد النهائي - " & Convert.ToString(currencyRow("CurrName")), "الرصيد",
                    StatementPrintAmountText(formats, currencyRow("CurrMelsavel"), CStr(OBJ.ToDec(currencyRow("CurrMelsavel"), "n3"))) & " " & Convert.ToString(currencyRow("CurrName")), Nothing)
            Next
        End If
        ' The current balance line appears only when the full balance was computed.
        If _statementFullBalanceAvailable Then
            Dim statementMelsavelPrint As String = StatementPrintAmountText(formats, _statementFullBalance, CStr(OBJ.ToDec(_statementFullBalance, "n3"))) & " "

            frame.AddTotal("الرصيد الحالي", "الرصيد", statementMelsavelPrint & currencySuffix, Nothing)
        End If
        Return frame
    End Function

    Private Shared Function FatoraPrintFormat(align As StringAlignment) As StringFormat
        ' Right-to-left, vertically centred text that ends with an ellipsis instead of overflowing
        ' the cell.
        Return New StringFormat(StringFormatFlags.DirectionRightToLeft) With {.Alignment = align, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    End Function
    Private Shared Function CreateFatoraPrintCell(text As String, rect As RectangleF, font As Font, backColor As Color, align As StringAlignment) As TextBrick
        ' A Nothing text becomes empty. Padding is given at 96 dpi, and the thin grey border is on
        ' all four sides.
        Dim brick As New TextBrick With {.Text = If(text, ""), .Rect = rect, .Sides = BorderSide.All, .Font = font, .ForeColor = Color.Black, .BackColor = backColor, .BorderColor = Color.FromArgb(185, 185, 185), .BorderWidth = 0.5F, .Padding = New PaddingInfo(3, 3, 2, 2, 96)}
        brick.StringFormat = New BrickStringFormat(FatoraPrintFormat(align))
        Return brick
    End Function
    Private Shared Function DrawFatoraPrintCell(graph As BrickGraphics, text As String, rect As RectangleF, font As Font, backColor As Color, align As StringAlignment) As TextBrick
        Return graph.DrawBrick(Of TextBrick)(CreateFatoraPrintCell(text, rect, font, backColor, align), rect)
    End Function
    Private Shared Function FatoraPrintNumber(formats As VelratoNumberFormat.Snapshot, kind As VelratoNumberKind, value As Object) As String
        Dim text As String = Nothing
        ' The captured number format wins when it can format this kind. Otherwise the value is
        ' read invariantly and shown with three decimals in the current culture.
        If formats IsNot Nothing AndAlso formats.TryFormatValue(kind, value, text) Then Return text
        Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture).ToString("N3", Globalization.CultureInfo.CurrentCulture)
    End Function
    Private Shared Function FatoraDetailPrintWeight(column As GridColumn) As Single
        ' These are relative widths: item name takes three times a default column's share, and the
        ' note takes twice.
        Select Case column.FieldName
            Case "ItemName" : Return 3.0F
            Case "CarIDNo" : Return 1.6F
            Case "FatoraGridNote" : Return 2.0F
            Case Else : Return 1.0F
        End Select
    End Function
    Private Shared Function FatoraDetailCellText(formats As VelratoNumberFormat.Snapshot, column As GridColumn, detailRow As DataRow) As String
        Select Case column.FieldName
            ' Quantity, price and amount fields use their own number kinds; any other field is
            ' printed as plain text.
            Case "FatoraKmia", "Altol", "Alard", "Aladad" : Return FatoraPrintNumber(formats, VelratoNumberKind.Quantity, detailRow(column.FieldName))
            Case "Sar" : Return FatoraPrintNumber(formats, VelratoNumberKind.Price, detailRow(column.FieldName))
            Case "Sum" : Return FatoraPrintNumber(formats, VelratoNumberKind.Amount, detailRow(column.FieldName))
            Case Else : Return Convert.ToString(detailRow(column.FieldName))
        End Select
    End Function
    Private Shared Function FatoraDetailCellAlignment(column As GridColumn) As StringAlignment
        ' Only item name and note use Near, which is the start side under right-to-left; every
        ' other column is centred.
        Return If(column.FieldName = "ItemName" OrElse column.FieldName = "FatoraGridNote", StringAlignment.Near, StringAlignment.Center)
    End Function
    Private Shared Function FatoraDetailRowHeight(graph As BrickGraphics, values As IList(Of String), detailColumns As IList(Of GridColumn), detailWidths As IList(Of Single), font As Font) As Single
        Dim requiredHeight As Single = 0.0F
        ' values, detailColumns and detailWidths must share length and order. Each text is
        ' measured at its column width with the same format used for drawing.
        For index As Integer = 0 To values.Count - 1
            Dim size = graph.MeasureString(values(index), font, CInt(detailWidths(index)), FatoraPrintFormat(FatoraDetailCellAlignment(detailColumns(index))))
            requiredHeight = Math.Max(requiredHeight, size.Height)
        Next
        ' Adds 6 to the tallest text and clamps between 23 and 54. For example, 10 gives 23, 30
        ' gives 36 and 60 gives 54.
        Return CSng(Math.Max(23, Math.Min(54, requiredHeight + 6)))
    End Function
End Class
