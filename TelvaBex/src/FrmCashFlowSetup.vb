' Lets the user assign cash-flow activities to accounts shown as a tree, reading and writing
' through VelratoCashFlowService. ReloadTree binds the tree to the setup table keyed by TreeID and
' TreeParentID, refocuses a node by key, and then LoadFocusedNode copies the focused row into the
' editors. Save and clear send the selected TreeID to the service. On an empty result string they
' reload with that node refocused; a non-empty result is shown as a warning and nothing reloads.
' The _loading flag stops focus changes during a reload from loading the editors a second time.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Public Class FrmCashFlowSetup

    ''' <summary>
    ''' True only while ReloadTree rebinds the tree. FocusedNodeChanged ignores events while it is
    ''' set, and the Finally block clears it even when loading fails.
    ''' </summary>
    Private _loading As Boolean

    Private Sub ConfigureTreeColumnAlignment(column As DevExpress.XtraTreeList.Columns.TreeListColumn)
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    Private Sub FrmCashFlowSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ActivityName.Properties.Items.Clear()
        ' The list holds the names of activity codes 1 through 5 from the service. BtnSave_Click
        ' turns the chosen text back into a code with ActivityCodeFromName.
        ActivityName.Properties.Items.AddRange(New Object() {VelratoCashFlowService.ActivityName(1),
                                               VelratoCashFlowService.ActivityName(2),
                                               VelratoCashFlowService.ActivityName(3),
                                               VelratoCashFlowService.ActivityName(4),
                                               VelratoCashFlowService.ActivityName(5)})
        ' Zero means there is no node to restore, so the first root node gets focus.
        ReloadTree(0)
    End Sub

    Private Sub ReloadTree(selectedTreeID As Long)
        Try
            _loading = True
            Dim table = VelratoCashFlowService.LoadSetupTable()
            TreeListAccounts.KeyFieldName = "TreeID"
            TreeListAccounts.ParentFieldName = "TreeParentID"
            TreeListAccounts.DataSource = table
            TreeListAccounts.ExpandToLevel(1)
            ' If a nonzero key no longer matches any node, this method leaves focus where
            ' rebinding put it.
            If selectedTreeID <> 0 Then
                Dim node = TreeListAccounts.FindNodeByKeyID(selectedTreeID)
                If node IsNot Nothing Then
                    TreeListAccounts.FocusedNode = node
                    TreeListAccounts.MakeNodeVisible(node)
                End If
            ElseIf TreeListAccounts.Nodes.Count <> 0 Then
                TreeListAccounts.FocusedNode = TreeListAccounts.Nodes(0)
            End If
            ' Called explicitly because FocusedNodeChanged is suppressed while _loading is set, so
            ' the editors would otherwise keep the previous node's values.
            LoadFocusedNode()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                   ex, "FrmCashFlowSetup.ReloadTree",
                                   Me, ex.Message, MessageBoxIcon.Error, "")
        Finally
            _loading = False
        End Try
    End Sub

    Private Sub TreeListAccounts_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles TreeListAccounts.FocusedNodeChanged
        If _loading Then Return
        LoadFocusedNode()
    End Sub

    Private Sub LoadFocusedNode()
        Dim Node = TreeListAccounts.FocusedNode
        ' Editor updates run inside the scope from SaveStatus.BeginLoading. The Using block ends
        ' that scope on exit, including on the early Return.
        Using SaveStatus.BeginLoading()
            If Node Is Nothing Then
                SelectedTreeID.Text = "0"
                ActivityName.EditValue = Nothing
                LineCaption.Text = ""
                DisplayOrder.Text = "0"
                EffectiveActivity.Text = ""
                ' Returning here also skips ReportLoaded at the end of the method, so only a real
                ' node reports a completed load.
                Return
            Else
                SelectedTreeID.Text = Convert.ToString(Node.GetValue("TreeID"))
                Dim directActivity As String = Convert.ToString(Node.GetValue("DirectActivityName")).Trim
                ' A blank or whitespace-only direct activity clears the combo, so the row reads as
                ' having no direct mapping.
                ActivityName.EditValue = If(directActivity = "", Nothing, directActivity)
                LineCaption.Text = Convert.ToString(Node.GetValue("LineCaption"))
                DisplayOrder.Text = Convert.ToString(Node.GetValue("DisplayOrder"))

                Dim effectiveActivityName As String = Convert.ToString(Node.GetValue("EffectiveActivityName")).Trim
                ' A DBNull source ID becomes 0, which the branch below treats as having no
                ' inherited source.
                Dim effectiveSourceID As Long = Convert.ToInt64(If(IsDBNull(Node.GetValue("MappingSourceTreeID")),
                                                                    0, Node.GetValue("MappingSourceTreeID")))
                Dim effectiveBasis As String = Convert.ToString(Node.GetValue("EffectiveBasis")).Trim
                ' The label gets at most one suffix. A non-empty basis wins. Otherwise, if there
                ' is no direct activity and the source is, say, 12, it names account 12 as the
                ' source. Otherwise only the activity name is shown.
                If effectiveBasis <> "" Then
                    EffectiveActivity.Text = "التصنيف الفعلي: " & effectiveActivityName & " (" & effectiveBasis & ")"
                ElseIf directActivity = "" AndAlso effectiveSourceID <> 0 Then
                    EffectiveActivity.Text = "التصنيف الفعلي: " & effectiveActivityName & " (موروث من الحساب رقم " & effectiveSourceID.ToString & ")"
                Else
                    EffectiveActivity.Text = "التصنيف الفعلي: " & effectiveActivityName
                End If
            End If
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Reads the key from the SelectedTreeID editor that LoadFocusedNode filled, so it matches
        ' the last loaded node rather than re-reading the tree.
        Dim treeID = OBJ.ToDec(SelectedTreeID.Text, Nothing)
        Dim activityCode = VelratoCashFlowService.ActivityCodeFromName(ActivityName.Text)
        Dim saveToken = SaveStatus.BeginOperation()
        Dim Result As String = VelratoCashFlowService.SaveMapping(CLng(treeID), activityCode, LineCaption.Text,
                                                               CInt(OBJ.ToDec(DisplayOrder.Text, Nothing)))
        ' The service returns an empty string on success. Any other text is a message to show, and
        ' the method then stops without logging history or reloading.
        If Result <> "" Then
            XtraMessageBox.Show(Result, "إعداد تصنيف التدفقات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        SaveStatus.ReportSaved(saveToken, "تم الحفظ")
        ' History-logging failures are swallowed so that a completed save still reloads the tree.
        Try
            SetUserHistory(0, CLng(treeID), "تصنيف تدفق نقدي",
                           "تصنيف الحساب رقم " & treeID.ToString & " ضمن " & ActivityName.Text.Trim)
        Catch
        End Try
        ' Reloading with the saved key refocuses that node and shows its recomputed effective
        ' activity.
        ReloadTree(CLng(treeID))
    End Sub

    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        Dim treeID = OBJ.ToDec(SelectedTreeID.Text, Nothing)
        ' 0 is what LoadFocusedNode writes when no node is focused, so there is nothing to clear.
        If treeID = 0 Then Return
        If XtraMessageBox.Show("هل تريد مسح التصنيف المباشر لهذا الحساب والعودة إلى تصنيف الحساب الأب؟",
                               "إعداد تصنيف التدفقات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim Result As String = VelratoCashFlowService.ClearMapping(CLng(treeID))
        If Result <> "" Then
            XtraMessageBox.Show(Result, "إعداد تصنيف التدفقات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Reloading with the same key refocuses the node and shows the activity it now takes
        ' without a direct mapping.
        ReloadTree(CLng(treeID))
    End Sub

    Private Sub BtnSeed_Click(sender As Object, e As EventArgs) Handles BtnSeed.Click
        XtraMessageBox.Show("تصنيف الحسابات يُحسب تلقائيًا من تصنيفها في القوائم المالية، ولا يحتاج تهيئة." & Environment.NewLine &
                            "غيّر تصنيف حساب هنا فقط إذا أردت معاملته بشكل مختلف في قائمة التدفقات.",
                            "تصنيف التدفقات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Only informs the user and reloads, keeping the current node focused. No mapping is
        ' written.
        ReloadTree(CLng(OBJ.ToDec(SelectedTreeID.Text, Nothing)))
    End Sub

    Private Sub TreeListAccounts_CustomDrawNodeCell(sender As Object, e As CustomDrawNodeCellEventArgs) Handles TreeListAccounts.CustomDrawNodeCell
        If e.Node Is Nothing Then Return
        ' Rows without a direct activity are drawn in dim gray, so directly mapped accounts stand
        ' out from those whose activity is only derived.
        If Convert.ToString(e.Node.GetValue("DirectActivityName")).Trim = "" Then
            e.Appearance.ForeColor = Color.DimGray
        End If
    End Sub
End Class
