' Handles record navigation, car-status inputs, lookup combo boxes, grid row colouring, a company
' message file and serial-number printing on the item form. Navigation and the expense dialog both
' reload the form by calling ItemID_KeyDown after setting or using ItemID.Text, so that text box
' is the state most handlers read. Eight combo boxes share one ButtonClick, KeyDown and Click
' handler. A delete-button press is marked in ButtonClick, and the Click handler exits when
' ConsumeDeleteButtonClick reports that mark, so one press does not also open the search. The
' serial-number print and the per-row label print both show the shared FrmReport viewer and then
' write a note through SetUserHistory.
Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNext.Click
        Try
            ' The filter text from StandardItemFilter is appended to both queries below, so
            ' navigation only visits items that pass the same filter.
            Dim ItemFilterCommand As String = SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "TblItem")
            Dim ItemIDNexu As Integer = 0
            ' An empty or zero ItemID means no item is loaded yet, so the lowest ItemID is chosen
            ' as the starting point.
            If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                ItemIDNexu = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) ItemID FROM TblItem WHERE Del<>1 " & ItemFilterCommand & " ORDER BY ItemID", "ItemID"), Nothing)
            Else
                ' The query sorts ascending, so its first row is the smallest ItemID above the
                ' current one. For example, with current 7 and rows 9 and 12, the result is 9.
                ItemIDNexu = OBJ.ToDec(OBJ.GetValue("SELECT ItemID FROM TblItem WHERE ItemID>" & OBJ.ToDec(ItemID.Text, Nothing) & " AND Del<>1 " & ItemFilterCommand & " ORDER BY ItemID", "ItemID"), Nothing)
            End If
            ' A zero result means there is no further item, and the form is left unchanged.
            If ItemIDNexu = 0 Then Exit Sub
            btnNext.Enabled = False
            ItemID.Text = ItemIDNexu
            ' The form reloads through ItemID_KeyDown with no sender or event arguments. The
            ' button stays disabled during the reload so repeated clicks cannot start another
            ' jump.
            ItemID_KeyDown(Nothing, Nothing)
            btnNext.Enabled = True
        Catch ex As Exception
            ' The button is re-enabled here too, so a failed reload does not leave it disabled.
            btnNext.Enabled = True
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnNext_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")

        End Try
    End Sub

    ''' <summary>
    ''' Checking enables the name and date editors, focuses and selects the name, and stamps today's
    ''' date. Unchecking disables both and clears them. The reserved and sold handlers below follow
    ''' the same pattern.
    ''' </summary>
    Private Sub CarOffer_CheckedChanged(sender As Object, e As EventArgs) Handles CarStore.CheckedChanged
        If CarStore.Checked Then
            CarStoreName.Enabled = True
            CarStoreDate.Enabled = True
            CarStoreName.Select()
            CarStoreName.SelectAll()
            CarStoreDate.EditValue = Now.Date
        Else
            CarStoreName.Enabled = False
            CarStoreDate.Enabled = False
            CarStoreName.Text = ""
            CarStoreDate.EditValue = ""
        End If
    End Sub
    Private Sub CarHajez_CheckedChanged(sender As Object, e As EventArgs) Handles CarHajez.CheckedChanged
        If CarHajez.Checked Then
            CarHajezName.Enabled = True
            CarHajezDate.Enabled = True
            CarHajezName.Select()
            CarHajezName.SelectAll()
            CarHajezDate.EditValue = Now.Date
        Else
            CarHajezName.Enabled = False
            CarHajezDate.Enabled = False
            CarHajezName.Text = ""
            CarHajezDate.EditValue = ""
        End If
    End Sub
    Private Sub CarSale_CheckedChanged(sender As Object, e As EventArgs) Handles CarSale.CheckedChanged
        If CarSale.Checked Then
            CarSaleName.Enabled = True
            CarSaleDate.Enabled = True
            CarSaleName.Select()
            CarSaleName.SelectAll()
            CarSaleDate.EditValue = Now.Date
        Else
            CarSaleName.Enabled = False
            CarSaleDate.Enabled = False
            CarSaleName.Text = ""
            CarSaleDate.EditValue = ""
        End If
    End Sub


    ''' <summary>
    ''' Each combo box's Name is also used as the TblItem column it looks up, and its Tag is used as
    ''' the search grid's caption.
    ''' </summary>
    Private Sub CarColor_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CarColor.ButtonClick, CarCountry.ButtonClick, CarMoreInfo.ButtonClick, CarYearMade.ButtonClick, ItemGearBox.ButtonClick, CarStoreName.ButtonClick, CarSaleName.ButtonClick, CarHajezName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' The mark set here lets CarColor_Click skip the click that follows the delete-button
            ' press. Clearing then goes through the KeyDown path with a Delete key.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CarColor_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Cmb) Then Exit Sub
        Dim frm As New FrmSearch
        ' The control name goes straight into the SQL, so renaming a combo box changes which
        ' column is queried. DISTINCT with the blank and NULL filter lists each existing non-empty
        ' value once.
        frm.Query = "SELECT DISTINCT i=0, no=0, " & Cmb.Name & " AS name FROM TblItem WHERE " & Cmb.Name & " IS NOT NULL AND " & Cmb.Name & "<>'' "
        frm.GridView1.Columns.ColumnByName("colName").Caption = Cmb.Tag
        frm.ShowDialog()
        ' The text is only replaced when the search returns a name, so cancelling keeps the
        ' current value.
        If frm.ReturnedName <> "" Then Cmb.Text = frm.ReturnedName : Cmb.Select()
        frm.Dispose()
    End Sub

    Private Sub CarColor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CarColor.KeyDown, CarCountry.KeyDown, CarMoreInfo.KeyDown, CarYearMade.KeyDown, ItemGearBox.KeyDown, CarStoreName.KeyDown, CarSaleName.KeyDown, CarHajezName.KeyDown
        Dim Cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Cmb) Then Exit Sub
        ' VB evaluates And and AndAlso before Or. Up or Down therefore always opens the search,
        ' while Enter opens it only when StopAutoSelectUnity is 1 and the box is empty. For
        ' example, Enter on "Red" does nothing here.
        If ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And Cmb.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then CarColor_ButtonClick(sender, Nothing) : Exit Sub
        ' Back or Delete wipes the whole value only when the box is not in Standard edit style. In
        ' Standard style these keys edit the text normally.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then If Cmb.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Cmb.Text = ""
    End Sub

    Private Sub CarColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CarColor.Click, CarCountry.Click, CarMoreInfo.Click, CarYearMade.Click, ItemGearBox.Click, CarStoreName.Click, CarSaleName.Click, CarHajezName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        Dim Cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(Cmb) Then Exit Sub
        ' Boxes in Standard style are typed into directly. Any other style opens the search on
        ' click.
        If Cmb.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub Else CarColor_ButtonClick(sender, Nothing)
    End Sub


    Private Sub CarIDNo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CarIDNo.TextChanged
        ' Assigning Text below moves the caret, so its position is saved first and restored
        ' afterwards.
        Dim cu As Integer = CarIDNo.SelectionStart
        CarIDNo.Text = System.Text.RegularExpressions.Regex.Replace(CarIDNo.Text.ToUpper, "", "")
        CarIDNo.SelectionStart = cu
    End Sub
    Private Sub CarIDNo_Enter(sender As Object, e As EventArgs) Handles CarIDNo.Enter
        ' The current input language is saved in UserDefultLanguage before switching to English.
        ' The Leave handler restores that saved value, so it relies on Enter having run first.
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
        OBJ.ChangeLanguage("en")
    End Sub
    Private Sub CarIDNo_Leave(sender As Object, e As EventArgs) Handles CarIDNo.Leave
        OBJ.ChangeLanguage(UserDefultLanguage)
    End Sub


    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        ' Negative handles are non-data rows, such as group or header rows, so they get no status
        ' colouring.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' With setting 0, a row is tinted when ItemMelsavel is zero or below and ItemType is neither
        ' 1 nor 4. With any other value, car status sets the colour in the order sold, then
        ' reserved, then in store. Each Exit Sub stops a lower status from overriding a higher
        ' one.
        If ProgDr("SystemEdit_Car") = 0 Then
            ' Both values are read from the displayed cell text through ToDec rather than from the
            ' underlying row values.
            Dim ItemMelsavel As Decimal = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colItemMelsavel), Nothing)
            Dim ItemType As Decimal = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colItemType), Nothing)
            ' For example, ItemMelsavel 0 with ItemType 2 is tinted coral. The same item with
            ' ItemType 4 keeps its normal background.
            Dim it1 As Boolean = (ItemMelsavel <= 0) : Dim it2 As Boolean = (ItemType <> 1 And ItemType <> 4)
            If it1 And it2 Then e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral) Else e.Appearance.BackColor2 = e.Appearance.BackColor
        Else
            If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarSale), Nothing) = 1 Then e.Appearance.BackColor2 = Color.FromArgb(150, Color.MediumSeaGreen) : Exit Sub Else e.Appearance.BackColor2 = e.Appearance.BackColor
            If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarHajez), Nothing) = 1 Then e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange) : Exit Sub Else e.Appearance.BackColor2 = e.Appearance.BackColor
            If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarStore), Nothing) = 1 Then e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue) : VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance) Else e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub
    Private Sub BtnCompanyMessage_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles BtnCompanyMessage.MouseDown
        Try
            ' A left click opens the stored file when it exists, and asks for a file only when
            ' none is set or the stored path is missing. A right click always asks, so the user
            ' can replace the file.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                CompanyMessage.Text = OBJ.GetValue("SELECT CompanyMessage FROM TblProgSetting", "CompanyMessage")
                If CompanyMessage.Text.Trim = "" Or Not IO.File.Exists(CompanyMessage.Text.Trim) Then
                    Dim fd As New OpenFileDialog()
                    fd.Title = "إخـتيـار رسالة الشركة"
                    If fd.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                        ' The last segment after the final backslash is the bare file name used
                        ' for the copy target.
                        Dim P() As String = fd.FileName.Split("\")
                        CompanyMessage.Text = P(P.Length - 1)
                        If Not IO.Directory.Exists(Application.StartupPath & "\rsc") Then IO.Directory.CreateDirectory(Application.StartupPath & "\rsc")
                        Dim FileNameTarget As String = Application.StartupPath & "\rsc\" & CompanyMessage.Text
                        ' The chosen file is copied into the rsc folder under the startup path,
                        ' overwriting any file with the same name. The stored path then points at
                        ' the copy, not at the original location.
                        My.Computer.FileSystem.CopyFile(fd.FileName, FileNameTarget, True)
                        CompanyMessage.Text = FileNameTarget
                        ' Single quotes are doubled so the path fits inside the N'...' literal. A
                        ' non-empty ERR means the update reported a failure.
                        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET CompanyMessage=N'" & FileNameTarget.Replace("'", "''") & "'", False)
                        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.BtnCompanyMessage_MouseDown", Me, MessageBoxIcon.Exclamation)
                    End If
                Else
                    Dim P As New Process
                    ' Starting the stored path hands the file to whatever program the system
                    ' associates with it.
                    P.Start(CompanyMessage.Text.Trim, "")
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Dim fd As New OpenFileDialog()
                fd.Title = "إخـتيـار رسالة الشركة"
                If fd.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                    Dim P() As String = fd.FileName.Split("\")
                    CompanyMessage.Text = P(P.Length - 1)
                    If Not IO.Directory.Exists(Application.StartupPath & "\rsc") Then IO.Directory.CreateDirectory(Application.StartupPath & "\rsc")
                    Dim FileNameTarget As String = Application.StartupPath & "\rsc\" & CompanyMessage.Text
                    My.Computer.FileSystem.CopyFile(fd.FileName, FileNameTarget, True)
                    CompanyMessage.Text = FileNameTarget
                    ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET CompanyMessage=N'" & FileNameTarget.Replace("'", "''") & "'", False)
                    If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.BtnCompanyMessage_MouseDown", Me, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            ' Any failure clears the text box, so it never shows a path that was not fully
            ' handled.
            CompanyMessage.Text = ""
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnCompanyMessage_MouseDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnItemMasrof_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnItemMasrof.Click
        ' Access is refused only when a user row is loaded and BarEsalSarf is 0. With no user row
        ' loaded, the dialog opens.
        If Not IsNothing(UserDr) AndAlso UserDr("BarEsalSarf") = 0 Then DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        Dim frm As New FrmFatoraMasrof
        frm.TempItemID = OBJ.ToDec(ItemID.Text, Nothing)
        frm.TempItemName = ItemName.Text & " | " & CarIDNo.Text.Trim
        ' The ID is checked after the dialog's fields are filled. A zero ID exits before the
        ' dialog is shown.
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الصـنف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        ' The item is reloaded after the dialog closes, so anything the expense form changed shows
        ' on this form.
        frm.ShowDialog() : ItemID_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub GridView6_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridView6.DoubleClick
        Dim EA As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        ' The hit test limits the action to double clicks on rows or cells, so double clicks on
        ' headers or empty space are ignored.
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(EA.Location)
        If info.InRow OrElse info.InRowCell Then
            Try
                If Not IsNothing(UserDr) AndAlso UserDr("BarItemHaraka") = 0 Then DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
                Dim ItemID As Object = OBJ.ToDec(Me.ItemID.Text, Nothing)
                Dim ItemName As String = Me.ItemName.Text.Trim()
                Dim SerialNo As String = GridView6.GetFocusedRowCellDisplayText(colSerialNumber).Trim()
                ' ItemID holds the decimal from ToDec, and a zero value means no item is loaded,
                ' so no movement window opens.
                If ItemID = 0 Then Exit Sub
                Dim fr = New FrmItemHaraka() With {.SelectedItemID = ItemID, .SelectedItemName = ItemName, .SelectedSerialNumber = SerialNo, .MinimizeBox = False}
                fr.ShowDialog()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.GridView6_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the report header: title, printing user and time, the current item as a filter line,
    ''' and whatever filters are active on GridView6.
    ''' </summary>
    Private Function BuildSerialPrintFrame() As VelratoReportFrameInfo
        Dim Frame As New VelratoReportFrameInfo With {
            .Title = "تقرير بالأرقام التسلسلية للصنف",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        Frame.AddFilter("الصنف", ItemID.Text.Trim() & " - " & ItemName.Text.Trim())
        Frame.AddGridFilter(GridView6)
        Return Frame
    End Function

    Private Sub BtnPrintSerialNumber_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrintSerialNumber.Click
        Dim ps As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
        ' The link prints GridControl6 as it is currently displayed. Its layout is prepared for
        ' right-to-left before the frame is applied.
        Dim printableComponentLink1 As DevExpress.XtraPrinting.PrintableComponentLink = New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(printableComponentLink1)
        printableComponentLink1.Component = Me.GridControl6
        SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
        printableComponentLink1.RightToLeftLayout = True
        VelratoReportFrame.Apply(printableComponentLink1, BuildSerialPrintFrame())
        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير بالأرقام التسلسلية للصنف"
        ' The viewer is given the link before CreateDocument runs, and it is refreshed both before
        ' and after the document is built.
        FrmReport.docViewer.DocumentSource = printableComponentLink1
        FrmReport.docViewer.Refresh()
        printableComponentLink1.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The viewer's source is cleared before the link and printing system are disposed, so it
        ' no longer references them.
        FrmReport.docViewer.DocumentSource = Nothing
        printableComponentLink1.Dispose()
        ps.Dispose()
        Dim Note As String = "تقرير بالأرقام التسلسلية للصنف : " & ItemID.Text & " - " & ItemName.Text.Trim & "  عند الساعة: " & Now & " "
        ' A history entry is written after the preview closes, recording the item and the time.
        SetUserHistory(0, 0, "طباعة الأصناف", Note)
    End Sub

    Private Sub GridView6_RowCellClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles GridView6.RowCellClick
        Try
            ' Only clicks in the print column act. Clicks in any other column do nothing.
            If e.Column.Name = colPrintSerilaNumber.Name Then
                ' A CodeLabelSize of 0 uses RptBarcode and 1 uses RptBarcodeMezanSize. Any other
                ' value prints no label, but the history note below is still written.
                If ProgDr("CodeLabelSize") = 0 Then
                    Dim rpt As New RptBarcode
                    rpt.Parameters("ItemName").Value = ItemName.Text.Trim
                    ' The serial number of the focused row is passed to the report as the barcode
                    ' value.
                    rpt.Parameters("ItemBarcode").Value = GridView6.GetFocusedRowCellDisplayText(colSerialNumber)
                    rpt.Parameters("Titel").Value = OBJ.GetValue("SELECT Titel FROM TblInfo", "Titel")
                    rpt.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rpt
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                ElseIf ProgDr("CodeLabelSize") = 1 Then
                    Dim rpt As New RptBarcodeMezanSize
                    rpt.Parameters("ItemName").Value = ItemName.Text.Trim
                    rpt.Parameters("ItemBarcode").Value = GridView6.GetFocusedRowCellDisplayText(colSerialNumber)
                    rpt.Parameters("Titel").Value = OBJ.GetValue("SELECT Titel FROM TblInfo", "Titel")
                    rpt.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rpt
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                End If
                Dim ItemSerialNumber As String = GridView6.GetFocusedRowCellDisplayText(colSerialNumber)
                Dim Note As String = "طباعة الرقم التسلسلي: [ " & ItemSerialNumber & " ]  للصنف [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, 0, "طباعة الرقم التسلسلي", Note)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.GridView6_RowCellClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
