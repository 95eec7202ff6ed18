' Loads and picks rooms (rows of TblItem) and fills the lookup fields of the room form. A grid row
' is chosen by double-click or Enter. The form then either closes with ReturnedRoomID and
' ReturnedRoomName set, or reloads that room into the edit fields through ItemID_KeyDown. When the
' top side panel is shown, a double-click on the status column instead opens the invoice that
' holds the room today. Group, classification and floor are chosen through FrmSearch dialogs. A
' group must be chosen before a classification, and changing the group clears the classification.
Imports System.IO
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FrmRoom
    Inherits DevExpress.XtraEditors.XtraForm

#Region "إختيار الـغرفة من جدول الـغرف"
#End Region

    '#########################################################################################################

    Private Sub ItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemID.KeyDown

        ' SkipEvent stays True for the whole load and is reset near the end. Any key reloads the
        ' record, since the key code is never checked. GridView1_DoubleClick calls this method
        ' with Nothing arguments, which works because sender and e are never read.
        SkipEvent = True
        Dim SaveSuccess As Boolean
        ' SaveSuccess is captured inside the loading scope. ReportLoaded then runs only after a
        ' clean read, and only once SkipEvent is back to False.
        Using SaveStatus.BeginLoading()
            ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblItem  WHERE ItemID=" & OBJ.ToDec(ItemID.Text), Me)
            SaveSuccess = (ERR = "")
        End Using
        ' The error dialog does not stop the method. The group and classification lookup and the
        ' history entry still run after a failed read.
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmRoom.ItemID_KeyDown", Me, MessageBoxIcon.Hand)

        ' The LEFT JOINs with ISNULL turn a missing group or classification into an empty string,
        ' not NULL. The checks below can then trim and compare the value safely.
        Dim ginfo = OBJ.GetDataTable("SELECT ISNULL(G.GroupName,N'') AS GroupName, " &
                                     "ISNULL(C.ClassificationName,N'') AS ClassificationName " &
                                     "FROM TblItem I " &
                                     "LEFT JOIN TblItemFilterGroup G ON G.FilterGroupID=I.ItemFilterGroupID " &
                                     "LEFT JOIN TblItemFilterClassification C ON C.FilterClassificationID=I.ItemFilterClassificationID " &
                                     "WHERE I.ItemID=" & OBJ.ToDec(ItemID.Text))
        ' The text is overwritten only when a name was found. A blank name leaves whatever the row
        ' load put in ItemGroup or ItemAltasnef. Zero rows change nothing.
        If ginfo IsNot Nothing AndAlso ginfo.Rows.Count = 1 Then
            If Convert.ToString(ginfo.Rows(0)("GroupName")).Trim() <> "" Then ItemGroup.Text = Convert.ToString(ginfo.Rows(0)("GroupName")).Trim()
            If Convert.ToString(ginfo.Rows(0)("ClassificationName")).Trim() <> "" Then ItemAltasnef.Text = Convert.ToString(ginfo.Rows(0)("ClassificationName")).Trim()
        End If

        ' A view entry is logged on every call, including after a failed read. It records the
        ' numeric ID, the trimmed name and the current time.
        SetUserHistory(0, 0,
                      "عرض بيانات غرفة",
                      "عرض بيانات الـغرفـة: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim() & " ]  عند الساعة: " & Now & " ")

        SkipEvent = False
        If SaveSuccess Then SaveStatus.ReportLoaded()

    End Sub


    '#########################################################################################################
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' The hit test is used to tell a double-click on a row or cell from one on headers or
        ' empty space. Only row hits go on.
        Dim eventData As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        Dim info As GridHitInfo = TryCast(sender, GridView).CalcHitInfo(eventData.Location)
        If info.InRow OrElse info.InRowCell Then
            ' The return values are set before any branch. So every path below leaves
            ' ReturnedRoomID and ReturnedRoomName pointing at the focused row. A zero ID makes the
            ' whole click do nothing.
            ReturnedRoomID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            ReturnedRoomName = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If ReturnedRoomID <> 0 Then
                ' With the side panel hidden, the form closes at once and the caller reads the two
                ' returned values.
                If Not SidePanelTop.Visible Then
                    Me.Close()
                    Exit Sub
                End If
                Dim FullFieldName As String = If(info.Column Is Nothing, "", info.Column.FieldName)
                ' Only a double-click on the column bound to colStatus's field looks up an
                ' invoice. A click on any other column, or outside a column, reloads the room into
                ' the edit fields.
                If FullFieldName = colStatus.FieldName Then
                    Dim FieldName As String = FullFieldName.Substring(Len("colDay"))
                    ' The lookup date is today's date with no time part. It is compared
                    ' inclusively against each invoice's CheckInDate and CheckOutDate range.
                    Dim CalenderDate As Date = Now.Date


                    Dim FatoraID As Long = 0 : Dim Documenttype As Long = 0
                    ' Deleted and waiting documents are excluded. TOP(1) returns at most one
                    ' match, so the read loop below runs at most once, and both IDs stay 0 when no
                    ' invoice covers today.
                    Dim Query As String = "SELECT TOP(1) FatoraID, DocumentType FROM TblFatora WHERE Del <> 1 AND DocumentWait <> 1 AND RoomID=@RoomID AND @TargetDate BETWEEN CheckInDate AND CheckOutDate"

                    ' استخدام معامل @ لتمريـر المعلـمة آمناً
                    Using conn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                        Using cmd As New SqlClient.SqlCommand(Query, conn)
                            ' إضافة المعلـمة لتجنب SQL Injection
                            cmd.Parameters.AddWithValue("@TargetDate", CalenderDate)
                            cmd.Parameters.AddWithValue("@RoomID", ReturnedRoomID)

                            conn.Open()

                            Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                FatoraID = OBJ.ToDec(reader("FatoraID"))
                                Documenttype = OBJ.ToDec(reader("DocumentType"))
                            End While

                            conn.Close()
                        End Using
                    End Using
                    ' Both IDs must be non-zero. Documenttype holds a SheetID, and the sheet row
                    ' supplies the real document type (DocumentSheet) used below.
                    If FatoraID <> 0 And Documenttype <> 0 Then
                        Dim DocumentSheet As Object = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & Documenttype, "DocumentType"))
                        If DocumentSheet <> 0 Then
                            ' BarID starts at 1. When UserDr exists, it is replaced by the user's
                            ' permission column for that document type; for example, type 8 reads
                            ' BarEsalQabd. Types outside 1 to 20 keep the 1.
                            Dim BarID As Integer = 1
                            If Not IsNothing(UserDr) Then
                                If DocumentSheet = 1 Then
                                    BarID = UserDr("BarFatoraPay")
                                ElseIf DocumentSheet = 2 Then
                                    BarID = UserDr("BarFatoraShra")
                                ElseIf DocumentSheet = 3 Then
                                    BarID = UserDr("BarFatoraReturnPay")
                                ElseIf DocumentSheet = 4 Then
                                    BarID = UserDr("BarFatoraReturnShra")
                                ElseIf DocumentSheet = 5 Then
                                    BarID = UserDr("BarFatoraTempPay")
                                ElseIf DocumentSheet = 6 Then
                                    BarID = UserDr("BarFatoraFirst")
                                ElseIf DocumentSheet = 7 Then
                                    BarID = UserDr("BarItemJard")
                                ElseIf DocumentSheet = 8 Then
                                    BarID = UserDr("BarEsalQabd")
                                ElseIf DocumentSheet = 9 Then
                                    BarID = UserDr("BarEsalSarf")
                                ElseIf DocumentSheet = 10 Then
                                    BarID = UserDr("BarFatoraStore")
                                ElseIf DocumentSheet = 11 Then
                                    BarID = UserDr("BarQaidMaly")
                                ElseIf DocumentSheet = 12 Then
                                    BarID = UserDr("BarEsalTahweel")
                                ElseIf DocumentSheet = 13 Then
                                    BarID = UserDr("BarFatoraTempShra")
                                ElseIf DocumentSheet = 14 Then
                                    BarID = UserDr("BarFatoraEntaj")
                                ElseIf DocumentSheet = 15 Then
                                    BarID = UserDr("BarFatoraSarf")
                                ElseIf DocumentSheet = 16 Then
                                    BarID = UserDr("BarFatoraEstelam")
                                ElseIf DocumentSheet = 17 Then
                                    BarID = UserDr("BarFatoraGarmetraPayNo")
                                ElseIf DocumentSheet = 18 Then
                                    BarID = UserDr("BarFatoraGarmetraShraNo")
                                ElseIf DocumentSheet = 19 Then
                                    BarID = UserDr("BarCurrencyEsalShra")
                                ElseIf DocumentSheet = 20 Then
                                    BarID = UserDr("BarCurrencyEsalPay")
                                End If
                                ' A value of 1 needs a second check. The sheet must be
                                ' non-deleted, match this type and ID, and be linked in
                                ' TblGroupAndSheet to the current user's group. If it is not,
                                ' BarID becomes 0 and the permission message is shown.
                                If BarID = 1 Then
                                    Dim ERQuery As Object = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentSheet & " AND SheetID=" & Documenttype & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                                    If Not OBJ.CheckRecordExsist(ERQuery) Then BarID = 0
                                End If
                            End If
                            If BarID = 0 Then
                                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!",
                                                    "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
                            Else
                                ' Only document types 1 and 5 open FrmFatora, modally and on the
                                ' found invoice. Other permitted types finish without opening
                                ' anything.
                                If DocumentSheet = 1 Or DocumentSheet = 5 Then
                                    Dim x As New FrmFatora
                                    x.DocumentType_Sheet = Documenttype
                                    x.SelectedFatoraID = FatoraID
                                    x.MinimizeBox = False
                                    x.ShowDialog()
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The ID is read again before ClearControls empties the form. It is then
                    ' written into ItemID, and ItemID_KeyDown reloads the full record from it.
                    Dim TempItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                    OBJ.ClearControls(Me, "CLEAR")
                    ItemID.Text = TempItemID
                    ItemID_KeyDown(Nothing, Nothing)
                End If
            End If
        End If
    End Sub


    '#########################################################################################################
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        Try
            ' A Nothing e is treated like Enter, so the method can also be called directly to pick
            ' the focused row.
            If Not IsNothing(e) Then
                If e.KeyCode <> Keys.Enter Then Exit Sub
            End If
            ' An empty grid or a zero ID leaves the form open and ReturnedRoomID unchanged.
            If GridView1.RowCount = 0 Then Exit Sub
            Dim SelectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            If SelectedID = 0 Then Exit Sub
            ReturnedRoomID = SelectedID
            ReturnedRoomName = GridView1.GetFocusedRowCellDisplayText(colItemName)
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmRoom.GridView1_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    '#########################################################################################################
    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount = 0 Then Exit Sub
        ' Each wheel event moves the focus by exactly one row, however large Delta is. A positive
        ' Delta moves up. The focus is clamped to the ends: with RowCount 5, a wheel-down at row 4
        ' stays at row 4, and a wheel-up at row 0 stays at row 0.
        GridView1.Focus()
        Dim Position As Integer = GridView1.FocusedRowHandle
        If e.Delta > 0 Then
            If Position > 0 Then GridView1.FocusedRowHandle = Position - 1
        Else
            If Position < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = Position + 1
        End If
        ' Marking the event handled stops the grid's own scrolling. Otherwise the view would
        ' scroll as well as move the focus.
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
    End Sub
    '#########################################################################################################

    Private Sub BtnItemFolder_Click(sender As Object, e As EventArgs) Handles BtnItemFolder.Click
        Try
            ' A saved room (non-zero ID) is needed because the folder is named after the ID.
            If OBJ.ToDec(ItemID.Text) = 0 Then XtraMessageBox.Show("يجب اختيار اسم الـغرفـة اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            Dim DBPath As String = ""
            ' With no SharingPath, the base comes from the database's physical file path as
            ' reported by the server. Otherwise the shared path is used after WithoutDataFolder.
            If SharingPath = "" Then
                DBPath = OBJ.GetValue("SELECT physical_name FROM sys.database_files", "physical_name")
            Else
                DBPath = SharingPath
                DBPath = VelratoServiceConnectionConfig.WithoutDataFolder(DBPath)
            End If
            ' If the server path does not exist on this machine, it is turned into a UNC path
            ' through ServerName with the colon removed. For example, D:\SQL\DATA\Db.mdf on server
            ' S becomes \\S\D\SQL\DATA\Db.mdf.
            If Not File.Exists(DBPath) Then
                If SharingPath = "" Then
                    DBPath = "\\" & ServerName & "\" & DBPath
                    DBPath = DBPath.Replace(":", "")
                End If
            End If

            ' Removing \DATA\<DataBaseName>.mdf and adding \Item gives the root folder. Continuing
            ' the example with DataBaseName Db and room 15, the folder is \\S\D\SQL\Item\15. Both
            ' levels are created if they are missing.
            Dim Path As String = DBPath.Replace("\DATA\" & DataBaseName & ".mdf", "") & "\Item"
            Dim NewPath As Object = Path & "\" & OBJ.ToDec(ItemID.Text)
            If Not Directory.Exists(Path) Then Directory.CreateDirectory(Path)
            If Not Directory.Exists(NewPath) Then Directory.CreateDirectory(NewPath)

            ' Starting a directory path through the shell opens it in the file browser.
            System.Diagnostics.Process.Start(NewPath, "")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmRoom.BtnItemFolder_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    '#########################################################################################################

    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        ' Nothing happens for an unsaved room (zero ID). The archive is keyed by the room ID, and
        ' its window title ends with the room name.
        Dim FickID = OBJ.ToDec(ItemID.Text)
        If FickID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(88888888), FickID, "بيانات صنـف", "room", False, "إضـافـة مـسـتند | " & ItemName.Text)
    End Sub
    '#########################################################################################################
    Private Sub ItemGroup_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemGroup.ButtonClick
        Dim FrmSearch As New FrmSearch

        ' FrmSearch expects i, no and name columns. Here both IDs carry FilterGroupID, and only
        ' active, non-deleted groups are listed.
        FrmSearch.Query = "SELECT FilterGroupID AS i, FilterGroupID AS no, GroupName AS name FROM TblItemFilterGroup WHERE Del=0 AND IsActive=1 ORDER BY GroupName"
        FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "المجموعة"
        FrmSearch.ShowDialog()

        ' An empty ReturnedName means nothing was chosen, and the fields are left as they were.
        If FrmSearch.ReturnedName <> "" Then
            ' The classification list depends on the group name. So picking a different group
            ' clears the classification, while re-picking the same group keeps it.
            If ItemGroup.Text.Trim() <> FrmSearch.ReturnedName Then
                ItemAltasnef.Text = ""
            End If
            ItemGroup.Text = FrmSearch.ReturnedName
            ItemGroup.Select()
        End If
    End Sub
    Private Sub ItemGroup_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ItemGroup.KeyDown
        ' In VB, And and AndAlso bind tighter than Or. The dialog therefore opens on Up or Down at
        ' any time, but on Enter only when StopAutoSelectUnity is 1 and the field is empty.
        If ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And ItemGroup.Text.Trim = "" Or
                e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemGroup_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In a non-Standard edit style the text cannot be typed in. So Backspace and Delete
            ' clear the whole value.
            If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemGroup.Text = ""
            End If
        End If
        ' This runs after the clearing above. A single Backspace in a non-Standard style empties
        ' the group and then moves the focus back to ItemName, selecting all of its text.
        If e.KeyCode = Keys.Back And ItemGroup.Text.Trim = "" Then
            ItemName.Select() : ItemName.SelectionLength = ItemName.Text.Length + 1
        End If
    End Sub
    Private Sub ItemGroup_Click(sender As System.Object, e As System.EventArgs) Handles ItemGroup.Click
        ' In a non-Standard style, a click on the field opens the chooser, since the field cannot
        ' be typed into.
        If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then

            ItemGroup_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    '#########################################################################################################
    Private Sub ItemAltasnef_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemAltasnef.ButtonClick
        ' Classifications are filtered by the group name, so an empty group would match nothing.
        ' The user is asked to choose a group first.
        If ItemGroup.Text.Trim = "" Then
            XtraMessageBox.Show("اختر المجموعة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim FrmSearch As New FrmSearch

        ' The group is matched by name, with single quotes doubled and an N prefix for Unicode
        ' text. If several non-deleted groups share a name, classifications from all of them are
        ' listed.
        FrmSearch.Query = "SELECT c.FilterClassificationID AS i, c.FilterClassificationID AS no, c.ClassificationName AS name " &
                          "FROM TblItemFilterClassification c " &
                          "JOIN TblItemFilterGroup g ON g.FilterGroupID=c.FilterGroupID " &
                          "WHERE c.Del=0 AND c.IsActive=1 AND g.Del=0 AND g.GroupName=N'" & ItemGroup.Text.Trim().Replace("'", "''") & "' " &
                          "ORDER BY c.ClassificationName"
        FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "التصنيف"
        FrmSearch.ShowDialog()

        If FrmSearch.ReturnedName <> "" Then
            ItemAltasnef.Text = FrmSearch.ReturnedName
            ItemAltasnef.Select()
        End If
    End Sub
    Private Sub ItemAltasnef_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ItemAltasnef.KeyDown
        ' This uses the same key rule as ItemGroup_KeyDown: Up or Down always opens the chooser,
        ' and Enter does so only under StopAutoSelectUnity = 1 with empty text. Exit Sub skips the
        ' clearing branch.
        If ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And ItemAltasnef.Text.Trim = "" Or
        e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemAltasnef_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemAltasnef.Text = ""
            End If
        End If
    End Sub
    Private Sub ItemAltasnef_Click(sender As System.Object, e As System.EventArgs) Handles ItemAltasnef.Click
        ' A click opens the chooser only when the field cannot be typed into.
        If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then

            ItemAltasnef_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    '#########################################################################################################
    Private Sub RoomFloor_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RoomFloor.ButtonClick
        Dim FrmSearch As New FrmSearch
        ' Floors are free text taken from existing rooms, and DISTINCT merges duplicates. The i
        ' and no columns are constant 0 because only the returned name is used.
        FrmSearch.Query = "SELECT DISTINCT i=0, no=0, RoomFloor AS name FROM TblItem WHERE RoomFloor IS NOT NULL  AND IsRoom=1 "
        FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "التصنيـف"
        FrmSearch.ShowDialog()
        If FrmSearch.ReturnedName <> "" Then
            RoomFloor.Text = FrmSearch.ReturnedName
            RoomFloor.Select()
        End If
    End Sub
    '#########################################################################################################
    Private Sub RoomFloor_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles RoomFloor.KeyDown
        ' This follows the same key rule as the group and classification fields: Up or Down always
        ' opens the floor list, and Enter does so only under StopAutoSelectUnity = 1 when the
        ' field is empty.
        If ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And RoomFloor.Text.Trim = "" Or
                                          e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            RoomFloor_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear the whole floor only in a non-Standard edit style. In
            ' Standard style the text is edited normally.
            If RoomFloor.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                RoomFloor.Text = ""
            End If
        End If
    End Sub

End Class
