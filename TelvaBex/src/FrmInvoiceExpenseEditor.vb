''' <summary>
''' محرّر منبثق لمصاريف الفاتورة أو بنود صرف التصنيع مع واجهة مطابقة تماماً لشبكة الفاتورة.
''' </summary>
Public Class FrmInvoiceExpenseEditor

    ''' <summary>
    ''' The grid control holds and edits the lines. The form only hosts it and reads the lines back
    ''' through it.
    ''' </summary>
    Private ReadOnly _entry As SilaInvoiceExpenseGridUi

    ''' <summary>بنود بعد الاعتماد من واجهة الشبكة.</summary>
    Public ReadOnly Property ExpenseLines As List(Of VelratoInvoiceExpenseLine)
        Get
            ' Each read calls CommitLines again, so the caller gets what the grid commits at that
            ' moment, not a stored list.
            Return _entry.CommitLines()
        End Get
    End Property

    ''' <summary>
    ''' ينشئ نافذة مع جدول البنود وأزرار الحفظ والإلغاء.
    ''' </summary>
    Public Sub New(connectionString As String, lines As IEnumerable(Of VelratoInvoiceExpenseLine),
        Optional template As Boolean = True)
        ' A template value of True, the default, gives the manufacturing title. False gives the
        ' invoice-expenses title.
        Text = If(template, "بنود صرف قالب التصنيع", "مصاريف الفاتورة")
        StartPosition = FormStartPosition.CenterParent
        MinimumSize = New Size(720, 320)
        Size = New Size(880, 420)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        MinimizeBox = False
        IconOptions.Image = My.Resources.OS_png
        Font = New Font("Segoe UI", 9.0F)

        ' The same template flag goes to the grid, so the grid's mode matches the window title.
        _entry = New SilaInvoiceExpenseGridUi(connectionString, template, True) With {
            .Dock = DockStyle.Fill
        }
        _entry.BindLines(lines)

        Dim pnlFooter As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .Height = 46,
            .FlowDirection = FlowDirection.LeftToRight,
            .RightToLeft = RightToLeft.Yes,
            .Padding = New Padding(8)
        }
        Dim btnSave As New VelratoManufacturingDialogCommand("SaveLines")
        Dim btnCancel As New VelratoManufacturingDialogCommand("Cancel")
        ' CommitLines runs before DialogResult is set. If it throws, the form stays open and the
        ' error details dialog shows the exception instead of closing with OK.
        AddHandler btnSave.Click, Sub(sender, e)
                                      Try
                                          _entry.CommitLines()
                                          Me.DialogResult = DialogResult.OK
                                      Catch ex As Exception
                                          Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmInvoiceExpenseEditor.New", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                                      End Try
                                  End Sub

        pnlFooter.Controls.Add(btnSave)
        pnlFooter.Controls.Add(btnCancel)

        ' The fill control is added before the footer, so the footer docks first at the bottom and
        ' the grid takes the remaining space.
        Controls.Add(_entry)
        Controls.Add(pnlFooter)
        ' Enter runs the save handler, and Escape clicks the cancel command.
        AcceptButton = btnSave
        CancelButton = btnCancel
    End Sub

End Class
