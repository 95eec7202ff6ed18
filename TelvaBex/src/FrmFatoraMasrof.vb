' Lists the expense rows (TblEsal) for either one vehicle item or one invoice, shows their total,
' and lets the user print, open, add or distribute them. FillGrid is the shared refresh: Load
' calls it last, and the add and open dialogs call it again after they close. The distribute
' button reads the total that FillGrid wrote into TotalFatoraMasrof. TempItemID decides the mode
' everywhere: when it is nonzero, the form filters, titles and distributes by item; otherwise it
' uses TempFatoraMasrofID together with FatroaType_Sheet.
Imports DevExpress.XtraEditors

Public Class FrmFatoraMasrof
    Property TempFatoraMasrofID As Long
    Property TempItemID As Long
    Property TempItemName As String
    Property FormType_Number As Long
    Property FatroaType_Sheet As Long
    Property FatoraShraMasrof As Boolean
    Property LblTitel As String
    ''' <summary>
    ''' Defaults to True. Load copies it into the Enabled state of the add and distribute buttons,
    ''' and both click handlers check it again.
    ''' </summary>
    Property AllowInvoiceExpenseMutation As Boolean = True
    Property StoreTreeID As Long

    ''' <summary>
    ''' Rebuilds the grid and the total label from the same WHERE suffix, so the total matches the
    ''' rows shown (rows with Del=1 are excluded from both).
    ''' </summary>
    Public Sub FillGrid()
        Dim TreeSTR As String
        ' Correlated subqueries join TreeNum and TreeName into one display column for each of the
        ' two tree IDs on the row.
        TreeSTR = "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) AS TreeName_da"

        Dim SQLSTR As String
        SQLSTR = "SELECT " & TreeSTR & ", * FROM TblEsal a WHERE Del<>1"
        Dim SelTempSTR As Object
        Dim SumSQLSTR As Object
        ' Item mode filters on ItemID alone; invoice mode needs both the invoice ID and its type,
        ' because the same ID can appear under different FatoraType values.
        If TempItemID <> 0 Then
            SelTempSTR = " AND ItemID=" & OBJ.ToDec(TempItemID, Nothing)
            SumSQLSTR = "SELECT SUM(EsalAlQema) AS EsalAlQema FROM TblEsal a WHERE Del<>1" & SelTempSTR
            OBJ.FillDataGrid(GridControl1, SQLSTR & SelTempSTR, False)
            ' The sum is formatted as "n3". This text is later parsed back as the distribution
            ' amount and printed as the report total.
            TotalFatoraMasrof.Text = OBJ.ToDec(OBJ.GetValue(SumSQLSTR, "EsalAlQema"), "n3")
        Else
            SelTempSTR = " AND FatoraMasrofID=" & OBJ.ToDec(TempFatoraMasrofID, Nothing) & " AND FatoraType=" & FatroaType_Sheet
            SumSQLSTR = "SELECT SUM(EsalAlQema) AS EsalAlQema FROM TblEsal a WHERE Del<>1" & SelTempSTR
            OBJ.FillDataGrid(GridControl1, SQLSTR & SelTempSTR, False)
            TotalFatoraMasrof.Text = OBJ.ToDec(OBJ.GetValue(SumSQLSTR, "EsalAlQema"), "n3")
        End If
        GridControl1.Select()

        ' Focusing the auto-filter row and opening its editor lets the user start typing a filter
        ' as soon as the grid is loaded.
        GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.AutoFilterRowHandle
        Me.GridView1.ShowEditor()
    End Sub

    Private Sub FrmFatoraMasrof_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' On failed access the form closes before any column setup or query runs.
        If GlobalVariables.FormAccess(Me.Tag, False) = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        Me.GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets its own memo editor with wrapping off, combined with RowAutoHeight
        ' above.
        For Each Col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim GridC As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(Col.Name)
            GridC.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            Dim memoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
            GridC.ColumnEdit = memoEdit
        Next

        ' Only these four form types show the distribute button and the allocation toggle.
        If FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Then
            BtnSetFatoraMasrof.Visible = True
            FatoraMasrofSetType.Visible = True
        Else
            BtnSetFatoraMasrof.Visible = False
            FatoraMasrofSetType.Visible = False
        End If

        If FatoraShraMasrof = True Then
            GroupFatoraShra.Visible = True
            GroupFatoraShra.SendToBack()
        End If

        ' Vehicle mode runs after the form-type check and overrides it: the button is always shown
        ' and the toggle is always hidden, since the vehicle path ignores the toggle.
        If TempItemID <> 0 Then
            Me.Text = "مصروفات المركبة"
            GroupControl1.Text = "مصروفات المركبة"
            BtnSetFatoraMasrof.Visible = True
            FatoraMasrofSetType.Visible = False
        End If

        ' Enabled is set after all visibility changes, so the mutation flag applies in every mode.
        BtnAddFatoraMasrof.Enabled = AllowInvoiceExpenseMutation
        BtnSetFatoraMasrof.Enabled = AllowInvoiceExpenseMutation

        FillGrid()

    End Sub

    ''' <summary>
    ''' The title and the filter line follow the same item-or-invoice split as FillGrid. The total
    ''' is whatever text FillGrid last wrote, so the printout matches the on-screen total.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim Frame = New VelratoReportFrameInfo With {
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now()
        }

        If TempItemID <> 0 Then
            Frame.Title = "مصروفات المركبة"
            Frame.AddFilter("المركبة", TempItemName)
        Else
            Frame.Title = "مصروفات " & LblTitel
            ' The invariant culture keeps the printed ID free of locale digit grouping.
            Frame.AddFilter("الرقم", Convert.ToString(TempFatoraMasrofID, System.Globalization.CultureInfo.InvariantCulture))
        End If

        Frame.AddTotal("المصاريف", "الإجمالي", TotalFatoraMasrof.Text, Nothing)
        Frame.AddGridFilter(GridView1)
        Return Frame
    End Function

    ''' <summary>
    ''' Prints the grid right-to-left through a link with the report frame applied, then shows it in
    ''' the shared FrmReport viewer.
    ''' </summary>
    Private Sub BtnCostumPrint_Click(sender As Object, e As EventArgs) Handles BtnCostumPrint.Click
        Dim PrintingSystemX = New DevExpress.XtraPrinting.PrintingSystem

        Dim printableComponentLink1 = New DevExpress.XtraPrinting.PrintableComponentLink(PrintingSystemX)
        PrintingSystemX.Links.Add(printableComponentLink1)

        printableComponentLink1.Component = GridControl1

        SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
        printableComponentLink1.RightToLeftLayout = True

        VelratoReportFrame.Apply(printableComponentLink1, BuildPrintFrame())

        PrintingSystemX.ExportOptions.PrintPreview.DefaultFileName = "إجمالي مصاريف فاتورة"
        FrmReport.docViewer.DocumentSource = printableComponentLink1
        FrmReport.docViewer.Refresh()
        ' The document is created after the link is assigned to the viewer, and the viewer is
        ' refreshed again so it shows the generated pages.
        printableComponentLink1.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        ' Clears header fields that other callers of FrmReport may have set earlier.
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim TempID As Object
            Dim _DocumentType As Object
            Dim DefaultSTR As Integer
            DefaultSTR = 9

            ' The ID and document type are parsed from the focused row's display text. A zero ID,
            ' for example from the filter row or an empty grid, leaves the handler without opening
            ' anything.
            TempID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colEsalID), Nothing)
            _DocumentType = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing)

            If TempID = 0 Or DefaultSTR = 0 Then Exit Sub

            ' Opens the selected row in FrmEsal with form type 9, the same type the add button
            ' uses, and passes along the current invoice and item context. The grid is reloaded
            ' once the dialog closes.
            Using frm As New FrmEsal With {
                .FormType_Number = DefaultSTR, .DocumentType_Sheet = _DocumentType, .SelectedEsalID = TempID, .TempFatoraType = OBJ.ToDec(FatroaType_Sheet, Nothing), .TempFatoraMasrofID = OBJ.ToDec(TempFatoraMasrofID, Nothing), .TempItemID = OBJ.ToDec(TempItemID, Nothing), .MinimizeBox = False
            }
                frm.ShowDialog(Me)
            End Using
            FillGrid()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                                                        "FrmFatoraMasrof.GridView1_DoubleClick", Me,
                                                        ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnAddFatoraMasrof_Click(sender As Object, e As EventArgs) Handles BtnAddFatoraMasrof.Click
        If AllowInvoiceExpenseMutation = False Then Exit Sub

        ' The new row is scoped to the same invoice type, invoice ID and item that FillGrid
        ' filters on, plus StoreTreeID as the tree. This lets the row appear after the refresh.
        Dim frm As New FrmEsal With {
            .Name = "إيـصـال دفـع", .Text = "إيـصـال دفـع", .FormType_Number = 9, .MinimizeBox = False,
            .TempFatoraType = OBJ.ToDec(FatroaType_Sheet, Nothing), .TempFatoraMasrofID = OBJ.ToDec(TempFatoraMasrofID, Nothing),
            .TempTreeID = StoreTreeID,
            .TempItemID = OBJ.ToDec(TempItemID, Nothing)}
        frm.ShowDialog(Me)
        frm.Dispose()
        FillGrid()
    End Sub

    Private Sub BtnSetFatoraMasrof_Click(sender As Object, e As EventArgs) Handles BtnSetFatoraMasrof.Click
        ' The button disables itself for the duration, so a second click during a long
        ' distribution returns immediately. Finally re-enables it unless Me.Close has already
        ' disposed the form.
        If BtnSetFatoraMasrof.Enabled = False Then Exit Sub

        BtnSetFatoraMasrof.Enabled = False
        Try
            Dim connectionString As String = If(OBJ.SQLconn Is Nothing, String.Empty, OBJ.SQLconn.ConnectionString)
            ' The amount to distribute is the on-screen total parsed back from the label, not a
            ' fresh query. The transactional path below recomputes its own total instead.
            Dim totalExpenses As Decimal = OBJ.ToDec(TotalFatoraMasrof.Text, Nothing)
            ' Electronic amounts are counted as cash only when ProgDr exists and its CostAsSarShra
            ' value is nonzero.
            Dim includeElectronicAsCash As Boolean = ((Not ProgDr Is Nothing) AndAlso OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0)

            ' The vehicle path runs only when this setting is 1 and a vehicle is loaded. Otherwise
            ' a vehicle screen distributes nothing.
            If TempItemID <> 0 AndAlso ProgDr("SystemEdit_Car") <> 1 Then Exit Sub
            ' After the guard above, any nonzero TempItemID reaching here has the setting at 1, so
            ' this branch is the whole vehicle path.
            If ProgDr("SystemEdit_Car") = 1 AndAlso TempItemID <> 0 Then
                If XtraMessageBox.Show("هل تريد تأكيد إعادة حساب تكلفة المركبة وتوزيع مصروفاتها؟", "رسالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Exit Sub
                End If

                Dim result = SilaItemCostService.ApplyItemExpenses(connectionString, TempItemID, totalExpenses, includeElectronicAsCash)
                If result.Success = False Then Throw New InvalidOperationException(result.ErrorMessage)

                SetUserHistory(0, 0, "مصروفات الصنف", "توزيع المصروفات على الصنف رقم: [ " & TempItemName & " ] عند الساعة: " & Now)
            ElseIf (Not ProgDr Is Nothing) AndAlso OBJ.ToDec(ProgDr("TreeJardType"), Nothing) = 1 AndAlso FormType_Number = 2 Then
                If AllowInvoiceExpenseMutation = False Then Exit Sub

                Using SQLConn As New SqlClient.SqlConnection(connectionString)
                    SQLConn.Open()
                    Using SQLTrans = SQLConn.BeginTransaction(Data.IsolationLevel.Serializable)
                        Dim allocationMode = VelratoInvoiceExpenseService.LoadAllocationMode(connectionString, TempFatoraMasrofID, FatroaType_Sheet)
                        ' A stored ByPercentage mode is kept. Any other stored mode is replaced by
                        ' the toggle's choice: on gives ByCurrentUnit, off gives ByValue.
                        If allocationMode <> SilaInvoiceExpenseAllocationMode.ByPercentage Then
                            allocationMode = If(FatoraMasrofSetType.IsOn, SilaInvoiceExpenseAllocationMode.ByCurrentUnit, SilaInvoiceExpenseAllocationMode.ByValue)
                        End If

                        VelratoInvoiceExpenseService.SaveAllocationMode(SQLConn, SQLTrans, TempFatoraMasrofID, FatroaType_Sheet, allocationMode)

                        Dim expenseTotals = VelratoInvoiceExpenseService.GetManufacturingExpenseTotals(SQLConn, SQLTrans, TempFatoraMasrofID, FatroaType_Sheet, 0D)
                        VelratoInvoiceExpenseService.ApplyInvoiceCosts(SQLConn, SQLTrans, TempFatoraMasrofID, FatroaType_Sheet, expenseTotals.Total,
                                                                    allocationMode, includeElectronicAsCash, False)
                        SQLTrans.Commit()
                    End Using
                End Using

                SetUserHistory(FatroaType_Sheet, TempFatoraMasrofID, "مصاريف الفاتورة", "تحديث التوزيع من المصدر الموحد للمصاريف والإيصالات")
                ' Leaves without Me.Close, so in this branch the form stays open after a
                ' successful distribution.
                Exit Sub
            Else
                Dim modeText As String = If(FatoraMasrofSetType.IsOn, "إجمالي الكمية بالوحدة الأساسية", "إجمالي قيمة الأصناف")
                ' A total of zero or less shows a different confirmation prompt, but the same
                ' service call follows either way.
                Dim confirmationText As String = If(totalExpenses > 0,
                    "هل تريد توزيع مصروفات الفاتورة وفق " & modeText & "؟",
                    "هل تريد إلغاء توزيع المصروفات وإعادة تكلفة الأصناف إلى سعر الشراء بالوحدة الأساسية؟")
                If XtraMessageBox.Show(confirmationText, "رسالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                ' The toggle's IsOn value is passed directly as the allocation choice, instead of
                ' an enum as in the transactional branch.
                Dim result = SilaItemCostService.ApplyInvoiceExpenses(connectionString, TempFatoraMasrofID, FatroaType_Sheet, totalExpenses,
                                                                      FatoraMasrofSetType.IsOn, includeElectronicAsCash)
                If result.Success = False Then Throw New InvalidOperationException(result.ErrorMessage)

                SetUserHistory(2, TempFatoraMasrofID, "مصروفات الفاتورة", "توزيع المصروفات على " & LblTitel & " رقم: [ " & TempFatoraMasrofID & " ] عند الساعة: " & Now)
            End If

            ' Reached only after the vehicle or generic path succeeds.
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                                                        "FrmFatoraMasrof.BtnSetFatoraMasrof_Click", Me,
                                                        ex.Message, MessageBoxIcon.Error, "")
        Finally
            If Me.IsDisposed = False Then
                BtnSetFatoraMasrof.Enabled = True
            End If
        End Try

    End Sub

    Private Sub BtnAddFatoraShra_Click(sender As Object, e As EventArgs) Handles BtnAddFatoraShra.Click
        ' Opens the invoice search filtered by this form's invoice type and reads the chosen
        ' FatoraID once the dialog closes.
        Dim frm As New FrmSearchFatora With {
            .DocumentType_Sheet = FatroaType_Sheet
        }
        frm.ShowDialog()
        Dim TempFatoraID As Long = frm.FatoraID
        If TempFatoraID = 0 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Each wheel notch moves the focused row by one instead of scrolling. Wheel-up stops at row 0
    ''' and wheel-down stops at the last row, so with the focus on row 0, scrolling up leaves it
    ''' there. Marking the event Handled suppresses the grid's default scroll.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If Me.GridView1.RowCount > 0 Then
            Me.GridView1.Focus()
            Dim focusedRow = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If focusedRow > 0 Then
                    GridView1.FocusedRowHandle = focusedRow - 1
                End If
            Else
                If focusedRow < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = focusedRow + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub
End Class
