''' <summary>
''' Loads the data for final-accounts statements (trading, profit and loss, balance sheet, and an
''' optional operating account) in a single database batch. BuildQueries turns the scope's dates,
''' cost center, project, branch filters, inventory mode and chart type into an ordered list of SQL
''' strings, each tagged with the SilaFinalAccountsRead kind it answers. LoadWithMeasurement runs
''' the whole list through VelratoReadOnlyDataLoader in one call and pairs each returned table with
''' its kind by position. It then passes the tables, the scope and the same SilaDataAccess instance
''' to VelratoFinalAccountsLegacyProjection.Build, which produces the result. Load is the same path
''' with no round-trip callback.
''' </summary>
Friend NotInheritable Class VelratoFinalAccountsService
    Private Sub New()
    End Sub

    Friend Shared Function Load(scope As SilaFinalAccountsScope) As SilaFinalAccountsResult
        Return LoadWithMeasurement(scope, Nothing)
    End Function

    ''' <summary>
    ''' The measureRoundTrips callback is handed to the batch loader unchanged and may be Nothing,
    ''' which is what Load passes. The method returns whatever Build produces while the data set is
    ''' still open; the Using block disposes the data set after Build returns.
    ''' </summary>
    Friend Shared Function LoadWithMeasurement(scope As SilaFinalAccountsScope, measureRoundTrips As Action(Of Long)) As SilaFinalAccountsResult
        If scope Is Nothing Then
            Throw New ArgumentNullException(NameOf(scope))
        End If

        ' The same SilaDataAccess instance is used to build the SQL and is then passed to Build,
        ' so both steps use the same ToDec conversion.
        Dim _OBJ As New SilaDataAccess()
        Dim queries = BuildQueries(scope, _OBJ)

        Using ds = VelratoReadOnlyDataLoader.ExecuteDataSetBatchWithConnection(
                queries.Select(Function(entry) entry.Value).ToArray(),
                0,
                scope.ConnectionString,
                measureRoundTrips)
            Dim tables As New Dictionary(Of SilaFinalAccountsRead, DataTable)()
            ' Tables are matched to kinds only by position. This needs the batch to return exactly
            ' one table per query, in the order the queries were added. Dictionary.Add throws if a
            ' kind appears twice, so BuildQueries must add each kind at most once; its branches
            ' are arranged so that it does.
            For Index As Integer = 0 To queries.Count - 1
                tables.Add(queries(Index).Key, ds.Tables(Index))
            Next
            Return VelratoFinalAccountsLegacyProjection.Build(scope, tables, _OBJ)
        End Using
    End Function

    ''' <summary>
    ''' Only a kind present in the returned list gets a table. Which kinds are present depends on
    ''' InventoryMode, HasTradingFilter, HasDateFilter, the dimension filters, ChartType and
    ''' IncludeOperating.
    ''' </summary>
    Private Shared Function BuildQueries(scope As SilaFinalAccountsScope, _OBJ As SilaDataAccess) As List(Of KeyValuePair(Of SilaFinalAccountsRead, String))
        Dim queries As New List(Of KeyValuePair(Of SilaFinalAccountsRead, String))()
        ' Appending through this lambda keeps the list in call order, and that order sets the
        ' result-table order that LoadWithMeasurement depends on.
        Dim AddQuery As Action(Of SilaFinalAccountsRead, String) =
            Sub(kind, sql)
                queries.Add(New KeyValuePair(Of SilaFinalAccountsRead, String)(kind, sql))
            End Sub

        Dim FromDate = scope.FromDateValue
        Dim ToDate = scope.ToDateValue
        Dim TreeCostID = scope.CostCenterId
        Dim ProjectID = scope.ProjectId
        Dim TblFatoraHarakaBranchWhereClause = scope.LineBranchFilter
        Dim BranchWhereClause = scope.HeaderBranchFilter
        Dim MyRow = scope.AccountSettings
        Dim DatFilter = scope.HasDateFilter
        ' The cost center counts as set only when its ToDec value is non-zero. The project counts
        ' as set only when ProjectId is positive.
        Dim westafadaMen_CostCenter As Boolean = _OBJ.ToDec(TreeCostID) <> 0
        Dim westafadaMen_ProjectID = ProjectID > 0
        Dim westafadamen_Calandar = TblFatoraHarakaBranchWhereClause <> ""
        Dim westafadaMen_DocumentType = scope.HasTradingFilter
        Dim DocumentType_Makhzon = scope.InventoryMode = 0
        Dim ChartType = scope.ChartType

        Dim DateBegin_AsState As String = ""
        Dim DateEnd_AsState As String = ""
        ' Without a date filter both date strings stay empty. Every clause below that uses them is
        ' guarded by DatFilter, except the query texts built inside the DatFilter branch, which
        ' already have the dates.
        If DatFilter Then
            DateBegin_AsState = Format(FromDate, "yyyy-MM-dd")
            DateEnd_AsState = Format(ToDate, "yyyy-MM-dd")
        End If
        Dim StartDate_OpeningWhereClause As String = ""
        If DatFilter Then
            ' The strict less-than gives the balance held before the period starts (opening). The
            ' less-than-or-equal on the next clause includes the end day (closing).
            StartDate_OpeningWhereClause &= " AND b.DocumentDate < '" & DateBegin_AsState & "' "
        End If
        Dim EndDate_OpeningWhereClause As String = ""
        If DatFilter Then
            EndDate_OpeningWhereClause &= " AND b.DocumentDate <= '" & DateEnd_AsState & "' "
        End If

        ' This clause qualifies cost center on a and project on b, and adds the header branch
        ' filter. It is used only by the TblFatoraHaraka/TblFatora inventory queries.
        Dim WhereClause As String = ""
        If westafadaMen_CostCenter = True Then
            WhereClause &= " AND a.TreeCostID=" & _OBJ.ToDec(TreeCostID)
        End If
        WhereClause &= SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID)
        WhereClause &= BranchWhereClause

        ' The inventory queries are added only when InventoryMode is 0.
        If DocumentType_Makhzon = True Then

            If westafadaMen_DocumentType Then

                ' Closing inventory is (quantity in minus quantity out) times ItemCost, summed up
                ' to the end date. It excludes deleted items, ItemType 1 items, sheets whose
                ' DocumentType is 5, 13, 17 or 18, stopped sheets, and pending or deleted
                ' documents. For example, 10 units in, 4 out, at cost 2.5 gives 15.
                Dim Query_ClosingInventory As String = "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) AS Almakhzon FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID JOIN TblItem i ON a.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1 " & WhereClause & EndDate_OpeningWhereClause & " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 "
                AddQuery(SilaFinalAccountsRead.ClosingInventory, Query_ClosingInventory)

                If DatFilter Then
                    ' Same valuation as closing inventory, but limited to documents dated strictly
                    ' before the begin date.
                    Dim Query_OpeningInventory As String = "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) AS Almakhzon FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID JOIN TblItem i ON a.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1 " & WhereClause & StartDate_OpeningWhereClause & " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 "
                    AddQuery(SilaFinalAccountsRead.OpeningInventory, Query_OpeningInventory)
                    ' The journal queries filter on a.ProjectID and the line branch filter instead
                    ' of the header-side WhereClause, because here a is the TblQaid line.
                    Dim westafada_westCostCenter_D As String = ""
                    If westafadaMen_CostCenter = True Then
                        westafada_westCostCenter_D = " AND a.TreeCostID=" & _OBJ.ToDec(TreeCostID)
                    End If
                    westafada_westCostCenter_D &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID)
                    westafada_westCostCenter_D &= TblFatoraHarakaBranchWhereClause

                    ' Sums ma minus da on the configured TreeID_MakhzonFirst account for journal
                    ' entries dated inside the period, leaving out closing entries and pending or
                    ' deleted lines and headers.
                    AddQuery(SilaFinalAccountsRead.OpeningInventoryBooked, "SELECT SUM(ISNULL(a.ma,0)-ISNULL(a.da,0)) AS Almakhzon FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE a.TreeID=" & _OBJ.ToDec(MyRow("TreeID_MakhzonFirst")) & " AND b.DocumentDate BETWEEN '" & DateBegin_AsState & "' AND '" & DateEnd_AsState & "'" & " AND ISNULL(b.IsQaidLast,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1" & " AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 " & westafada_westCostCenter_D)

                    ' Values only sheets of DocumentType 6 dated inside the period, using the same
                    ' quantity-times-cost formula.
                    Dim Query_OpeningInventory_Documents As String = "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) AS Almakhzon FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID JOIN TblItem i ON a.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1 " & WhereClause & " AND s.DocumentType=6 AND b.DocumentDate BETWEEN '" & DateBegin_AsState & "' AND '" & DateEnd_AsState & "' AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 "
                    AddQuery(SilaFinalAccountsRead.OpeningInventoryDocs, Query_OpeningInventory_Documents)
                ElseIf westafadaMen_CostCenter OrElse westafadaMen_ProjectID OrElse westafadamen_Calandar Then

                    Dim Query_OpeningInventory As String = "SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0))*ISNULL(i.ItemCost,0)) AS Almakhzon FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID JOIN TblItem i ON a.ItemID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemType,0)<>1 " & WhereClause & " AND s.DocumentType=6 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 "
                    AddQuery(SilaFinalAccountsRead.OpeningInventory, Query_OpeningInventory)
                End If
                ' The booked opening balance on the inventory account is added in both
                ' sub-branches above, and also when neither of them added anything.
                Dim westafada_westCostCenter_D_qaid As String = ""
                If westafadaMen_CostCenter = True Then
                    westafada_westCostCenter_D_qaid = " AND a.TreeCostID=" & _OBJ.ToDec(TreeCostID)
                End If
                westafada_westCostCenter_D_qaid &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID)
                westafada_westCostCenter_D_qaid &= TblFatoraHarakaBranchWhereClause

                ' Takes only entries flagged IsQaidFirst and not IsQaidLast. It has no date
                ' filter, so it covers every such entry that matches the dimension filters.
                Dim query_Opening_InventoryQaid As String = "SELECT SUM(ISNULL(a.ma,0)-ISNULL(a.da,0)) AS ma FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE a.TreeID=" & MyRow("TreeID_MakhzonFirst") & " AND ISNULL(b.IsQaidFirst,0)=1" & " AND ISNULL(b.IsQaidLast,0)<>1" & westafada_westCostCenter_D_qaid & " AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1" & " AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 "
                AddQuery(SilaFinalAccountsRead.OpeningInventoryJournal, query_Opening_InventoryQaid)

            Else

                ' Without a trading filter, ChartType 1 alone decides whether an opening-inventory
                ' query exists. This query does not wrap columns in ISNULL, so NULL quantities or
                ' costs drop out of the SUMs.
                If ChartType = 1 Then

                    Dim Query_OpeningInventory As String = "SELECT (SUM(a.KmiaShra*ItemCost)-SUM(a.KmiaPay*ItemCost)) AS ItemMelsavel FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE s.DocumentType=6  " & " AND  b.DocumentWait<>1 AND b.Del<>1 " & WhereClause
                    AddQuery(SilaFinalAccountsRead.OpeningInventory, Query_OpeningInventory)

                End If

                ' This value comes from the stored ItemMelsavel on TblItem, with no period or
                ' dimension filter. FORMAT 'n3' returns text with three decimals and group
                ' separators: 1234.5 becomes "1,234.500".
                Dim query_ClosingInventory_ As String = "SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Almakhzon FROM TblItem"
                AddQuery(SilaFinalAccountsRead.ClosingInventory, query_ClosingInventory_)

            End If

        End If

        ' Filters shared by the trading subquery (when a trading filter is set) and by every
        ' profit-and-loss subquery. The date range is inclusive at both ends.
        Dim WhereClause_For_Trading As String = ""
        If westafadaMen_CostCenter = True Then
            WhereClause_For_Trading &= " And a.TreeCostID=" & _OBJ.ToDec(TreeCostID)
        End If
        WhereClause_For_Trading &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID)
        WhereClause_For_Trading &= TblFatoraHarakaBranchWhereClause
        If DatFilter Then
            WhereClause_For_Trading &= " And b.DocumentDate BETWEEN '" & DateBegin_AsState & "' AND '" & DateEnd_AsState & "' "
        End If

        Dim TreeID_4_Or As String = ""
        ' Only for non-1 charts in inventory mode 0 without a trading filter is the inventory
        ' account's TreeID_4 added as an extra OR alternative in the trading WHERE.
        If ChartType <> 1 And DocumentType_Makhzon = True AndAlso westafadaMen_DocumentType = False Then
            TreeID_4_Or = " OR TreeID_4=" & MyRow("TreeID_MakhzonFirst") & ""
        End If

        Dim Query_Trading As String = ""
        ' ChartType 1 selects the six specific accounts named in AccountSettings. Any other chart
        ' type selects accounts by their TreeType text.
        If ChartType = 1 Then
            Query_Trading = " ( TreeID=" & _OBJ.ToDec(MyRow("TreeID_TotalPay")) &
                                " OR  TreeID=" & _OBJ.ToDec(MyRow("TreeID_MardodPay")) &
                                " OR  TreeID=" & _OBJ.ToDec(MyRow("TreeID_TotalShra")) &
                                " OR  TreeID=" & _OBJ.ToDec(MyRow("TreeID_MardodShra")) &
                                " OR  TreeID=" & _OBJ.ToDec(MyRow("TreeID_AlKhasmAlMasmoh")) &
                                " OR  TreeID=" & _OBJ.ToDec(MyRow("TreeID_AlKhasmAlMoktasab")) & " ) "
        Else
            Query_Trading = " TreeType=N'متاجرة' "
        End If

        If Not westafadaMen_DocumentType Then

            ' The balance subquery counts every non-pending, non-deleted, non-closing journal line
            ' of the account, with no date or dimension filter, and keeps only rows whose balance
            ' is non-zero. TOP(1) over an aggregate still yields a single value.
            AddQuery(SilaFinalAccountsRead.Trading, "SELECT TreeID, TreeName, (SELECT TOP(1) FORMAT(SUM(ma-da), 'n3') AS TreeMelsavel FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE TreeID=c.TreeID" &
                                          " AND a.DocumentWait<>1 AND a.Del<>1 AND ISNULL(b.IsQaidLast,0)<>1 ) AS TreeMelsavel" &
                                          " FROM ViewTree c" &
                                          " WHERE " & Query_Trading & " " & TreeID_4_Or & "  AND TreeMelsavel<>0 ")
        Else

            ' With a trading filter, the date and dimension clauses are applied inside the balance
            ' subquery and zero balances are not removed.
            AddQuery(SilaFinalAccountsRead.Trading, "SELECT TreeID, TreeName, (SELECT TOP(1) FORMAT(SUM(ma-da), 'n3') AS TreeMelsavel FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE TreeID=c.TreeID" &
                                          " AND a.DocumentWait<>1 AND a.Del<>1 AND ISNULL(b.IsQaidLast,0)<>1 " & WhereClause_For_Trading & ") AS TreeMelsavel" &
                                          " FROM ViewTree c" &
                                          " WHERE " & Query_Trading & " " & TreeID_4_Or & "  ")
            If DocumentType_Makhzon = True Then
                ' Returns one text value: the inventory account's number and name joined by a
                ' hyphen.
                AddQuery(SilaFinalAccountsRead.OpeningInventoryName, "SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=" & MyRow("TreeID_MakhzonFirst"))
            End If
        End If

        Dim Query_ProfitAndLoss As String = ""
        ' ChartType 1 takes the direct children of the TreeID_Masrof account. Other chart types
        ' select accounts by TreeType text.
        If scope.ChartType = 1 Then
            Query_ProfitAndLoss = " ( TreeParentID=" & _OBJ.ToDec(MyRow("TreeID_Masrof")) &
                                " ) "
        Else
            Query_ProfitAndLoss = " TreeType=N'أرباح وخسائر' "
        End If

        ' Profit and loss always applies the trading filters, so when DatFilter is set it shows
        ' movement within the period, not a running balance.
        AddQuery(SilaFinalAccountsRead.ProfitAndLoss, "SELECT TreeID, TreeName, (SELECT TOP(1) FORMAT(SUM(ma-da), 'n3') AS TreeMelsavel FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE TreeID=c.TreeID" &
                                          " AND a.DocumentWait<>1 AND a.Del<>1 AND ISNULL(b.IsQaidLast,0)<>1 " & WhereClause_For_Trading & ") AS TreeMelsavel" &
                                          " FROM TblTree c" &
                                          " WHERE " & Query_ProfitAndLoss & "  ")

        ' Balance-sheet filters reuse the cost center, project and line branch conditions, but the
        ' date limit is only an upper bound. Balances therefore accumulate from the earliest entry
        ' up to the end date.
        Dim WhereClause_For_BalancesAccount As String = ""
        If _OBJ.ToDec(TreeCostID) <> 0 Then
            WhereClause_For_BalancesAccount &= " AND a.TreeCostID=" & _OBJ.ToDec(TreeCostID)
        End If
        WhereClause_For_BalancesAccount &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID)
        WhereClause_For_BalancesAccount &= TblFatoraHarakaBranchWhereClause
        If FromDate <> Nothing And ToDate <> Nothing Then
            WhereClause_For_BalancesAccount &= " AND b.DocumentDate <= '" & Format(ToDate, "yyyy-MM-dd") & "' "
        End If

        ' Closing entries are left out by default. With a date filter, a closing entry dated
        ' before the begin date is counted, because it belongs to an earlier period's carried
        ' balance; one inside the period is not counted.
        Dim IsQaidFirst As String = " AND ISNULL(b.IsQaidLast,0)<>1 "
        If DatFilter Then
            IsQaidFirst = " AND (ISNULL(b.IsQaidLast,0)<>1 OR b.DocumentDate < '" & DateBegin_AsState & "') "
        End If

        Dim DocumentType_Makhzon_Where As String = ""

        If scope.InventoryMode = 0 Then
            ' In inventory mode 0, the whole level-3 group that is the inventory account's parent
            ' is left off the balance sheet.
            DocumentType_Makhzon_Where = " AND ISNULL(c.TreeID_3,c.TreeID)<>(SELECT TreeParentID FROM TblTree WHERE TreeID=" & MyRow("TreeID_MakhzonFirst") & ")"
        End If

        ' Accounts are grouped by their level-3 ancestor, or by themselves when they have none,
        ' and each group's balance sums every account mapped to it. The inventory account itself
        ' is always excluded from the group list.
        AddQuery(SilaFinalAccountsRead.BalanceSheet, "SELECT  g.TreeID_3, g.TreeName_3, (SELECT FORMAT(SUM(ma-da), 'n3') FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE TreeID in (SELECT TreeID from ViewTree where ISNULL(TreeID_3,TreeID)=g.TreeID_3)" &
                                         " AND a.DocumentWait<>1 AND a.Del<>1 " & IsQaidFirst & WhereClause_For_BalancesAccount & ") As TreeMelsavel" &
                                         " FROM (SELECT ISNULL(c.TreeID_3,c.TreeID) AS TreeID_3, ISNULL(c.TreeName_3,c.TreeName) AS TreeName_3" &
                                         " FROM ViewTree c" &
                                         " WHERE c.TreeType=N'ميزانية' " & DocumentType_Makhzon_Where & " AND c.TreeID<>" & MyRow("TreeID_MakhzonFirst") & ") g" &
                                         " GROUP BY g.TreeID_3, g.TreeName_3 ")

        ' Per-account amounts for each group, ordered by group and then account. The values are
        ' converted to decimal(28,4) before subtracting, so this result is numeric, whereas the
        ' other balance columns are FORMAT text.
        AddQuery(SilaFinalAccountsRead.BalanceAccounts, "SELECT v.TreeID_3 AS GroupId, v.TreeID AS AccountId, " &
                                         "SUM(CONVERT(decimal(28,4),a.ma)-CONVERT(decimal(28,4),a.da)) AS Amount " &
                                         "FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID " &
                                         "JOIN (SELECT DISTINCT ISNULL(TreeID_3,TreeID) AS TreeID_3,TreeID FROM ViewTree) v ON v.TreeID=a.TreeID " &
                                         "WHERE a.DocumentWait<>1 AND a.Del<>1 " & IsQaidFirst & WhereClause_For_BalancesAccount &
                                         " GROUP BY v.TreeID_3,v.TreeID ORDER BY v.TreeID_3,v.TreeID")

        If scope.IncludeOperating Then
            ' The operating account's balance uses the balance-sheet filters, so it is cumulative
            ' up to the end date.
            AddQuery(SilaFinalAccountsRead.OperatingBalance, "SELECT SUM(a.ma-a.da) As TreeMelsavel FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE ISNULL(b.IsQaidLast,0)<>1 AND ISNULL(a.Del,0)<>1 AND a.TreeID=" & MyRow("TreeID_TahtAltashgelCost") & " AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(b.DocumentWait,0)<>1 " & WhereClause_For_BalancesAccount)

            ' In the following queries a is the TblQaidNo header and b is the TblQaid line, the
            ' reverse of the earlier queries. That is why cost center and project are read from b
            ' and the date from a.
            Dim WhereClause_For_For_OperatingMovement As String = ""
            If _OBJ.ToDec(TreeCostID) <> 0 Then
                WhereClause_For_For_OperatingMovement &= " AND b.TreeCostID=" & _OBJ.ToDec(TreeCostID)
            End If
            WhereClause_For_For_OperatingMovement &= SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID)
            WhereClause_For_For_OperatingMovement &= BranchWhereClause

            ' An opening operating balance exists only when both dates are set. It sums that
            ' account's non-closing entries dated strictly before the begin date, with no
            ' dimension filters.
            If FromDate <> Nothing And ToDate <> Nothing Then
                Dim DateBegin As String = Format(FromDate, "yyyy-MM-dd")
                Dim DateEnd As String = Format(ToDate, "yyyy-MM-dd")
                WhereClause_For_For_OperatingMovement &= " AND a.DocumentDate BETWEEN'" & DateBegin & "' AND '" & DateEnd & "' "
                AddQuery(SilaFinalAccountsRead.OperatingOpening, "SELECT SUM(ma-da) As TreeMelsavel FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID WHERE " & " DocumentDate < '" & DateBegin & "' AND ISNULL(a.IsQaidLast,0)<>1 AND b.Del<>1 " & " AND  b.TreeID=" & MyRow("TreeID_TahtAltashgelCost") & " AND b.DocumentWait<>1  ")
            End If

            ' Rows are grouped by GarmetraAmalHarakaType, and negative types are left out. TreeName is
            ' returned empty.
            AddQuery(SilaFinalAccountsRead.OperatingMovement, "SELECT  TreeID=" & MyRow("TreeID_TahtAltashgelCost") & ", TreeName='', GarmetraAmalHarakaType" &
                                          ", FORMAT(SUM(ma-da), 'n3') AS TreeMelsavel" &
                                          " FROM TblQaidNo a JOIN TblQaid b On (a.QaidID=b.QaidID)" &
                                          "   WHERE ISNULL(a.IsQaidLast,0)<>1 AND b.Del<>1 " & " AND  b.TreeID=" & MyRow("TreeID_TahtAltashgelCost") & " AND b.DocumentWait<>1 AND GarmetraAmalHarakaType>=0  " & WhereClause_For_For_OperatingMovement &
                                          " GROUP BY GarmetraAmalHarakaType")

            ' Gives the period total for the operating account under the same filters as the
            ' movement rows, without splitting by GarmetraAmalHarakaType or dropping negative
            ' types.
            AddQuery(SilaFinalAccountsRead.OperatingCurrent, "SELECT SUM(ma-da) As TreeMelsavel FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID WHERE ISNULL(a.IsQaidLast,0)<>1 AND b.Del<>1 " & " AND  b.TreeID=" & MyRow("TreeID_TahtAltashgelCost") & " AND b.DocumentWait<>1  " & WhereClause_For_For_OperatingMovement)
        End If

        ' The full account tree is always requested last, whatever the scope.
        AddQuery(SilaFinalAccountsRead.AccountCatalog, "SELECT TreeID, TreeParentID, TreeLevel, TreeNum, TreeName, TreeType, IsMa, IsDa FROM dbo.TblTree")
        Return queries
    End Function
End Class
