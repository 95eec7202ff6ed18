' Adds printing, keyboard handling and lookup pickers to a DevExpress form that shows a grid.
' BuildPrintLink wraps GridControl1 in a new printing system. The print button passes that link to
' the shared FrmReport viewer, shows it modally, disposes the link and logs a history entry.
' TreeCostName, TreeName, GarmetraAmalTasnef and EntajLine use the same three handlers:
' ButtonClick opens a modal search form and copies the choice back, KeyDown sends some keys to
' ButtonClick or clears the field, and Click opens the search when TextEditStyle is non-zero. The
' TreeName search receives the id held in TreeCostID, so picking a cost first affects what it
' offers.
Imports DevExpress.LookAndFeel

Imports DevExpress.Utils

Imports DevExpress.Xpo.DB
Imports DevExpress.XtraPrinting

Imports Newtonsoft.Json.Linq

Partial Public Class FrmGarmetraAmalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each call creates a new PrintingSystem and link, and the caller must dispose both, as the
    ''' print button does. Right-to-left preparation and the column plan run before
    ''' RightToLeftLayout is forced to True, and the frame is applied last. When company is omitted,
    ''' Nothing is passed on to BuildPrintFrame.
    ''' </summary>
    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As PrintableComponentLink
        Dim printingSystem As New PrintingSystem
        Dim link As New PrintableComponentLink(printingSystem)
        printingSystem.Links.Add(link)

        link.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link)
        ColumnPlan().PreparePrint(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        ' Sets the default file name offered when the document is exported from the preview.
        printingSystem.ExportOptions.PrintPreview.DefaultFileName = "حركة أوامر العمل"
        Return link
    End Function

    ''' <summary>
    ''' The link becomes the viewer's document source before CreateDocument runs, and the viewer is
    ''' refreshed before and after so the generated pages show. FrmReport's title, number and
    ''' account fields are reset so values from an earlier report do not carry over.
    ''' </summary>
    Private Sub BtnGarmetraAmalReport_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim link = BuildPrintLink()
        FrmReport.docViewer.DocumentSource = link
        FrmReport.docViewer.Refresh()
        link.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The viewer is detached only after the modal dialog closes, and before the printing
        ' system and link are disposed, so it never points at disposed objects.
        FrmReport.docViewer.DocumentSource = Nothing
        link.PrintingSystem.Dispose()
        link.Dispose()
        ' Records the print action in the user history, with the current time taken from Now().
        SetUserHistory(0, 0, "طباعة أوامر العمل", "طباعة قائمة أوامر العمل  عند الساعة: " & Now() & " ")
    End Sub

    ''' <summary>
    ''' Up and Down move focus to the grid. Right and Left step the state selector one item and stay
    ''' in range: with 5 items, index 4 plus Right stays 4, and index 0 plus Left stays 0. Escape
    ''' zeroes the Temp values before closing.
    ''' </summary>
    Private Sub FrmSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Right Then
            If GarmetraAmalState.SelectedIndex + 1 < GarmetraAmalState.Properties.Items.Count Then
                GarmetraAmalState.SelectedIndex += 1
            End If
        ElseIf e.KeyCode = Keys.Left Then
            If GarmetraAmalState.SelectedIndex - 1 >= 0 Then
                GarmetraAmalState.SelectedIndex -= 1
            End If
        ElseIf e.KeyCode = Keys.Escape Then
            TempGarmetraAmalID = 0
            TempDocumentType = 0
            TempGarmetraAmalState = 0
            TempGarmetraAmalName = ""
            Me.Close()
        End If
    End Sub

    Private Sub TreeCostName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' For the delete button, the click is marked so the Click event that follows is ignored.
        ' The field is then cleared through the Delete branch of KeyDown.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' The picker opens only while the field is editable. A ReturnedNo of 0 means nothing was
        ' chosen, and both fields keep their values.
        If TreeCostName.ReadOnly = False Then
            Dim SearchTerm = TreeCostName.Text.Trim
            Dim FrmTreeCost = New FrmTreeCost
            FrmTreeCost.FormBorderStyle = FormBorderStyle.FixedToolWindow
            FrmTreeCost.ShowDialog()
            If FrmTreeCost.ReturnedNo <> 0 Then
                TreeCostID.Text = FrmTreeCost.ReturnedNo
                TreeCostName.Text = FrmTreeCost.ReturnedName
                TreeCostName.Text.Trim()
            End If
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeCostName.KeyDown
        ' And binds tighter than Or, so this reads (Enter with empty text) Or Up Or Down. Enter on
        ' non-empty text does nothing.
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or
        e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Name and id are cleared together, so no id is left without its name. Nothing is
            ' cleared when TextEditStyle is 0.
            If TreeCostName.Properties.TextEditStyle <> 0 Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' Takes the mark set in ButtonClick, so a delete-button click clears the field without
        ' reopening the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle <> 0 Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Fr As New FrmSearchTree
        ' Limits the search to leaf nodes: rows whose TreeID never appears as another row's
        ' TreeParentID.
        Fr.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        Fr.ChildOnly = False
        ' The cost id is read from the TreeCostID text, so the cost chosen beforehand steers the
        ' search. When ProgDr TreeType is 1, results are grouped by the type column.
        Fr.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        If ProgDr("TreeType") = 1 Then Fr.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        Fr.ShowDialog()
        ' A TreeID of 0 means the search was closed without a choice, and the current values stay.
        If Fr.TreeID <> 0 Then
            TreeID.Text = Fr.TreeID
            TreeName.Text = Fr.TreeName
        End If
    End Sub

    Private Sub TreeName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName.KeyDown
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim = "" Or
        e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName.Properties.TextEditStyle <> 0 Then
                TreeName.Text = ""
                TreeID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle <> 0 Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

#Region "GarmetraAmalType"
    Private Sub GarmetraAmalType_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim Fr As New FrmSearch
        ' Lists the distinct non-empty type values already stored in the table. i and no are fixed
        ' to 0, so only the name matters, and an empty ReturnedName leaves the text unchanged.
        Fr.Query = "SELECT DISTINCT i=0, no=0, GarmetraAmalType AS name FROM TblGarmetraAmal WHERE GarmetraAmalType IS NOT NULL AND GarmetraAmalType<>'' "
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "نوع أمر العمل"
        Fr.ShowDialog()
        If Fr.ReturnedName <> "" Then GarmetraAmalType.Text = Fr.ReturnedName
    End Sub

    Private Sub GarmetraAmalType_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        NewMethod(e)
    End Sub

    ''' <summary>
    ''' Unlike the other pickers, Enter on empty text does not open the search here; only Up or Down
    ''' does. Back and Delete clear only the text, because this field has no paired id.
    ''' </summary>
    Private Sub NewMethod(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalType_ButtonClick(Nothing, Nothing)
            Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If GarmetraAmalType.Properties.TextEditStyle <> 0 Then GarmetraAmalType.Text = ""
        End If
    End Sub

    Private Sub GarmetraAmalType_Click(sender As Object, e As EventArgs)
        If GarmetraAmalType.Properties.TextEditStyle <> 0 Then
            GarmetraAmalType_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Colors the state selector by index: 2 orange, 3 green, 4 coral. Index 1 passes clr, a fresh
    ''' local that still holds the default Color at that point. Index 0, or anything above 4, leaves
    ''' the background as it is.
    ''' </summary>
    Private Sub GarmetraAmalState_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GarmetraAmalState.SelectedIndexChanged
        Dim clr As Color
        If OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalState, clr)
        ElseIf OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalState, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalState, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 4 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalState, Color.LightCoral)
        End If
        If OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 0 Or OBJ.ToDec(GarmetraAmalState.SelectedIndex) = 1 Then
            clr = GarmetraAmalState.BackColor
        End If
    End Sub

#Region "GarmetraAmalTasnef"
    ''' <summary>
    ''' Offers the distinct non-empty classification values already saved, using the same
    ''' single-name search as the type picker.
    ''' </summary>
    Private Sub GarmetraAmalTasnef_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GarmetraAmalTasnef.ButtonClick
        Dim Fr As New FrmSearch
        Fr.Query = "SELECT DISTINCT i=0, no=0, GarmetraAmalTasnef AS name FROM TblGarmetraAmal WHERE GarmetraAmalTasnef IS NOT NULL AND GarmetraAmalTasnef<>'' "
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "تصنيف أمر العمل"
        Fr.ShowDialog()
        If Fr.ReturnedName <> "" Then GarmetraAmalTasnef.Text = Fr.ReturnedName
    End Sub

    Private Sub GarmetraAmalTasnef_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GarmetraAmalTasnef.KeyDown
        ' Same precedence as the other pickers: (Enter with empty text) Or Up Or Down opens the
        ' search.
        If e.KeyCode = Keys.Enter And GarmetraAmalTasnef.Text.Trim = "" Or
        e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalTasnef_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Clears only the text, because this field has no paired id.
            If GarmetraAmalTasnef.Properties.TextEditStyle <> 0 Then
                GarmetraAmalTasnef.Text = ""
            End If
        End If
    End Sub

    Private Sub GarmetraAmalTasnef_Click(sender As Object, e As EventArgs) Handles GarmetraAmalTasnef.Click
        If GarmetraAmalTasnef.Properties.TextEditStyle <> 0 Then
            GarmetraAmalTasnef_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "EntajLine"
    ''' <summary>
    ''' Production-line values come from existing rows, so only lines already used in saved records
    ''' can be picked.
    ''' </summary>
    Private Sub EntajLine_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EntajLine.ButtonClick
        Dim Fr As New FrmSearch
        Fr.Query = "SELECT DISTINCT i=0, no=0, EntajLine AS name FROM TblGarmetraAmal WHERE EntajLine IS NOT NULL AND EntajLine<>'' "
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "القـسـم"
        Fr.ShowDialog()
        If Fr.ReturnedName <> "" Then EntajLine.Text = Fr.ReturnedName
    End Sub

    Private Sub EntajLine_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EntajLine.KeyDown
        If e.KeyCode = Keys.Enter And EntajLine.Text.Trim = "" Or
        e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EntajLine_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        ' Back or Delete empties the line field when TextEditStyle is non-zero; it has no id to
        ' clear.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EntajLine.Properties.TextEditStyle <> 0 Then
                EntajLine.Text = ""
            End If
        End If
    End Sub

    Private Sub EntajLine_Click(sender As Object, e As EventArgs) Handles EntajLine.Click
        If EntajLine.Properties.TextEditStyle <> 0 Then
            EntajLine_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Each wheel notch moves the focused row by exactly one instead of scrolling the grid. A
    ''' positive Delta moves up and a negative one moves down, kept within 0 and RowCount-1: with 10
    ''' rows, row 9 plus a downward notch stays at 9.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim DGcurrentIndex As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If DGcurrentIndex > 0 Then GridView1.FocusedRowHandle = DGcurrentIndex - 1
            Else
                If DGcurrentIndex < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = DGcurrentIndex + 1
            End If
            ' Marking the event handled stops the grid's own wheel scrolling from moving the view
            ' as well.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True ' e  is the MouseEventArgs
        End If
    End Sub


End Class
