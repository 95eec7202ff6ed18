''' <summary>
''' A workspace dashboard that draws a custom balance column in its details grid and lets the user
''' pick an analysis dimension for the dashboard data. The three grid handlers read the same row
''' through VelratoAccountCardsWorkspaceDashboardProvider.TryGetBalanceCell, which yields an amount
''' and optional currency lines. Those values drive the cell's text, its painting and the row's
''' height. The chosen dimension is kept in a field and copied into the dashboard context by
''' EnrichContext whenever a reload is requested.
''' </summary>
Public Class UcWorkspaceAccountCardsDashboard
    Inherits UcWorkspaceModuleDashboard

    ''' <summary>
    ''' Default dimension until a check button changes it; EnrichContext reads it on every reload.
    ''' </summary>
    Private _analysisDimension As SilaAccountCardsAnalysisDimension = SilaAccountCardsAnalysisDimension.BusinessClassification
    ''' <summary>
    ''' Still False while InitializeComponent runs, so CheckedChanged events raised then do not
    ''' start a reload.
    ''' </summary>
    Private _analysisDimensionReady As Boolean

    Public Sub New()
        InitializeComponent()
        _analysisDimensionReady = True
    End Sub

    Private Sub gvDetails_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles gvDetails.CustomColumnDisplayText
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "الرصيد" AndAlso e.ListSourceRowIndex >= 0 Then
            ' The provider reads a DataRow, so the list-source index is converted to a row handle
            ' first.
            Dim rowHandle As Integer = gvDetails.GetRowHandle(e.ListSourceRowIndex)
            Dim amount As Object = Nothing
            Dim lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
            If VelratoAccountCardsWorkspaceDashboardProvider.TryGetBalanceCell(gvDetails.GetDataRow(rowHandle), amount, lines) Then
                ' Decimals get three decimals and group separators in the current culture, e.g.
                ' 1234.5 gives "1,234.500" under en-US; other values are converted as-is.
                e.DisplayText = If(TypeOf amount Is Decimal,
                                   String.Format(Globalization.CultureInfo.CurrentCulture, "{0:n3}", amount),
                                   Convert.ToString(amount, Globalization.CultureInfo.CurrentCulture))
            Else
                e.DisplayText = "غير متاح"
            End If
        End If
    End Sub

    Private Sub gvDetails_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles gvDetails.CustomDrawCell
        ' Negative handles are not data rows and are left to default drawing.
        If e.RowHandle < 0 OrElse e.Column.FieldName <> "الرصيد" Then
            Return
        End If

        Dim amount As Object = Nothing
        Dim lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
        If Not VelratoAccountCardsWorkspaceDashboardProvider.TryGetBalanceCell(gvDetails.GetDataRow(e.RowHandle), amount, lines) Then
            ' Handled stays False, so the grid draws the fallback text itself.
            e.DisplayText = "غير متاح"
            Return
        End If

        ' If the painter returns False, the grid falls back to its own drawing; the right-to-left
        ' flag lets the painter mirror its layout.
        e.Handled = SilaAccountBalanceCellPainter.Draw(
            e.Cache,
            e.Bounds,
            e.Appearance,
            lines,
            amount,
            e.DisplayText,
            Me.RightToLeft = RightToLeft.Yes)
    End Sub

    Private Sub gvDetails_CalcRowHeight(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowHeightEventArgs) Handles gvDetails.CalcRowHeight
        If e.RowHandle < 0 Then
            Return
        End If

        Dim balanceColumn = gvDetails.Columns.ColumnByFieldName("الرصيد")
        If balanceColumn Is Nothing OrElse Not balanceColumn.Visible Then
            Return
        End If

        Dim amount As Object = Nothing
        Dim lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
        If Not VelratoAccountCardsWorkspaceDashboardProvider.TryGetBalanceCell(gvDetails.GetDataRow(e.RowHandle), amount, lines) Then
            Return
        End If

        ' A single line fits the default height; N lines need N*(font height+4)+4, e.g. 3 lines at
        ' 13px give 55, and Math.Max never shrinks the row.
        If lines IsNot Nothing AndAlso lines.Count > 1 Then
            e.RowHeight = Math.Max(e.RowHeight, lines.Count * (gvDetails.Appearance.Row.Font.Height + 4) + 4)
        End If
    End Sub

    Protected Overrides Sub EnrichContext(context As VelratoWorkspaceModuleDashboardContext)
        MyBase.EnrichContext(context)
        If context Is Nothing Then
            Return
        End If

        ' The enum member name is the key passed on to the data load.
        context.AnalysisDimensionKey = _analysisDimension.ToString()
    End Sub

    Private Sub AnalysisDimension_CheckedChanged(sender As Object, e As EventArgs) Handles btnAnalysisBusiness.CheckedChanged, btnAnalysisType.CheckedChanged, btnAnalysisGroup.CheckedChanged
        If Not _analysisDimensionReady Then
            Return
        End If

        Dim button = TryCast(sender, DevExpress.XtraEditors.CheckButton)
        ' Switching buttons raises CheckedChanged for both the unchecked and the checked one; only
        ' the checked one acts, so one reload follows.
        If button Is Nothing OrElse Not button.Checked Then
            Return
        End If

        If button Is btnAnalysisType Then
            _analysisDimension = SilaAccountCardsAnalysisDimension.AccountType
        ElseIf button Is btnAnalysisGroup Then
            _analysisDimension = SilaAccountCardsAnalysisDimension.AccountGroup
        Else
            _analysisDimension = SilaAccountCardsAnalysisDimension.BusinessClassification
        End If

        ' Reload so EnrichContext sends the new dimension key.
        RequestDashboardReload(True)
    End Sub

End Class
