' A dialog where the current user either joins one of the open shifts returned by SilaShiftService
' or, when allowed, opens a new one. On load it checks the shift schema and permissions, closing
' at once if either blocks use, then fills the list. Joining and opening both go through the
' service, and a successful outcome stores the shift ID in JoinedShiftID and ends the dialog with
' OK.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Public Class FrmShiftJoin

    ''' <summary>
    ''' Set this before the form loads, because the load handler reads it to decide whether to close
    ''' and whether to show the open-new button.
    ''' </summary>
    Public Property AllowOpenNew As Boolean
    ''' <summary>
    ''' Holds the shift the user ended up in when the dialog returns OK.
    ''' </summary>
    Public Property JoinedShiftID As Long

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf FrmShiftJoin_Load
        AddHandler BtnJoin.Click, AddressOf BtnJoin_Click
        AddHandler BtnOpenNew.Click, AddressOf BtnOpenNew_Click
        ' Double-clicking a list entry runs the same join path as the join button.
        AddHandler ShiftList.DoubleClick, AddressOf BtnJoin_Click
    End Sub

    Private Sub FrmShiftJoin_Load(sender As Object, e As EventArgs)
        If Not SilaShiftService.EnsureShiftSchemaReady() Then
            Me.Close()
            Exit Sub
        End If

        ' The form closes only when the user lacks join rights and opening is not allowed.
        If Not SilaShiftService.CanCurrentUserJoinShift(True) AndAlso Not AllowOpenNew Then
            Me.Close()
            Exit Sub
        End If

        BtnOpenNew.Visible = AllowOpenNew AndAlso SilaShiftService.CanCurrentUserOpenShift(False)
        LoadOpenShifts()
    End Sub

    Private Sub LoadOpenShifts()
        Dim dt As DataTable = SilaShiftService.GetAvailableOpenShiftsForJoin(-1)

        ShiftList.DataSource = dt
        ShiftList.DisplayMember = "DisplayName"
        ShiftList.ValueMember = "ShiftID"

        ' The join button is enabled only when at least one row exists and the user has join
        ' rights. The message below is chosen from this state and the open-new button's
        ' visibility.
        BtnJoin.Enabled = (dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso SilaShiftService.CanCurrentUserJoinShift(False))

        If Not BtnJoin.Enabled AndAlso Not BtnOpenNew.Visible Then
            LblInfo.Text = "لا توجد ورديات مفتوحة متاحة للدخول."
        ElseIf Not BtnJoin.Enabled Then
            LblInfo.Text = "لا توجد ورديات مفتوحة متاحة للدخول. يمكنك فتح وردية جديدة."
        Else
            LblInfo.Text = "اختر وردية مفتوحة للدخول إليها، أو افتح وردية جديدة إذا كانت لديك الصلاحية."
        End If
    End Sub

    Private Function GetSelectedShiftID() As Long
        Try
            Dim selectedRow As DataRowView = TryCast(ShiftList.SelectedItem, DataRowView)
            If selectedRow IsNot Nothing Then
                ' The ShiftID is read from the bound row first, with SelectedValue as the
                ' fallback. Any conversion failure returns 0, which BtnJoin_Click treats as no
                ' selection.
                Return CLng(OBJ.ToDec(selectedRow("ShiftID"), Nothing))
            End If

            Return CLng(OBJ.ToDec(ShiftList.SelectedValue, Nothing))
        Catch
            Return 0
        End Try
    End Function

    Private Sub BtnJoin_Click(sender As Object, e As EventArgs)
        Dim shiftID As Long = GetSelectedShiftID()
        If shiftID = 0 Then
            XtraMessageBox.Show("الرجاء اختيار وردية مفتوحة أولاً.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim errMsg As String = ""
        If Not SilaShiftService.JoinOpenShift(shiftID, errMsg) Then
            XtraMessageBox.Show(errMsg, "الدخول في وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Reloading after a failed join updates the list and the join button's state.
            LoadOpenShifts()
            Exit Sub
        End If

        JoinedShiftID = shiftID
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BtnOpenNew_Click(sender As Object, e As EventArgs)
        If Not SilaShiftService.CanCurrentUserOpenShift(True) Then Exit Sub

        Using frm As New FrmShiftOpen()
            frm.ShowDialog(Me)
        End Using

        ' Whatever result the open dialog returns, the service is asked for an open shift
        ' afterwards. A nonzero ID ends this dialog with OK; zero refreshes the list instead.
        JoinedShiftID = SilaShiftService.GetOpenShiftID(-1)
        If JoinedShiftID <> 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        LoadOpenShifts()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

End Class
