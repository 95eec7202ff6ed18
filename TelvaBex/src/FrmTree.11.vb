' Handles the tree form's mouse, keyboard and menu events for TblTree records, moving data between
' the TreeList and the editor fields. Double-clicking a node loads that record into the editor, or
' turns the node into the parent of a new record. Typing in the name box refilters the tree
' through FillTree. Right-clicking opens a menu whose two items prepare a new record beside or
' under the focused node. The SkipEvent flag is set while code writes the editor fields, so
' TreeName_EditValueChanged does not start a search meanwhile.
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Utils.Drawing
Imports System.Security.Cryptography
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Telegram.Bot.Types
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Drawing.Color
Imports Telegram.Bot.Types.ReplyMarkups
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Threading '' Ù„Ø§Ø²Ù… ØªØ³ØªØ®Ø¯Ù…Ù‡Ø§ Ù„Ø¹Ù…Ù„ delayed effect
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraPrinting.Export.Pdf
Imports DevExpress.Data.Browsing.Design
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Security.AccessControl
Imports DevExpress.XtraBars.Base
Imports DevExpress.XtraTreeList.Filtering.DateTimeGroupFilter
Imports System.Runtime.InteropServices
Imports System.Web.UI.Design.WebControls
Imports TelvaBex.Repositories
Imports System.ComponentModel.Design
Imports System.Web.UI.WebControls.WebControl
Imports DevExpress.XtraReports.UI
Imports Encoder = System.Drawing.Imaging.Encoder
Imports Image = System.Drawing.Image
Imports ZaldaTor.Core
Imports System.Text
Imports System.Collections.Concurrent
Imports DevExpress.CodeParser
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraPdfViewer
Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' A badge click on a node with sub-ledger controls opens the sub-ledger dialog and stops
    ''' there. Otherwise the focused node chooses one of three outcomes: it becomes the parent of a
    ''' new record, it is loaded into the editor, or the editor is cleared. recordLoaded is set only
    ''' when the full TblTree row is found.
    ''' </summary>
    Private Sub TreeList1_DoubleClick(sender As Object, e As EventArgs) Handles TreeList1.DoubleClick
        Dim recordLoaded As Boolean
        ' The loading scope closes at End Using, before RecordStatus.ReportLoaded runs at the end,
        ' so the load is reported only after all fields are written and SkipEvent is cleared.
        Using RecordStatus.BeginLoading()
            Dim sourceTree = TryCast(sender, TreeList)
            ' Hit info comes from the current mouse position in the tree's client coordinates, not
            ' from event arguments, because DoubleClick carries no location.
            Dim hitInfo As TreeListHitInfo = sourceTree.CalcHitInfo(sourceTree.PointToClient(Control.MousePosition))

            If hitInfo Is Nothing Then Return

            ' This branch runs only when the sub-ledger feature is on and the double-click landed
            ' on the badge column. It matches the focused row's TreeID against the loaded
            ' sub-ledger controls.
            If _subLedgerEnabled Then
                If hitInfo.Column Is colSubLedgerBadge Then
                    Dim doubleClickedTreeId = CLng(OBJ.ToDec(TreeList1.GetFocusedRowCellValue(colTreeID)))
                    If _subLedgerControls.Any(Function(control) _
                        control.TreeID = doubleClickedTreeId) Then
                        ' If the permission check fails, the handler returns without opening the
                        ' dialog and without loading the record.
                        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerParties", True) Then Return
                        ' The dialog is modal and owned by this form, and the Using block disposes
                        ' it on close. The Return below keeps a badge double-click from also
                        ' loading the record.
                        Using subLedgerForm As New FrmSubLedgerParties()
                            subLedgerForm.SelectedControlTreeID = doubleClickedTreeId
                            subLedgerForm.MinimizeBox = False
                            subLedgerForm.ShowDialog(Me)
                        End Using
                        Return
                    End If
                End If
            End If

            ' In currency-register mode the double-click never loads records. It also does nothing
            ' when neither a pending parent nor a parent in the editor is set, that is when both
            ' values are zero.
            If SupportsCurrencyRegister Then Return
            If TempParentTreeID = 0 And OBJ.ToDec(TreeParentID.Text) = 0 Then Return

            ' SkipEvent stays True while the fields are filled, so writing TreeName.Text does not
            ' fire a search. Both exits below set it back to False.
            SkipEvent = True
            Dim Tdt As DataTable
            ' A focused row whose TreeNum reads as zero is treated as no real node, and the editor
            ' is cleared in the Else branch.
            If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeNum)) <> 0 Then
                Dim NewItem As Object
                NewItem = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeParentID))
                ' The focused node's parent row is fetched. If the parent ID is non-zero but no
                ' row comes back, the handler resets SkipEvent and leaves the editor untouched.
                Tdt = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & NewItem)
                If NewItem <> 0 AndAlso Not IsNothing(Tdt) AndAlso Tdt.Rows.Count = 0 Then SkipEvent = False : Exit Sub
                ' Double-clicking the node already open in the editor, while the parent field is
                ' enabled, starts a child record. For example, with TreeID 15 open,
                ' double-clicking node 15 copies node 15's level, ID, number, name and type into
                ' the parent fields and sets TreeID to 0.
                If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID)) = OBJ.ToDec(TreeID.Text) And TreeParentName.Enabled Then
                    TreeParentLevel.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeLevel))
                    TreeParentID.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
                    TreeParentNum.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNum)
                    TreeParentName.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeName)
                    TreeType.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeType)
                    ' TreeID 0 and TreeLevel 0 mark the editor as holding a new, unsaved record.
                    TreeLevel.Text = 0
                    TreeID.Text = 0
                    TreeNum.Text = ""
                    TreeNumDoted.Text = ""
                    TreeName.Text = ""
                    Try
                        ' The tree is refreshed with no filter. A TaskCanceledException from
                        ' FillTree is swallowed, so a cancelled fill shows no error.
                        FillTree("")
                    Catch tcEx As System.Threading.Tasks.TaskCanceledException
                        ' Ø­Ø¯Ø« Ø¥Ù„ØºØ§Ø¡ Ù…Ø´Ø±ÙˆØ¹ â€” Ù„Ø§ Ø¯Ø§Ø¹ÙŠ Ù„Ù‡ØŒ Ù†Ø³ÙƒØªÙ‡ Ø¨Ø´ÙƒÙ„ Ù‡Ø§Ø¯Ø¦
                    End Try

                    ' Focus moves to the name box so the new child's name can be typed at once.
                    TreeName.Select()
                Else
                    ' A parent ID of 0 means the focused node sits at the root, so the parent
                    ' fields are cleared rather than read from Tdt.
                    If NewItem = 0 Then
                        TreeParentLevel.Text = 0
                        TreeParentID.Text = 0
                        TreeParentNum.Text = ""
                        TreeParentName.Text = ""
                    Else
                        TreeParentLevel.Text = OBJ.ToDec(Tdt.Rows(0).Item("TreeLevel"))
                        TreeParentID.Text = OBJ.ToDec(Tdt.Rows(0).Item("TreeID"))
                        TreeParentNum.Text = Tdt.Rows(0).Item("TreeNum")
                        TreeParentName.Text = Tdt.Rows(0).Item("TreeName")
                    End If
                    ' The identity fields come from the grid's display text. The TreeID taken here
                    ' drives the full row fetch just below.
                    TreeLevel.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeLevel))
                    TreeID.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
                    TreeNum.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNum)
                    TreeNumDoted.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNumDoted)
                    TreeName.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeName)
                    TreeType.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeType)
                    Dim Tdt2 As DataTable
                    ' The full row is re-read so the editor can fill detail fields that the tree
                    ' columns do not carry. If no row is found, these fields keep their previous
                    ' values and recordLoaded stays False.
                    Tdt2 = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text))
                    If Not IsNothing(Tdt2) AndAlso Tdt2.Rows.Count > 0 Then
                        TreeNote.Text = Tdt2.Rows(0).Item("TreeNote").ToString
                        ChShowInAllTreeCost.Checked = CInt(OBJ.ToDec(Tdt2.Rows(0).Item("ChShowInAllTreeCost"))) <> 0
                        HideTree.IsOn = CInt(OBJ.ToDec(Tdt2.Rows(0).Item("HideTree"))) <> 0
                        ContCode.Text = Tdt2.Rows(0).Item("ContCode").ToString
                        MobileNo.Text = Tdt2.Rows(0).Item("MobileNo").ToString
                        IsMa.IsOn = CInt(OBJ.ToDec(Tdt2.Rows(0).Item("IsMa"))) <> 0
                        IsDa.IsOn = CInt(OBJ.ToDec(Tdt2.Rows(0).Item("IsDa"))) <> 0
                        TreeGroup.Text = Tdt2.Rows(0).Item("TreeGroup").ToString
                        ' Columns that some databases may lack are read only when present. When
                        ' ShiftSettlementTreeID is absent, its field keeps whatever it held
                        ' before.
                        If Tdt2.Columns.Contains("ShiftSettlementTreeID") Then
                            ShiftSettlementTreeID.Text = OBJ.ToDec(Tdt2.Rows(0).Item("ShiftSettlementTreeID"))
                        End If
                        TreeAddress.Text = Tdt2.Rows(0).Item("TreeAddress").ToString
                        TreeDetails.Text = Tdt2.Rows(0).Item("TreeDetails").ToString
                        TreeCostID.Text = OBJ.ToDec(Tdt2.Rows(0).Item("TreeCostID"))
                        ' The cost and currency names are resolved from their IDs through the
                        ' cached lookups, not read from the row.
                        TreeCostName.Text = TreeCostNameCached(CLng(OBJ.ToDec(TreeCostID.Text)))
                        TreeCurrID.Text = OBJ.ToDec(Tdt2.Rows(0).Item("TreeCurrID"))
                        TreeCurrName.Text = CurrencyNameCached(CLng(OBJ.ToDec(TreeCurrID.Text)))
                        ' Opening balances and the employee amounts are passed through OBJ.ToDec
                        ' with the "n3" format pattern.
                        MelsavelFirstMa.Text = OBJ.ToDec(Tdt2.Rows(0).Item("MelsavelFirstMa"), "n3")
                        MelsavelFirstDa.Text = OBJ.ToDec(Tdt2.Rows(0).Item("MelsavelFirstDa"), "n3")
                        TreeNat.Text = Tdt2.Rows(0).Item("TreeNat").ToString
                        TreeCity.Text = Tdt2.Rows(0).Item("TreeCity").ToString
                        TreeLocation.Text = Tdt2.Rows(0).Item("TreeLocation").ToString
                        TreeIdType.Text = Tdt2.Rows(0).Item("TreeIdType").ToString
                        TreeIdNumber.Text = Tdt2.Rows(0).Item("TreeIdNumber").ToString
                        EmpDepart.Text = Tdt2.Rows(0).Item("EmpDepart").ToString
                        EmpNickName.Text = Tdt2.Rows(0).Item("EmpNickName").ToString
                        EmpDateStart.EditValue = Tdt2.Rows(0).Item("EmpDateStart").ToString
                        EmpBioID.Text = Tdt2.Rows(0).Item("EmpBioID").ToString
                        EmpBank.Text = Tdt2.Rows(0).Item("EmpBank").ToString
                        EmpBankNo.Text = Tdt2.Rows(0).Item("EmpBankNo").ToString
                        EmpIdNo.Text = Tdt2.Rows(0).Item("EmpIdNo").ToString
                        EmpHoures.Text = Tdt2.Rows(0).Item("EmpHoures").ToString
                        EmpHouresMoratab.Text = OBJ.ToDec(Tdt2.Rows(0).Item("EmpHouresMoratab"), "n3")
                        EmpMoratab.Text = OBJ.ToDec(Tdt2.Rows(0).Item("EmpMoratab"), "n3")
                        EmpHouresPlusMoratab.Text = OBJ.ToDec(Tdt2.Rows(0).Item("EmpHouresPlusMoratab"), "n3")
                        EmpNote.Text = Tdt2.Rows(0).Item("EmpNote").ToString
                        If Tdt2.Columns.Contains("EmpPayrollGroup") Then
                            EmpPayrollGroup.Text = Tdt2.Rows(0).Item("EmpPayrollGroup").ToString
                        End If
                        ' Payroll-active is on when the value is blank or non-zero, and also when
                        ' the column is missing. For example, "" gives on, "0" gives off and "1"
                        ' gives on.
                        If Tdt2.Columns.Contains("EmpPayrollActive") Then
                            Dim payrollActiveValue = Tdt2.Rows(0).Item("EmpPayrollActive").ToString().Trim()
                            EmpPayrollActive.IsOn = payrollActiveValue = "" OrElse OBJ.ToDec(payrollActiveValue) <> 0
                        Else
                            EmpPayrollActive.IsOn = True
                        End If
                        CarName.Text = Tdt2.Rows(0).Item("CarName").ToString
                        CarIDNo.Text = Tdt2.Rows(0).Item("CarIDNo").ToString
                        CarColor.Text = Tdt2.Rows(0).Item("CarColor").ToString
                        CarCountry.Text = Tdt2.Rows(0).Item("CarCountry").ToString
                        CarMeter.Text = Tdt2.Rows(0).Item("CarMeter").ToString
                        ' In VB, comparing a String with Nothing treats Nothing as "", so an empty
                        ' or DBNull year takes the Else branch. Otherwise the value is parsed with
                        ' CDate and shown as year-month, so 2019-03-01 displays as "2019-03".
                        If Tdt2.Rows(0).Item("CarYearMade").ToString <> Nothing Then
                            CarYearMade.Text = Format(CDate(Tdt2.Rows(0).Item("CarYearMade").ToString), "yyyy-MM")
                        Else
                            CarYearMade.Text = ""
                        End If

                        CarMoreInfo.Text = Tdt2.Rows(0).Item("CarMoreInfo").ToString
                        CarEngine.Text = Tdt2.Rows(0).Item("CarEngine").ToString
                        recordLoaded = True
                    End If
                End If
            Else
                ' When no real node is focused, every identity and parent field is reset,
                ' including TreeType.
                TreeParentLevel.Text = 0
                TreeParentID.Text = 0
                TreeParentNum.Text = ""
                TreeParentName.Text = ""
                TreeLevel.Text = 0
                TreeID.Text = 0
                TreeNum.Text = ""
                TreeNumDoted.Text = ""
                TreeName.Text = ""
                TreeType.Text = ""
            End If
            SkipEvent = False
            ' The fixed-asset button state is recomputed only after all editor fields hold their
            ' final values.
            UpdateFixedAssetTreeButtonState()
        End Using
        If recordLoaded Then RecordStatus.ReportLoaded()
    End Sub
    ''' <summary>
    ''' The function keys call the button handlers with Nothing for sender and arguments, so those
    ''' handlers must not rely on either.
    ''' </summary>
    Private Sub FORM_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Builds an extra AND clause that FillTree appends to its query, so the tree shows only
    ''' matches. The guard keeps programmatic writes and currency-register mode from searching.
    ''' </summary>
    Private Sub TreeName_EditValueChanged(sender As Object, e As EventArgs) Handles TreeName.EditValueChanged
        If SupportsCurrencyRegister OrElse SkipEvent = True Then Exit Sub
        Dim Txty As String
        If TreeName.Text.Trim <> "" Then
            Txty = TreeName.Text.Trim
            ' The text is escaped for LIKE, then spaces become %, so words must appear in order.
            ' For example, "ab cd" becomes "ab%cd" and matches N'%ab%cd%'.
            Txty = VelratoSqlText.EscapeLikeText(TreeName.Text).Replace(" ", "%")
            Try
                ' Every column reference uses the alias b, so this clause depends on FillTree's
                ' query aliasing TblTree as b.
                Dim text = "And ( b.TreeName LIKE N'%" & Txty & "%' OR b.TreeNum LIKE N'%" & Txty & "%' OR b.TreeNum LIKE N'%" & Txty & "%' OR b.MobileNo LIKE N'%" & Txty & "%' OR b.TreeNote LIKE N'%" & Txty & "%' OR b.TreeGroup LIKE N'%" & Txty & "%' OR b.TreeAddress LIKE N'%" & Txty & "%' OR b.TreeDetails LIKE N'%" & Txty & "%' OR b.TreeNat LIKE N'%" & Txty & "%' OR b.TreeCity LIKE N'%" & Txty & "%' OR b.TreeLocation LIKE N'%" & Txty & "%' OR b.TreeIdNumber LIKE N'%" & Txty & "%' OR b.CarName LIKE N'%" & Txty & "%' OR b.CarIDNo LIKE N'%" & Txty & "%' OR b.CarColor LIKE N'%" & Txty & "%' OR b.CarCountry LIKE N'%" & Txty & "%' OR b.CarMeter LIKE N'%" & Txty & "%' OR b.CarYearMade LIKE N'%" & Txty & "%' OR b.CarEngine LIKE N'%" & Txty & "%' OR b.CarMoreInfo LIKE N'%" & Txty & "%' ) "
                FillTree(text)
            Catch tcEx As System.Threading.Tasks.TaskCanceledException
                ' Ù…Ø³Ø­ Ø´Ø¬Ø±Ø© â€” Ø£Ù„ØºÙ‰ Ù…Ø´Ø±ÙˆØ¹ Fill Ø§Ù„Ø³Ø§Ø¨Ù‚ØŒ Ù„Ø§ Ø¯Ø§Ø¹ÙŠ Ù„Ù„Ù…Ø¹Ø§Ù„Ø¬Ø©
                Return
            End Try

        Else
            ' An empty or whitespace-only name restores the full, unfiltered tree.
            Try
                FillTree("")
            Catch tcEx As System.Threading.Tasks.TaskCanceledException
                ' Ù…Ø³Ø­ Ø´Ø¬Ø±Ø© â€” Ø£Ù„ØºÙ‰ Ù…Ø´Ø±ÙˆØ¹ Fill Ø§Ù„Ø³Ø§Ø¨Ù‚ØŒ Ù„Ø§ Ø¯Ø§Ø¹ÙŠ Ù„Ù„Ù…Ø¹Ø§Ù„Ø¬Ø©
                Return
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Only a right-click on a node opens the menu, and a click on empty space shows nothing. The
    ''' clicked node is focused first, because the menu handlers read the focused row.
    ''' </summary>
    Private Sub treeList1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeList1.MouseUp
        If e.Button <> MouseButtons.Right Then Return

        Dim clickedTree = DirectCast(sender, TreeList)
        Dim hitInfo As TreeListHitInfo = clickedTree.CalcHitInfo(e.Location)
        If hitInfo IsNot Nothing AndAlso hitInfo.Node IsNot Nothing Then
            TreeList1.FocusedNode = hitInfo.Node
            PopupMenu1.ShowPopup(clickedTree.PointToScreen(e.Location))
        End If
    End Sub
    ''' <summary>
    ''' Prepares a new record beside the focused node, under the same parent. The hit test uses the
    ''' pointer position when the menu item is clicked, and the handler exits if nothing is under
    ''' it.
    ''' </summary>
    Private Sub BarAddParentTree_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarAddParentTree.ItemClick
        Try
            With TreeList1
                ' Ù…ÙÙ…Ø³ÙÙƒÙ’ Ø·ÙØ§Ù„ÙØ¨ÙÙƒÙ Ø¨ÙÙ…ÙÙˆÙ’Ø¶ÙÙˆØ¹Ù Ø§Ù„Ù…Ø§ÙˆØ³
                Dim me_obj = .CalcHitInfo(.PointToClient(MousePosition))

                ' Ø¥ÙØ°ÙØ§ Ù„Ù…Ù’ ÙŠÙÙƒÙÙ†Ù’ Ù‡ÙÙ†ÙØ§ÙƒÙ Ø´ÙÙŠÙ’Ø¦ÙŒ Ù…ÙØ­Ù’Ø¯ÙØ¯ÙŒØŒ Ø§Ù„Ø®ÙØ±ÙÙˆØ¬Ù Ù…ÙÙ†Ù Ø§Ù„Ø¯Ù‘ÙØ§Ù„Ù‘ÙØ©Ù
                If me_obj Is Nothing Then Exit Sub
            End With
            If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeNum)) <> 0 Then
                Dim NewItem As Object
                NewItem = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeParentID))
                Dim Tdt As DataTable
                ' Parent lookup matches the double-click handler. A non-zero parent ID with no
                ' matching row aborts without touching the editor.
                Tdt = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & NewItem)
                If NewItem <> 0 AndAlso Not IsNothing(Tdt) AndAlso Tdt.Rows.Count = 0 Then Exit Sub
                ' A root-level node gives a new record with no parent. TreeType is not changed in
                ' this branch and keeps its previous value.
                If NewItem = 0 Then
                    TreeParentLevel.Text = 0
                    TreeParentID.Text = 0
                    TreeParentNum.Text = ""
                    TreeParentName.Text = ""
                Else
                    TreeParentLevel.Text = OBJ.ToDec(Tdt.Rows(0).Item("TreeLevel"))
                    TreeParentID.Text = OBJ.ToDec(Tdt.Rows(0).Item("TreeID"))
                    TreeParentNum.Text = Tdt.Rows(0).Item("TreeNum")
                    TreeParentName.Text = Tdt.Rows(0).Item("TreeName")
                End If
                ' SkipEvent is not set here, so clearing TreeName also runs
                ' TreeName_EditValueChanged. Unless currency-register mode is on, that handler
                ' refreshes the tree with an empty filter.
                TreeLevel.Text = 0
                TreeID.Text = 0
                TreeNum.Text = ""
                TreeNumDoted.Text = ""
                TreeName.Text = ""
                Try
                    FillTree("")
                Catch tcEx As System.Threading.Tasks.TaskCanceledException
                    ' ØªØ¹Ø¯ÙŠÙ„ Ø´Ø¬Ø±Ø© â€” Ø£Ù„ØºÙ‰ Ù…Ø´Ø±ÙˆØ¹ Fill Ø§Ù„Ø³Ø§Ø¨Ù‚ØŒ Ù„Ø§ Ø¯Ø§Ø¹ÙŠ Ù„Ù„Ù…Ø¹Ø§Ù„Ø¬Ø©
                End Try

                TreeName.Select()
                Exit Sub
            End If
            ' With no real node focused, every field is cleared, including TreeType.
            TreeParentLevel.Text = 0
            TreeParentID.Text = 0
            TreeParentNum.Text = ""
            TreeParentName.Text = ""
            TreeLevel.Text = 0
            TreeID.Text = 0
            TreeNum.Text = ""
            TreeNumDoted.Text = ""
            TreeName.Text = ""
            TreeType.Text = ""
        Catch ex As Exception
            ' Any other exception, such as a database failure during the parent lookup, is shown
            ' through the error dialog. Editor fields written before the failure keep their new
            ' values.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTree.BarAddParentTree_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Prepares a new child under the focused node. The parent row is fetched only to confirm that
    ''' the node's own parent exists. The parent fields themselves come from the focused node's grid
    ''' values.
    ''' </summary>
    Private Sub BarAddTree_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarAddTree.ItemClick
        Try
            With TreeList1
                ' Ù…ÙÙ…Ø³ÙÙƒÙ’ Ø·ÙØ§Ù„ÙØ¨ÙÙƒÙ Ø¨ÙÙ…ÙÙˆÙ’Ø¶ÙÙˆØ¹Ù Ø§Ù„Ù…Ø§ÙˆØ³
                Dim me_obj = .CalcHitInfo(.PointToClient(MousePosition))

                ' Ø¥ÙØ°ÙØ§ Ù„Ù…Ù’ ÙŠÙÙƒÙÙ†Ù’ Ù‡ÙÙ†ÙØ§ÙƒÙ Ø´ÙÙŠÙ’Ø¦ÙŒ Ù…ÙØ­Ù’Ø¯ÙØ¯ÙŒØŒ Ø§Ù„Ø®ÙØ±ÙÙˆØ¬Ù Ù…ÙÙ†Ù Ø§Ù„Ø¯Ù‘ÙØ§Ù„Ù‘ÙØ©Ù
                If me_obj Is Nothing Then Exit Sub
            End With
            If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeNum)) <> 0 Then
                Dim NewItem As Object
                NewItem = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeParentID))
                Dim Tdt As DataTable
                Tdt = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & NewItem)
                If NewItem <> 0 AndAlso Not IsNothing(Tdt) AndAlso Tdt.Rows.Count = 0 Then Exit Sub
                ' The focused node becomes the parent, and its TreeType is copied, so the new
                ' child starts with the same type.
                TreeParentLevel.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeLevel))
                TreeParentID.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
                TreeParentNum.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNum)
                TreeParentName.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeName)
                TreeType.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeType)
                TreeLevel.Text = 0
                TreeID.Text = 0
                TreeNum.Text = ""
                TreeNumDoted.Text = ""
                TreeName.Text = ""
                Try
                    FillTree("")
                Catch tcEx As System.Threading.Tasks.TaskCanceledException
                    ' Ø§Ù„Ø¥Ø¶Ø§ÙØ© Ø¨ÙŠÙ† Ø¹Ù†Ø§ØµØ± ÙÙŠ Ø§Ù„Ø´Ø¬Ø±Ø© â€” Ø£Ù„ØºÙ‰ Ù…Ø´Ø±ÙˆØ¹ Fill Ø§Ù„Ø³Ø§Ø¨Ù‚ØŒ Ù„Ø§ Ø¯Ø§Ø¹ÙŠ Ù„Ù„Ù…Ø¹Ø§Ù„Ø¬Ø©
                End Try

                TreeName.Select()
                Exit Sub
            End If
            ' With no real node focused, the editor is fully cleared, as in the sibling handler.
            TreeParentLevel.Text = 0
            TreeParentID.Text = 0
            TreeParentNum.Text = ""
            TreeParentName.Text = ""
            TreeLevel.Text = 0
            TreeID.Text = 0
            TreeNum.Text = ""
            TreeNumDoted.Text = ""
            TreeName.Text = ""
            TreeType.Text = ""
        Catch ex As Exception
            ' Failures are reported with this handler's name as the context string, so the error
            ' dialog shows which menu action failed.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTree.BarAddTree_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
