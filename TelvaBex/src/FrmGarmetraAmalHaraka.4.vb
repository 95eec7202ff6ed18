' Runs the work-order search for this form. The search button's handler turns the filter controls
' into a WHERE fragment and SQL parameters, adds per-order cost and profit columns as correlated
' subqueries, loads the rows asynchronously and binds them to the grid. The shared _searchVersion
' counter goes up on each click, so only the newest search reaches the grid.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmGarmetraAmalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Dim Condition As String = ""
        Dim sqlParameters As New List(Of SqlParameter)

        ' Tree and cost-centre IDs are numbers from OBJ.ToDec, so they are written into the text
        ' directly, and zero means no filter; the fragments from ProjectCondition and ReportFilter
        ' are appended as returned.
        If OBJ.ToDec(TreeID.Text) <> 0 Then Condition &= " AND TreeID=" & OBJ.ToDec(TreeID.Text)
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then Condition &= " AND TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
        Condition &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
        Condition &= VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
        ' Index 0 of the state combo means no filter, and every other item sits one place above
        ' its stored value: index 2 filters GarmetraAmalState=1. The CASE labels below use the
        ' same offset, Items(1) to Items(4).
        If OBJ.ToDec(GarmetraAmalState.SelectedIndex) > 0 Then Condition &= " AND GarmetraAmalState=" & OBJ.ToDec(GarmetraAmalState.SelectedIndex - 1)
        ' The type combo is not offset, so only an empty selection (-1) skips this filter.
        If GarmetraAmalType.SelectedIndex >= 0 Then Condition &= " AND GarmetraAmalType=" & GarmetraAmalType.SelectedIndex

        If EntajLine.Text.Trim <> "" Then

            ' Free-text filters go in as parameters, never concatenated into the SQL.
            Condition &= " AND EntajLine=@EntajLine"
            sqlParameters.Add(New SqlParameter("@EntajLine", EntajLine.Text.Trim))

        End If

        If GarmetraAmalTasnef.Text.Trim <> "" Then

            Condition &= " AND GarmetraAmalTasnef=@GarmetraAmalTasnef"
            sqlParameters.Add(New SqlParameter("@GarmetraAmalTasnef", GarmetraAmalTasnef.Text.Trim))

        End If

        ' An inverted range stops the search before any query runs, and the grid keeps its old
        ' rows.
        If FromDate.EditValue IsNot Nothing AndAlso ToDate.EditValue IsNot Nothing Then
            If FromDate.DateTime.Date > ToDate.DateTime.Date Then

                XtraMessageBox.Show("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.", "الفترة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub
            End If
        End If

        If FromDate.EditValue IsNot Nothing Then
            Condition &= " AND DocumentDate>=@FromDate"
            sqlParameters.Add(New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = FromDate.DateTime.Date})
        End If

        If ToDate.EditValue IsNot Nothing Then
            ' Using less than the day after ToDate keeps rows from the whole end day even when
            ' DocumentDate carries a time. ToDate the 10th matches everything before the 11th at
            ' midnight.
            Condition &= " AND DocumentDate<DATEADD(day,1,@ToDate)"
            sqlParameters.Add(New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = ToDate.DateTime.Date})
        End If


        Dim mystr = " 

        CASE 
        WHEN GarmetraAmalState = 0 THEN N'" & GarmetraAmalState.Properties.Items(1) & "'
        WHEN GarmetraAmalState = 1 THEN N'" & GarmetraAmalState.Properties.Items(2) & "'
        WHEN GarmetraAmalState = 2 THEN N'" & GarmetraAmalState.Properties.Items(3) & "'
        WHEN GarmetraAmalState = 3 THEN N'" & GarmetraAmalState.Properties.Items(4) & "'
        ELSE ''
        END AS GarmetraAmalStateName,

        CASE 
        WHEN GarmetraAmalType = 0 THEN N'أمر عمل صناعي'
        WHEN GarmetraAmalType = 1 THEN N'أمر عمل خدمي'
        ELSE ''
        END AS GarmetraAmalTypeName

"

        ' Sums Sar*FatoraKmia over live, non-waiting invoice lines tied to this order with
        ' GarmetraAmalHarakaType 0, where the invoice's sheet has DocumentType 15 or 1. The next
        ' query does the same for 16 or 3, and the net below subtracts it from this one.
        Dim mawadSql As String = "(SELECT ISNULL(CONVERT(DECIMAL(28,6), SUM(Sar*FatoraKmia)),0) From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) WHERE  z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15 OR DocumentType=1)) AND z.DocumentWait<>1 AND Z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=0  )"

        Dim mawadSqlIn As String = "(SELECT ISNULL(CONVERT(DECIMAL(28,6), SUM(Sar*FatoraKmia)),0) From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) WHERE  z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16 OR DocumentType=3)) AND z.DocumentWait<>1 AND Z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=0 )"

        Dim mawadSqlNet As String = "( " & mawadSql & "  -  " & mawadSqlIn & " )"

        ' The two 'n3' queries are display text, and they are NULL when there are no entries. The
        ' ISNULL versions below return numeric 0 instead, so the profit arithmetic never meets
        ' text or NULL.
        Dim TrxatSqlMalAl As String = "(SELECT FORMAT(SUM(ma), 'n3') FROM TblQaidNo y JOIN TblQaid z ON y.QaidID=z.QaidID  JOIN TblTree c ON z.TreeID=c.TreeID JOIN TblSheet s ON y.DocumentType=s.SheetID WHERE z.DocumentWait<>1 AND z.Del<>1 AND z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=1)"

        Dim TrxatSqlMalAs As String = "(SELECT FORMAT(SUM(ma), 'n3') FROM TblQaidNo y JOIN TblQaid z ON y.QaidID=z.QaidID  JOIN TblTree c ON z.TreeID=c.TreeID JOIN TblSheet s ON y.DocumentType=s.SheetID WHERE z.DocumentWait<>1 AND z.Del<>1 AND z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=2)"

        Dim TrxatSqlMalAlAggregate As String = "(SELECT ISNULL(SUM(ma), 0) FROM TblQaidNo y JOIN TblQaid z ON y.QaidID=z.QaidID  JOIN TblTree c ON z.TreeID=c.TreeID JOIN TblSheet s ON y.DocumentType=s.SheetID WHERE z.DocumentWait<>1 AND z.Del<>1 AND z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=1)"

        Dim TrxatSqlMalAsAggregate As String = "(SELECT ISNULL(SUM(ma), 0) FROM TblQaidNo y JOIN TblQaid z ON y.QaidID=z.QaidID  JOIN TblTree c ON z.TreeID=c.TreeID JOIN TblSheet s ON y.DocumentType=s.SheetID WHERE z.DocumentWait<>1 AND z.Del<>1 AND z.GarmetraAmalID=a.GarmetraAmalID AND z.GarmetraAmalHarakaType=2)"

        ' When no invoice row matches, the ISNULL around the subquery yields 0, so AlRebah
        ' keeps a value for that order.
        Dim FatoraAlsafySql As String = "ISNULL((SELECT TOP(1) FatoraAlsafy FROM TblFatora y WHERE y.FatoraID=a.FatoraID AND y.DocumentType=a.FatoraType AND y.Del<>1), 0)"

        ' AlRebah is the invoice net minus net materials, labour (type 1) and extra cost (type 2).
        ' For example, 1000 - 400 - 250 - 50 gives 300.
        Dim calcColumns As String = "FORMAT(( " & mawadSqlNet & " ), 'n3') AS MawadMobashra, " & TrxatSqlMalAl & " AS AmalMobasher, " & TrxatSqlMalAs & " AS CostEdafy, (SELECT TOP(1) FORMAT(FatoraAlsafy, 'n3') FROM TblFatora y WHERE y.FatoraID=a.FatoraID AND y.DocumentType=a.FatoraType AND y.Del<>1) AS FatoraAlsafy, ( " & FatoraAlsafySql & " - ISNULL((" & mawadSqlNet & ") , 0) - " & TrxatSqlMalAlAggregate & " - " & TrxatSqlMalAsAggregate & " ) AS AlRebah, "

        ' --- SQL CONSTRUCTION ---
        _searchVersion += 1
        ' The version is captured before the await, and the check after it drops this result if
        ' another click started a newer search meanwhile or the form was closed.
        Dim mySearchVersion As Integer = _searchVersion
        Dim dimColumns As String = ""
        ' Each optional column ends with ", " so it can sit before TreeName without leaving a
        ' stray comma.
        If SilaReportDimensions.ProjectsVisible() Then
            dimColumns &= "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, "
        End If
        If SilaReportDimensions.BranchesVisible() Then
            dimColumns &= "(SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, "
        End If
        ' Returns every order column plus the computed ones, with the newest GarmetraAmalID first.
        ' Passing CancellationToken.None means a superseded query still runs to the end and is
        ' only ignored afterwards.
        Dim myDataTable As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT *, " & calcColumns &
                    myStr & ", " & dimColumns &
                    "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " &
                    "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " &
                    "(SELECT ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName " &
                    "FROM TblGarmetraAmal a  WHERE Del<>1 " &
                    Condition & " ORDER BY GarmetraAmalID DESC", sqlParameters, 60, Threading.CancellationToken.None)

        If mySearchVersion <> _searchVersion OrElse IsDisposed Then
            Exit Sub
        End If

        BindReportGrid(myDataTable)
        GridControl1.Select()
        ' Puts focus on the grid's auto-filter row with its editor open, so the user can type a
        ' filter at once.
        GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.AutoFilterRowHandle
        GridView1.ShowEditor()

    End Sub

End Class
