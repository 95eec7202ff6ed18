' A modal dialog that lists each line's price and quantity variance between order, receipt and
' invoice against a tolerance percentage, and requires a reason before the invoice is accepted or
' held. The constructor stores the lines, tolerance, mode and awaiting flag; Load turns the lines
' into a DataTable for the grid and uses the mode to choose the visible buttons, the reason box
' and the status text. Accept and Hold both go through Confirm, which checks the cleaned reason
' before returning OK, while Cancel and Escape return Cancel. The cell-style handler colours
' out-of-tolerance cells from flags stored in each row.
Imports System.Data
Imports System.Globalization
Imports System.Windows.Forms

Public Class FrmPurchaseVarianceAccept

    Private ReadOnly _lines As List(Of VelratoPurchaseVarianceLine)
    Private ReadOnly _tolerance As Decimal
    Private ReadOnly _mode As Mode
    Private ReadOnly _awaiting As Boolean

    Public Enum Mode
        Accept = 1
        Hold = 2
        ViewOnly = 3
        ' A billed quantity beyond its order outside the tolerance, for a user who cannot accept it:
        ' the invoice can only be saved held awaiting approval.
        Override = 4
    End Enum

    ''' <summary>السبب الذي كتبه المستخدم بعد تهذيبه من مسافات الحافات.</summary>
    Public ReadOnly Property Reason() As String
        Get
            Return VelratoPurchaseMatchService.CleanReason(ReasonEditor.Text)
        End Get
    End Property

    Public Sub New(ByVal lines As List(Of VelratoPurchaseVarianceLine), ByVal tolerancePercent As Decimal,
                   ByVal mode As Mode, ByVal awaiting As Boolean)
        InitializeComponent()
        ' A null list becomes empty, so Load adds no rows instead of failing.
        _lines = If(lines, New List(Of VelratoPurchaseVarianceLine))
        _tolerance = tolerancePercent
        _mode = mode
        _awaiting = awaiting
    End Sub

    Private Sub FrmPurchaseVarianceAccept_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
        table.Columns.Add("ItemName", GetType(String))
        For Each numericColumn In {"OrderPrice", "InvoicePrice", "PricePercent", "OrderedQty", "ReceivedQty", "InvoicedQty", "QtyPercent"}
            table.Columns.Add(numericColumn, GetType(Decimal))
        Next
        ' These two flags are read back by LinesView_RowCellStyle, so they must stay in the table
        ' even though they are not figures.
        table.Columns.Add("PriceAbove", GetType(Boolean))
        table.Columns.Add("QtyAbove", GetType(Boolean))
        For Each item In _lines
            ' The values must follow the column order above: the name, the seven decimals, then
            ' the two flags.
            table.Rows.Add(item.ItemName, Value(item.OrderPrice), Value(item.InvoicePrice), Value(item.PriceDifferencePercent),
                           Value(item.OrderedQty), Value(item.ReceivedQty), Value(item.InvoicedQty), Value(item.QtyDifferencePercent),
                           item.PriceAboveTolerance, item.QtyAboveTolerance)
        Next
        LinesGrid.DataSource = table
        ' Two decimal places at most, with trailing zeros dropped: 5.50 shows as "5.5" and 2 shows
        ' as "2".
        LinesGroup.Text = "الفروق لكل سطر — نسبة السماح: " & _tolerance.ToString("0.##", CultureInfo.InvariantCulture) & " في المئة"

        BtnAccept.Visible = (_mode = Mode.Accept)
        ' Override reuses the Hold button. In ViewOnly no confirm button and no reason box are
        ' shown, so only Cancel or Escape can close the dialog.
        BtnHold.Visible = (_mode = Mode.Hold OrElse _mode = Mode.Override)
        ReasonGroup.Visible = Not _mode = Mode.ViewOnly
        Select Case _mode
            Case Mode.Accept
                StatusLabel.Text = If(_awaiting,
                                      "هذه الفاتورة بانتظار اعتماد الفرق. اكتب سبب قبول الفرق ثم «قبول الفرق واعتماد الفاتورة».",
                                      "اكتب سبب قبول الفرق ثم «قبول الفرق واعتماد الفاتورة».")
            Case Mode.Override
                StatusLabel.Text = "الكمية المفوترة تتجاوز كمية الأمر خارج نسبة السماح ولا تملك «قبول فروق الشراء»: اكتب السبب واحفظ الفاتورة بانتظار اعتماد الفرق."
            Case Mode.Hold
                StatusLabel.Text = "لا تملك «قبول فروق الشراء»: اكتب السبب واحفظ الفاتورة بانتظار اعتماد الفرق؛ يعتمدها من يملك الصلاحية."
            Case Else
                StatusLabel.Text = "الفاتورة معتمدة من قبل، وقبول الفرق يحتاج «قبول فروق الشراء»؛ لم يُعتمد التعديل."
        End Select
        If ReasonGroup.Visible Then ActiveControl = ReasonEditor
    End Sub

    ''' <summary>
    ''' Turns a missing figure into DBNull so its cell is left empty rather than showing a number.
    ''' </summary>
    Private Shared Function Value(ByVal item As Decimal?) As Object
        If Not item.HasValue Then Return DBNull.Value
        Return item.Value
    End Function

    Private Sub Confirm(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAccept.Click, BtnHold.Click
        Dim reasonText = Me.Reason
        ' Both checks use the cleaned text from Reason. A failure keeps the dialog open with focus
        ' back on the editor, and no DialogResult is set.
        If reasonText = String.Empty Then
            StatusLabel.Text = "اكتب «سبب قبول الفرق» أولًا؛ لا تُعتمد الفاتورة ولا تُحفظ بانتظار الاعتماد بلا سبب."
            ReasonEditor.Focus()
            Return
        End If
        ' Exactly 300 characters passes and 301 is rejected.
        If reasonText.Length > 300 Then
            StatusLabel.Text = "السبب أطول من " & 300 & " حرف؛ اختصره."
            ReasonEditor.Focus()
            Return
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' F10 presses whichever confirm button the mode shows. The key is consumed even in
        ' ViewOnly, where it does nothing.
        If keyData = Keys.F10 Then
            If BtnAccept.Visible Then
                BtnAccept.PerformClick()
            ElseIf BtnHold.Visible Then
                BtnHold.PerformClick()
            End If
            Return True
        ElseIf keyData = Keys.Escape Then
            BtnCancel.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub LinesView_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles LinesView.RowCellStyle
        ' Negative handles are not data rows, so they have no DataRow to read.
        If e.RowHandle < 0 OrElse e.Column Is Nothing Then Return
        Dim row As DataRow = LinesView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        Dim priceColumns = e.Column Is colInvoicePrice OrElse e.Column Is colPricePercent
        Dim qtyColumns = e.Column Is colInvoicedQty OrElse e.Column Is colQtyPercent
        ' Only the invoice price and price-percent cells, or the invoiced quantity and
        ' quantity-percent cells, are tinted, and only when their own flag is set.
        If (priceColumns AndAlso CBool(row("PriceAbove"))) OrElse (qtyColumns AndAlso CBool(row("QtyAbove"))) Then
            ' The background blends 28 percent toward the danger colour, and the text colour is
            ' then chosen to read against that new background.
            e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.DangerColor, 0.28F)
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
        End If
    End Sub

End Class
