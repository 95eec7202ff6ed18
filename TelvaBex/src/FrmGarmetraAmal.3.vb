' Work-order form logic for keyboard shortcuts, the branch-balance display, print authorization,
' the item picker, opening archived records, required-field checks and grid loading. Load
' subscribes the form to the shared branch-change event and Disposed unsubscribes it, with one
' flag guarding both. A branch change clears the cached balance and its text before a new
' asynchronous refresh starts. Printing captures an input stamp of the visible fields, then
' re-reads the record under branch scope and checks the stamp and edit frame again after the
' permission check. The grids are filled by building SQL text and passing it to OBJ.FillDataGrid.
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports Newtonsoft.Json
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmGarmetraAmal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Maps function keys to toolbar buttons: F1 new, F4 next, F5 previous, F10 save, F11
        ' delete, F12 print.
        VelratoDocumentKeys.Press(e, New Dictionary(Of Keys, SimpleButton) From {{Keys.F1, BtnNew}, {Keys.F4, BtnNext}, {Keys.F5, BtnPrev}, {Keys.F10, BtnSave}, {Keys.F11, BtnDelete}, {Keys.F12, BtnPrint}})
    End Sub

    ''' <summary>
    ''' Starts a balance refresh and returns an empty string at once, so callers get no balance text
    ''' from this call.
    ''' </summary>
    Private Function WorkOrderBranchBalanceText() As String
        RefreshWorkOrderBranchBalanceAsync()
        Return ""
    End Function

    ''' <summary>
    ''' The flag keeps the handler from being added twice if Load runs again.
    ''' </summary>
    Private Sub AttachWorkOrderBalance(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not _workOrderBalanceAttached Then
            AddHandler SilaBranchSession.WorkBranchChanged, AddressOf WorkOrderBalanceBranchChanged
            _workOrderBalanceAttached = True
        End If
    End Sub

    ''' <summary>
    ''' The event is reached through the type name, so it outlives the form; removing the handler
    ''' here stops it from calling back into a disposed form.
    ''' </summary>
    Private Sub DetachWorkOrderBalance(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _workOrderBalanceAttached Then
            RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf WorkOrderBalanceBranchChanged
            _workOrderBalanceAttached = False
        End If
    End Sub

    Private Sub WorkOrderBalanceBranchChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' BeginInvoke needs a window handle, so a form that is closing or has no handle yet
        ' ignores the event.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If
        ' The event may be raised on another thread, so the call is queued onto the UI thread and
        ' this invocation returns.
        If InvokeRequired Then
            BeginInvoke(New Action(Of Object, System.EventArgs)(AddressOf WorkOrderBalanceBranchChanged), sender, e)
            Return
        End If
        ' The version counter, cached balance and label are all reset before any refresh starts,
        ' so the old branch's balance is never left on screen.
        _workOrderBalanceVersion += 1
        _workOrderBranchBalance = Nothing
        TreeMelsavel.Text = ""
        ' With no branch selected (ID 0 or less) the label stays blank and nothing is fetched.
        If TelvaBexModule.CurrentBranchID > 0 Then
            RefreshWorkOrderBranchBalanceAsync()
        End If
    End Sub

    ''' <summary>
    ''' Each value is written as its length, a colon, then the text, so fields cannot run together:
    ''' "ab","c" gives "2:ab1:c" while "a","bc" gives "1:a2:bc". A null becomes "0:", and an empty
    ''' type selection becomes "2:-1".
    ''' </summary>
    Private Function WorkOrderPrintInputStamp() As String
        Dim stamp As New System.Text.StringBuilder()
        Dim values() As String = {GarmetraAmalID.Text, TreeID.Text, TreeName.Text, AltahmelQema.Text, GarmetraAmalTahmelValue.Text, MobileNo.Text, GarmetraAmalType.SelectedIndex.ToString, AmarAmalNote.Text, ItemName.Text, UnitName.Text, AsasAltahmel.Text, BranchID.Text}
        For index As Integer = 0 To values.Length - 1
            Dim value As String = If(values(index), String.Empty)
            stamp.Append(value.Length).Append(":"c).Append(value)
        Next
        Return stamp.ToString()
    End Function

    ''' <summary>
    ''' Refuses the print if the edit frame changed or any stamped field differs from the stamp
    ''' taken when printing began. Both checks run again after the database read and permission
    ''' evaluation, so edits made in the meantime also refuse it.
    ''' </summary>
    Private Function WorkOrderPrintSnapshotAllowed(ByVal orderID As Long, ByVal tree As Long, ByVal source As String, ByVal actor As Long, ByVal scopeIdentity As String, ByVal inputStamp As String) As Boolean
        If Not IsWorkOrderEditFrameCurrent(orderID, source, actor, scopeIdentity) OrElse inputStamp <> WorkOrderPrintInputStamp() Then
            Return False
        End If
        SilaPermissionEvaluator.RevalidateLive()
        ' The branch condition is appended to the read query, so a record outside the current
        ' branch scope returns no rows and fails the count check below.
        Using rows As System.Data.DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(SilaWorkOrderEditRecordContext.BuildReadQuery(orderID) & VelratoBranchScope.DocumentCondition("a.BranchID"), 30, source, Nothing)
            ' Exactly one row is required, and its TreeID must match the tree the caller printed
            ' for.
            If rows Is Nothing OrElse rows.Rows.Count <> 1 OrElse CLng(OBJ.ToDec(rows.Rows(0)("TreeID"), Nothing)) <> tree Then Return False
            Dim context As VelratoPermissionContext = Nothing
            If Not SilaWorkOrderEditRecordContext.TryCreate(rows.Rows(0), orderID, context) Then Return False
            Return SilaPermissionEvaluator.Evaluate("workorders.order.print", context, False).ExecuteAllowed AndAlso IsWorkOrderEditFrameCurrent(orderID, source, actor, scopeIdentity) AndAlso inputStamp = WorkOrderPrintInputStamp()
        End Using
    End Function

    ''' <summary>
    ''' A missing, incomplete or out-of-date balance hides the balance fields instead of printing a
    ''' stale figure.
    ''' </summary>
    Private Sub ApplyWorkOrderBranchBalanceOutput(ByVal report As DevExpress.XtraReports.UI.XtraReport, ByVal balance As SilaScopedAccountBalanceResult, ByVal currencyName As String, ByVal mobileText As String)
        If balance Is Nothing OrElse Not balance.IsComplete OrElse Not SilaScopedAccountBalance.IsCurrent(balance) Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
            Return
        End If
        Dim displayBranchName = SilaScopedAccountBalance.PrintBranchName(balance)
        If displayBranchName <> "" Then
            displayBranchName &= " — "
        End If
        ' Amounts use "n3", so 1234.5 prints as 1,234.500 (separators follow the current culture),
        ' placed after the branch name and its dash when a name exists.
        report.Parameters("LblTreeMelsavel").Value = displayBranchName & "رصيد الحساب : [ " & balance.Amount.Value.ToString("n3") & " ] " & currencyName & mobileText
    End Sub
    Private Sub EnsureItemPickerEditors()
        ' The first callback opens the item search only while its button is enabled; the second
        ' clears the picked item.
        VelratoItemPickerEditorSupport.Attach(ItemName, Sub()
                                                         If BtnEntajSearchItem.Enabled Then
                                                             BtnEntajSearchItem_Click(BtnEntajSearchItem, EventArgs.Empty)
                                                         End If
                                                     End Sub, AddressOf ClearWorkOrderItemPicker)
    End Sub

    Private Sub ClearWorkOrderItemPicker()
        ' Item fields are cleared only while searching is enabled, so a locked document keeps its
        ' item, unit, quantity and amount values; focus then returns to ItemName.
        If BtnEntajSearchItem.Enabled Then
            ItemID.EditValue = Nothing
            ItemName.EditValue = Nothing
            ItemType.EditValue = Nothing
            UnitID.EditValue = Nothing
            UnitName.EditValue = Nothing
            UnitKmia.EditValue = Nothing
            FatoraKmia.EditValue = Nothing
            Kmia.EditValue = Nothing
            Sar.EditValue = Nothing
            Sum.EditValue = Nothing
            ItemName.Select()
        End If
    End Sub

    ''' <summary>
    ''' Reuses the ID box's KeyDown handler to load the record, passing Nothing for both sender and
    ''' event arguments.
    ''' </summary>
    Friend Sub OpenArchiveRecord(ByVal recordId As Long)
        GarmetraAmalID.Text = recordId.ToString()
        GarmetraAmalID_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' These properties are plain pass-throughs to backing fields, with no checks.
    ''' </summary>
    Public Property SelectedGarmetraAmal As Long
        Get
            Return _SelectedGarmetraAmal
        End Get
        Set(ByVal value As Long)
            _SelectedGarmetraAmal = value
        End Set
    End Property

    Public Property TempFatoraID As Long
        Get
            Return _TempFatoraID
        End Get
        Set(ByVal value As Long)
            _TempFatoraID = value
        End Set
    End Property

    Public Property TempFatoraType As Long
        Get
            Return _TempFatoraType
        End Get
        Set(ByVal value As Long)
            _TempFatoraType = value
        End Set
    End Property

    Public Property TempGarmetraAmalWasf As String
        Get
            Return _TempGarmetraAmalWasf
        End Get
        Set(ByVal value As String)
            _TempGarmetraAmalWasf = value
        End Set
    End Property

    Public Property TempGarmetraAmalName() As String
        Get
            Return _TempGarmetraAmalName
        End Get
        Set(value As String)
            _TempGarmetraAmalName = value
        End Set
    End Property

    Public Property TempTreeID As Long
        Get
            Return _TempTreeID
        End Get
        Set(ByVal value As Long)
            _TempTreeID = value
        End Set
    End Property

    Public Property TempTreeName() As String
        Get
            Return _TempTreeName
        End Get
        Set(value As String)
            _TempTreeName = value
        End Set
    End Property

    ''' <summary>
    ''' Walks the control tree depth-first, checking children before the container's own control.
    ''' The first control tagged "*" with blank trimmed text gets focus and returns False, which
    ''' ends the whole walk. Any exception also returns False.
    ''' </summary>
    Public Function CheckValidation(Container As Object) As Boolean
        Try
            For Each ctrl As Control In Container.Controls
                If ctrl.HasChildren Then
                    If Not CheckValidation(ctrl) Then
                        Return False
                    End If
                End If
                If ctrl.Tag = "*" Then
                    If ctrl.Text.Trim = "" Then
                        ctrl.Select()
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub FillGrid(Optional Query As String = "")
        GridView1.ClearGrouping()

        ' The state names come from the state combo's first four items, so the grid labels match
        ' the combo. Type 0 and type 1 get fixed labels, and any other value gets an empty string.
        Dim k = " 

        CASE 
        WHEN GarmetraAmalState = 0 THEN N'" & GarmetraAmalState.Properties.Items(0) & "'
        WHEN GarmetraAmalState = 1 THEN N'" & GarmetraAmalState.Properties.Items(1) & "'
        WHEN GarmetraAmalState = 2 THEN N'" & GarmetraAmalState.Properties.Items(2) & "'
        WHEN GarmetraAmalState = 3 THEN N'" & GarmetraAmalState.Properties.Items(3) & "'
        ELSE ''
        END AS GarmetraAmalStateName,


        CASE 
        WHEN GarmetraAmalType = 0 THEN N'أمر عمل صناعي'
        WHEN GarmetraAmalType = 1 THEN N'أمر عمل خدمي'
        ELSE ''
        END AS GarmetraAmalTypeName
"
        ' Only rows not marked deleted and in state 0 or 1 are listed, newest ID first. Query is
        ' inserted before ORDER BY, so it must start with its own AND.
        Dim q As String = "SELECT *, " & k & ", (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " +
                           "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " +
                           "(SELECT ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName " +
                           " FROM TblGarmetraAmal a  WHERE Del<>1 AND (GarmetraAmalState=0 OR GarmetraAmalState=1) " & Query &
                           " ORDER BY GarmetraAmalID DESC"

        OBJ.FillDataGrid(GridControl1, q, False)
    End Sub

    ''' <summary>
    ''' Lists the trees linked to the current work order, then clears the cost entry group and
    ''' focuses AmalTreeName for the next entry.
    ''' </summary>
    Public Sub FillTreeFromGroupGrid(Optional Query As String = "")
        GridView2.ClearGrouping()

        ' Query is appended unchanged after the GarmetraAmalID condition.
        Dim q As String = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=b.TreeParentID) As TreeParentName FROM TblGarmetraAmalAndTree a JOIN TblTree b ON a.AmalTreeID=b.TreeID WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & Query

        OBJ.FillDataGrid(GridControl2, q, False)

        OBJ.ClearControls(GroupAmalCost, "CLEAR")
        AmalTreeName.Select()
    End Sub

    Private Sub RefreshDocumentLifecycleMark(sender As Object, e As EventArgs)
        ' A positive ID marks the document as saved. The second flag is true for states 0 and 1,
        ' and also for -1 when no state is selected.
        VelratoDocumentStateMark.SetSavedState(Me, OBJ.ToDec(GarmetraAmalID.Text, Nothing) > 0, GarmetraAmalState.SelectedIndex < 2)
    End Sub

End Class
