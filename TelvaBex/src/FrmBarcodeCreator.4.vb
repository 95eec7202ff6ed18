' Fills the barcode creator form when it opens or is reset, then picks one of three modes. A reset
' clears the controls and reloads the title from TblInfo and the saved barcodes from
' TblBarcodeCreator. It also restores the label size and printer from ProgDr. Hozma mode loads the
' slabs through SilaHozmaPrintService. Multi-code mode fills GridView2 with the chosen invoice
' lines, from TempDT or from a query. Otherwise the single-barcode fields are copied from the Temp
' values. The reset always runs before the mode is chosen, and each await is followed by a
' disposal check before any control is touched.
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.Utils.Win
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraPrinting.Native
Imports System.Data.SqlClient
Imports ZaldaTor


Partial Public Class FrmBarcodeCreator
    Inherits DevExpress.XtraEditors.XtraForm




    ''' <summary>
    ''' The reset runs first because it clears every control; filling the mode data before it would
    ''' wipe that data out again.
    ''' </summary>
    Private Async Sub FrmBarcodeCreator_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Await ResetBarcodeCreatorAsync()

        ' The form may have been closed while the await was pending, and writing to its controls
        ' after that would throw.
        If Me.IsDisposed OrElse Me.Disposing Then Exit Sub

        If IsHozmaCode Then
            Await LoadHozmaModeAsync()
        Else
            If ISMultiCode = True Then
                ' IsSlahiaForm is only used further down, to show or hide colSlahiaDate.
                IsSlahiaForm = FormAccess("تواريخ الصلاحية", False)
                ' Builds an OR filter over IDNumberList; for {5, 9} it gives " AND ( b.IDNumber=5
                ' OR b.IDNumber=9 ) ". The closing parenthesis is added only on the last index.
                Dim iflt As String = ""
                iflt &= " AND ( b.IDNumber="
                Dim IDN As Integer = 0
                Dim CiX As Integer = 0
                For CiX = 0 To IDNumberList.Count - 1 Step 1
                    IDN = IDNumberList.Item(CiX)
                    If CiX = 0 Then
                        iflt &= IDN
                    Else
                        iflt &= " OR b.IDNumber=" & IDN
                    End If
                    If CiX = IDNumberList.Count - 1 Then
                        iflt &= " ) "
                    End If
                Next
                ' When an in-memory TempDT is supplied, no query runs; the table is cut down to
                ' the rows whose IDNumber is in the list.
                If ISMakhzonMelsavel AndAlso TempDT IsNot Nothing AndAlso TempDT.Rows.Count > 0 Then
                    Dim allItemIdx As New HashSet(Of Long)(IDNumberList)
                    ' Walks backwards so that RemoveAt does not shift the rows not yet checked.
                    For rIdx As Integer = TempDT.Rows.Count - 1 To 0 Step -1
                        Dim iLong As Long = OBJ.ToDec(TempDT.Rows(rIdx)("IDNumber"), Nothing)
                        If Not allItemIdx.Contains(iLong) Then
                            TempDT.Rows.RemoveAt(rIdx)
                        End If
                    Next
                    ' Commits the removals so the table holds no pending row states when it is
                    ' bound.
                    TempDT.AcceptChanges()
                    TempFatoraDT = TempDT

                    KmiaFeild = "ItemMelsavel"
                    SarFeild = "ItemSar"
                    ' In this path the quantity and price columns read ItemMelsavel and ItemSar
                    ' from the table rather than the invoice fields.
                    GridView2.Columns.ColumnByName(colFatoraKmia.Name).FieldName = "ItemMelsavel"
                    GridView2.Columns.ColumnByName(colCurrSar.Name).FieldName = "ItemSar"
                Else
                    KmiaFeild = "FatoraKmia"
                    SarFeild = "ItemSar"

                    Dim ssetFatora As String = ""
                    ' CysarexBarcode wins when it is non-empty, otherwise the item's default
                    ' barcode is used. The line's own name wins over the item name.
                    ssetFatora = "SELECT " &
                            "b.IDNumber AS GridIndex, " &
                            "b.IDNumber, " &
                            "FORMAT(b.SlahiaDate, 'yyyy-MM-dd') AS SlahiaDate, " &
                            "(ISNULL(b.ItemName, c.ItemName) + ' ' + ISNULL(b.ItemAledafat, '')) AS ItemName, " &
                            "ISNULL(NULLIF(CysarexBarcode, ''), DefultItemBarcode) AS DefultItemBarcode, " &
                            "ItemSar AS ItemSarPay, " &
                            "ItemSarJ AS ItemSarPayJ, " &
                            "* " &
                            "FROM TblFatora a " &
                            "JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & TempDocumentType_Sheet & " ) " &
                            "JOIN TblItem c ON b.ItemID=c.ItemID " &
                            "JOIN TblUnity d ON b.UnitID=d.UnitID " &
                            "WHERE  a.FatoraID=" & OBJ.ToDec(TempFatoraID, Nothing) &
                            "  AND  a.DocumentType=" & TempDocumentType_Sheet &
                            " AND ( HideRow Is NULL OR HideRow=0 ) " &
                            iflt &
                            " ORDER BY b.IDNumber ASC"

                    ' Uses a 60-second timeout, longer than the 30 seconds used for the reset
                    ' queries.
                    TempFatoraDT = Await VelratoReadOnlyDataLoader.
                        ExecuteDataTableAsync(ssetFatora, 60, Nothing)
                End If

                ' If no rows come back, multi-code mode is switched off and the table is dropped,
                ' so later code sees no invoice data.
                If Not IsNothing(TempFatoraDT) AndAlso TempFatoraDT.Rows.Count > 0 Then

                    BindInvoiceBarcodeGrid(TempFatoraDT)

                    If IsSlahiaForm = True Then
                        GridView2.Columns.ColumnByName(colSlahiaDate.Name).Visible = True
                    Else
                        GridView2.Columns.ColumnByName(colSlahiaDate.Name).Visible = False
                    End If

                    ' The show branch leaves colAlertefa untouched, so it keeps whatever
                    ' visibility it already had; the hide branch hides all four columns.
                    If Sheet_ShowCysarex = 1 Then
                        GridView2.Columns.ColumnByName(colAltol.Name).Visible = True
                        GridView2.Columns.ColumnByName(colAlard.Name).Visible = True
                        GridView2.Columns.ColumnByName(colAladad.Name).Visible = True
                    Else
                        GridView2.Columns.ColumnByName(colAltol.Name).Visible = False
                        GridView2.Columns.ColumnByName(colAlard.Name).Visible = False
                        GridView2.Columns.ColumnByName(colAlertefa.Name).Visible = False
                        GridView2.Columns.ColumnByName(colAladad.Name).Visible = False
                    End If

                    GridControl2.Visible = True
                Else
                    ISMultiCode = False
                    TempFatoraDT = Nothing
                End If

                ChHideSar.Visible = True
            Else
                ' Single-barcode mode: the fields come straight from the Temp values, and the
                ' price-hiding option is not offered.
                Titel.Text = TempTitel
                Text1.Text = TempText1
                Barcode.Text = TempBarcode
                Text2.Text = TempText2
                ChHideSar.Visible = False
            End If
        End If

    End Sub

    Private Async Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        Await ResetBarcodeCreatorAsync()
    End Sub

    ''' <summary>
    ''' Puts the form back to its starting state; both the load and the New button use it.
    ''' </summary>
    Private Async Function ResetBarcodeCreatorAsync() As Task
        IDNumber.Text = (0)
        Call OBJ.ClearControls(Me, "CLEAR")
        Dim dt As DataTable =
            Await VelratoReadOnlyDataLoader.
                ExecuteDataTableAsync("SELECT * FROM TblInfo", 30, Nothing)

        ' Stops if the form closed during the query, before any control is written.
        If Me.IsDisposed OrElse Me.Disposing Then Return

        ' Only the first row of TblInfo is read, and the title is left empty when the table has no
        ' rows.
        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
            Titel.Text = dt.Rows(0)("Titel").ToString()
        End If

        Dim dt2 As DataTable = Await VelratoReadOnlyDataLoader.
                ExecuteDataTableAsync("SELECT * FROM TblBarcodeCreator ORDER By IDNumber DESC", 30, Nothing)

        If Not IsDisposed AndAlso Not Disposing Then
            BindBarcodeGrid(dt2)
            ' The stored setting is used directly as the combo index.
            CodeLabelSize.SelectedIndex = OBJ.ToDec(ProgDr("CodeLabelSize"), Nothing)
            ' The list is cleared before it is rebuilt so that repeated resets do not add
            ' duplicate printers.
            CodePrinter.Properties.Items.Clear()
            For Each Prn As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                CodePrinter.Properties.Items.Add(Prn)
            Next
            CodePrinter.Text = Convert.ToString(ProgDr("CodePrinter"))
            ' A stored value of "0" means no printer has been chosen.
            If CodePrinter.Text = "0" Then
                CodePrinter.Text = ""
            End If

            ' Hozma mode forces label size index 1 and locks it, overriding the stored setting
            ' read just above.
            If IsHozmaCode = True Then
                CodeLabelSize.SelectedIndex = 1
                CodeLabelSize.Enabled = False
            End If

            ChHideSar.Checked = True

        End If
    End Function

    ''' <summary>
    ''' Loads the slabs for HozmaItemID and TempBarcode and fills the grid and summary labels. It
    ''' also turns the print buttons on or off from CanPrint.
    ''' </summary>
    Private Async Function LoadHozmaModeAsync() As Task
        ConfigureHozmaModeUi()

        Try
            Dim hozmaTable As DataTable
            _hozmaPackage = Await SilaHozmaPrintService.LoadAsync(HozmaItemID, CStr(TempBarcode), Nothing)

            hozmaTable = _hozmaPackage.ToReportDataTable()
            BindInvoiceBarcodeGrid(hozmaTable)
            ConfigureHozmaGridColumns()

            LblHozmaItemName.Text = _hozmaPackage.DisplayItemName
            ' The summary joins the package barcode, the slab count and the total area formatted
            ' by SilaHozmaPrintLogic.
            LblHozmaSummary.Text = "الحزمة: " & _hozmaPackage.PackageBarcode &
                " | عدد الألواح: " & _hozmaPackage.SlabCount.ToString() &
                " | الإجمالي: " & SilaHozmaPrintLogic.FormatArea(_hozmaPackage.TotalAreaSquareMeters)

            SetHozmaPrintButtonsEnabled(_hozmaPackage.CanPrint)

            ' Only one message is shown: the empty-package notice comes first, and the
            ' invalid-barcode warning appears only when there are slabs.
            If _hozmaPackage.SlabCount = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا توجد ألواح غير مباعة في الحزمة المحددة.", "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf _hozmaPackage.InvalidBarcodes.Count > 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن الطباعة لأن الطول أو العرض يساوي صفرًا في الألواح التالية:" &
                    Environment.NewLine & String.Join(Environment.NewLine, _hozmaPackage.InvalidBarcodes),
                    "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' On any failure the package is cleared and printing is turned off, so no stale
            ' package can be printed.
            _hozmaPackage = Nothing
            SetHozmaPrintButtonsEnabled(False)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBarcodeCreator.LoadHozmaModeAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Function

End Class
