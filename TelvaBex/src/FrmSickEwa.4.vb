' Creates a chart-of-accounts entry for the current patient record and links it to TblSick, and
' prepares the form when it opens. add_tree_num reads the parent account from TreeDr's
' TreeID_Customer value and builds the child's number from that parent's existing children. It
' inserts the row, finds the new TreeID, and writes it to TblSick. If the parent is missing or the
' insert fails, the TreeID_HospitalOutsideEiada account is linked instead. The load handler opens
' a record by entry number or patient number, or starts a new one, and then restricts the form for
' doctors.
Imports DevExpress.XtraEditors.Repository
Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

#Region "New"
    Public Sub add_tree_num()
        ' TreeDr must already hold the account settings, or this lookup has no parent ID.
        Dim treeDt As DataTable = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing))
        ' With no parent there is no account to create, so the fallback account is saved on the
        ' patient before the warning.
        If IsNothing(treeDt) OrElse treeDt.Rows.Count = 0 Then
            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"), Nothing)
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يـمـكن إنشاء حسـاب للحالة لأن حسـاب العملاء غير محدد في شجرة الحسابات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim parentDr As DataRow = treeDt.Rows(0)
        Dim TreeParentID = parentDr("TreeID")
        Dim TreeParentNum = parentDr("TreeNum")
        Dim TreeParentLevel = parentDr("TreeLevel")
        Dim NewLevel = OBJ.ToDec(TreeParentLevel, Nothing) + 1
        Dim NewTreeType = parentDr("TreeType")
        Dim NewTreeNum As String = ""
        Dim NewTreeName As String = SickName.Text.Trim
        ' This serial is used only when the parent has no children yet. For parent number "12" the
        ' count is 0, so the serial is 1 and the number is "12001".
        Dim NewTreeID = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(TreeParentID, Nothing), "TreeNum"), Nothing) + 1
        ' Casting to bigint sorts the children numerically, so "1210" ranks above "129".
        Dim LastChild As String = "SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(TreeParentID, Nothing) & " ORDER BY CAST(TreeNum AS bigint) DESC "
        Dim LastTreeNum As String = OBJ.GetValue(LastChild, "TreeNum")
        If LastTreeNum.Trim = "" Then
            NewTreeNum = TreeParentNum & "00" & NewTreeID
        Else
            Dim NewSerial As String = LastTreeNum.ToString
            ' This strips the parent prefix to leave the child's serial. For example, "12003"
            ' under "12" leaves "003", which goes to GetNextSerial.
            If NewSerial.StartsWith(TreeParentNum.ToString, StringComparison.Ordinal) Then NewSerial = NewSerial.Substring(TreeParentNum.ToString.Length)
            ' If the last child's number equals the parent number, the parent number itself
            ' becomes the serial.
            If NewSerial = "" Then
                NewSerial = TreeParentNum
            End If

            NewTreeNum = TreeParentNum & GetNextSerial(NewSerial)
        End If

        Dim fields As New Dictionary(Of String, Object) From {
            {"TreeParentID", TreeParentID},
            {"TreeLevel", NewLevel},
            {"TreeNum", NewTreeNum},
            {"TreeName", NewTreeName},
            {"TreeType", NewTreeType},
            {"MelsavelFirstMa", 0},
            {"MelsavelFirstDa", 0},
            {"HideTree", 0},
            {"TreeCurrID", SysCurrID},
            {"TreeCostID", 0},
            {"SaveUser", User},
            {"SaveDate", Format(Now, "yyyy-MM-dd")},
            {"SaveTime", Format(Now, "HH:mm:ss")}
        }

        ERR = OBJ.AddFieldRow("TblTree", fields)
        If ERR = "" Then
            ' The insert does not return the new ID, so it is taken as the highest TreeID for this
            ' parent and user.
            TreeID.Text = OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(TreeParentID, Nothing) & " AND SaveUser=" & OBJ.ToDec(User, Nothing))
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)
        Else
            ' A failed insert links the same fallback account as a missing parent before the error
            ' is shown.
            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"), Nothing)

            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)

            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickEwa.add_tree_num", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
    End Sub

    Private Sub FrmSickEwa_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyCommandPermissions()

        ' An entry number wins over a patient number. The KeyDown handlers are called with Nothing
        ' only to load the record.
        If SelectedEnterNo <> 0 Then
            EnterNo.Text = SelectedEnterNo
            EnterNo_KeyDown(Nothing, Nothing)
        ElseIf SelectedSickNo <> 0 Then
            SickNo.Text = SelectedSickNo
            SickNo_KeyDown(Nothing, Nothing)
        Else
            Call BtnNew_Click(Nothing, Nothing)
            Call BindRegister(0)
            ApplyInitialDepartment()
        End If

        ' This runs after every load path, so doctors never see the editors or commands.
        If Not IsNothing(UserDr) Then
            If UserDr("IsDoctor") = 1 Then
                EditorsGroup.Visible = False
                Commands.Visible = False
                BindRegister(0)
            End If
        End If
    End Sub

#End Region

End Class
