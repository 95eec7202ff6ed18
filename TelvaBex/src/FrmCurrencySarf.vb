' Maintains the currency table through a single-record editing form: the editors hold one
' TblCurrency row, and the grid lists every row whose Del flag is not 1. Records are loaded by
' CurrID_KeyDown, which other members reach by setting CurrID.Text and calling it with Nothing
' arguments. BtnNew_Click clears the editors and refreshes the grid, and it runs after form load,
' after an insert and after a delete. BtnSave_Click inserts when CurrID parses to zero and updates
' otherwise, while BtnDelete_Click stops when the currency is still referenced elsewhere. The row
' whose ID equals SysCurrID is never saved, deleted or loaded through this form.
Imports System.ComponentModel
Imports System.Resources
Imports DevExpress.XtraEditors.Controls
Imports MicroVision
Imports DevExpress.XtraEditors
Imports ProjectDll
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmCurrencySarf
  Inherits DevExpress.XtraEditors.XtraForm

  ''' <summary>
  ''' Reads an SVG stored as a text resource, encodes it to UTF-8 bytes and parses those bytes from
  ''' an in-memory stream, so the icon never has to exist as a file.
  ''' </summary>
  Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
    Dim bytes = System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))
    Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(bytes))
  End Function

  Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
    group.Name = name
    group.Text = caption
    group.Padding = New System.Windows.Forms.Padding(2)
    group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
    group.AppearanceCaption.Options.UseFont = True
  End Sub

  Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
    label.Name = name
    label.Text = text
    label.Dock = System.Windows.Forms.DockStyle.Fill
    label.Margin = New System.Windows.Forms.Padding(3)
    label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    label.Appearance.Options.UseTextOptions = True
  End Sub

  Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.TextEdit, name As String)
    editor.Name = name
    editor.Dock = System.Windows.Forms.DockStyle.Fill
    editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    editor.Properties.AutoHeight = False
    editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    editor.Properties.Appearance.Options.UseTextOptions = True
  End Sub

  ''' <summary>
  ''' A negative visibleIndex leaves the column's visibility untouched. For example, -1 keeps a
  ''' hidden key column hidden, while 2 shows it at position 2. Every column set up here can't be
  ''' focused or edited.
  ''' </summary>
  Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, field As String, caption As String, visibleIndex As Integer, width As Integer, minWidth As Integer)
    column.Name = name
    column.FieldName = field
    column.Caption = caption
    column.OptionsColumn.AllowFocus = False
    column.OptionsColumn.ReadOnly = True
    If visibleIndex >= 0 Then
      column.Visible = True
      column.VisibleIndex = visibleIndex
    End If
    column.Width = width
    column.MinWidth = minWidth
  End Sub

  ''' <summary>
  ''' Centres text at both view level (header panel and rows) and on each column's header and cell
  ''' appearance. Only columns already in view.Columns when this runs are covered.
  ''' </summary>
  Private Shared Sub CenterGrid(view As DevExpress.XtraGrid.Views.Grid.GridView)
    For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
      appearance.Options.UseTextOptions = True
      appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
      appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    Next

    For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
      For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
      Next
    Next
  End Sub

  ''' <summary>
  ''' Docks the button to the right edge at a fixed 51x41 size with a 24x24 SVG icon. TabStop is
  ''' off, so keyboard tabbing skips it.
  ''' </summary>
  Private Shared Sub ConfigureIconCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
    button.Name = name
    button.AccessibleName = hint
    button.ToolTip = hint
    button.Dock = System.Windows.Forms.DockStyle.Right
    button.Size = New System.Drawing.Size(51, 41)
    button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
    button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
    button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
    button.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
    button.TabStop = False
  End Sub

  ''' <summary>
  ''' Lets an outside caller show a given record. Passing Nothing as the key arguments makes
  ''' CurrID_KeyDown skip its Enter-key check.
  ''' </summary>
  Friend Sub OpenArchiveRecord(ByVal recordId As Long)
    CurrID.Text = recordId.ToString()
    CurrID_KeyDown(Nothing, Nothing)
  End Sub
  Public Property ReturnedNo As Long
  Public Property ReturnedName As String
  ''' <summary>
  ''' Walks the control tree depth-first and fails on the first control tagged "*" whose trimmed
  ''' text is empty, moving focus there. For example, a blank tagged editor inside a nested panel
  ''' returns False before later siblings are checked. Any exception also yields False.
  ''' </summary>
  Function CheckValidation(ByVal Container As Object) As Boolean

    Try

      For Each Ctrl As Control In Container.Controls

        If Ctrl.HasChildren Then
          If Not CheckValidation(Ctrl) Then
            Return False
          End If
        End If

        If Ctrl.Tag = "*" Then
          If Ctrl.Text.Trim = "" Then
            Ctrl.Select()

            Return False
          End If
        End If

      Next
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  Sub FillGrid(Optional Query As String = "")
    ' The optional Query is appended straight after the Del<>1 condition, so it must begin with
    ' its own AND/ORDER BY text. An empty Query lists all undeleted rows.
    OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblCurrency  WHERE Del<>1 " & Query, False)
  End Sub

  Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    ' The form's Tag is the permission key. Without access the form closes before any field or
    ' grid is prepared.
    If Not GlobalVariables.FormAccess(Me.Tag, False) Then
      XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Me.Close()
      Exit Sub
    End If

    Me.ReturnedNo = 0
    Me.ReturnedName = ""
    GridView1.OptionsView.RowAutoHeight = True

    ' Each column gets word wrap and a memo editor. Together with RowAutoHeight, this lets rows
    ' grow to show long text in full.
    For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
      Dim InstallCol = GridView1.Columns.ColumnByName(col.Name)
      InstallCol.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap

      Dim mText As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
      InstallCol.ColumnEdit = mText
    Next

    GridControl1.ForceInitialize()
    ' Starts in a clean new-record state with the grid filled.
    BtnNew_Click(Nothing, Nothing)
  End Sub

  Private Sub Form_Closing(sender As System.Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

  End Sub

  Private Sub BtnSave_Click(sender As System.Object, e As System.EventArgs) Handles BtnSave.Click


    ' The protected system currency can't be changed here.
    If OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
      Exit Sub
    End If

    If Not CheckValidation(GroupControl1) Then
      XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Exit Sub
    End If

    ' A zero or unparsable ID means a new record. When CurrNo is blank, the next serial is derived
    ' from the CurrNo of the row with the highest CurrID.
    If OBJ.ToDec(CurrID.Text, Nothing) = 0 Then
      If CurrNo.Text.Trim = "" Then
        CurrNo.Text = GetNextSerial(OBJ.GetValue("SELECT TOP(1) CurrNo FROM TblCurrency a WHERE CurrID<>" & OBJ.ToDec(CurrID.Text, Nothing) & "  ORDER BY CurrID DESC", "CurrNo"))
      End If
      ' These editors are written before the insert, so the row-insert call can read Del, user,
      ' date and time from the form's controls.
      Del.Text = 0
      SaveUser.Text = User
      SaveDate.Text = Format(Now, SysDateFormat)
      SaveTime.Text = Format(Now, "HH:mm:ss")
      Dim saveOperation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
      Dim insertResult = OBJ.AddNewRowByTableNameWithIdentityCached("TblCurrency", "CurrID", OBJ.ToDec(User, Nothing), Me, 0L, 0L)
      ERR = insertResult.ErrorMessage
      If ERR <> "" Then
        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmCurrencySarf.BtnSave_Click", Me, MessageBoxIcon.Error)
        Exit Sub
      End If
      ' The identity returned by the insert becomes the record's ID. CurrNo falls back to that ID
      ' when it is still blank.
      CurrID.Text = insertResult.Identity
      If CurrNo.Text.Trim = "" Then
        CurrNo.Text = CurrID.Text.Trim
      End If
      SaveStatus.ReportSaved(saveOperation, "تم الحفظ")


      SetUserHistory(0, 0, "إضافة عملة", "إضافة العملة [ " & OBJ.ToDec(CurrID.Text, Nothing) & " - " & CurrName.Text.Trim & " ]  عند الساعة: " & Now & " ")
      ' The form resets to a new record right after the history entry, so that entry must be
      ' logged first while CurrName still holds the saved name.
      BtnNew_Click(Nothing, Nothing)
    Else
      ' The edit-permission check only applies when UserDr is loaded. With no UserDr, the update
      ' proceeds.
      If Not IsNothing(UserDr) Then
        If UserDr.Item("ChEditHaraka") = 0 Then
          XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
          Exit Sub
        End If
      End If

      If CurrNo.Text.Trim = "" Then
        CurrNo.Text = CurrID.Text.Trim
      End If

      ' The confirmation prompt appears only for a real click. A call with e = Nothing updates
      ' without asking.
      If Not IsNothing(e) Then
        If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
          Exit Sub
        End If
      End If
      Dim saveOperation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
      ERR = OBJ.UpdateRowByTableName("TblCurrency", "CurrID", CurrID.Text, Me, False, False, Nothing)
      If ERR <> "" Then
        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR, "FrmCurrencySarf.BtnSave_Click", Me, MessageBoxIcon.Error)
        Exit Sub
      End If
      SaveStatus.ReportSaved(saveOperation, "تم الحفظ")
      ' Refreshes the grid so the edited values show. The form stays on the same record, unlike
      ' after an insert.
      FillGrid()

      SetUserHistory(0, 0, "تعديل عملة", "تعديل بيانات العملة [ " & OBJ.ToDec(CurrID.Text, Nothing) & " - " & CurrName.Text.Trim & " ]  عند الساعة: " & Now & " ")
    End If
  End Sub
  Private Sub BtnDelete_Click(sender As System.Object, e As System.EventArgs) Handles BtnDelete.Click
    ' Nothing is deleted for an unsaved record (ID 0) or for the system currency.
    If OBJ.ToDec(CurrID.Text, Nothing) = 0 OrElse OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
      Exit Sub
    End If

    If Not IsNothing(UserDr) Then
      If UserDr.Item("ChDeleteHaraka") = 0 Then
        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Exit Sub
      End If
    End If

    If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
      Exit Sub
    End If

    ' Each lookup below ends the delete quietly, with no message, when the currency is still used
    ' by program settings, entries, invoice lines, items or tree accounts.
    If OBJ.CheckRecordExsist("SELECT CurrID FROM TblProgSetting WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing)) Then
      Exit Sub
    End If

    If OBJ.CheckRecordExsist("SELECT CurrID FROM TblQaid WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing)) Then
      Exit Sub
    End If

    If OBJ.CheckRecordExsist("SELECT CurrID FROM TblFatoraHaraka WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing)) Then
      Exit Sub
    End If

    If OBJ.CheckRecordExsist("SELECT ItemCurrID FROM TblItem WHERE ItemCurrID=" & OBJ.ToDec(CurrID.Text, Nothing)) Then
      Exit Sub
    End If
    If OBJ.CheckRecordExsist("SELECT TreeCurrID FROM TblTree WHERE TreeCurrID=" & OBJ.ToDec(CurrID.Text, Nothing)) Then
      Exit Sub
    End If
    ' This removes the row itself rather than setting Del, so the name logged next comes from the
    ' editors, which are still filled.
    OBJ.DeleteRowByQuery("DELETE FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing))

    SetUserHistory(0, 0, "حذف عملة", "حذف العملة [ " & OBJ.ToDec(CurrID.Text, Nothing) & " - " & CurrName.Text.Trim & " ]  عند الساعة: " & Now & " ")

    BtnNew_Click(Nothing, Nothing)
  End Sub
  Private Sub BtnNew_Click(sender As System.Object, e As System.EventArgs) Handles BtnNew.Click

    ' Clearing and grid refresh run inside the loading scope. The new-record status is reported
    ' only after that scope is disposed.
    Using SaveStatus.BeginLoading()
      OBJ.ClearControls(Me, "CLEAR")
      ' DBNull.Value.ToString gives an empty string, which blanks the audit fields.
      SaveUser.Text = System.DBNull.Value.ToString
      SaveDate.Text = System.DBNull.Value.ToString
      SaveTime.Text = System.DBNull.Value.ToString
      CurrName.Select()
      FillGrid()
    End Using
    SaveStatus.ReportNew()
  End Sub

  Private Function BuildPrintFrame() As VelratoReportFrameInfo
    Dim frame As New VelratoReportFrameInfo With {
      .Title = "العملات",
      .PrintedBy = Convert.ToString(UserCaption),
      .PrintedAt = Now
    }
    ' Adds the grid's current filter to the print header, so the printout states which rows it
    ' covers.
    frame.AddGridFilter(GridView1)
    Return frame
  End Function

  Private Sub BtnPrint_Click(sender As System.Object, e As System.EventArgs) Handles BtnPrint.Click
    Dim printingSystem = New DevExpress.XtraPrinting.PrintingSystem()
    Dim printableComponentLink = New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem)
    printingSystem.Links.Add(printableComponentLink)
    printableComponentLink.Component = GridControl1
    SilaGridPrint.PrepareRightToLeft(printableComponentLink)
    printableComponentLink.RightToLeftLayout = True
    VelratoReportFrame.Apply(printableComponentLink, BuildPrintFrame())
    printingSystem.ExportOptions.PrintPreview.DefaultFileName = "العملات"
    ' The document source is attached and the document built before the modal preview opens. The
    ' source is detached and the link and printing system disposed only after the dialog closes,
    ' so the shared FrmReport keeps no reference to them.
    FrmReport.docViewer.DocumentSource = printableComponentLink
    FrmReport.docViewer.Refresh()
    printableComponentLink.CreateDocument()
    FrmReport.docViewer.Refresh()
    FrmReport.DocumentTitel = Me.Text
    FrmReport.DocumentNo = ""
    FrmReport.HesabNum = ""
    FrmReport.reciver_number = ""
    FrmReport.ShowDialog()
    FrmReport.docViewer.DocumentSource = Nothing
    printableComponentLink.Dispose()
    printingSystem.Dispose()
    SetUserHistory(0, 0, "طباعة العملات", "طباعة قائمة العملات  عند الساعة: " & Now & " ")
  End Sub
  Private Sub CurrID_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CurrID.KeyDown
    ' A Nothing e comes from code (open-by-ID, double-click) and always loads. Real key presses
    ' load only on Enter.
    If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then
      Exit Sub
    End If
    ' Asking for the system currency clears the form instead of showing it.
    If OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
      BtnNew_Click(Nothing, Nothing)
      Exit Sub
    End If
    Dim rowExists As Boolean

    Using SaveStatus.BeginLoading()
      ' The query result is bound into the form's controls. An empty ERR means the row was read,
      ' and only then is a loaded status reported.
      ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblCurrency  WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing), Me)
      rowExists = ERR = ""
    End Using

    If ERR <> "" Then
      FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCurrencySarf.CurrID_KeyDown", Me, MessageBoxIcon.Error)
    End If
    If rowExists Then SaveStatus.ReportLoaded()
    ' The history entry is written even when the load failed, using whatever the editors now hold.
    SetUserHistory(0, 0, "عرض بيانات عملة", "عرض بيانات العملة: [ " & OBJ.ToDec(CurrID.Text, Nothing) & " - " & CurrName.Text.Trim & " ]  عند الساعة: " & Now & " ")
  End Sub

  ''' <summary>
  ''' Turns the wheel into one-row focus moves and marks the event handled so the grid doesn't also
  ''' scroll. For example, with 5 rows and row 4 focused, scrolling down keeps row 4, and with row 0
  ''' focused, scrolling up keeps row 0.
  ''' </summary>
  Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
    If GridView1.RowCount > 0 Then
      GridView1.Focus()
      Dim currentRow As Integer = GridView1.FocusedRowHandle
      If e.Delta > 0 Then
        If currentRow > 0 Then
          GridView1.FocusedRowHandle = currentRow - 1
        End If
      Else
        If currentRow < GridView1.RowCount - 1 Then
          GridView1.FocusedRowHandle = currentRow + 1
        End If
      End If
      DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
    End If
  End Sub

  Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
    ' Archive documents attach only to a saved record, so an ID of zero exits without opening
    ' anything.
    Dim mRowID As Object = OBJ.ToDec(Me.CurrID.Text, Nothing)
    If mRowID = 0 Then
      Exit Sub
    End If
    SilaArchiveLauncher.Open(Me,
                         OBJ.ToDec(44444444, Nothing),
                         mRowID,
                         "بيانات عملة",
                        "",
                         False,
                         "إضـافـة مـسـتند | " & Me.CurrName.Text)
  End Sub

  Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
    Dim ea = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
    ' Hit-testing the click point keeps double-clicks on headers or empty space from loading a
    ' record.
    Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = (TryCast(sender, GridView)).CalcHitInfo(ea.Location)
    If info.InRow OrElse info.InRowCell Then
      If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colCurrID), Nothing) <> 0 Then

        Dim CurrID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colCurrID), Nothing)
        ' The editors are cleared before the ID is set, so no field from the previous record is
        ' left behind if the load fills fewer controls.
        OBJ.ClearControls(Me, "CLEAR")
        Me.CurrID.Text = CurrID
        CurrID_KeyDown(Nothing, Nothing)
      End If
    End If
  End Sub

  Private Sub FrmCurrencySarf_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    ' Up or Down hands focus to the grid for row navigation. Escape clears the returned values
    ' before closing, so a caller reads 0 and an empty name.
    If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
      Me.GridControl1.Select()
    ElseIf e.KeyCode = Keys.Escape Then
      Me.ReturnedNo = 0
      Me.ReturnedName = ""
      Me.Close()
    End If
  End Sub
End Class
