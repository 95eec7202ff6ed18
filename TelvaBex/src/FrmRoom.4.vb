' Handles room-form input events and loads the room grid with today's status for every room.
' Clicking the floor editor opens its picker when the editor is not in standard text mode, and
' picking a room type presets the room count. FillGrid builds one SQL query whose status text is
' partly taken from the RoomStatus combo items. GridView1_RowCellStyle colours cells by searching
' for those same items and the check-in and check-out words, so the combo items, the query and the
' colour rules must stay aligned. A version counter makes sure only the most recent FillGrid call
' binds its result.
Imports System.Threading

Partial Public Class FrmRoom
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub RoomFloor_Click(sender As Object, e As EventArgs) Handles RoomFloor.Click
        ' In any mode other than standard text editing, a click on the text area acts like
        ' pressing the editor's button, so RoomFloor_ButtonClick must accept Nothing for both
        ' arguments.
        If RoomFloor.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            RoomFloor_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub RoomType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RoomType.SelectedIndexChanged
        ' While SkipEvent is True the count is left alone, so code that sets RoomType can keep a
        ' RoomCount it has already loaded.
        If SkipEvent <> True Then
            ' Index 3 gives a count of 3. Indexes above 4 leave RoomCount unchanged, even though
            ' the query names types up to index 10.
            If RoomType.SelectedIndex = 0 Then
                RoomCount.Value = 1
            ElseIf RoomType.SelectedIndex = 1 Then
                RoomCount.Value = 2
            ElseIf RoomType.SelectedIndex = 2 Then
                RoomCount.Value = 2
            ElseIf RoomType.SelectedIndex = 3 Then
                RoomCount.Value = 3
            ElseIf RoomType.SelectedIndex = 4 Then
                RoomCount.Value = 4
            End If
        End If
    End Sub
    Private Sub GridView1_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = sender
        ' One cell can hold several bookings joined by line breaks, so the branch order decides
        ' the colour. Combined cases come first: a cell with both check-in and check-out text
        ' turns orange rather than getting the colour for check-in alone.
        If e.Column.FieldName.StartsWith("Status") Then
            Dim Status As String = View.GetRowCellDisplayText(e.RowHandle, e.Column)
            If Status.Contains("خـروج") AndAlso Status.Contains("حجز مبدئي") Then
                ' Alpha 150 blends the colour with what lies beneath. The same pattern repeats in
                ' every matched branch.
                e.Appearance.BackColor = Color.FromArgb(150, Color.SteelBlue)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains(RoomStatus.Properties.Items.Item(2)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSkyBlue)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains("دخـول") AndAlso Status.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains(RoomStatus.Properties.Items.Item(3)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains("دخـول") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSeaGreen)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains(RoomStatus.Properties.Items.Item(4)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGray)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains(RoomStatus.Properties.Items.Item(5)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Gray)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            ElseIf Status.Contains(RoomStatus.Properties.Items.Item(6)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Red)
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            Else
                ' Unmatched text, such as the empty-room label, gets BackColor2 equal to
                ' BackColor, so no second gradient colour shows.
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If
    End Sub

    Public Async Sub FillGrid(Optional Query As String = "")
        ' Today is the server's current date. StatusData keeps each booking whose range covers
        ' today, using RealCheckOutDate in place of CheckOutDate when it is set. Only rows where
        ' FatoraID equals HajezID and the document types match are kept. RoomStatus 1 splits three
        ' ways: today equals CheckInDate gives check-in, today equals the effective checkout date
        ' gives check-out, otherwise the item-3 label. Example: one booking ends today and another
        ' starts today, so STRING_AGG joins both labels for that room. Rooms without bookings get
        ' the empty label. RoomTypeName embeds combo items 0 to 10 as literals.
        Dim RoomSql = $"
WITH Today AS (
    SELECT CAST(GETDATE() AS DATE) AS BookingDate
),
Rooms AS (
    SELECT I.*, REPLACE(P.FullPath,N' / ',N' \ ') AS ItemCategory,
           L.LegacyGroupName, L.LegacyClassificationName,
           G.GroupName AS FilterGroupName, C.ClassificationName AS FilterClassificationName
    FROM TblItem I
    LEFT JOIN ViewItemCategoryPath P ON P.CategoryID=I.ItemCategoryID
    LEFT JOIN TblItemLegacyTaxonomy L ON L.ItemID=I.ItemID
    LEFT JOIN TblItemFilterGroup G ON G.FilterGroupID=I.ItemFilterGroupID
    LEFT JOIN TblItemFilterClassification C ON C.FilterClassificationID=I.ItemFilterClassificationID
    WHERE I.Del<>1 AND I.IsRoom=1
),
StatusData AS (
    SELECT 
        F.RoomID,
        T.BookingDate,
        CASE 
            WHEN F.RoomStatus = 0 THEN N'{RoomStatus.Properties.Items(2)}' + ': ' + ISNULL(Tree.TreeName, N'غير معروف')
            WHEN F.RoomStatus = 1 AND T.BookingDate = F.CheckInDate THEN N'دخـول' + ': ' + ISNULL(Tree.TreeName, N'غير معروف')
            WHEN F.RoomStatus = 1 AND T.BookingDate = ISNULL(F.RealCheckOutDate, F.CheckOutDate) THEN N'خـروج' + ': ' + ISNULL(Tree.TreeName, N'غير معروف')
            WHEN F.RoomStatus = 1 THEN N'{RoomStatus.Properties.Items(3)}' + ': ' + ISNULL(Tree.TreeName, N'غير معروف')
            WHEN F.RoomStatus = 2 THEN N'{RoomStatus.Properties.Items(4)}'
            WHEN F.RoomStatus = 3 THEN N'{RoomStatus.Properties.Items(5)}'
            WHEN F.RoomStatus = 4 THEN N'{RoomStatus.Properties.Items(6)}'
            ELSE N'غير معروف'
        END AS Status
    FROM Today T
    JOIN TblFatora F ON T.BookingDate BETWEEN F.CheckInDate AND ISNULL(F.RealCheckOutDate, F.CheckOutDate)
    LEFT JOIN TblTree Tree ON F.TreeID = Tree.TreeID
    WHERE F.DocumentWait <> 1 AND F.Del <> 1  AND (F.FatoraID=F.HajezID AND F.DocumentType=F.HajezDocumentType)
),
AggregatedStatus AS (
    SELECT 
        RoomID,
        BookingDate,
        STRING_AGG(Status, CHAR(13) + CHAR(10) + CHAR(10)) AS Status
    FROM StatusData
    GROUP BY RoomID, BookingDate
),
FinalResult AS (
    SELECT
        R.ItemID,
        R.ItemNo,
        R.ItemName,
        R.RoomFloor,
        R.RoomCount,
        COALESCE(R.FilterGroupName, R.LegacyGroupName) AS ItemGroup,
        COALESCE(R.FilterClassificationName, R.LegacyClassificationName) AS ItemAltasnef,
        R.ItemSar,
        R.ItemSarJ,
        R.ItemNote,
        T.BookingDate,
        ISNULL(S.Status, N'فارغة') AS Status,
        CASE R.RoomType
            WHEN 0 THEN N'{RoomType.Properties.Items(0)}'
            WHEN 1 THEN N'{RoomType.Properties.Items(1)}'
            WHEN 2 THEN N'{RoomType.Properties.Items(2)}'
            WHEN 3 THEN N'{RoomType.Properties.Items(3)}'
            WHEN 4 THEN N'{RoomType.Properties.Items(4)}'
            WHEN 5 THEN N'{RoomType.Properties.Items(5)}'
            WHEN 6 THEN N'{RoomType.Properties.Items(6)}'
            WHEN 7 THEN N'{RoomType.Properties.Items(7)}'
            WHEN 8 THEN N'{RoomType.Properties.Items(8)}'
            WHEN 9 THEN N'{RoomType.Properties.Items(9)}'
            WHEN 10 THEN N'{RoomType.Properties.Items(10)}'
            ELSE N'غير معروف'
        END AS RoomTypeName
    FROM Rooms R
    CROSS JOIN Today T
    LEFT JOIN AggregatedStatus S ON S.RoomID = R.ItemID AND S.BookingDate = T.BookingDate
)
SELECT *
FROM FinalResult
ORDER BY ItemID;
"
        _fillGridVersion += 1
        Dim FillVersion = _fillGridVersion
        Dim DT As DataTable
        Try
            DT = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(RoomSql, 60, CancellationToken.None)
        Catch ex As Exception
            ' If the form closed during the load, the failure is dropped without a dialog.
            If IsDisposed Then
                Exit Sub
            End If
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل قائمة الغرف.", ex, "FrmRoom.FillGrid", Me, "تعذر تحميل قائمة الغرف" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            Exit Sub
        End Try
        ' The result is discarded if another FillGrid call started in the meantime or the form is
        ' gone.
        If FillVersion <> _fillGridVersion OrElse IsDisposed Then Exit Sub
        BindRoomGrid(DT)
        ' Rows are made tall enough for status cells that hold several aggregated lines.
        ' LayoutChanged then applies the new height.
        GridView1.RowHeight = 70
        GridView1.LayoutChanged()
    End Sub
End Class
