' Searches patient records for the grid, builds the query that loads a single patient with its
' company name, and creates a chart-of-accounts entry for a patient. A search goes from
' QueueSickSearch to FillSickGridAsync, which builds the SQL with BuildSickGridSql and hands it to
' ApplySickGridSqlAsync together with a cancellation token and a request version. add_tree_num
' finds the customer parent node through TreeDr, works out the next child number, inserts the node
' and writes the resulting TreeID back to TblSick. If the parent is missing or the insert fails,
' the patient is pointed at the TreeID_HospitalOutsideEiada node instead.
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports System.Threading     ' CancellationTokenSource
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports ZaldaTor
Imports SilaSysObj
Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function IsFormUnavailable() As Boolean
        Return Me.IsDisposed OrElse Me.Disposing
    End Function

    Private Function BuildSickGridSql(Optional SearchText As String = "") As String
        ' Hyphens become spaces before Arabic normalization, and the text is LIKE-escaped before
        ' it is spliced into the SQL.
        Dim RawSearch = NormalizeArabicText(If(SearchText, "").Trim().Replace("-", " "))
        Dim Search = VelratoSqlText.EscapeLikeText(RawSearch)
        ' Phone numbers are compared without spaces, so "050 123" and "050-123" both search as
        ' "050123".
        Dim MobileSearch = Search.Replace(" ", "")
        Dim Where = " WHERE a.Del<>1 "
        Dim Order = " ORDER BY a.SickNo DESC"

        If Search <> "" Then
            ' A search that OBJ.ToDec turns into a non-zero number is treated as a patient number,
            ' employee ID or phone number. A result of zero, as for "0" or plain text, takes the
            ' name branch.
            Dim ExactNumber = OBJ.ToDec(MobileSearch)
            If ExactNumber <> 0 Then
                Where &= " AND (a.SickNo=" & ExactNumber &
                         " OR a.EmpID=" & ExactNumber &
                         " OR a.Mobile LIKE N'%" & MobileSearch & "%'" &
                         " OR a.SickName LIKE N'%" & Search & "%') "
                ' Ranks an exact SickNo first, then an exact EmpID, then a phone number beginning
                ' with the text, then the rest; newer SickNo values come first within each rank.
                Order = " ORDER BY CASE WHEN a.SickNo=" & ExactNumber &
                        " THEN 0 WHEN a.EmpID=" & ExactNumber &
                        " THEN 1 WHEN a.Mobile LIKE N'" & MobileSearch & "%' THEN 2 ELSE 3 END, a.SickNo DESC"
            Else
                ' Each word must appear in the name, in any order. For "ali ahmed" the name must
                ' contain both "ali" and "ahmed".
                Dim Words = Search.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim NameConditions As New List(Of String)
                For Each Word In Words
                    NameConditions.Add("a.SickName LIKE N'%" & Word & "%' ")
                Next
                ' This is the fallback when splitting leaves no words, so the whole text is
                ' matched as one.
                If NameConditions.Count = 0 Then
                    Where &= " AND (a.SickName LIKE N'%" & Search & "%' OR a.Mobile LIKE N'%" & MobileSearch & "%') "
                Else
                    Where &= " AND ((" & String.Join(" AND ", NameConditions) & ") OR a.Mobile LIKE N'%" & MobileSearch & "%') "
                End If
                ' Names that begin with the text rank first, then phone numbers that begin with
                ' it.
                Order = " ORDER BY CASE WHEN a.SickName LIKE N'" & Search & "%' THEN 0 WHEN a.Mobile LIKE N'" & MobileSearch & "%' THEN 1 ELSE 2 END, a.SickNo DESC"
            End If
        End If

        ' Only patients that also have a TblSickNo row are returned, at most 50 of them.
        Return "SELECT TOP(50) a.SickNo,a.SickName,a.Mobile,a.BirthDate,a.SickPlace,a.SaveDate " &
               "FROM TblSick a JOIN TblSickNo b ON a.SickNo=b.SickNo " & Where & Order
    End Function

    Private Function BuildSickLoadQuery(SickNoValue As Long) As String
        ' Deleted patients and deleted companies are excluded; with no live company, ComName is
        ' NULL.
        Return "SELECT a.*, (SELECT TOP(1) c.ComName FROM TblCompany c WHERE c.ComNo=a.ComNo AND ISNULL(c.Del,0)<>1) AS ComName " &
               "FROM TblSick a WHERE a.SickNo=" & SickNoValue & " AND ISNULL(a.Del,0)<>1"
    End Function

    Private Function FillSickGridAsync(
        Optional SearchText As String = "",
        Optional Ct As System.Threading.CancellationToken = Nothing,
        Optional RequestVersion As Integer = 0
    ) As Task

        Return ApplySickGridSqlAsync(BuildSickGridSql(SearchText), Ct, RequestVersion)
    End Function
    Private Sub QueueSickSearch(Optional SearchText As String = "")

        ' The version is bumped and the previous search is cancelled before the new token is made,
        ' so every call carries a version higher than all earlier ones.
        SickSearchVersion += 1

        SickSearchCTS?.Cancel()
        SickSearchCTS = New CancellationTokenSource()

        Dim v = SickSearchVersion
        Dim ct = SickSearchCTS.Token

        FillSickGridAsync(SearchText, ct, v)
    End Sub
    Private Sub OpenSickSearch(Optional InitialText As String = "")
        Dim PickedSickNo = HospitalPatientPickerUi.Pick(Me, InitialText)
        ' A result of zero is treated as no selection.
        If PickedSickNo <> 0 Then
            SickNo.Text = PickedSickNo
            ' Reuses the SickNo KeyDown handler, with no sender or key arguments, to load the
            ' picked patient.
            SickNo_KeyDown(Nothing, Nothing)
        End If
    End Sub
    Sub add_tree_num()

        Dim TreeTable = OBJ.GetDataTable(("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_Customer"))))

        If IsNothing(TreeTable) OrElse TreeTable.Rows.Count = 0 Then

            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"))
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text))
            XtraMessageBox.Show("لا يـمـكن إنشاء حسـاب للحالة لأن حسـاب العملاء غير محدد في شجرة الحسابات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim TreeRow = TreeTable.Rows(0)
        Dim ParentTreeID = TreeRow("TreeID")
        Dim TreeNum_old = TreeRow("TreeNum")
        Dim TreeLevel_old = TreeRow("TreeLevel")
        Dim TreeLevel = OBJ.ToDec(TreeLevel_old) + 1
        Dim TreeType = TreeRow("TreeType")

        Dim TreeNum = ""
        Dim TreeName = SickName.Text.Trim
        ' Count is the number of existing children plus one. It is used only when the parent has
        ' no numbered child yet.
        Dim Count = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(ParentTreeID), "TreeNum")) + 1

        Dim TreeNumSql = "SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(ParentTreeID) & " ORDER BY CAST(TreeNum AS bigint) DESC "

        Dim LastNum = OBJ.GetValue(TreeNumSql, "TreeNum")
        If LastNum.Trim = "" Then
            ' Example: parent TreeNum "1201" with no children gives Count 1 and TreeNum "1201001".
            TreeNum = TreeNum_old & "00" & Count
        Else
            ' Strips the parent prefix from the highest child number. For example, "1201007" under
            ' "1201" leaves "007", which GetNextSerial turns into the next suffix.
            Dim lastSubNum = If(LastNum.ToString.StartsWith(TreeNum_old.ToString, StringComparison.Ordinal), LastNum.ToString.Substring(TreeNum_old.ToString.Length), LastNum.ToString)
            ' If the last child number equals the parent number, the suffix is empty and the
            ' parent number is used as the base.
            If lastSubNum = "" Then lastSubNum = TreeNum_old
            TreeNum = TreeNum_old & GetNextSerial(lastSubNum)
        End If

        Dim Dic As New Dictionary(Of String, Object) From {
                    {"TreeParentID", ParentTreeID},
                    {"TreeLevel", TreeLevel},
                    {"TreeNum", TreeNum},
                    {"TreeName", TreeName},
                    {"TreeType", TreeType},
                    {"MelsavelFirstMa", 0},
                    {"MelsavelFirstDa", 0},
                    {"HideTree", 0},
                    {"TreeCurrID", SysCurrID},
                    {"TreeCostID", 0},
                    {"SaveUser", User},
                    {"SaveDate", Format(Now, "yyyy-MM-dd")},
                    {"SaveTime", Format(Now, "HH:mm:ss")}
                    }
        ' A non-empty ERR means the insert failed.
        ERR = OBJ.AddFieldRow("TblTree", Dic)
        If ERR <> "" Then
            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"))
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text))
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.add_tree_num", Me, MessageBoxIcon.Warning)
        Else
            ' The new ID is taken as the highest TreeID under this parent that was saved by the
            ' current user.
            TreeID.Text = OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(ParentTreeID) & " AND SaveUser=" & OBJ.ToDec(User))
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text))
        End If

    End Sub
    Private Sub FrmSick_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skip_Event is set to 1 while BtnNew_Click resets the form and set back to 0 after it.
        Skip_Event = 1
        BtnNew_Click(Nothing, Nothing)
        Skip_Event = 0

        ' When User is 0, the receipt button is never disabled here.
        If User <> 0 AndAlso UserDr("BarEsalQabd") = 0 Then
            btn_esal_qabd.Enabled = False
        End If
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(mobile_search, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F))
        SyncNamePartsRow()
    End Sub
End Class
